Option Strict Off
Option Explicit On
Imports Drabetia.Dictation.Client.Attach

''' <summary>
''' Hidden form that is the attached interface to the running .NET clients: one ClientAttach to the
''' Author and one to the Typist, each made when first needed and again after a failure. Client
''' events are handed to the events object on this form's own thread.
''' </summary>
Friend Class frmRemote
	Inherits System.Windows.Forms.Form
	
	Private Shared m_vb6FormDefInstance As frmRemote
	Private Shared m_InitializingDefInstance As Boolean
	Private ReadOnly m_Clients As New Dictionary(Of String, ClientAttach)
	Private m_Events As clsWelvoliaEvents
	
	''' <summary>
	''' The one instance, made on first use and again after it is disposed or set to Nothing.
	''' </summary>
	Public Shared Property DefInstance() As frmRemote
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmRemote()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmRemote)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	Public Function SendCommandAuthor(ByVal requestId As Integer, Optional ByVal info As String = "") As String
		SendCommandAuthor = Execute("Author", requestId, info)
	End Function
	
	Public Function SendRequestAuthor(ByVal requestId As Integer, Optional ByVal info As String = "") As String
		SendRequestAuthor = Execute("Author", requestId, info)
	End Function
	
	Public Function GetTypistData(ByVal requestId As Integer, Optional ByVal info As String = "") As String
		GetTypistData = Execute("Typist", requestId, info)
	End Function
	
	''' <summary>
	''' The attached Author's main window caption, or "" while none can be attached.
	''' </summary>
	Public Function WindowCaptionA() As String
		WindowCaptionA = Caption("Author")
	End Function
	
	Public Function WindowCaptionT() As String
		WindowCaptionT = Caption("Typist")
	End Function
	
	''' <summary>
	''' Hands the mask to both clients; one that cannot be attached is passed over.
	''' </summary>
	Public Sub OverrideEvents(ByVal lMask As Integer)
		SetMask("Author", lMask)
		SetMask("Typist", lMask)
	End Sub
	
	''' <summary>
	''' Mask 0 restores the default events of the Author (client types 1, 2) or the Typist (4, 8).
	''' </summary>
	Public Sub ResetOverrideEvents(ByVal lClientType As Integer)
		Select Case lClientType
			Case 1, 2
				SetMask("Author", 0)
			Case 4, 8
				SetMask("Typist", 0)
		End Select
	End Sub
	
	Public Sub SetEventsObject(ByVal obj As clsWelvoliaEvents)
		m_Events = obj
	End Sub
	
	Private Function Attached(ByVal sName As String) As ClientAttach
		SyncLock m_Clients
			If Not m_Clients.ContainsKey(sName) Then
				Dim client As New ClientAttach(sName)
				AddHandler client.ClientEvent, AddressOf Client_ClientEvent
				m_Clients.Add(sName, client)
			End If
			Attached = m_Clients(sName)
		End SyncLock
	End Function
	
	' A client that failed is dropped, so the next use attaches afresh.
	Private Sub Drop(ByVal sName As String)
		SyncLock m_Clients
			If m_Clients.ContainsKey(sName) Then
				RemoveHandler m_Clients(sName).ClientEvent, AddressOf Client_ClientEvent
				m_Clients.Remove(sName)
			End If
		End SyncLock
	End Sub
	
	Private Function Execute(ByVal sName As String, ByVal requestId As Integer, ByVal info As String) As String
		Execute = WithClient(sName, Function(client) client.Execute(requestId, info))
	End Function
	
	' A client that fails is dropped and attached again once, so one that went away and came back
	' is reached at once.
	Private Function WithClient(ByVal sName As String, ByVal action As Func(Of ClientAttach, String)) As String
		Try
			Return action(Attached(sName))
		Catch
			Drop(sName)
		End Try
		Try
			Return action(Attached(sName))
		Catch
			Drop(sName)
			Throw
		End Try
	End Function
	
	Private Function Caption(ByVal sName As String) As String
		Try
			Caption = Attached(sName).MainWindowCaption
		Catch
			Caption = ""
		End Try
	End Function
	
	Private Sub SetMask(ByVal sName As String, ByVal lMask As Integer)
		Try
			WithClient(sName, Function(client)
				client.OverrideEvents(lMask)
				Return ""
			End Function)
		Catch
		End Try
	End Sub
	
	' Raised on the client's reader thread; the events object hears it on this form's thread.
	Private Sub Client_ClientEvent(ByVal evId As Integer, ByVal arg As String)
		On Error Resume Next
		If m_Events Is Nothing Or IsDisposed Then Exit Sub
		BeginInvoke(New Action(Sub() m_Events.wsEvent(evId, arg)))
	End Sub
End Class
