' Watches whether a client application's process is running and raises started or stopped
' notifications when that changes. StartListenForEvents records the client type and applies the
' stored override value through frmRemote's default instance. It then chooses a window caption,
' registers this object with the form and starts the form's 500 ms timer. Each tick looks up
' processes by a name chosen from the client type and raises an event only when m_bDisconnected
' flips. StartListenForEvents must run before StopListenForEvents or any tick, because the timer
' field is assigned only there.
Option Strict Off
Option Explicit On

Partial Public Class clsWelvoliaEvents
	
	''' <summary>
	''' Client type codes: 1 and 2 use WindowCaptionA, 4 and 8 use WindowCaptionT, and 3 and any
	''' other value leave the caption empty.
	''' </summary>
	Private m_lClientType As Integer
	''' <summary>
	''' Kept so the same value can be reapplied to the form when a client reappears; 0 means reset.
	''' </summary>
	Private m_lOverrideEvents As Integer
	Private m_bDisconnected As Boolean
	''' <summary>
	''' Empty caption makes every tick return before any process lookup.
	''' </summary>
	Private m_sCap As String
	Private Const cls As String = "clsWelvoliaEvents"
	Private WithEvents tmrIsAlive As System.Windows.Forms.Timer
	
	' events
	Public Event AuthorJobStatusWindowOpened As AuthorJobStatusWindowOpenedEventHandler
	Public Event AuthorJobStatusWindowClosed As AuthorJobStatusWindowClosedEventHandler
	Public Event AuthorJobWindowOpened As AuthorJobWindowOpenedEventHandler
	Public Event AuthorJobWindowClosed As AuthorJobWindowClosedEventHandler
	Public Event AuthorTypistWindowOpened As AuthorTypistWindowOpenedEventHandler
	Public Event AuthorTypistWindowClosed As AuthorTypistWindowClosedEventHandler
	
	
	
	Public Function StartListenForEvents(ByVal lClientType As Integer) As Integer
		On Error GoTo PROC_ERR
		
		GlobalMethods.Log("Start Listen For Events", cls, "StartListenForEvents", 3, 0)
		
		m_lClientType = lClientType
		
		' Passes the stored value, which is 0 unless the OverrideEvents property was set before
		' this call.
		frmRemote.DefInstance.OverrideEvents(m_lOverrideEvents)
		Select Case m_lClientType
			Case 1
				m_sCap = frmRemote.DefInstance.WindowCaptionA
			Case 2
				m_sCap = frmRemote.DefInstance.WindowCaptionA
			Case 4
				m_sCap = frmRemote.DefInstance.WindowCaptionT
			Case 8
				m_sCap = frmRemote.DefInstance.WindowCaptionT
			Case Else
				m_sCap = ""
		End Select
		
		' Because the field is WithEvents, assigning the form's timer hooks its Tick to
		' tmrIsAlive_Tick in this class.
		frmRemote.DefInstance.SetEventsObject(Me)
		tmrIsAlive = frmRemote.DefInstance.tmrEventsIsAlive
		tmrIsAlive.Interval = 500
		tmrIsAlive.Enabled = True
		Return 0
PROC_ERR: 
		GlobalMethods.Log(CStr(Err.Number) & ":" & Err.Description, cls, "StartListenForEvents", 3, 0)
		' Returns 0 on success, otherwise the runtime error number, so callers test for nonzero.
		Return Err.Number
	End Function
	
	Public Function StopListenForEvents() As Boolean ' returns true if was success
		On Error GoTo PROC_ERR
		GlobalMethods.Log("Stop Listen For Events", cls, "StopListenForEvents", 3, 0)
		
		' Overrides are reset through the form before it is disposed, since the reset call needs
		' the form instance.
		frmRemote.DefInstance.ResetOverrideEvents(m_lClientType)
		frmRemote.DefInstance.Dispose()
		frmRemote.DefInstance = Nothing
		tmrIsAlive.Enabled = False
		tmrIsAlive = Nothing
		StopListenForEvents = True
		Exit Function
PROC_ERR: 
		GlobalMethods.Log(CStr(Err.Number) & ":" & Err.Description, cls, "StopListenForEvents", 3, 0)
		StopListenForEvents = False
	End Function
	
	Public Property ClientType() As Integer
		Get
			ClientType = m_lClientType
		End Get
		Set(ByVal Value As Integer)
			m_lClientType = Value
		End Set
	End Property
	
	Public Property OverrideEvents() As Integer
		Get
			OverrideEvents = m_lOverrideEvents
		End Get
		Set(ByVal Value As Integer)
			m_lOverrideEvents = Value
			' Zero resets overrides for the current client type, so ClientType should be set
			' before this property.
			If Value = 0 Then
				frmRemote.DefInstance.ResetOverrideEvents(m_lClientType)
			Else
				frmRemote.DefInstance.OverrideEvents(Value)
			End If
		End Set
	End Property
	
	Public Function GetErrorDesc() As String
		GetErrorDesc = wsErr.szGetErrorDesc()
	End Function
	
	Public Function GetError() As Integer
		GetError = wsErr.dwGetError()
	End Function
	
	
	''' <summary>
	''' Friend entry point that forwards an event id and its argument unchanged to wsEvents_wsEvent.
	''' </summary>
	Friend Sub wsEvent(ByVal evId As Integer, ByVal Arg As String)
		wsEvents_wsEvent(evId, Arg)
	End Sub
	
	
	Private Sub tmrIsAlive_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrIsAlive.Tick
		' Static flag so a tick that fires while the previous check is still running returns at
		' once and checks never overlap. Every exit of a check clears it.
		Static bInProgress As Boolean
		Dim lProcesses As Process() ' array
		Dim sMsg As String
		
		On Error Resume Next
		If bInProgress = True Then
			Exit Sub
		End If
		bInProgress = True
		' Retries the caption lookup on every tick while it is still blank, for the case where the
		' form had no caption when listening started.
		If m_sCap.Trim.Length = 0 Then
			Select Case m_lClientType
				Case 1
					m_sCap = frmRemote.DefInstance.WindowCaptionA
				Case 4
					m_sCap = frmRemote.DefInstance.WindowCaptionT
				Case 2
					m_sCap = frmRemote.DefInstance.WindowCaptionA
				Case 8
					m_sCap = frmRemote.DefInstance.WindowCaptionT
				Case 3
					m_sCap = ""
				Case Else
					m_sCap = ""
			End Select
		End If
		If m_sCap.Trim.Length = 0 Then
			bInProgress = False
			Exit Sub
		End If
		
		' Whether the client is running is decided only by the process count for the chosen name.
		' The caption only decides whether the check runs at all.
		Select Case m_lClientType
			Case 3
				bInProgress = False
				Exit Sub
			Case 1
				lProcesses = Process.GetProcessesByName("welvoliaAuthor")
			Case 2
				lProcesses = Process.GetProcessesByName("wsAuthor")
			Case 4
				lProcesses = Process.GetProcessesByName("welvoliaTypist")
			Case 8
				lProcesses = Process.GetProcessesByName("wsClient")
			Case Else
				bInProgress = False
				Exit Sub
		End Select
		
		' Example for type 4: when no welvoliaTypist process exists and the flag is False, the
		' flag becomes True and TypistEventsStopped fires once. Later ticks only log until the
		' process reappears, which then raises TypistEventsStarted.
		If lProcesses.Length > 0 Then
			GlobalMethods.Log("window found:" & m_sCap, cls, "tmrIsAlive", 0, 2)
			If m_bDisconnected Then
				GlobalMethods.Log("reset wsEvents..", cls, "tmrIsAlive", 0, 2)
				If Err.Number Then
					GlobalMethods.Log("clsEvents not found", cls, "tmrIsAlive", 0, 2)
					bInProgress = False
					Exit Sub
				End If
				GlobalMethods.Log("clsEvents found. re-init", cls, "tmrIsAlive", 0, 2)
				' The stored override is reapplied on reconnection before the flag is cleared and
				' the started event is raised.
				frmRemote.DefInstance.OverrideEvents(m_lOverrideEvents)
				m_bDisconnected = False
				GlobalMethods.Log("m_lClientType:" & CStr(m_lClientType), cls, "tmrTimer", 0, 2)
				
				Select Case m_lClientType
					Case 3
					Case 1
						' Event arguments are the current time formatted as a string.
						RaiseEvent AuthorEventsStarted(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case 4
						RaiseEvent TypistEventsStarted(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case 2
						RaiseEvent AuthorEventsStarted(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case 8
						RaiseEvent TypistEventsStarted(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case Else
				End Select
			End If
		Else
			sMsg = "window " & m_sCap & " not found"
			GlobalMethods.Log(sMsg, cls, "tmrTimer", 0, 2)
			If Not m_bDisconnected Then
				GlobalMethods.Log("client application closed. disconnecting", cls, "tmrIsAlive", 0, 2)
				m_bDisconnected = True
				GlobalMethods.Log("m_lClientType:" & CStr(m_lClientType), cls, "tmrTimer", 0, 2)
				Select Case m_lClientType
					Case 3
					Case 1
						RaiseEvent AuthorEventsStopped(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case 4
						RaiseEvent TypistEventsStopped(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case 2
						RaiseEvent AuthorEventsStopped(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case 8
						RaiseEvent TypistEventsStopped(UpgradeHelpers.VB6.Utils.DateTimeHelper.ToString(DateTime.Now))
					Case Else
				End Select
			End If
		End If
		' Clears the overlap guard so the next tick can run a check.
		bInProgress = False
	End Sub
End Class
