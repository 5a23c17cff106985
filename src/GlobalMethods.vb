' Drives a separately running author or typist application. It starts the program with the user's
' credentials, then sends it numbered commands and requests, either through the frmRemote form or
' over DDE. StartApplication picks the name prefixes that the senders later put in front of the
' Server, Topic and Poke names. All DDE paths share the instance id, conversation and string
' handles held on DDEClient, so string handles must exist before connecting and are freed after
' each transaction. SendCommand and SendRequest keep one instance alive between calls and drop it
' after a failure or a close, while the "2" variants build and tear down an instance on every call
' and report failures through wsErr.Raise.
Imports System.Runtime.InteropServices
Imports aldaTix.SafeNative
Imports aldaTix.UnsafeNative.Structures

Friend Module GlobalMethods

    ''' <summary>
    ''' Cache for UsingNetAuthor: empty means not yet decided, otherwise "True" or "False". Nothing
    ''' in this module clears it once it is set, InitGlobalVars included, so a decision holds for
    ''' the rest of the process.
    ''' </summary>
    Private strNetAuthor As String = ""
    ''' <summary>
    ''' Class name passed to Log by the DDE senders.
    ''' </summary>
    Private Const cls As String = "global"

    Public Const END_JOB_T_LEAVE_OPEN As String = "LEAVEOPEN"
    Public Const END_JOB_T_COMPLETE As String = "COMPLETE"
    Public Const END_JOB_T_COMPLETE_START_NEXT As String = "COMPLETEANDSTARTNEXT"

    ''' <summary>
    ''' Relations for user32 GetWindow as FindWindowLike uses them: 5 gets a window's first child
    ''' and 2 its next sibling.
    ''' </summary>
    Public Const GW_HWNDNEXT As Integer = 2
    Public Const GW_CHILD As Integer = 5
    ''' <summary>
    ''' Show commands of user32 ShowWindow, which sysRunExe maps to a ProcessWindowStyle.
    ''' </summary>
    Public Const SW_HIDE As Integer = 0
    Public Const SW_SHOWMINIMIZED As Integer = 2
    Public Const SW_SHOWMAXIMIZED As Integer = 3
    Public Const SW_MINIMIZE As Integer = 6

    ''' <summary>
    ''' Timeout in milliseconds for each DdeClientTransaction. 0 means unset, and every sender
    ''' replaces it with 5000 before its first transaction.
    ''' </summary>
    Public DDE_TRANSACTION_TIMEOUT As Integer

    Public Const USERFIELD_LEN As Integer = 256
    ''' <summary>
    ''' Prefixes put in front of the exe name to build the DDE service, topic and item names.
    ''' StartApplication sets them and InitGlobalVars clears them.
    ''' </summary>
    Public g_strAuthorPrefix As String = ""
    Public g_strTypistPrefix As String = ""
    Public g_blnIswsiTypist As Boolean
    Public Const TYPIST_SENDER As String = "Client"

    ''' <summary>
    ''' An unnamed mutex, so it only orders RemoteLog writes among threads of this process.
    ''' </summary>
    Dim remoteMutex As New System.Threading.Mutex

    ''' <summary>
    ''' Returns sysRunExe's main-window handle, or 0 if no window appears. The default lngState of 1
    ''' falls through to a normal window in sysRunExe.
    ''' </summary>
    Public Function StartApplication(ByRef strExePath As String, ByRef strUserId As String, ByRef strPswd As String, Optional ByRef lngState As Integer = 1) As Integer
        RemoteLog("StartApplication strExeName=" & strExePath & " strUserId=" & strUserId & " lngState=" & lngState)

        ' Drops any DDE instance and conversation left from an earlier session, so the first send
        ' after a start calls DdeInitialize and DdeConnect again.
        DDE_UnInitialize()

        ' The substring tests are case-sensitive and only the first one that matches is acted on.
        ' Each branch sets just one of the two prefixes, so the other prefix keeps whatever value
        ' it already had, and a path that matches none changes neither.
        g_blnIswsiTypist = False
        If strExePath.IndexOf("wsAuthor") >= 0 Then
            g_strAuthorPrefix = "DrabeTia"
        ElseIf strExePath.IndexOf("welvoliaAuthor") >= 0 Then
            g_strAuthorPrefix = ""
        ElseIf strExePath.IndexOf("welvoliaTypist") >= 0 Then
            ' strExePath is ByRef, so the rewritten path is both the one launched and the one the
            ' caller's variable holds afterwards.
            strExePath = strExePath.Replace("welvoliaTypist", "wsClient")
            g_strTypistPrefix = ""
        ElseIf strExePath.IndexOf("wsClient") >= 0 Then
            g_strTypistPrefix = "DrabeTia"
        End If


        GetProcessHandle(strExePath)

        RemoteLog("StartApplication call sysRunExe")
        ' Both credentials travel as a single argument joined by a comma. Example: user "u1" and
        ' password "p" give the argument "u1,p"; a comma inside either value is passed through
        ' unchanged.
        StartApplication = sysRunExe(strExePath, strUserId & "," & strPswd, lngState)
    End Function

    ''' <summary>
    ''' Looks up running processes through WMI's win32_process class and returns the Handle property
    ''' of the first one whose name matches, or 0 when none does.
    ''' </summary>
    Public Function GetProcessHandle(ByVal processName As String) As Integer
        Dim winMngmt As Object
        Dim process1 As Object
        Dim returnValue As Integer = 0
        Dim thisProcess As String = ""
        ' Both sides are lowercased, so the match ignores case. Example: "Foo" becomes "foo.exe".
        ' A name already ending in ".exe" and at least five characters long is kept, and "exe"
        ' becomes "exe.exe".
        processName = processName.ToLower()
        If processName.Length < 5 Or Right(processName, 4) <> ".exe" Then
            processName = processName + ".exe"
        End If
        ' Also accepts the Visual Studio hosting-process name. Example: "foo.exe" additionally
        ' matches "foo.vshost.exe".
        Dim nonDeploymentProcessName As String = Left(processName, processName.Length - ".exe".Length) + ".vshost.exe"

        ' winMngmt and process1 are typed Object, so InstancesOf, Name and Handle are resolved
        ' late, at run time.
        winMngmt = Marshal.BindToMoniker("winmgmts:")

        For Each process1 In winMngmt.InstancesOf("win32_process")
            ' Appending "" turns a Nothing name into an empty string before Trim is called on it.
            thisProcess = (process1.Name & "").Trim().ToLower()
            If ((String.Compare(thisProcess, processName) = 0) Or (String.Compare(thisProcess, nonDeploymentProcessName) = 0)) Then
                returnValue = process1.Handle
                Exit For
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Forwards to the DefInstance of frmRemote. On any error it logs the number and description
    ''' and returns the String default, Nothing.
    ''' </summary>
    Private Function SendCommandAuthor(ByVal requestId As Integer, Optional ByVal info As String = "") As String

        On Error GoTo wsError
        SendCommandAuthor = frmRemote.DefInstance.SendCommandAuthor(requestId, info)
        Exit Function
wsError:
        Call Log(Err.Number & ":" & Err.Description, "clsWelvoliaAuthor", "SendCommandAuthor", 3, 0)
    End Function

    ''' <summary>
    ''' Same error handling as SendCommandAuthor, but for requests that return data.
    ''' </summary>
    Private Function SendRequestAuthor(ByVal requestId As Integer, Optional ByVal info As String = "") As String

        On Error GoTo wsError
        SendRequestAuthor = frmRemote.DefInstance.SendRequestAuthor(requestId, info)
        Exit Function
wsError:
        Call Log(Err.Number & ":" & Err.Description, "clsWelvoliaAuthor", "SendRequestAuthor", 3, 0)
    End Function

    ''' <summary>
    ''' True when a running process named wsAuthor has the attach DLL in the folder of its main
    ''' module. Example: with no such process, strNetAuthor stays "" and the check runs again on the
    ''' next call. With two processes, where only the second has the DLL, the flag goes "False" and
    ''' then "True", and True is cached.
    ''' </summary>
    Private Function UsingNetAuthor() As Boolean
        If strNetAuthor = "" Then
            Dim path As String = ""
            ' search for all instances of wsAuthor.exe
            For Each theProcess As Process In Process.GetProcessesByName("wsAuthor")
                path = ""
                Try
                    ' Reading another process's modules can throw. The exception is swallowed,
                    ' path stays empty and the process counts as one without the DLL.
                    path = theProcess.Modules(0).FileName
                Catch exception As Exception
                    ' ignore any other exception

                End Try
                RemoteLog("UsingNetAuthor path=" & path)
                ' Each process overwrites the flag. The loop therefore ends with "True" at the
                ' first process that has the DLL, or with "False" after the last process without
                ' it.
                If path <> "" AndAlso System.IO.File.Exists(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(path), "Drabetia.Dictation.Client.Attach.dll")) Then
                    strNetAuthor = "True"
                    Exit For
                Else
                    strNetAuthor = "False"
                End If
            Next
        End If
        RemoteLog("UsingNetAuthor strNetAuthor=" & strNetAuthor)
        If strNetAuthor = "True" Then
            UsingNetAuthor = True
        Else
            UsingNetAuthor = False
        End If
    End Function

    ''' <summary>
    ''' Sends a command that expects no answer. It returns the form's result on the UsingNetAuthor
    ''' path. Otherwise it returns "" once a transaction was attempted, whether or not it worked, an
    ''' error message when strExeName is blank, and String.Empty when DDE_Initialize fails.
    ''' </summary>
    Public Function SendCommand(ByRef strExeName As String, ByRef lngCommandNo As Integer, Optional ByRef strData As String = "") As String
        Dim strRvalue As String = String.Empty
        Dim lRet As Integer
        Dim lErr As Integer
        Dim strTransData As String = ""

        RemoteLog("SendCommand strExeName=" & strExeName & " lngCommand=" & GetMessageName(lngCommandNo) & " strData=" & strData)
        ' On this path strExeName is ignored, so even a typist exe name goes to the form and DDE
        ' is not touched.
        If UsingNetAuthor() Then

            strRvalue = SendCommandAuthor(lngCommandNo, strData)
            RemoteLog("SendCommand lngCommandNo=" & lngCommandNo & " result=" & strRvalue)
            SendCommand = strRvalue
            Exit Function
        End If
        RemoteLog("SendCommand using DDE")
        ' DDE_Initialize reuses the current instance when g_lInstID is nonzero.
        If DDE_Initialize() Then
            If strExeName.Trim().Length > 0 Then

                ' Frame: the command number is padded or cut to three characters, then the data
                ' follows. Examples: 6 with "abc" gives "6  abc", 230 with "2" gives "2302", and
                ' 1234 is cut to "123".
                strTransData = Left(CStr(lngCommandNo) & "   ", 3) & strData
                ' Only the exact text "Author" uses the author prefix; every other name uses the
                ' typist prefix. Example: "Client" with typist prefix P gives service
                ' "PClientServer", topic "PClientTopic" and item "PClientPoke".
                If strExeName = "Author" Then

                    DDE_CreateStringHandles(g_strAuthorPrefix & strExeName & "Server", g_strAuthorPrefix & strExeName & "Topic", g_strAuthorPrefix & strExeName & "Poke")
                Else
                    DDE_CreateStringHandles(g_strTypistPrefix & strExeName & "Server", g_strTypistPrefix & strExeName & "Topic", g_strTypistPrefix & strExeName & "Poke")
                End If

                ' A conversation handle from an earlier call is reused. It returns to 0 only
                ' through DDE_Disconnect, which DDE_UnInitialize calls.
                If DDEClient.g_hDDEConv = 0 Then
                    DDEClient.g_hDDEConv = DDE_Connect()
                End If
                If DDEClient.g_hDDEConv Then
                    If DDE_TRANSACTION_TIMEOUT = 0 Then
                        DDE_TRANSACTION_TIMEOUT = 5000
                    End If
                    Call Log("sending DDE transaction cmd=" & CStr(lngCommandNo) & " (" & GetMessageName(lngCommandNo) & ") ,data=" & strData, cls, "SendCommand", 0, 3)
                    RemoteLog("SendCommand sending DDE transaction cmd=" & CStr(lngCommandNo) & " (" & GetMessageName(lngCommandNo) & ") ,data=" & strData)
                    ' The framed text goes as the transaction data, with its character length as
                    ' the size, on the Poke item handle. Any returned data handle is freed at once
                    ' because its content is not read.
                    lRet = user32.DdeClientTransaction(strTransData, strTransData.Length, DDEClient.g_hDDEConv, DDEClient.g_hItem, 1, 16528, DDE_TRANSACTION_TIMEOUT, 0)
                    If lRet Then Call user32.DdeFreeDataHandle(lRet)
                Else
                    RemoteLog("SendCommand ERROR g_hDDEConv=" & DDEClient.g_hDDEConv)
                End If

                ' String handles are created anew on every call, so they are freed on both the
                ' success and the failure path.
                DDE_FreeStringHandles()
                RemoteLog("SendCommand lRet=" & lRet)
                ' In GetMessageName's table, 1 is the close command. After it, or after any failed
                ' transaction, the instance is torn down, so the next call must initialize and
                ' connect again. A 16390 error is logged as closing, any other error code as a DDE
                ' error, and both lead to DDE_UnInitialize.
                If lRet = 0 Or lngCommandNo = 1 Then
                    lErr = user32.DdeGetLastError(DDEClient.g_lInstID)
                    If lRet = 0 And lErr <> 16390 Then ' DMLERR_INVALIDPARAMETER
                        RemoteLog("SendCommand DDE ERROR=" & lErr)
                    Else
                        RemoteLog("SendCommand Author closing so call DDE_UnInitialize")
                    End If
                    DDE_UnInitialize()
                End If
                ' This "" does not tell the caller whether the transaction succeeded; only the log
                ' records that.
                strRvalue = "" ' Command sent
            Else
                RemoteLog("SendCommand ERROR cannot Execute Command. Author/Typist not Found")
                strRvalue = "Can't Execute Command. Author/Typist not Found"
            End If
        End If
        SendCommand = strRvalue
    End Function
    ''' <summary>
    ''' Sends a request and returns the text the peer answers. The framed request itself becomes the
    ''' item name, so no data is sent out and the reply comes back as a data handle.
    ''' </summary>
    Public Function SendRequest(ByRef strExeName As String, ByRef lngCommandNo As Integer, Optional ByRef strData As String = "") As String
        Dim strRvalue As String = String.Empty
        Dim lRet As Integer
        Dim lErr As Integer
        Dim strReqData As String = ""
        Dim l As Integer
        Dim strData2 As String = ""
        RemoteLog("SendRequest strExeName=" & strExeName & " lngCommand=" & GetMessageName(lngCommandNo) & " strData=" & strData)
        If UsingNetAuthor() Then

            strRvalue = SendRequestAuthor(lngCommandNo, strData)
            RemoteLog("SendRequest lngCommandNo=" & lngCommandNo & " result=" & strRvalue)
            SendRequest = strRvalue
            Exit Function
        End If
        RemoteLog("SendRequest g_hDDEConv=" & DDEClient.g_hDDEConv & " g_hItem=" & DDEClient.g_hItem)

        If DDE_Initialize() Then
            If strExeName.Trim().Length > 0 Then

                strReqData = Left(CStr(lngCommandNo) & "   ", 3) & strData
                If strExeName = "Author" Then
                    ' Unlike SendCommand, the item string is the request. Example: command 212
                    ' with no data gives the item "212".
                    DDE_CreateStringHandles(g_strAuthorPrefix & strExeName & "Server", g_strAuthorPrefix & strExeName & "Topic", strReqData)
                Else
                    DDE_CreateStringHandles(g_strTypistPrefix & strExeName & "Server", g_strTypistPrefix & strExeName & "Topic", strReqData)
                End If
                If DDEClient.g_hDDEConv = 0 Then
                    DDEClient.g_hDDEConv = DDE_Connect()
                End If
                ' When no conversation could be made, lRet and lErr both stay 0, which leads to
                ' the teardown further down.
                If DDEClient.g_hDDEConv Then
                    If DDE_TRANSACTION_TIMEOUT = 0 Then
                        DDE_TRANSACTION_TIMEOUT = 5000
                    End If
                    Call Log("DDEClientTransaction(0,0," & CStr(DDEClient.g_hDDEConv) & "," & CStr(DDEClient.g_hItem) & ",CF_TEXT,XTYP_REQUEST," & CStr(DDE_TRANSACTION_TIMEOUT) & ",0)", cls, "SendRequest", 0, 3)
                    RemoteLog("SendRequest DDEClientTransaction(0,0," & CStr(DDEClient.g_hDDEConv) & "," & CStr(DDEClient.g_hItem) & ",CF_TEXT,XTYP_REQUEST," & CStr(DDE_TRANSACTION_TIMEOUT) & ",0)")
                    ' No outgoing data and size 0; the format and transaction type are the ones
                    ' the log line above records.
                    lRet = user32.DdeClientTransaction(0, 0, DDEClient.g_hDDEConv, DDEClient.g_hItem, 1, 8368, DDE_TRANSACTION_TIMEOUT, 0)
                    Call Log("validate retval:" & lRet & " cmd=" & CStr(lngCommandNo) & " (" & GetMessageName(lngCommandNo) & ") ,data=" & strData, cls, "SendRequest", 0, 3)
                    If lRet Then
                        RemoteLog("SendRequest lRet=" & lRet)
                        ' The first call, made with no buffer, returns the data size. A string of
                        ' that many nulls then serves as the buffer for the second call.
                        l = user32.DdeGetData(lRet, Nothing, 0, 0)
                        strData2 = New String(vbNullChar, l)
                        l = user32.DdeGetData(lRet, strData2, strData2.Length, 0)
                        ' The size counts the text's terminating null, which is dropped.
                        strRvalue = strData2.TrimEnd(vbNullChar)
                        RemoteLog("SendRequest ret=" & strRvalue)
                        Call user32.DdeFreeDataHandle(lRet)
                    Else
                        ' Reading the last error clears it, so it is read once.
                        lErr = user32.DdeGetLastError(DDEClient.g_lInstID)
                        Call Log("DDE_ERROR:" & lErr, cls, "SendRequest", 0, 3)
                        RemoteLog("SendRequest DdeGetLastError=" & lErr)
                    End If
                Else
                    RemoteLog("SendRequest ERROR g_hDDEConv=" & DDEClient.g_hDDEConv)
                End If
                DDE_FreeStringHandles()
                ' lErr is read only after a failed transaction, so it is still 0 when the
                ' connection itself failed. Example: lErr 0 differs from 16390, so the instance is
                ' released. A 16390 error keeps the instance for the next request.
                If lRet = 0 Then
                    RemoteLog("SendRequest DDE ERROR=" & lErr)
                    If lErr <> 16390 Then ' DMLERR_INVALIDPARAMETER
                        DDE_UnInitialize()
                    End If
                End If
            Else
                RemoteLog("SendRequest ERROR cannot Execute Command. Author/Typist not Found")
                ' This blank-name path returns Nothing, while every other failure path in this
                ' function returns String.Empty.
                strRvalue = Nothing
            End If
        Else
            RemoteLog("SendRequest ERROR DDE_Initialize failed")
        End If
        SendRequest = strRvalue
    End Function

    ''' <summary>
    ''' Per-call variant of SendCommand. It creates a DDE instance, string handles and a
    ''' conversation, sends the framed command, and frees all of them before a failed transaction is
    ''' reported through wsErr.Raise. It returns "" when it runs to its end.
    ''' </summary>
    Public Function SendCommand2(ByRef strExeName As String, ByRef lngCommandNo As Integer, Optional ByRef strData As String = "") As String
        Dim strReqData As String = ""
        Dim lRet As Integer
        Dim lErr As Integer

        Call Log("sender:" & strExeName & ",command:" & CStr(lngCommandNo) & " (" & GetMessageName(lngCommandNo) & ") ,arg:" & strData, cls, "SendCommand2", 0, 3)

        ' DDE_Initialize2 requests a new instance id, which replaces whatever g_lInstID held
        ' before, including one opened by DDE_Initialize.
        If DDE_Initialize2() Then
            Call Log("DDE initialized. validating exename", cls, "SendCommand2", 0, 3)

            If strExeName.Trim().Length > 0 Then
                ' Same three-character framing as SendCommand, with the Poke item carrying the
                ' data.
                strReqData = Left(CStr(lngCommandNo) & "   ", 3) & strData
                Call Log("DDE_CreateStringHandles2()", cls, "SendCommand2", 0, 3)
                If strExeName = "Author" Then
                    DDE_CreateStringHandles2(g_strAuthorPrefix & strExeName & "Server", g_strAuthorPrefix & strExeName & "Topic", g_strAuthorPrefix & strExeName & "Poke")
                Else
                    DDE_CreateStringHandles2(g_strTypistPrefix & strExeName & "Server", g_strTypistPrefix & strExeName & "Topic", g_strTypistPrefix & strExeName & "Poke")
                End If
                ' Connects only when no conversation handle is stored. DDE_Connect2 raises by
                ' itself when the connection fails.
                If DDEClient.g_hDDEConv = 0 Then
                    Call Log("DDE_Connect2()", cls, "SendCommand2", 0, 3)
                    DDEClient.g_hDDEConv = DDE_Connect2()
                End If
                Call Log("verifying g_hDDEConv<>0: " & DDEClient.g_hDDEConv, cls, "SendCommand2", 0, 3)

                If DDEClient.g_hDDEConv Then
                    If (DDE_TRANSACTION_TIMEOUT = 0) Then
                        DDE_TRANSACTION_TIMEOUT = 5000
                    End If

                    Call Log("DdeClientTransaction()", cls, "SendCommand2", 0, 3)
                    lRet = user32.DdeClientTransaction(strReqData, strReqData.Length, DDEClient.g_hDDEConv, DDEClient.g_hItem, 1, 16528, DDE_TRANSACTION_TIMEOUT, 0)
                    Call Log("result:" & lRet, cls, "SendCommand2", 0, 3)
                    ' When DdeGetLastError reports 0, the code 8002 is used instead, so the number
                    ' passed to Raise is never 0.
                    If lRet = 0 Then
                        lErr = user32.DdeGetLastError(DDEClient.g_lInstID)
                        If lErr = 0 Then
                            lErr = 8002
                        End If
                    Else
                        Call user32.DdeFreeDataHandle(lRet)
                    End If

                    Call Log("DDE_FreeStringHandles2()", cls, "SendCommand2", 0, 3)
                    ' The string handles are freed while the instance id is still valid, because
                    ' DdeFreeStringHandle needs it; DDE_UnInitialize2 then clears the conversation
                    ' and the instance.
                    Call DDE_FreeStringHandles2()
                    Call Log("DDE_UnInitialize2()", cls, "SendCommand2", 0, 3)
                    Call DDE_UnInitialize2()
                    ' A failed transaction raises once the handles and the instance are released.
                    If lRet = 0 Then
                        Call wsErr.Raise(lErr, "DDE Client Transaction failed", "", "", "", "")
                    End If
                Else
                    Call wsErr.Raise(2003, "Argument strExeName must not be blank", "", "", "", "")
                End If
            Else
                ' With a blank name, the instance already created is released before the error is
                ' raised.
                Call DDE_UnInitialize2()
                Call wsErr.Raise(2003, "Argument strExeName must not be blank", "", "", "", "")
            End If
        End If
        SendCommand2 = ""
    End Function

    ''' <summary>
    ''' Per-call variant of SendRequest. It returns the reply with the terminating null and the
    ''' surrounding whitespace removed. It returns "" when the transaction yields no data handle or
    ''' when no conversation was made, and raises 2003 for a blank name.
    ''' </summary>
    Public Function SendRequest2(ByRef strExeName As String, ByRef lngCommandNo As Integer, Optional ByRef strData As String = "") As String
        Dim strReturnData As String = String.Empty
        Dim lRet As Integer
        Dim strReqData As String = ""
        Dim l As Integer
        Dim strData2 As String = ""
        Call Log("sender:" & strExeName & ",command:" & CStr(lngCommandNo) & ",arg:" & strData, cls, "SendRequest2", 0, 3)
        Call Log("DDE_Initialize2()", cls, "SendRequest2", 0, 3)
        If DDE_Initialize2() Then
            Call Log("validating strExeName", cls, "SendRequest2", 0, 3)
            If strExeName.Trim().Length > 0 Then

                strReqData = Left(CStr(lngCommandNo) & "   ", 3) & strData
                Call Log("DDE_CreateStringHandles2()", cls, "SendRequest2", 0, 3)
                If strExeName = "Author" Then
                    ' As in SendRequest, the framed request is used as the item name.
                    DDE_CreateStringHandles2(g_strAuthorPrefix & strExeName & "Server", g_strAuthorPrefix & strExeName & "Topic", strReqData)
                Else
                    DDE_CreateStringHandles2(g_strTypistPrefix & strExeName & "Server", g_strTypistPrefix & strExeName & "Topic", strReqData)
                End If
                If DDEClient.g_hDDEConv = 0 Then
                    Call Log("DDE_Connect()", cls, "SendRequest2", 0, 3)
                    DDEClient.g_hDDEConv = DDE_Connect2()
                End If
                Call Log("verifying g_hDDEConv<>0: " & DDEClient.g_hDDEConv, cls, "SendRequest2", 0, 3)
                If DDEClient.g_hDDEConv Then
                    If (DDE_TRANSACTION_TIMEOUT = 0) Then
                        DDE_TRANSACTION_TIMEOUT = 5000
                    End If
                    Call Log("DDE_TRANSACTION_TIMEOUT: " & CStr(DDE_TRANSACTION_TIMEOUT), cls, "SendRequest2", 0, 3)

                    Call Log("DDEClientTransaction(0,0," & CStr(DDEClient.g_hDDEConv) & "," & CStr(DDEClient.g_hItem) & ",CF_TEXT,XTYP_REQUEST," & CStr(DDE_TRANSACTION_TIMEOUT) & ",0)", cls, "SendRequest2", 0, 3)
                    ' Request transaction with no outgoing data. DDE_TRANSACTION_TIMEOUT bounds
                    ' the wait in milliseconds.
                    lRet = user32.DdeClientTransaction(0, 0, DDEClient.g_hDDEConv, DDEClient.g_hItem, 1, 8368, DDE_TRANSACTION_TIMEOUT, 0)
                    Call Log("validating lRet:" & lRet, cls, "SendRequest2", 0, 3)

                    If lRet Then
                        Call Log("DDE_GetData()", cls, "SendRequest2", 0, 3)
                        l = user32.DdeGetData(lRet, Nothing, 0, 0)
                        strData2 = New String(vbNullChar, l)
                        l = user32.DdeGetData(lRet, strData2, strData2.Length, 0)
                        ' The terminating null is dropped, then surrounding whitespace.
                        strReturnData = strData2.TrimEnd(vbNullChar).Trim()
                        Call user32.DdeFreeDataHandle(lRet)
                        Call Log("retval: " & strData2, cls, "SendRequest2", 0, 3)
                    Else
                        ' No error is raised here, unlike SendCommand2, so an empty reply and a
                        ' failed request look the same to the caller.
                        strReturnData = ""
                    End If
                End If
                Call Log("DDE_FreeStringHandles2()", cls, "SendRequest2", 0, 3)
                ' Reached on every non-blank path, failures included, so no string handle or
                ' instance outlives a call.
                Call DDE_FreeStringHandles2()
                Call Log("DDE_Uninitialize2()", cls, "SendRequest2", 0, 3)

                Call DDE_UnInitialize2()
            Else
                Call DDE_UnInitialize2()
                Call wsErr.Raise(2003, "Argument strExeName must not be blank", "", "", "", "")
            End If
        End If
        SendRequest2 = strReturnData
    End Function

    ''' <summary>
    ''' The topic is freed together with the service, and only when the service handle is set; the
    ''' item is freed on its own. All three are zeroed, so a repeated call does nothing.
    ''' </summary>
    Private Sub DDE_FreeStringHandles2()
        If DDEClient.g_hService Then
            user32.DdeFreeStringHandle(DDEClient.g_lInstID, DDEClient.g_hService)
            user32.DdeFreeStringHandle(DDEClient.g_lInstID, DDEClient.g_hTopic)
        End If
        If DDEClient.g_hItem Then
            user32.DdeFreeStringHandle(DDEClient.g_lInstID, DDEClient.g_hItem)
        End If
        DDEClient.g_hService = 0
        DDEClient.g_hTopic = 0
        DDEClient.g_hItem = 0
    End Sub

    ''' <summary>
    ''' The handles belong to instance g_lInstID, so that instance must exist first. g_hItem is
    ''' replaced only when sTheItem is non-empty; an empty item leaves the previous value in place.
    ''' </summary>
    Private Sub DDE_CreateStringHandles2(ByRef sTheService As String, ByRef sTheTopic As String, Optional ByRef sTheItem As String = "")
        DDEClient.g_hService = user32.DdeCreateStringHandle(DDEClient.g_lInstID, sTheService, 1004)
        DDEClient.g_hTopic = user32.DdeCreateStringHandle(DDEClient.g_lInstID, sTheTopic, 1004)
        If sTheItem <> "" Then
            DDEClient.g_hItem = user32.DdeCreateStringHandle(DDEClient.g_lInstID, sTheItem, 1004)
        End If
    End Sub

    ''' <summary>
    ''' Always asks for a new instance: g_lInstID is set to 0 so DdeInitialize fills in a fresh id,
    ''' with DDEClient.DDECallback as the callback. A nonzero result means failure, the id is
    ''' cleared and 8000 is raised. The function is set to True on every path that reaches its end.
    ''' </summary>
    Public Function DDE_Initialize2() As Boolean
        DDEClient.g_lInstID = 0
        If user32.DdeInitialize(DDEClient.g_lInstID, AddressOf DDEClient.DDECallback, &H6000010, 0) Then
            DDEClient.g_lInstID = 0
            With wsErr
                Call .Raise(8000, "DDEInitialize Failed", "", "", "", "")
            End With
        End If
        DDE_Initialize2 = True
    End Function

    ''' <summary>
    ''' DdeUninitialize returns 0 on failure, which raises 8003. Otherwise this returns True. Either
    ''' way g_lInstID is left at 0, so DDE_Initialize does not reuse the freed instance.
    ''' </summary>
    Public Function DDE_UnInitialize2() As Boolean
        ' The conversation handle is cleared before the instance is released.
        If DDEClient.g_hDDEConv Then
            DDE_Disconnect2()
        End If
        If DDEClient.g_lInstID Then
            If user32.DdeUninitialize(DDEClient.g_lInstID) = 0 Then
                DDEClient.g_lInstID = 0
                With wsErr
                    Call .Raise(8003, "DDE Unitialize failed", "", "", "", "")
                End With
            End If
            DDEClient.g_lInstID = 0
        End If
        DDE_UnInitialize2 = True
    End Function

    ''' <summary>
    ''' Connects to the service and topic handles, so DDE_CreateStringHandles2 must run first. A 0
    ''' result raises, using the last DDE error of the instance as the number.
    ''' </summary>
    Private Function DDE_Connect2() As Integer
        Dim uContext As CONVCONTEXT

        uContext = CONVCONTEXT.CreateInstance()

        uContext.iCodePage = 1004
        ' cb holds the marshaled size of the structure, which DdeConnect reads to recognize the
        ' context it was given.
        uContext.cb = Marshal.SizeOf(uContext)

        DDE_Connect2 = user32.DdeConnect(DDEClient.g_lInstID, DDEClient.g_hService, DDEClient.g_hTopic, uContext)

        If DDE_Connect2 = 0 Then
            With wsErr
                Call .Raise(user32.DdeGetLastError(DDEClient.g_lInstID), "Could not connect to DDE server", "", "", "", "")
            End With
        End If
    End Function
    ''' <summary>
    ''' Only forgets the stored conversation handle, so that the next send connects again.
    ''' </summary>
    Private Sub DDE_Disconnect2()
        If DDEClient.g_hDDEConv Then
            DDEClient.g_hDDEConv = 0
        End If
    End Sub

    ''' <summary>
    ''' Same release and zeroing as DDE_FreeStringHandles2, plus a log line.
    ''' </summary>
    Private Sub DDE_FreeStringHandles()
        RemoteLog("DDE_FreeStringHandles")
        If DDEClient.g_hService Then
            user32.DdeFreeStringHandle(DDEClient.g_lInstID, DDEClient.g_hService)
            user32.DdeFreeStringHandle(DDEClient.g_lInstID, DDEClient.g_hTopic)
        End If
        If DDEClient.g_hItem Then
            user32.DdeFreeStringHandle(DDEClient.g_lInstID, DDEClient.g_hItem)
        End If
        DDEClient.g_hService = 0
        DDEClient.g_hTopic = 0
        DDEClient.g_hItem = 0
    End Sub

    ''' <summary>
    ''' Same as DDE_CreateStringHandles2: it needs a live g_lInstID and leaves g_hItem unchanged for
    ''' an empty item.
    ''' </summary>
    Private Sub DDE_CreateStringHandles(ByRef sTheService As String, ByRef sTheTopic As String, Optional ByRef sTheItem As String = "")
        RemoteLog("DDE_CreateStringHandles")
        DDEClient.g_hService = user32.DdeCreateStringHandle(DDEClient.g_lInstID, sTheService, 1004)
        DDEClient.g_hTopic = user32.DdeCreateStringHandle(DDEClient.g_lInstID, sTheTopic, 1004)
        If sTheItem <> "" Then
            DDEClient.g_hItem = user32.DdeCreateStringHandle(DDEClient.g_lInstID, sTheItem, 1004)
        End If
    End Sub

    ''' <summary>
    ''' Returns True at once when g_lInstID is nonzero, so SendCommand and SendRequest share one
    ''' instance until DDE_UnInitialize runs. Otherwise it calls DdeInitialize, which returns 0 on
    ''' success, and reports whether that worked.
    ''' </summary>
    Public Function DDE_Initialize() As Boolean
        Dim blnReturn As Boolean

        blnReturn = False
        RemoteLog("DDE_Initialize g_lInstID=" & DDEClient.g_lInstID)
        If DDEClient.g_lInstID Then
            Return True
        End If
        RemoteLog("DDE_Initialize call DdeInitialize()")
        ' DdeInitialize creates a new instance only when the id passed in is 0.
        DDEClient.g_lInstID = 0

        If user32.DdeInitialize(DDEClient.g_lInstID, AddressOf DDEClient.DDECallback, &H6000010, 0) Then
            blnReturn = False
            DDEClient.g_lInstID = 0
        Else
            blnReturn = True
        End If
        RemoteLog("DDE_Initialize g_lInstID=" & DDEClient.g_lInstID & " result=" & blnReturn)
        Return blnReturn
    End Function

    ''' <summary>
    ''' Clears the conversation, releases the instance and always leaves g_lInstID at 0, whatever
    ''' DdeUninitialize returns. The next DDE_Initialize therefore creates a fresh instance.
    ''' </summary>
    Public Sub DDE_UnInitialize()

        RemoteLog("DDE_UnInitialize g_lInstID=" & DDEClient.g_lInstID)

        If DDEClient.g_hDDEConv Then
            DDE_Disconnect()
        End If

        RemoteLog("DDE_UnInitialize call DdeUninitialize")
        If DDEClient.g_lInstID Then
            If user32.DdeUninitialize(DDEClient.g_lInstID) Then
                ' failed, but who cares
            End If
            DDEClient.g_lInstID = 0
        End If
        RemoteLog("DDE_UnInitialize exit g_lInstID=" & DDEClient.g_lInstID)
    End Sub
    ''' <summary>
    ''' Same connection as DDE_Connect2, but it returns 0 on failure instead of raising, and callers
    ''' check the handle themselves.
    ''' </summary>
    Private Function DDE_Connect() As Integer
        Dim uContext As CONVCONTEXT

        uContext = CONVCONTEXT.CreateInstance()
        RemoteLog("DDE_Connect")

        uContext.iCodePage = 1004
        uContext.cb = Marshal.SizeOf(uContext)

        DDE_Connect = 0

        DDE_Connect = user32.DdeConnect(DDEClient.g_lInstID, DDEClient.g_hService, DDEClient.g_hTopic, uContext)
        RemoteLog("DDE_Connect hDDEConv=" & DDE_Connect)

    End Function

    Private Sub DDE_Disconnect()
        RemoteLog("DDE_Disconnect")
        If DDEClient.g_hDDEConv Then
            DDEClient.g_hDDEConv = 0
        End If
        RemoteLog("DDE_Disconnect g_hDDEConv=" & DDEClient.g_hDDEConv)

    End Sub

    ''' <summary>
    ''' Exact class and caption lookup through FindWindow, unlike the substring matching in
    ''' FindWindowLike. An error leaves the result at 0.
    ''' </summary>
    Public Function sysGetWindowHandle(ByRef sClassName As String, ByRef sWindowCaption As String) As Integer
        On Error Resume Next
        sysGetWindowHandle = user32.FindWindow(sClassName, sWindowCaption)
    End Function
    ''' <summary>
    ''' Starts the exe and waits for it to show a main window. Show commands map as follows: 0 gives
    ''' Hidden, 3 Maximized, 2 or 6 Minimized, and anything else, such as 1, Normal. It returns the
    ''' window handle, or 0.
    ''' </summary>
    Public Function sysRunExe(ByRef sExePathName As String, ByRef sExeParameters As String, ByRef lDisplay As Integer) As Integer
        Dim lInstance As Integer
        Dim processDetails As Process
        Dim lWinHandle As Integer
        Dim lCount As Integer
        Dim llDisplay As ProcessWindowStyle

        RemoteLog("sysRunExe lDisplay=" & lDisplay.ToString)

        sysRunExe = 0

        On Error Resume Next

        Select Case lDisplay
            Case SW_HIDE
                llDisplay = ProcessWindowStyle.Hidden
            Case SW_SHOWMAXIMIZED
                llDisplay = ProcessWindowStyle.Maximized
            Case SW_SHOWMINIMIZED, SW_MINIMIZE
                llDisplay = ProcessWindowStyle.Minimized
            Case Else
                llDisplay = ProcessWindowStyle.Normal
        End Select
        ' An empty path returns 0 before any process is started.
        If sExePathName = "" Then
            Exit Function
        End If
        RemoteLog("sysRunExe llDisplay=" & llDisplay.ToString)

        processDetails = New Process
        processDetails.StartInfo() = New ProcessStartInfo(sExePathName)
        processDetails.StartInfo.Arguments = sExeParameters
        processDetails.StartInfo.WindowStyle = llDisplay
        ' Process.Start returns a new Process object, which replaces the one that only held the
        ' start info.
        processDetails = Process.Start(processDetails.StartInfo)

        lInstance = processDetails.Id
        RemoteLog("sysRunExe llInstance=" & lInstance.ToString)

        lWinHandle = 0
        If Not lInstance = 0 Then
            ' Up to 3000 polls 10 ms apart, so the wait lasts at least about 30 seconds before
            ' giving up. Refresh is needed because Process caches MainWindowHandle after the first
            ' read.
            For lCount = 1 To 3000
                processDetails.Refresh()
                lWinHandle = processDetails.MainWindowHandle
                If Not lWinHandle = 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(10)
            Next
        End If
        RemoteLog("sysRunExe winHandle=" & lWinHandle.ToString)

        sysRunExe = lWinHandle
    End Function
    Private Function ProcIDFromWnd(ByVal hwnd As Integer) As Integer
        Dim idProc As Integer

        ' Get PID for this HWnd
        user32.GetWindowThreadProcessId(hwnd, idProc)

        ' Return PID
        Return (idProc)

    End Function
    ''' <summary>
    ''' Searches with the same class filter for a fixed list of captions, in order, and the first
    ''' nonzero handle wins. Each try is a full desktop search, so a window that is absent costs
    ''' seven searches.
    ''' </summary>
    Public Function GetDrabeTiaTypistHandle() As Integer
        Dim lReturn As Integer

        lReturn = FindWindowLike(0, "WindowsForms", "DrabeTia Typist")
        If lReturn = 0 Then
            lReturn = FindWindowLike(0, "WindowsForms", "DrabeTia Schreibkraft")
            If lReturn = 0 Then
                lReturn = FindWindowLike(0, "WindowsForms", "Dactylographe DrabeTia")
                If lReturn = 0 Then
                    lReturn = FindWindowLike(0, "WindowsForms", "DrabeTia Typiste")
                    If lReturn = 0 Then
                        lReturn = FindWindowLike(0, "WindowsForms", "DrabeTia Dactilógrafo(a)")
                        If lReturn = 0 Then
                            lReturn = FindWindowLike(0, "WindowsForms", "DrabeTia afskriver")
                            If lReturn = 0 Then
                                lReturn = FindWindowLike(0, "WindowsForms", "Mecanógrafo de DrabeTia")
                            End If
                        End If
                    End If
                End If
            End If
        End If
        GetDrabeTiaTypistHandle = lReturn
    End Function

    Public Function GetDrabeTiaClientHandle() As Integer
        GetDrabeTiaClientHandle = FindWindowLike(0, "WindowsForms", "DrabeTia Client")
    End Function
    Public Sub Log(ByRef msg As String, Optional ByRef ClassName As String = "", Optional ByRef MemberName As String = "", Optional ByRef MessageType As Integer = 0, Optional ByRef LogLevel As Integer = 0)
    End Sub
    ''' <summary>
    ''' Depth-first search under hWndStart, or under the desktop for a top-level call with 0. It
    ''' returns the first window whose text and class both contain the given strings, ignoring case,
    ''' or 0 when none does.
    ''' </summary>
    Public Function FindWindowLike(ByVal hWndStart As Integer, ByRef ClassName As String, ByRef WindowText As String) As Integer
        Dim hwnd As Integer
        Dim sWindowText As String
        Dim sWindowClassName As String
        Dim lLen As Integer
        Dim lPos As Integer
        Dim lCount As Integer
        Dim iRetval As Integer

        FindWindowLike = 0

        On Error Resume Next

        ' The Static counter is shared by every call on every thread. Only the outermost call sees
        ' 0 and swaps in the desktop, and each call decrements the counter at its end so the next
        ' top-level search starts from 0 again.
        Static iRecursionCount As Integer  ' this can get called as a recursive routine
        If iRecursionCount = 0 Then
            If hWndStart = 0 Then
                hWndStart = user32.GetDesktopWindow
            End If
        End If

        iRecursionCount = iRecursionCount + 1

        hwnd = user32.GetWindow(hWndStart, GW_CHILD)

        While hwnd <> 0
            ' A window's descendants are searched before the window itself is tested, so a
            ' matching child is returned in preference to a matching parent.
            iRetval = FindWindowLike(hwnd, ClassName, WindowText)
            If iRetval Then
                FindWindowLike = iRetval
                Exit While
            Else
                ' 255-character buffers: GetWindowText and GetClassName return the number of
                ' characters copied, so longer titles or class names are cut before matching.
                sWindowText = New String(" "c, 255)
                lLen = user32.GetWindowText(hwnd, sWindowText, 255)
                sWindowText = Left(sWindowText, lLen).ToLower.Trim()

                sWindowClassName = New String(" "c, 255)
                lLen = user32.GetClassName(hwnd, sWindowClassName, 255)
                sWindowClassName = Left(sWindowClassName, lLen).ToLower.Trim()

                ' lCount counts the filters passed, and an empty filter always passes. Example:
                ' class filter "WindowsForms" and text filter "client" both pass for class
                ' "WindowsForms10.x" titled "Main Client", so lCount reaches 2 and that window is
                ' returned.
                lCount = 0
                If WindowText <> "" Then
                    lPos = sWindowText.IndexOf(WindowText.ToLower) + 1
                    If lPos > 0 Then
                        lCount = 1
                    End If
                Else
                    lCount = 1
                End If

                If ClassName <> "" Then
                    lPos = sWindowClassName.IndexOf(ClassName.ToLower) + 1
                    If lPos > 0 Then
                        lCount = lCount + 1
                    End If
                Else
                    lCount = lCount + 1
                End If

                If lCount = 2 Then
                    FindWindowLike = hwnd
                    Exit While
                End If

                hwnd = user32.GetWindow(hwnd, GW_HWNDNEXT)
            End If
        End While

        iRecursionCount = iRecursionCount - 1

    End Function
    ''' <summary>
    ''' Turns a command or request number into a label for log lines. Numbers are grouped by
    ''' hundreds, and any number without an entry, including 0, negative numbers and numbers from
    ''' 400 up, gives "".
    ''' </summary>
    Public Function GetMessageName(ByRef lngRequestNo As Integer) As String
        Dim sMsg As String = String.Empty

        Select Case lngRequestNo
            Case Is < 100
                Select Case lngRequestNo
                    Case 1
                        sMsg = "Author Close"
                    Case 2
                        sMsg = "Author Maximize"
                    Case 3
                        sMsg = "Author Minimize"
                    Case 4
                        sMsg = "GoOffline"
                    Case 5
                        sMsg = "GoOnline"
                    Case 6
                        sMsg = "Job End"
                    Case 7
                        sMsg = "Review Job"
                    Case 8
                        sMsg = "Status job"
                    Case 9
                        sMsg = "Job next field"
                    Case 10
                        sMsg = "Job prev field"
                    Case 11
                        sMsg = "Press Enter"
                    Case 12
                        sMsg = "Start recording"
                    Case 13
                        sMsg = "Stop recording"
                    Case 14
                        sMsg = "Start Playing"
                    Case 15
                        sMsg = "Stop Playing"
                    Case 16
                        sMsg = "Goto end of file"
                    Case 17
                        sMsg = "Goto start of file"
                    Case 18
                        sMsg = "Start new job"
                    Case 19
                        sMsg = "Forward"
                    Case 20
                        sMsg = "ForwardStop"
                    Case 21
                        sMsg = "Rewind"
                    Case 22
                        sMsg = "RewindStop"
                    Case 23
                        sMsg = "AuthorStop"
                    Case 24
                        sMsg = "NextBookmark"
                    Case 25
                        sMsg = "PrevBookmark"
                    Case 26
                        sMsg = "Position - return position in milliseconds"
                    Case 27
                        sMsg = "length - return job length in milliseconds"
                    Case 28
                        sMsg = "Seek - seek to milliseconds position and return position actually seeked to (as may be different)"
                    Case 29, 30
                        sMsg = "Visible"
                End Select
                Return sMsg
            Case Is < 200
                Select Case lngRequestNo
                    Case 101
                        sMsg = "objAuthorSettings.AllowedToChangeDepartment)"
                    Case 102
                        sMsg = "objAuthorSettings.AllowedToChangeJobStatus)"
                    Case 103
                        sMsg = "objAuthorSettings.AllowedToChangeJobType)"
                    Case 104
                        sMsg = "objAuthorSettings.AllowedToChangeJobWhileReviewing)"
                    Case 105
                        sMsg = "objAuthorSettings.AllowedToChangePostTypeReviewFlag)"
                    Case 106
                        sMsg = "objAuthorSettings.AllowedToChangePreTypeReviewFlag)"
                    Case 107
                        sMsg = "objAuthorSettings.AllowedToChangePriority)"
                    Case 108
                        sMsg = "objAuthorSettings.AllowedToDictate)"
                    Case 109
                        sMsg = "objAuthorSettings.AllowedToDoJobStatusEnquiry)"
                    Case 110
                        sMsg = "objAuthorSettings.AllowedToEditSecurityCode)"
                    Case 111
                        sMsg = "objAuthorSettings.AllowedToReview)"
                    Case 112
                        sMsg = "objAuthorSettings.AskForDepartment)"
                    Case 113
                        sMsg = "objAuthorSettings.AskForJobType)"
                    Case 114
                        sMsg = "objAuthorSettings.ConfirmEndJobCommands)"
                    Case 115
                        sMsg = "objAuthorSettings.Department)"
                    Case 116
                        sMsg = "objAuthorSettings.DragonVersion)"
                    Case 117
                        sMsg = "objAuthorSettings.FastRewind)"
                    Case 118
                        sMsg = "objAuthorSettings.hwnd)"
                    Case 119
                        sMsg = "objAuthorSettings.InternetUserName)"
                    Case 120
                        sMsg = "objAuthorSettings.JobType)"
                    Case 121
                        sMsg = "objAuthorSettings.Language)"
                    Case 122
                        sMsg = "objAuthorSettings.LicensedTo)"
                    Case 123
                        sMsg = "objAuthorSettings.Microphone)"
                    Case 124
                        sMsg = "objAuthorSettings.NormalRewind)"
                    Case 125
                        sMsg = "objAuthorSettings.OnLine)"
                    Case 126
                        sMsg = "objAuthorSettings.PlaybarLeft)"
                    Case 127
                        sMsg = "objAuthorSettings.PlaybarTop)"
                    Case 128
                        sMsg = "objAuthorSettings.PostTypeReview)"
                    Case 129
                        sMsg = "objAuthorSettings.PreTypeReview)"
                    Case 130
                        sMsg = "objAuthorSettings.SpeechMagicVersion)"
                    Case 131
                        sMsg = "objAuthorSettings.Speed)"
                    Case 132
                        sMsg = "objAuthorSettings.SRContext)"
                    Case 133
                        sMsg = "objAuthorSettings.SREngine)"
                    Case 134
                        sMsg = "objAuthorSettings.SRUserId)"
                    Case 135
                        sMsg = "objAuthorSettings.UploadURL)"
                    Case 136
                        sMsg = "objAuthorSettings.UseLocalSREngine)"
                    Case 137
                        sMsg = "objAuthorSettings.UserId)"
                    Case 138
                        sMsg = "objAuthorSettings.UserName)"
                    Case 139
                        sMsg = "objAuthorSettings.UserWorkingDirectory)"
                    Case 140
                        sMsg = "objAuthorSettings.Version)"
                    Case 141
                        sMsg = "objAuthorSettings.Volume)"
                    Case 142
                        sMsg = "objAuthorSettings.WindowAlwaysOnTop)"
                    Case 143
                        sMsg = "objAuthorSettings.DrabeTiaURL)"
                    Case 144
                        sMsg = "objAuthorSettings.WorkingDirectory)"
                    Case 145
                        sMsg = "objAuthorSettings.AllowedToChangeJobRouting)"
                    Case 146
                        sMsg = "objAuthorSettings.AutostartNewJob)"
                    Case 147
                        sMsg = "objAuthorSettings.ExeName)"
                    Case 148
                        sMsg = "objAuthorSettings.JobRecordsAutoRefresh)"
                    Case 149
                        sMsg = "objAuthorSettings.JobRecordsDownloadDays)"
                    Case 150
                        sMsg = "objAuthorSettings.JobRecordsRefreshInterval)"
                    Case 151
                        sMsg = "objAuthorSettings.OutlookbarWidth)"
                    Case 152
                        sMsg = "objAuthorSettings.PlaybarHeight)"
                    Case 153
                        sMsg = "objAuthorSettings.PlaybarWidth)"
                    Case 154
                        sMsg = "objAuthorSettings.ReadingPaneDisplayed)"
                    Case 155
                        sMsg = "objAuthorSettings.ReuseKeyfield)"
                    Case 156
                        sMsg = "objAuthorSettings.AllowedAdvancedJobRouting)"
                    Case 157
                        sMsg = "test whether the grid has completed loading"
                    Case 158
                        sMsg = "Volume"
                    Case 159
                        sMsg = "to stop non return value message boxes from displaying"
                End Select
                Return sMsg
            Case Is < 300
                Select Case lngRequestNo
                    Case 201
                        sMsg = "objCurrentJob.CurrentActualUserFieldPosition"
                    Case 202
                        sMsg = "objCurrentJob.CurrentAlphaNumericUserFieldPosition"
                    Case 203
                        sMsg = "objCurrentJob.CurrentSectionPrompt"
                    Case 204
                        sMsg = "objCurrentJob.CurrentSectionType"
                    Case 205
                        sMsg = "objCurrentJob.CurrentSectionValue"
                    Case 206
                        sMsg = "objCurrentJob.CurrentUserField"
                    Case 207
                        sMsg = "objCurrentJob.CurrentUserFieldMask"
                    Case 208
                        sMsg = "objCurrentJob.CurrentUserFieldMaxLength"
                    Case 209
                        sMsg = "objCurrentJob.CurrentUserFieldPrompt"
                    Case 210
                        sMsg = "objCurrentJob.CurrentUserFieldType"
                    Case 211
                        sMsg = "objCurrentJob.CreatedDate"
                    Case 212
                        sMsg = "objCurrentJob.Department"
                    Case 213
                        sMsg = "objCurrentJob.DepartmentDescription"
                    Case 214
                        sMsg = "objCurrentJob.JobLength"
                    Case 215
                        sMsg = "objCurrentJob.JobNotes"
                    Case 216
                        sMsg = "objCurrentJob.JobNumber"
                    Case 217
                        sMsg = "objCurrentJob.JobPriority"
                    Case 218
                        sMsg = "objCurrentJob.JobType"
                    Case 219
                        sMsg = "objCurrentJob.JobtypeDescription"
                    Case 220
                        sMsg = "objCurrentJob.KeyUserField"
                    Case 221
                        sMsg = "objCurrentJob.KeyUserFieldPrompt"
                    Case 222
                        sMsg = "objCurrentJob.Mode"
                    Case 223
                        sMsg = "objCurrentJob.PostTypeReview"
                    Case 224
                        sMsg = "objCurrentJob.PreTypeReview"
                    Case 225
                        sMsg = "objCurrentJob.RecordingDone"
                    Case 226
                        sMsg = "objCurrentJob.SRContext"
                    Case 227
                        sMsg = "objCurrentJob.SREngine"
                    Case 228
                        sMsg = "objCurrentJob.SRStatus"
                    Case 229
                        sMsg = "objCurrentJob.SRUserId"
                    Case 230
                        sMsg = "objCurrentJob.JobUserField(Val(strData))"
                    Case 231
                        sMsg = "objCurrentJob.UserFieldCount"
                    Case 232
                        sMsg = "objCurrentJob.TypistId"
                    Case 233
                        sMsg = "objCurrentJob.TypistName"
                    Case 234
                        sMsg = "objCurrentJob.AllowedToDeleteJobWhileReviewing"
                    Case 235
                        sMsg = "objCurrentJob.KeyfieldNo"
                    Case 236
                        sMsg = "objCurrentJob.RequiredByDate"
                    Case 237
                        sMsg = "objCurrentJob.UserFieldType(Val(strData))"
                    Case 238
                        sMsg = "objCurrentJob.UserName"
                    Case 239
                        sMsg = "test whether the grid form has completed loading"
                    Case 240
                        sMsg = "test whether the job form has completed loading"
                    Case 241
                        sMsg = "get the state of the application and job"
                    Case 242
                        sMsg = "hidden field"
                End Select
                Return sMsg
            Case Is < 400
                Select Case lngRequestNo
                    Case 301, 308
                        sMsg = "Set Job User field"
                    Case 302
                        sMsg = "Set Job Dept"
                    Case 303
                        sMsg = "Set Job Notes"
                    Case 304
                        sMsg = "Set Job Post Type Review"
                    Case 305
                        sMsg = "Set Job Pre Type Review"
                    Case 306
                        sMsg = "Set Job Priority"
                    Case 307
                        sMsg = "Set Job Type"
                    Case 309
                        sMsg = "Set Job Secretary"
                    Case 310
                        sMsg = "Set Job required by datetime"
                    Case 311
                        sMsg = "Set Job attachment"
                    Case 312
                        sMsg = "Set Job lock user fields or notes field"
                    Case 313
                        sMsg = "Set Job Password/Confidential"
                    Case 314
                        sMsg = "Set Banner RTF Text"
                End Select
                Return sMsg
            Case Else
                Return sMsg
        End Select
    End Function
    ''' <summary>
    ''' Appends a timestamped line to aldaTix.log only when C:\Temp\Drabetia exists. The check
    ''' sticks: if the folder is missing on the first call, logging stays off for the process even
    ''' after the folder is created.
    ''' </summary>
    Public Sub RemoteLog(ByVal msg As String)
        ' Any failure in opening, writing or renaming is skipped and the next statement runs, so
        ' ReleaseMutex is still reached after a failed write.
        On Error Resume Next
        Static blnDisable As Boolean = False
        Dim strLogPath As String
        Dim ff As Integer
        Dim fiLog As System.IO.FileInfo
        Dim lngLen As Long

        If blnDisable Then
            Exit Sub
        End If

        strLogPath = "C:\Temp\Drabetia"
        If Not System.IO.Directory.Exists(strLogPath) Then
            blnDisable = True
        Else
            ' The mutex covers opening, writing, closing and the rotation check together, so one
            ' thread cannot rename the file while another is appending to it.
            remoteMutex.WaitOne()
            ff = FreeFile()
            FileOpen(ff, System.IO.Path.Combine(strLogPath, "aldaTix.log"), OpenMode.Append, OpenAccess.ReadWrite)
            ' Each line holds a timestamp in brackets, then the message. The timestamp is
            ' month/day/two-digit year with 12-hour time and milliseconds and no AM/PM marker.
            Print(ff, wString.sFormat2("[{0}] {1}" & vbCrLf, Format(Now, "M/d/yy h:mm:ss.fff"), msg, "", "", ""))
            Call FileClose(ff)

            fiLog = New System.IO.FileInfo(System.IO.Path.Combine(strLogPath, "aldaTix.log"))
            lngLen = fiLog.Length
            ' The size is checked after writing, so the file can pass 10,000,000 bytes by one
            ' line. It is then renamed to aldaTix.bak, replacing any older backup, so at most two
            ' files remain.
            If lngLen > 10000000 Then
                If System.IO.File.Exists(System.IO.Path.Combine(strLogPath, "aldaTix.bak")) Then System.IO.File.Delete(System.IO.Path.Combine(strLogPath, "aldaTix.bak"))
                My.Computer.FileSystem.RenameFile(System.IO.Path.Combine(strLogPath, "aldaTix.log"), "aldaTix.bak")
            End If
            remoteMutex.ReleaseMutex()
        End If
    End Sub

    ''' <summary>
    ''' Puts the shared globals back to their start values. With the timeout at 0, the next send
    ''' uses 5000 ms. The UsingNetAuthor cache and the DDE handles are not touched.
    ''' </summary>
    Public Sub InitGlobalVars()
        g_strAuthorPrefix = String.Empty
        g_strTypistPrefix = String.Empty
        DDE_TRANSACTION_TIMEOUT = 0
        g_blnIswsiTypist = False
    End Sub

End Module
