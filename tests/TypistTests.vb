''' <summary>
''' The Typist through frmRemote's attached interface, against a stand-in welvoliaTypist that each
''' test starts with the general queue 101, 102 and the personal queue 201.
''' </summary>
Public Class TypistTests

    Private Shared Function StartTypist() As StandIn
        Return StandIn.Client("welvoliaTypist", "typist,secret", "general=101,102", "personal=201")
    End Function

    <Fact>
    Public Sub QueueCommandsAndSearchesReturnWhatTheTypistComputed()
        Using typist As StandIn = StartTypist()
            Dim typistDo As New clsWelvoliaTypistDo()
            ' Moving 102 takes it out of the general queue and appends it to the personal one, so
            ' personal is 201, 102 and general is 101. Find next keeps its place per queue, and
            ' the third step, at index 2, is past the end and answers "".
            typistDo.JobMoveToPersonalQueue(102)
            typist.WaitFor("execute 8 102")
            Assert.Equal("201", typistDo.JobFindFirstPersonalQueue)
            Assert.Equal("102", typistDo.JobFindNextPersonalQueue)
            Assert.Equal("", typistDo.JobFindNextPersonalQueue)
            Assert.Equal("101", typistDo.JobFindFirstGeneralQueue)
            Assert.Equal("", typistDo.JobFindServer(102))
            Assert.Equal("102", typistDo.JobFindLocal(102))
        End Using
    End Sub

    <Fact>
    Public Sub JobFieldsAreReadBackAsWritten()
        Using typist As StandIn = StartTypist()
            Dim job As New clsWelvoliaTypistJob()
            job.JobNotes = New String("n"c, 300)
            Assert.Equal(New String("n"c, 254), job.JobNotes)
            job.JobUserField(3) = "ward 7"
            Assert.Equal("ward 7", job.JobUserField(3))
            job.JobStatus = "5"
            job.JobStatus = "12"
            Assert.Equal("5", job.JobStatus)
            job.PlaybuttonImage = -3
            Assert.Equal(3, job.PlaybuttonImage)
            Assert.Equal(-1, job.PlaybackSliderPosition)
            Assert.Equal(2006, job.GetError())
            Assert.DoesNotContain(typist.Lines, Function(l) l.StartsWith("execute 312 12"))
        End Using
    End Sub

    <Fact>
    Public Sub WaitsEndWhenTheTypistReportsOrTimeOut()
        Using typist As StandIn = StartTypist()
            Dim typistDo As New clsWelvoliaTypistDo()
            Assert.True(typistDo.TypistJobStartSelectedAsync(101, False, 5))
            Assert.True(typistDo.JobEndAsync(0, False, 5))
            typist.WaitFor("execute 17 COMPLETE")
            Assert.True(typistDo.RefreshQueue(2, False, 5))
            Assert.True(typistDo.JobStartNextAsync(False, 5))
            Assert.True(typistDo.JobEndAsync(1, False, 5))
            Assert.True(typistDo.HasJobStarted)

            Assert.False(typistDo.RefreshQueue(3, False, 1))
            Assert.Equal(2004, typistDo.GetError())
            Assert.Equal("Request timed out waiting for valid response", typistDo.GetErrorDesc())
        End Using
    End Sub

End Class
