''' <summary>
''' What runs in a caller's own process: the Author through the attached interface (UsingNetAuthor
''' keeps its answer for the whole process) and client events, through the example program.
''' </summary>
Public Class ClientTests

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
