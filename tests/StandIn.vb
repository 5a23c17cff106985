Imports System.Collections.Generic
Imports System.IO
Imports System.Threading

''' <summary>
''' A stand-in client program (stubs/client) or the example program run by a test: its printed
''' lines are collected, and lines can be typed into it.
''' </summary>
Public NotInheritable Class StandIn
    Implements IDisposable

    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Private ReadOnly m_Process As Process
    Private ReadOnly m_Lines As New List(Of String)

    Private Sub New(ByVal sFile As String, ByVal sArgs As String, ByVal sWorkDir As String)
        Dim info As New ProcessStartInfo(sFile, sArgs) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .WorkingDirectory = sWorkDir}
        m_Process = Process.Start(info)
        AddHandler m_Process.OutputDataReceived, Sub(sender, e)
                                                     If e.Data IsNot Nothing Then SyncLock m_Lines : m_Lines.Add(e.Data) : End SyncLock
                                                 End Sub
        m_Process.BeginOutputReadLine()
    End Sub

    ''' <summary>
    ''' Starts stubs/client under a client's name (welvoliaAuthor, wsAuthor, welvoliaTypist, wsClient)
    ''' and waits until it serves.
    ''' </summary>
    Public Shared Function Client(ByVal sName As String, ParamArray args() As String) As StandIn
        Dim standIn As New StandIn(Path.Combine(Root, "stubs", "client", "bin", "clients", sName & ".exe"), String.Join(" ", args), Root)
        standIn.WaitFor(" ready as ")
        Return standIn
    End Function

    ''' <summary>
    ''' Runs the example program with the arguments in the working directory.
    ''' </summary>
    Public Shared Function Example(ByVal sWorkDir As String, ByVal sArgs As String) As StandIn
        Dim sExe As String = AppDomain.CurrentDomain.BaseDirectory.Replace(Path.Combine(Root, "tests"), Path.Combine(Root, "example"))
        Return New StandIn("mono", """" & Path.Combine(sExe, "example.exe") & """ " & sArgs, sWorkDir)
    End Function

    Public ReadOnly Property Lines() As List(Of String)
        Get
            SyncLock m_Lines
                Return New List(Of String)(m_Lines)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Waits up to ten seconds for a printed line that holds the text, and returns it.
    ''' </summary>
    Public Function WaitFor(ByVal sText As String) As String
        Dim dtEnd As Date = Date.Now.AddSeconds(10)
        Do
            Dim sLine As String = Lines.Find(Function(l) l.Contains(sText))
            If sLine IsNot Nothing Then Return sLine
            If Date.Now > dtEnd Then Throw New TimeoutException("No line with '" & sText & "' in: " & String.Join(" | ", Lines))
            Thread.Sleep(20)
        Loop
    End Function

    ''' <summary>
    ''' Waits (up to thirty seconds) until the program has ended by itself and returns what it printed.
    ''' </summary>
    Public Function Output() As List(Of String)
        If Not m_Process.WaitForExit(30000) Then Throw New TimeoutException("Still running: " & String.Join(" | ", Lines))
        m_Process.WaitForExit()
        Return Lines
    End Function

    Public Sub Type(ByVal sLine As String)
        m_Process.StandardInput.WriteLine(sLine)
        m_Process.StandardInput.Flush()
    End Sub

    ''' <summary>
    ''' Ends the program and waits until it has gone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_Process.HasExited Then m_Process.Kill()
        m_Process.WaitForExit()
    End Sub

End Class
