' The library keeps its state in modules, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TypistErrorTests

    <Fact>
    Public Sub BadArgumentsFailWithError2003()
        Dim typist As New clsWelvoliaTypistDo()

        Assert.False(typist.JobEndAsync(0, False, 0))
        Assert.Equal(2003, typist.GetError())
        Assert.Equal("Argument sMaxWaitTime must be in greater than 0", typist.GetErrorDesc())

        Assert.False(typist.TypistJobStartSelectedAsync(0, False, 5))
        Assert.Equal(2003, typist.GetError())
        Assert.Equal("JobNumber must be greater than 0", typist.GetErrorDesc())
    End Sub

    <Fact>
    Public Sub WithoutAClientReadsGiveTheirDefaults()
        ' With no client, each read gives the default the test expects: "0" for position and
        ' length, CLOSED for the job state, False for a started job and -1 for the slider.
        Assert.Equal("0", New clsWelvoliaAuthorDo().Position)
        Assert.Equal("CLOSED", New clsWelvoliaAuthorJob().JobState)

        Dim typist As New clsWelvoliaTypistDo()
        Dim job As New clsWelvoliaTypistJob()
        Assert.Equal("0", typist.Length)
        Assert.False(typist.HasJobStarted)
        Assert.Equal("CLOSED", job.JobState)
        Assert.Equal(-1, job.PlaybackSliderPosition)
    End Sub

End Class
