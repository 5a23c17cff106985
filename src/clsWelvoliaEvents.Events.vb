Option Strict Off
Option Explicit On

Public Delegate Sub AuthorJobStatusWindowOpenedEventHandler(ByVal Arg As String)
Public Delegate Sub AuthorJobStatusWindowClosedEventHandler(ByVal Arg As String)
Public Delegate Sub AuthorJobWindowOpenedEventHandler(ByVal Arg As String)
Public Delegate Sub AuthorJobWindowClosedEventHandler(ByVal Arg As String)
Public Delegate Sub AuthorTypistWindowOpenedEventHandler(ByVal Arg As String)
Public Delegate Sub AuthorTypistWindowClosedEventHandler(ByVal Arg As String)

Partial Public Class clsWelvoliaEvents
	
	' Raised by the alive check with the time of the change.
	Public Event AuthorEventsStarted(ByVal sTime As String)
	Public Event AuthorEventsStopped(ByVal sTime As String)
	Public Event TypistEventsStarted(ByVal sTime As String)
	Public Event TypistEventsStopped(ByVal sTime As String)
	
	''' <summary>
	''' A client event as frmRemote hands it on: evId 1 to 6 raise the window events in the order
	''' they are declared, with Arg. Other ids raise nothing.
	''' </summary>
	Private Sub wsEvents_wsEvent(ByVal evId As Integer, ByVal Arg As String)
		Select Case evId
			Case 1
				RaiseEvent AuthorJobStatusWindowOpened(Arg)
			Case 2
				RaiseEvent AuthorJobStatusWindowClosed(Arg)
			Case 3
				RaiseEvent AuthorJobWindowOpened(Arg)
			Case 4
				RaiseEvent AuthorJobWindowClosed(Arg)
			Case 5
				RaiseEvent AuthorTypistWindowOpened(Arg)
			Case 6
				RaiseEvent AuthorTypistWindowClosed(Arg)
		End Select
	End Sub
End Class
