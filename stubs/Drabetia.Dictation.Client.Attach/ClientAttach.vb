' Stand-in for the vendor's attach library: attaches to a running stand-in client (stubs/client)
' registered under a name ("Author" or "Typist") over the loopback protocol in Wire.vb.
Imports System.Net.Sockets

Namespace Drabetia.Dictation.Client.Attach

    Public Class ClientAttach

        Private ReadOnly m_sName As String
        Private ReadOnly m_Reader As StreamReader
        Private ReadOnly m_Writer As StreamWriter

        ''' <summary>
        ''' Raised off the caller's thread, by this object's reader, for each event the client pushes.
        ''' </summary>
        Public Event ClientEvent(ByVal evId As Integer, ByVal arg As String)

        ''' <summary>
        ''' Connects to the running client registered under the name, or throws.
        ''' </summary>
        Public Sub New(ByVal clientName As String)
            m_sName = clientName
            Dim stream As NetworkStream = Connect(clientName).GetStream()
            m_Reader = New StreamReader(stream)
            m_Writer = New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbLf}

            Dim events As NetworkStream = Connect(clientName).GetStream()
            Dim eventWriter As New StreamWriter(events) With {.AutoFlush = True, .NewLine = vbLf}
            eventWriter.WriteLine("LISTEN")
            ReadEvents(New StreamReader(events))
        End Sub

        Public ReadOnly Property MainWindowCaption() As String
            Get
                Return "DrabeTia " & m_sName
            End Get
        End Property

        Public Function Execute(ByVal requestId As Integer, ByVal info As String) As String
            Return Ask("EXECUTE", CStr(requestId), info)
        End Function

        Public Sub OverrideEvents(ByVal mask As Integer)
            Ask("OVERRIDE", CStr(mask))
        End Sub

        Private Function Ask(ByVal ParamArray fields() As String) As String
            SyncLock m_Writer
                m_Writer.WriteLine(JoinFields(fields))
                Dim sAnswer As String = m_Reader.ReadLine()
                If sAnswer Is Nothing Then Throw New IOException("The client " & m_sName & " has gone.")
                Dim answer As List(Of String) = SplitFields(sAnswer)
                If answer(0) <> "OK" Then Throw New IOException("The client " & m_sName & " refused " & fields(0) & ".")
                Return If(answer.Count > 1, answer(1), "")
            End SyncLock
        End Function

        ' Reads the events as they come, off the caller's thread, holding no thread while it waits.
        Private Async Sub ReadEvents(ByVal reader As StreamReader)
            Try
                Dim sLine As String = Await reader.ReadLineAsync().ConfigureAwait(False)
                Do While sLine IsNot Nothing
                    Dim fields As List(Of String) = SplitFields(sLine)
                    If fields(0) = "EVENT" Then RaiseEvent ClientEvent(CInt(fields(1)), fields(2))
                    sLine = Await reader.ReadLineAsync().ConfigureAwait(False)
                Loop
            Catch ex As IOException
                ' The client has gone; no more events come.
            End Try
        End Sub

    End Class

End Namespace
