' Turns each scripted call into a numbered request for the typist side, so each member only picks
' a request id and payload text. Plain commands send and return VariantType.Null, and queries
' return the reply string. The Async methods send through SendCommand2 to "Client". When
' ExecuteAsync is False they then keep reading HasJobStarted, IsCompleteJobRequestComplete or the
' queue-refresh properties until one reads "true" or the sMaxWaitTime limit passes. Those status
' properties are themselves requests 139 to 143, so each poll is a request too. GetError and
' GetErrorDesc read back wsErr, which the Async methods raise 2003 and 2004 through.
Option Strict Off
Option Explicit On
''' <summary>
''' COM-visible class with no generated class interface; callers bind through _clsWelvoliaTypistDo.
''' When g_blnIswsiTypist is set, each member goes out through SendCommand/SendRequest, otherwise
''' through GetOrSetData and frmRemote.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(_clsWelvoliaTypistDo))> _
<System.Runtime.InteropServices.Guid("621986EF-F03A-4765-AA59-CF662881F4E4")> _
Public Class clsWelvoliaTypistDo
	Implements _clsWelvoliaTypistDo

	''' <summary>
	''' Source name passed to every Log call in the class, so its log entries can be told apart from
	''' other classes' entries.
	''' </summary>
	Const cls As String = "clsWelvoliaTypistDo"
	''' <summary>
	''' An empty ExePath falls back to welvoliaTypist.exe in the working path. With On Error Resume
	''' Next, a failing step is skipped and the function keeps its default return of 0 unless
	''' StartApplication returned a value.
	''' </summary>
	Function TypistStartDisplay(ByVal ExePath, ByVal UserId, ByVal UserPswd, ByVal WindowState) As Integer Implements _clsWelvoliaTypistDo.TypistStartDisplay
		On Error Resume Next
		Dim welvoliaExe As String
		Dim lWindowNow As Integer
		Dim password As String
		Dim username As String
		welvoliaExe = CStr(ExePath)
		If welvoliaExe = "" Then
			welvoliaExe = "welvoliaTypist.exe"
		End If

		Dim strWindowState As String = CStr(WindowState)

		' This is a string test, so only the exact texts "0" and "2" to "6" pass; 1, 7, empty, " 3"
		' or "3.0" all become 1. CInt on the next branch can only see one of those six strings.
		If strWindowState <> "0" And strWindowState <> "2" And strWindowState <> "3" And strWindowState <> "4" And strWindowState <> "5" And strWindowState <> "6" Then
			lWindowNow = 1 'default to normal
		Else
			lWindowNow = CInt(WindowState)
		End If

		' State 0 is the only one that alters the credentials: UserPswd "abc" with WindowState "0"
		' sends password "abc,0" and option 0, while WindowState "3" sends "abc" unchanged and
		' option 3.
		If lWindowNow = 0 Then
			username = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(UserId)
			password = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(UserPswd) & ",0"
			TypistStartDisplay = GlobalMethods.StartApplication(welvoliaExe, username, password, lWindowNow)
		Else
			username = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(UserId)
			password = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(UserPswd)
			TypistStartDisplay = GlobalMethods.StartApplication(welvoliaExe, username, password, lWindowNow)

		End If

	End Function
	''' <summary>
	''' Same path fallback as TypistStartDisplay but with no On Error handler, so a failure in the
	''' conversions or in StartApplication reaches the COM caller; the window option is fixed at 1,
	''' the value TypistStartDisplay uses for any unrecognised state.
	''' </summary>
	Function TypistStart(ByVal ExePath, ByVal UserId, ByVal UserPswd) As Integer Implements _clsWelvoliaTypistDo.TypistStart
		Dim welvoliaExe As String
		Dim lStartupOptions As Integer
		Dim password As String
		Dim username As String
		welvoliaExe = CStr(ExePath)
		If welvoliaExe = "" Then
			welvoliaExe = "welvoliaTypist.exe"
		End If
		username = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(UserId)
		password = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(UserPswd)
		lStartupOptions = 1
		TypistStart = GlobalMethods.StartApplication(welvoliaExe, username, password, lStartupOptions)

	End Function
	Function TypistClose(ByVal CloseOption) As Object Implements _clsWelvoliaTypistDo.TypistClose
		Dim strCloseChoice As String
		' Upper-casing makes the option case-insensitive for the receiver: "waitForNothing" and
		' "WAITFORNOTHING" send the same text, and an empty option is replaced by the default
		' below.
		strCloseChoice = UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(CloseOption).ToUpper
		If strCloseChoice = "" Then
			strCloseChoice = "WAITFORNOTHING"
		End If
		If g_blnIswsiTypist Then
			SendCommand("Typist", 1, strCloseChoice)
		Else
			GetOrSetData(1, strCloseChoice)
		End If
		' Fire-and-forget members end like this: the reply of SendCommand or GetOrSetData is
		' dropped and the caller gets the boxed VariantType.Null enum value instead.
		Return VariantType.Null
	End Function
	''' <summary>
	''' Request 2 has no payload; on the frmRemote path the Optional info default of "" is used,
	''' matching the "" that SendCommand sends.
	''' </summary>
	Function TypistMaximise() As Object Implements _clsWelvoliaTypistDo.TypistMaximise
		If g_blnIswsiTypist Then
			SendCommand("Typist", 2, "")
		Else
			GetOrSetData(2)
		End If
		Return VariantType.Null
	End Function
	Function TypistMinimise() As Object Implements _clsWelvoliaTypistDo.TypistMinimise
		If g_blnIswsiTypist Then
			SendCommand("Typist", 3, "")
		Else
			GetOrSetData(3)
		End If
		Return VariantType.Null
	End Function
	Function TypistOffline() As Object Implements _clsWelvoliaTypistDo.TypistOffline
		If g_blnIswsiTypist Then
			SendCommand("Typist", 4, "")
		Else
			GetOrSetData(4)
		End If
		Return VariantType.Null
	End Function
	Function TypistOnline() As Object Implements _clsWelvoliaTypistDo.TypistOnline
		If g_blnIswsiTypist Then
			SendCommand("Typist", 5, "")
		Else
			GetOrSetData(5)
		End If
		Return VariantType.Null
	End Function
	Function TypistJobStartNext(ByVal JobNo) As Object Implements _clsWelvoliaTypistDo.TypistJobStartNext
		If g_blnIswsiTypist Then
			SendCommand("Typist", 6, "")
		Else
			GetOrSetData(6)
		End If
		Return VariantType.Null
	End Function
	''' <summary>
	''' Sends request 6 like TypistJobStartNext but through SendCommand2 to "Client"; with
	''' ExecuteAsync True it returns True as soon as that call returns, otherwise it blocks on
	''' HasJobStarted.
	''' </summary>
	Public Function TypistJobStartNextAsync(ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean Implements _clsWelvoliaTypistDo.TypistJobStartNextAsync
		On Error GoTo eTypistJobStartNextAsync
		Dim dtStart As Date

		If g_blnIswsiTypist Then
			SendCommand2("Client", 6, "")
		Else
			GetOrSetData(6)
		End If

		' Set before the wait so an ExecuteAsync True call returns True once the send returns,
		' with nothing yet confirming the job started.
		TypistJobStartNextAsync = True
		If ExecuteAsync = False Then
			dtStart = Now()
			TypistJobStartNextAsync = False
			' This loop has no Sleep, so it calls HasJobStarted, and with it request 142, back to
			' back until the reply reads "true" or the limit passes.
			Do

				'Raise excessive wait error
				If DateDiff("s", dtStart, Now()) > sMaxWaitTime And sMaxWaitTime <> -1 Then 'wait in seconds
					wsErr.Raise(2004, "Request timed out waiting for valid response", "", "", "", "")
				End If

			Loop Until HasJobStarted = True
			TypistJobStartNextAsync = True
		End If
		Exit Function
eTypistJobStartNextAsync:
		' Any error that reaches here, the 2004 timeout included if wsErr.Raise raises it, is
		' logged at level 3 and turned into a False return.
		Log(CStr(Err.Number) & ":" & Err.Description, cls, "TypistJobStartNextAsync", 3, 0)

		Return False
	End Function
	''' <summary>
	''' Unlike the other plain commands this one addresses "Client" rather than "Typist"; the job
	''' number goes as its text form, so 1234 becomes "1234".
	''' </summary>
	Function TypistJobStartSelected(ByVal JobNo) As Object Implements _clsWelvoliaTypistDo.TypistJobStartSelected
		If g_blnIswsiTypist Then
			SendCommand("Client", 7, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))
		Else
			GetOrSetData(7, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))
		End If
		Return VariantType.Null
	End Function
	Public Function TypistJobStartSelectedAsync(ByVal JobNumber As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean Implements _clsWelvoliaTypistDo.TypistJobStartSelectedAsync
		On Error GoTo eTypistJobStartSelectedAsync
		Dim dtStart As Date
		Log("->", cls, "TypistJobStartSelectedAsync", 0, 1)

		' Checked before anything is sent, so a JobNumber of 0 or -7 never reaches the typist
		' side.
		If JobNumber <= 0 Then
			wsErr.Raise(2003, "JobNumber must be greater than 0", "", "", "", "")
		End If

		If g_blnIswsiTypist Then
			SendCommand2("Client", 7, CStr(JobNumber))
		Else
			GetOrSetData(7, CStr(JobNumber))
		End If

		TypistJobStartSelectedAsync = True
		If ExecuteAsync = False Then
			dtStart = Now()
			TypistJobStartSelectedAsync = False
			Do
				'Raise excessive wait error
				If DateDiff("s", dtStart, Now()) > sMaxWaitTime And sMaxWaitTime <> -1 Then 'wait in seconds
					wsErr.Raise(2004, "Request timed out waiting for valid response.", "", "", "", "")
				End If

			Loop Until HasJobStarted = True
			' Reached only after HasJobStarted reads true, so a True from a synchronous call means
			' the start was confirmed.
			TypistJobStartSelectedAsync = True
		End If
		Exit Function
eTypistJobStartSelectedAsync:
		Log(CStr(Err.Number) & ":" & Err.Description, cls, "TypistJobStartSelectedAsync", 3, 0)

		Return False
	End Function
	''' <summary>
	''' Request 8 with the job number as text, so the receiver gets the same payload whichever path
	''' is taken.
	''' </summary>
	Function JobMoveToPersonalQueue(ByVal JobNo) As Object Implements _clsWelvoliaTypistDo.JobMoveToPersonalQueue
		If g_blnIswsiTypist Then
			SendCommand("Typist", 8, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))
		Else
			GetOrSetData(8, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))
		End If
		Return VariantType.Null
	End Function
	''' <summary>
	''' Counterpart of request 8, using request 9 with the same job-number payload.
	''' </summary>
	Function JobMoveToGeneralQueue(ByVal JobNo) As Object Implements _clsWelvoliaTypistDo.JobMoveToGeneralQueue
		If g_blnIswsiTypist Then
			SendCommand("Typist", 9, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))
		Else
			GetOrSetData(9, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobNo))
		End If
		Return VariantType.Null
	End Function
	Function PressEnter() As Object Implements _clsWelvoliaTypistDo.PressEnter
		If g_blnIswsiTypist Then
			SendCommand("Typist", 11, "")
		Else
			GetOrSetData(11)
		End If
		Return VariantType.Null
	End Function
	Function StartPlay() As Object Implements _clsWelvoliaTypistDo.StartPlay
		If g_blnIswsiTypist Then
			SendCommand("Typist", 14, "")
		Else
			GetOrSetData(14)
		End If
		Return VariantType.Null
	End Function
	Function StopPlay() As Object Implements _clsWelvoliaTypistDo.StopPlay
		If g_blnIswsiTypist Then
			SendCommand("Typist", 15, "")
		Else
			GetOrSetData(15)
		End If
		Return VariantType.Null
	End Function
	Function JobStartNext() As Object Implements _clsWelvoliaTypistDo.JobStartNext
		If g_blnIswsiTypist Then
			SendCommand("Typist", 16, "")
		Else
			GetOrSetData(16)
		End If
		Return VariantType.Null
	End Function
	''' <summary>
	''' Same shape as TypistJobStartNextAsync with request 16, but the raw reply of the send is
	''' logged at level 2; it plays no part in the result, which depends only on HasJobStarted.
	''' </summary>
	Public Function JobStartNextAsync(ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean Implements _clsWelvoliaTypistDo.JobStartNextAsync
		On Error GoTo eJobStartNextAsync

		Dim dtStart As Date

		Dim strRetVal As String = ""
		Log("->", cls, "JobStartNextAsync", 0, 1)
		If g_blnIswsiTypist Then
			strRetVal = SendCommand2("Client", 16, "")
		Else
			strRetVal = GetOrSetData(16)
		End If
		Log("resp: " & strRetVal, cls, "JobStartNextAsync", 0, 2)

		'if asyncprocess then return else wait for completion
		JobStartNextAsync = True
		If ExecuteAsync = False Then
			dtStart = Now()
			JobStartNextAsync = False
			Do

				'Raise excessive wait error
				If DateDiff("s", dtStart, Now()) > sMaxWaitTime And sMaxWaitTime <> -1 Then 'wait in seconds
					wsErr.Raise(2004, "Request timed out waiting for valid response", "", "", "", "")
				End If

			Loop Until HasJobStarted = True
			JobStartNextAsync = True
		End If
		Exit Function
eJobStartNextAsync:
		Log(CStr(Err.Number) & ":" & Err.Description, cls, "JobStartNextAsync", 3, 0)
		Return False
	End Function
	''' <summary>
	''' The option text is forwarded as given, without the upper-casing TypistClose applies or the
	''' number-to-text mapping JobEndAsync does.
	''' </summary>
	Function JobEnd(ByVal JobOption) As Object Implements _clsWelvoliaTypistDo.JobEnd
		If g_blnIswsiTypist Then
			SendCommand("Typist", 17, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobOption))
		Else
			GetOrSetData(17, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobOption))
		End If
		Return VariantType.Null
	End Function
	Function JobEndSpeechRecognition(ByVal JobOption) As Object Implements _clsWelvoliaTypistDo.JobEndSpeechRecognition
		If g_blnIswsiTypist Then
			SendCommand("Typist", 18, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobOption))
		Else
			GetOrSetData(18, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(JobOption))
		End If
		Return VariantType.Null
	End Function
	''' <summary>
	''' The reply is returned unchanged; on the frmRemote path a failed GetOrSetData gives Nothing
	''' here rather than "".
	''' </summary>
	ReadOnly Property JobFindLocal(ByVal txtSearch) As String Implements _clsWelvoliaTypistDo.JobFindLocal
		Get
			If g_blnIswsiTypist Then
				JobFindLocal = SendRequest("Typist", 19, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(txtSearch))
			Else
				JobFindLocal = GetOrSetData(19, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(txtSearch))
			End If
		End Get
	End Property
	ReadOnly Property JobFindServer(ByVal txtSearch) As String Implements _clsWelvoliaTypistDo.JobFindServer
		Get
			If g_blnIswsiTypist Then
				JobFindServer = SendRequest("Typist", 20, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(txtSearch))
			Else
				JobFindServer = GetOrSetData(20, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(txtSearch))
			End If
		End Get
	End Property
	ReadOnly Property JobFindFirstPersonalQueue() As String Implements _clsWelvoliaTypistDo.JobFindFirstPersonalQueue
		Get
			'return response is JobNo, picked from queue or queueitem
			If g_blnIswsiTypist Then
				JobFindFirstPersonalQueue = SendRequest("Typist", 21, "")
			Else
				JobFindFirstPersonalQueue = GetOrSetData(21)
			End If
		End Get
	End Property
	ReadOnly Property JobFindNextPersonalQueue() As String Implements _clsWelvoliaTypistDo.JobFindNextPersonalQueue
		Get
			'return response is JobNo, picked from queue or queueitem
			If g_blnIswsiTypist Then
				JobFindNextPersonalQueue = SendRequest("Typist", 22, "")
			Else
				JobFindNextPersonalQueue = GetOrSetData(22)
			End If
		End Get
	End Property
	ReadOnly Property JobFindFirstGeneralQueue() As String Implements _clsWelvoliaTypistDo.JobFindFirstGeneralQueue
		Get
			'return response is JobNo, picked from queue or queueitem
			If g_blnIswsiTypist Then
				JobFindFirstGeneralQueue = SendRequest("Typist", 23, "")
			Else
				JobFindFirstGeneralQueue = GetOrSetData(23)
			End If
		End Get
	End Property
	ReadOnly Property JobFindNextGeneralQueue() As String Implements _clsWelvoliaTypistDo.JobFindNextGeneralQueue
		Get
			'return response is JobNo, picked from queue or queueitem
			If g_blnIswsiTypist Then
				JobFindNextGeneralQueue = SendRequest("Typist", 24, "")
			Else
				JobFindNextGeneralQueue = GetOrSetData(24)
			End If
		End Get
	End Property
	''' <summary>
	''' VB's = treats Nothing as equal to "", so an empty reply and a Nothing from a failed
	''' GetOrSetData both become "0".
	''' </summary>
	ReadOnly Property Position() As String Implements _clsWelvoliaTypistDo.Position
		Get
			Dim strI As String = String.Empty
			If g_blnIswsiTypist Then
				strI = SendRequest("Typist", 34, "")
			Else
				strI = GetOrSetData(34)
			End If
			If strI = "" Then strI = "0"
			Position = strI
		End Get
	End Property
	''' <summary>
	''' Request 35 with the same empty-to-"0" rule as Position, so a missing reply reads as length
	''' 0.
	''' </summary>
	ReadOnly Property Length() As String Implements _clsWelvoliaTypistDo.Length
		Get
			Dim strI As String = String.Empty
			If g_blnIswsiTypist Then
				strI = SendRequest("Typist", 35, "")
			Else
				strI = GetOrSetData(35)
			End If
			If strI = "" Then strI = "0"
			Length = strI
		End Get
	End Property
	''' <summary>
	''' Both accessors send request 36 with Milliseconds as text; the getter returns the reply with
	''' empty turned into "0", and the setter discards the reply.
	''' </summary>
	Property SeekTo(ByVal Milliseconds) As String Implements _clsWelvoliaTypistDo.SeekTo
		Get
			Dim strI As String = String.Empty
			If g_blnIswsiTypist Then
				strI = SendRequest("Typist", 36, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(Milliseconds))
			Else
				strI = GetOrSetData(36, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(Milliseconds))
			End If
			If strI = "" Then strI = "0"
			SeekTo = strI
		End Get
		Set(ByVal value As String)
			If g_blnIswsiTypist Then
				SendRequest("Typist", 36, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(Milliseconds))
			Else
				GetOrSetData(36, UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of String)(Milliseconds))
			End If
		End Set
	End Property
	ReadOnly Property TypistStatus() As String Implements _clsWelvoliaTypistDo.TypistStatus
		Get
			If g_blnIswsiTypist Then
				TypistStatus = SendRequest("Typist", 41, "")
			Else
				TypistStatus = GetOrSetData(41)
			End If
		End Get
	End Property
	ReadOnly Property RejectedJobs() As String Implements _clsWelvoliaTypistDo.RejectedJobs
		Get
			If g_blnIswsiTypist Then
				RejectedJobs = SendRequest("Typist", 42, "")
			Else
				RejectedJobs = GetOrSetData(42)
			End If
		End Get
	End Property
	''' <summary>
	''' The test trims and lower-cases, so "True" or " TRUE " count and anything else, "" included,
	''' is False; a Nothing reply makes Trim fail, and the handler then logs it and leaves the
	''' default False.
	''' </summary>
	ReadOnly Property IsServerQueueRefreshed() As Boolean Implements _clsWelvoliaTypistDo.IsServerQueueRefreshed
		Get
			On Error GoTo eIsServerQueueRefreshed
			Dim strReturnVal As String = ""

			Log("->", cls, "IsServerQueueRefreshed", 0, 1)
			If g_blnIswsiTypist Then
				strReturnVal = SendRequest2("Client", 139, Nothing)
			Else
				strReturnVal = GetOrSetData(139, "")
			End If
			If strReturnVal.Trim.ToLower = "true" Then
				IsServerQueueRefreshed = True
			Else
				IsServerQueueRefreshed = False
			End If
			Exit Property
eIsServerQueueRefreshed:
			Log(CStr(Err.Number) & ":" & Err.Description, cls, "IsServerQueueRefreshed", 3, 0)

		End Get
	End Property
	''' <summary>
	''' Request 140, the personal-queue counterpart of request 139, read with the same true/false
	''' rule; RefreshQueue polls it for indexes 0 and 2.
	''' </summary>
	ReadOnly Property IsPersonalQueueRefreshed() As Boolean Implements _clsWelvoliaTypistDo.IsPersonalQueueRefreshed
		Get
			On Error GoTo eIsPersonalQueueRefreshed
			Dim strReturnVal As String = ""

			Log("->", cls, "IsPersonalQueueRefreshed", 0, 1)
			If g_blnIswsiTypist Then
				strReturnVal = SendRequest2("Client", 140, Nothing)
			Else
				strReturnVal = GetOrSetData(140, "")
			End If
			If strReturnVal.Trim.ToLower = "true" Then
				IsPersonalQueueRefreshed = True
			Else
				IsPersonalQueueRefreshed = False
			End If
			Exit Property
eIsPersonalQueueRefreshed:
			Log(CStr(Err.Number) & ":" & Err.Description, cls, "IsPersonalQueueRefreshed", 3, 0)

		End Get
	End Property
	''' <summary>
	''' Request 141, polled every 200 ms by JobEndAsync after it sends its job-end request.
	''' </summary>
	ReadOnly Property IsCompleteJobRequestComplete() As Boolean Implements _clsWelvoliaTypistDo.IsCompleteJobRequestComplete
		Get
			On Error GoTo eIsCompleteJobRequestComplete
			Dim strReturnVal As String = ""

			Log("->", cls, "IsCompleteJobRequestComplete", 0, 1)
			If g_blnIswsiTypist Then
				strReturnVal = SendRequest2("Client", 141, Nothing)
			Else
				strReturnVal = GetOrSetData(141, "")
			End If
			If strReturnVal.Trim.ToLower = "true" Then
				IsCompleteJobRequestComplete = True
			Else
				IsCompleteJobRequestComplete = False
			End If
			Exit Property
eIsCompleteJobRequestComplete:
			Log(CStr(Err.Number) & ":" & Err.Description, cls, "IsCompleteJobRequestComplete", 3, 0)

		End Get
	End Property
	''' <summary>
	''' Request 142; the wait loops of the three start methods stop only when this returns True.
	''' </summary>
	ReadOnly Property HasJobStarted() As Boolean Implements _clsWelvoliaTypistDo.HasJobStarted
		Get
			On Error GoTo eHasJobStarted
			Dim strReturnVal As String = ""

			Log("->", cls, "HasJobStarted", 0, 1)
			If g_blnIswsiTypist Then
				strReturnVal = SendRequest2("Client", 142, Nothing)
			Else
				strReturnVal = GetOrSetData(142, "")
			End If
			If strReturnVal.Trim.ToLower = "true" Then
				HasJobStarted = True
			Else
				HasJobStarted = False
			End If
			Exit Property
eHasJobStarted:
			Log(CStr(Err.Number) & ":" & Err.Description, cls, "HasJobStarted", 3, 0)

		End Get
	End Property
	''' <summary>
	''' Logs the raw reply at level 2 before the same trimmed, case-insensitive "true" test the
	''' other status properties use.
	''' </summary>
	ReadOnly Property IsLogonAttemptSuccessful() As Boolean Implements _clsWelvoliaTypistDo.IsLogonAttemptSuccessful
		Get
			Dim strRetVal As String = ""

			On Error GoTo eIsLogonAttemptSuccessful
			Log("->", cls, "IsLogonAttemptSuccessful", 0, 1)
			If g_blnIswsiTypist Then
				strRetVal = SendRequest2("Client", 143, Nothing)
			Else
				strRetVal = GetOrSetData(143, "")
			End If
			Log("retval:" & strRetVal, cls, "IsLogonAttemptSuccessful", 0, 2)
			IsLogonAttemptSuccessful = strRetVal.Trim.ToLower = "true"
			Exit Property
eIsLogonAttemptSuccessful:
			Log(CStr(Err.Number) & ":" & Err.Description, cls, "IsLogonAttemptSuccessful", 3, 0)

		End Get
	End Property
	''' <summary>
	''' DDE_TRANSACTION_TIMEOUT is declared outside this class, so setting it here changes the value
	''' every reader of it sees, not only this instance.
	''' </summary>
	Property TransactionTimeout() As Integer Implements _clsWelvoliaTypistDo.TransactionTimeout
		Get
			TransactionTimeout = DDE_TRANSACTION_TIMEOUT
		End Get
		Set(ByVal value As Integer)
			DDE_TRANSACTION_TIMEOUT = value
		End Set
	End Property
	''' <summary>
	''' Requests 25 to 33 below are payload-free commands with the same two-path shape, each bound
	''' to one fixed id.
	''' </summary>
	Function Forward() As Object Implements _clsWelvoliaTypistDo.Forward
		If g_blnIswsiTypist Then
			SendCommand("Typist", 25, "")
		Else
			GetOrSetData(25)
		End If
		Return VariantType.Null
	End Function
	Function ForwardStop() As Object Implements _clsWelvoliaTypistDo.ForwardStop
		If g_blnIswsiTypist Then
			SendCommand("Typist", 26, "")
		Else
			GetOrSetData(26)
		End If
		Return VariantType.Null
	End Function
	Function Rewind() As Object Implements _clsWelvoliaTypistDo.Rewind
		If g_blnIswsiTypist Then
			SendCommand("Typist", 27, "")
		Else
			GetOrSetData(27)
		End If
		Return VariantType.Null
	End Function
	Function RewindStop() As Object Implements _clsWelvoliaTypistDo.RewindStop
		If g_blnIswsiTypist Then
			SendCommand("Typist", 28, "")
		Else
			GetOrSetData(28)
		End If
		Return VariantType.Null
	End Function
	Function TypistStop() As Object Implements _clsWelvoliaTypistDo.TypistStop
		If g_blnIswsiTypist Then
			SendCommand("Typist", 29, "")
		Else
			GetOrSetData(29)
		End If
		Return VariantType.Null
	End Function
	Function StartOfAudio() As Object Implements _clsWelvoliaTypistDo.StartOfAudio
		If g_blnIswsiTypist Then
			SendCommand("Typist", 30, "")
		Else
			GetOrSetData(30)
		End If
		Return VariantType.Null
	End Function
	Function EndOfAudio() As Object Implements _clsWelvoliaTypistDo.EndOfAudio
		If g_blnIswsiTypist Then
			SendCommand("Typist", 31, "")
		Else
			GetOrSetData(31)
		End If
		Return VariantType.Null
	End Function
	Function NextBookmark() As Object Implements _clsWelvoliaTypistDo.NextBookmark
		If g_blnIswsiTypist Then
			SendCommand("Typist", 32, "")
		Else
			GetOrSetData(32)
		End If
		Return VariantType.Null
	End Function
	Function PrevBookmark() As Object Implements _clsWelvoliaTypistDo.PrevBookmark
		If g_blnIswsiTypist Then
			SendCommand("Typist", 33, "")
		Else
			GetOrSetData(33)
		End If
		Return VariantType.Null
	End Function
	''' <summary>
	''' QueueIndex 0 sends 38 and waits on IsPersonalQueueRefreshed, 1 sends 37 and waits on
	''' IsServerQueueRefreshed, and 2 sends both and waits for both; any other index sends nothing
	''' and sets the result to False.
	''' </summary>
	Public Function RefreshQueue(ByVal QueueIndex As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean Implements _clsWelvoliaTypistDo.RefreshQueue
		On Error GoTo eRefreshQueue
		Dim dtStart As Date

		' The arguments are appended in order, so a call with 2, False, 10 logs "...:2,False,10".
		Log("RefreshQueue(ByVal QueueIndex As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Long):" & QueueIndex & "," & ExecuteAsync & "," & sMaxWaitTime, cls, "RefreshQueue", 0, 1)

		RefreshQueue = True
		Select Case QueueIndex
			Case 0
				If g_blnIswsiTypist Then
					SendCommand2("Client", 38, "")
				Else
					GetOrSetData(38, "")
				End If
			Case 1
				If g_blnIswsiTypist Then
					SendCommand2("Client", 37, "")
				Else
					GetOrSetData(37, "")
				End If
			Case 2
				If g_blnIswsiTypist Then
					SendCommand2("Client", 38, "")
					SendCommand2("Client", 37, "")
				Else
					GetOrSetData(38, "")
					GetOrSetData(37, "")
				End If
			Case Else
				RefreshQueue = False
		End Select

		' Unlike the start methods, the result is not cleared before waiting, so an ExecuteAsync
		' True call returns the True or False chosen by the Select above.
		If ExecuteAsync = False Then
			dtStart = Now()
			Do
				'Raise excessive wait error
				If DateDiff("s", dtStart, Now()) > sMaxWaitTime And sMaxWaitTime <> -1 Then 'wait in seconds
					wsErr.Raise(2004, "Request timed out waiting for valid response", "", "", "", "")
				End If

				' Each round re-reads the flags; for index 2 the server flag is asked first and
				' the personal flag only once the server reads "true", so a round costs one or two
				' requests.
				Select Case QueueIndex
					Case 0
						If IsPersonalQueueRefreshed Then
							RefreshQueue = True
							Exit Function
						End If
					Case 1
						If IsServerQueueRefreshed Then
							RefreshQueue = True
							Exit Function
						End If
					Case 2
						RefreshQueue = IsServerQueueRefreshed
						If RefreshQueue Then
							RefreshQueue = IsPersonalQueueRefreshed
							If RefreshQueue Then
								Exit Function
							End If
						End If
				End Select
				' Pauses 50 ms between rounds, keeping polling to about twenty rounds a second
				' plus the request time.
				SafeNative.kernel32.Sleep(50)
			Loop
		End If

		Exit Function
eRefreshQueue:
		Log(CStr(Err.Number) & ":" & Err.Description, cls, "RefreshQueue", 3, 0)
		Return False
	End Function
	''' <summary>
	''' The Boolean is sent as "1" or "0" through SendRequest or GetOrSetData, and the reply is
	''' dropped.
	''' </summary>
	Function VisibleMainForm(ByVal blnVisible) As Object Implements _clsWelvoliaTypistDo.VisibleMainForm
		If UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of Boolean)(blnVisible) Then
			If g_blnIswsiTypist Then
				SendRequest("Typist", 39, "1")
			Else
				GetOrSetData(39, "1")
			End If
		Else
			If g_blnIswsiTypist Then
				SendRequest("Typist", 39, "0")
			Else
				GetOrSetData(39, "0")
			End If
		End If
		Return VariantType.Null
	End Function
	Function VisibleJobForm(ByVal blnVisible) As Object Implements _clsWelvoliaTypistDo.VisibleJobForm
		If UpgradeHelpers.VB6.Utils.ReflectionHelper.GetPrimitiveValue(Of Boolean)(blnVisible) Then
			If g_blnIswsiTypist Then
				SendRequest("Typist", 40, "1")
			Else
				GetOrSetData(40, "1")
			End If
		Else
			If g_blnIswsiTypist Then
				SendRequest("Typist", 40, "0")
			Else
				GetOrSetData(40, "0")
			End If
		End If
		Return VariantType.Null
	End Function
	Public Function JobEndAsync(ByVal CloseOption As Integer, ByVal ExecuteAsync As Boolean, ByVal sMaxWaitTime As Integer) As Boolean Implements _clsWelvoliaTypistDo.JobEndAsync

		On Error GoTo eJobEndAsync
		Dim strOption As String
		Dim dtStart As Date
		Log("->", cls, "JobEndAsync", 0, 1)

		' 1 maps to "COMPLETEANDSTARTNEXT", 2 to "LEAVEOPEN", and every other value, 0 or 5
		' included, to "COMPLETE".
		Select Case CloseOption
			Case 1
				strOption = "COMPLETEANDSTARTNEXT"
			Case 2
				strOption = "LEAVEOPEN"
			Case Else
				strOption = "COMPLETE"
		End Select

		If g_blnIswsiTypist Then
			SendCommand2("Client", 17, strOption)
		Else
			GetOrSetData(17, strOption)
		End If

		JobEndAsync = True
		' As in the other async methods, the wait runs when ExecuteAsync is False; True returns True
		' right after the request is sent.
		If ExecuteAsync = False Then
			Log("inside executeAsync", cls, "JobEndAsync", 0, 2)
			JobEndAsync = False
			' This check runs only after the request has been sent, so a limit such as 0 or -3
			' still sends the job-end request but returns False through error 2003; -1 means wait
			' without limit.
			If sMaxWaitTime <= 0 And sMaxWaitTime <> -1 Then
				wsErr.Raise(2003, "Argument sMaxWaitTime must be in greater than 0", "", "", "", "")
			End If

			dtStart = Now()
			Do
				'Raise excessive wait error
				If DateDiff("s", dtStart, Now()) > sMaxWaitTime And sMaxWaitTime <> -1 Then 'wait in seconds
					wsErr.Raise(2004, "Request timed out waiting for valid response", "", "", "", "")
				End If

				' Polled every 200 ms, a slower pace than RefreshQueue's 50 ms, until request 141
				' reads "true" or the limit passes.
				If IsCompleteJobRequestComplete() = True Then
					JobEndAsync = True
					Exit Do
				Else
					SafeNative.kernel32.Sleep(200)
				End If
			Loop
		End If
		Exit Function
eJobEndAsync:
		Log(CStr(Err.Number) & ":" & Err.Description, cls, "JobEndAsync", 3, 0)
		Return False
	End Function
	''' <summary>
	''' Local path for every member: passes the request id and payload text to frmRemote's default
	''' instance. On failure it logs under the name "GetData" and returns Nothing, which the callers
	''' treat as an empty reply.
	''' </summary>
	Private Function GetOrSetData(ByVal requestId As Integer, Optional ByVal info As String = "") As String
		On Error GoTo eGetData
		GetOrSetData = frmRemote.DefInstance.GetTypistData(requestId, info)
		Exit Function
eGetData:
		Log(CStr(Err.Number) & ":" & Err.Description, cls, "GetData", 3, 0)
	End Function
	''' <summary>
	''' Reads the error text back from wsErr, the object the async methods raise codes 2003 and 2004
	''' through.
	''' </summary>
	Function GetErrorDesc() As String Implements _clsWelvoliaTypistDo.GetErrorDesc
		GetErrorDesc = wsErr.szGetErrorDesc()
	End Function
	Function GetError() As Integer Implements _clsWelvoliaTypistDo.GetError
		GetError = wsErr.dwGetError()
	End Function
	Public Sub New()
		' Uses frmRemote.DefInstance while the object is being created, so the form's default
		' instance and its WindowCaptionA call come before any member of this class runs.
		frmRemote.DefInstance.WindowCaptionA()
	End Sub
End Class
