' Stand-in for the Author and Typist programs (welvoliaAuthor, wsAuthor, welvoliaTypist, wsClient):
' serves their DDE names and their attach name on loopback (see Wire.vb), keeps the state that the
' commands it is sent compute (Dispatcher.vb) and prints one line per command or request.
' Standard input: "event <id> <arg>" pushes a client event to attached listeners; "quit" or the end
' of input ends it.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Drabetia.Dictation.Client.Attach

Module Program

    Private ReadOnly m_Listeners As New List(Of StreamWriter)
    Private ReadOnly m_Topics As New List(Of String)
    Private ReadOnly m_PortFiles As New List(Of String)
    Private m_Dispatcher As Dispatcher

    Sub Main(ByVal args() As String)
        Dim sName As String = Path.GetFileNameWithoutExtension(Process.GetCurrentProcess().MainModule.FileName)
        Dim sRole As String = If(sName.Contains("Author"), "Author", "Typist")
        Dim sPrefix As String = If(sName = "wsAuthor" Or sName = "wsClient", "DrabeTia", "")
        m_Dispatcher = New Dispatcher(sRole, args)
        Print("args: " & String.Join(" ", args))

        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim sPort As String = CStr(CType(server.LocalEndpoint, IPEndPoint).Port)
        Dim services As New List(Of String) From {sRole}
        For Each sService As String In If(sRole = "Author", {"Author"}, {"Typist", "Client"})
            services.Add(sPrefix & sService & "Server")
            m_Topics.Add(sPrefix & sService & "Topic")
        Next
        For Each sService As String In services
            Dim sFile As String = PortFile(sService)
            Directory.CreateDirectory(Path.GetDirectoryName(sFile))
            File.WriteAllText(sFile, sPort)
            m_PortFiles.Add(sFile)
        Next
        Dim acceptor As New Thread(Sub() Accept(server)) With {.IsBackground = True}
        acceptor.Start()
        Print(sName & " ready as " & sRole & " on port " & sPort)

        Dim sLine As String = Console.ReadLine()
        Do While sLine IsNot Nothing AndAlso sLine.Trim() <> "quit"
            Dim words() As String = sLine.Trim().Split(New Char() {" "c}, 3)
            If words(0) = "event" And words.Length >= 2 Then PushEvent(words(1), If(words.Length > 2, words(2), ""))
            sLine = Console.ReadLine()
        Loop
        ' Only port files that still name this instance are removed.
        For Each sFile As String In m_PortFiles
            If File.Exists(sFile) AndAlso File.ReadAllText(sFile) = sPort Then File.Delete(sFile)
        Next
    End Sub

    Private Sub Print(ByVal sLine As String)
        SyncLock m_Listeners
            Console.WriteLine(sLine)
            Console.Out.Flush()
        End SyncLock
    End Sub

    Private Sub PushEvent(ByVal sId As String, ByVal sArg As String)
        Print("event " & sId & " " & sArg)
        SyncLock m_Listeners
            For Each writer As StreamWriter In m_Listeners.ToArray()
                Try
                    writer.WriteLine(JoinFields("EVENT", sId, sArg))
                Catch ex As IOException
                    m_Listeners.Remove(writer)
                End Try
            Next
        End SyncLock
    End Sub

    Private Sub Accept(ByVal server As TcpListener)
        Do
            Dim connection As TcpClient = server.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(connection)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ' One connection: one answer line for each request line, until the other side closes it.
    Private Sub Serve(ByVal connection As TcpClient)
        Dim reader As New StreamReader(connection.GetStream())
        Dim writer As New StreamWriter(connection.GetStream()) With {.AutoFlush = True, .NewLine = vbLf}
        Try
            Dim sLine As String = reader.ReadLine()
            Do While sLine IsNot Nothing
                Dim fields As List(Of String) = SplitFields(sLine)
                fields.AddRange({"", ""})
                Dim sAnswer As String = Nothing
                Select Case fields(0)
                    Case "CONNECT"
                        sAnswer = If(m_Topics.Contains(fields(1)), "OK", "NO")
                    Case "POKE"
                        Call Handle("poke", Left(fields(2), 3), Mid(fields(2), 4))
                        sAnswer = "OK"
                    Case "REQUEST"
                        sAnswer = JoinFields("OK", Handle("request", Left(fields(1), 3), Mid(fields(1), 4)))
                    Case "EXECUTE"
                        sAnswer = JoinFields("OK", Handle("execute", fields(1), fields(2)))
                    Case "OVERRIDE"
                        Print("override " & fields(1))
                        sAnswer = "OK"
                    Case "LISTEN"
                        SyncLock m_Listeners
                            m_Listeners.Add(writer)
                        End SyncLock
                    Case Else
                        sAnswer = "NO"
                End Select
                If sAnswer IsNot Nothing Then writer.WriteLine(sAnswer)
                sLine = reader.ReadLine()
            Loop
        Catch ex As IOException
        End Try
        SyncLock m_Listeners
            m_Listeners.Remove(writer)
        End SyncLock
        connection.Close()
    End Sub

    ' Over DDE the request number is the first three characters of the text, trimmed, and the info
    ' the rest; attached, they come as two fields.
    Private Function Handle(ByVal sRoute As String, ByVal sId As String, ByVal sInfo As String) As String
        Dim lId As Integer = CInt(Val(sId.Trim()))
        Print(sRoute & " " & lId & " " & sInfo)
        SyncLock m_Dispatcher
            Return m_Dispatcher.Dispatch(lId, sInfo)
        End SyncLock
    End Function

End Module
