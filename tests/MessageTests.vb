''' <summary>
''' Tests the step that follows an analysis. Trends found for a sample are raised as message boxes,
''' which the Boxes helper closes and collects in order. Raising them is expected to zero the job's
''' stored run counts. A second test checks that a customised message is shown only on a manned
''' station, and only for one of the two codes tried.
''' </summary>
Public Class MessageTests
    Inherits DbTest

    <Fact>
    Public Sub RaisingOfTrendMessageShowsEachTrendAndActsOnIt()
        Settings(Station, "TrendsUpMean", "Y", "TrendsUpMeanLevel2", "Y", "TrendsRuns", 3, "TrendsRunsLevel2", 5,
                 "MiddleThirdMean", "Y", "LevelTwoMandatory", "Y")
        ' Four rising means build an up-mean run, and sample 5 lengthens it to 5, which is the
        ' level 2 run length set above.
        Run({10.0, 10.1, 10.2, 10.3})
        Store(5, 10.4)
        Dim t = NewAnalysis(5, 10.4, 1)
        Dim trends = t.TrendAnalysis()
        Assert.Equal("2/4 1/12", Found(trends))
        Assert.Equal("5,0,0,0,0,0,0,0", Counts())
        ' The form is passed both to the message call and to Boxes, so Boxes leaves it open and
        ' closes only the message boxes.
        Using measure As New Form
            Assert.Equal({"P1: Level - 2 - Rising run of means", "P1: Means in the middle third"},
                         Boxes(Sub() t.RaisingOfTrendMessage(trends, measure), measure))
            ' A mandatory level 2 trend leaves the measuring form disabled.
            Assert.False(measure.Enabled)
        End Using
        ' After the messages are raised, every run count of the job is expected to be back at
        ' zero.
        Assert.Equal("0,0,0,0,0,0,0,0", Counts())
    End Sub

    <Fact>
    Public Sub CustomisedMessageOnAMannedStation()
        Dim manned = NewAnalysis(1, 10, 1)
        manned.SetManned = "True"
        ' Code 27 on a manned class shows the text after a fixed prefix. Code 2 shows nothing, and
        ' the unmanned class from NewAnalysis shows nothing even for 27.
        Assert.Equal({"Message for the operator: check the gauge"}, Boxes(Sub() manned.CustomisedMessage(27, "check the gauge")))
        Assert.Empty(Boxes(Sub() manned.CustomisedMessage(2, "check the gauge")))
        Dim unmanned = NewAnalysis(1, 10, 1)
        Assert.Empty(Boxes(Sub() unmanned.CustomisedMessage(27, "check the gauge")))
    End Sub

End Class
