Imports System.IO

''' <summary>
''' What runs in a caller's own process: the Author through the attached interface (UsingNetAuthor
''' keeps its answer for the whole process), client events and the start methods, through the
''' example program.
''' </summary>
Public Class ClientTests

    <Fact>
    Public Sub StartDisplayStartsInTheWindowStateItIsGiven()
        Dim sWorkDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(sWorkDir, "C:\Temp\Drabetia"))
        StandIn.Example(sWorkDir, "clsWelvoliaAuthorDo AuthorStartDisplay welvoliaAuthor.exe user secret 0").Output()
        StandIn.Example(sWorkDir, "clsWelvoliaTypistDo TypistStartDisplay welvoliaTypist.exe user secret 0").Output()
        Dim sLog As String = File.ReadAllText(Path.Combine(sWorkDir, "C:\Temp\Drabetia", "aldaTix.log"))
        Assert.Contains("strExeName=welvoliaAuthor.exe strUserId=user lngState=0", sLog)
        Assert.Contains("strExeName=welvoliaTypist.exe strUserId=user lngState=0", sLog)
    End Sub

    <Fact>
    Public Sub TheAuthorBesideTheAttachLibraryIsDrivenThroughIt()
        Using author As StandIn = StandIn.Client("wsAuthor")
            StandIn.Example(".", "clsWelvoliaAuthorDo JobEnd complete").Output()
            author.WaitFor("execute 6 COMPLETE")
            Assert.DoesNotContain(author.Lines, Function(l) l.StartsWith("poke"))
        End Using
    End Sub

    <Fact>
    Public Sub ListenersHearTheClientGoComeBackAndReportWindows()
        Using listener As StandIn = StandIn.Example(".", "listen 1")
            Using author As StandIn = StandIn.Client("welvoliaAuthor")
                ' Attaching makes the listener send an override of 0. A typed "event 3 …" is
                ' pushed to attached listeners as an EVENT line, which the listener reports as a
                ' job window opened.
                listener.WaitFor("listening for client type 1: 0")
                author.WaitFor("override 0")
                author.Type("event 3 ward round")
                listener.WaitFor("AuthorJobWindowOpened ward round")
            End Using
            listener.WaitFor("AuthorEventsStopped ")
            Using author As StandIn = StandIn.Client("welvoliaAuthor")
                listener.WaitFor("AuthorEventsStarted ")
                author.Type("event 6 typist gone")
                listener.WaitFor("AuthorTypistWindowClosed typist gone")
                StandIn.Example(".", "clsWelvoliaEvents OverrideEvents = 5").Output()
                author.WaitFor("override 5")
            End Using
        End Using
    End Sub

End Class
