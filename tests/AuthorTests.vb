Imports System.IO
Imports System.Threading

''' <summary>
''' The Author over DDE, against a stand-in welvoliaAuthor that each test starts. The library keeps
''' its conversation, so each test closes the Author at its end, as a caller does.
''' </summary>
Public Class AuthorTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the test object after every test, so each test ends with an AuthorClose even
    ''' when one of its assertions has failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Call New clsWelvoliaAuthorDo().AuthorClose("")
    End Sub

    <Fact>
    Public Sub CommandsReachTheAuthorAsTheirNumberAndText()
        Using author As StandIn = StandIn.Client("welvoliaAuthor")
            Dim authorDo As New clsWelvoliaAuthorDo()
            authorDo.JobEnd("complete")
            authorDo.JobEnd("later")
            authorDo.NextField()
            author.WaitFor("poke 9 ")
            Assert.Equal({"poke 6 COMPLETE", "poke 9 "}, author.Lines.FindAll(Function(l) l.StartsWith("poke")))
        End Using
    End Sub

    <Fact>
    Public Sub JobFieldsAreReadBackAsWritten()
        Using author As StandIn = StandIn.Client("welvoliaAuthor")
            Dim job As New clsWelvoliaAuthorJob()
            job.JobNotes = "call the ward"
            job.JobUserField(1) = "first"
            job.JobUserField(2) = "second"
            Assert.Equal("call the ward", job.JobNotes)
            Assert.Equal("first", job.JobUserField(1))
            Assert.Equal("second", job.JobUserField(2))
            job.JobPriority = "High"
            Assert.Equal("0", job.JobPriority)
            job.JobPriority = "1"
            Assert.Equal("1", job.JobPriority)
        End Using
    End Sub

    <Fact>
    Public Sub SettersSendTheirValuesInTheAuthorsForm()
        ' The expected pokes: the NOTES lock arrives as 312 "NOT1", the REMARKS lock and user
        ' field 5 send nothing, the banner is joined as "1,Urgent", and a border of "no" becomes
        ' "False".
        Using author As StandIn = StandIn.Client("welvoliaAuthor")
            Dim job As New clsWelvoliaAuthorJob()
            job.LockTextField("NOTES") = "yes"
            job.LockTextField("REMARKS") = "yes"
            job.JobUserField(5) = "out of range"
            job.BannerText("1") = "Urgent"
            job.BannerBorder = "no"
            author.WaitFor("poke 315 ")
            Assert.Equal({"poke 312 NOT1", "poke 314 1,Urgent", "poke 315 False"}, author.Lines.FindAll(Function(l) l.StartsWith("poke")))
        End Using
    End Sub

    <Fact>
    Public Sub AudioPositionIsWhatTheAuthorComputed()
        Using author As StandIn = StandIn.Client("welvoliaAuthor")
            Dim authorDo As New clsWelvoliaAuthorDo()
            authorDo.StartRecording()
            Thread.Sleep(300)
            authorDo.StopRecording()
            Dim lLength As Integer = CInt(authorDo.Length)
            Assert.InRange(lLength, 300, 5000)
            Assert.Equal("100", authorDo.SeekTo(100))
            Assert.Equal("100", authorDo.Position)
            Assert.Equal(CStr(lLength), authorDo.SeekTo(lLength + 100000))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingOrLosingTheAuthorDropsTheConversation()
        Dim authorDo As New clsWelvoliaAuthorDo()
        Using first As StandIn = StandIn.Client("welvoliaAuthor")
            authorDo.AuthorMaximize()
            authorDo.AuthorClose("")
            first.WaitFor("poke 1 WAITFORNOTHING")
        End Using
        Using second As StandIn = StandIn.Client("welvoliaAuthor")
            authorDo.AuthorMinimize()
            second.WaitFor("poke 3 ")
        End Using
        ' The first request after the Author went away fails and drops the conversation.
        Using third As StandIn = StandIn.Client("welvoliaAuthor")
            Assert.Equal("0", authorDo.Position)
            Assert.Equal("0", authorDo.Position)
            third.WaitFor("request 26 ")
        End Using
    End Sub

    <Fact>
    Public Sub TransactionTimeoutIsSharedByAllInstances()
        Dim first As New clsWelvoliaAuthorDo()
        first.TransactionTimeout = 1234
        Try
            Assert.Equal(1234, New clsWelvoliaAuthorDo().TransactionTimeout)
        Finally
            ' The value is shared by every instance, so it is put back to 0 and later tests start
            ' with 0.
            first.TransactionTimeout = 0
        End Try
    End Sub

    <Fact>
    Public Sub TheExampleLogsTheCommandItSent()
        Dim sWorkDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' Under mono on Unix the backslashes are not separators, so this makes one directory
        ' literally named "C:\Temp\Drabetia" inside the work directory. The example's log is read
        ' from there.
        Directory.CreateDirectory(Path.Combine(sWorkDir, "C:\Temp\Drabetia"))
        Using author As StandIn = StandIn.Client("welvoliaAuthor")
            StandIn.Example(sWorkDir, "clsWelvoliaAuthorDo JobEnd leaveopen").Output()
            author.WaitFor("poke 6 LEAVEOPEN")
        End Using
        Dim sLog As String = File.ReadAllText(Path.Combine(sWorkDir, "C:\Temp\Drabetia", "aldaTix.log"))
        Assert.Contains("SendCommand strExeName=Author lngCommand=Job End strData=LEAVEOPEN", sLog)
        Assert.Contains("SendCommand sending DDE transaction cmd=6 (Job End) ,data=LEAVEOPEN", sLog)
    End Sub

End Class
