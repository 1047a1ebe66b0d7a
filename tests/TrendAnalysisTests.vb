Public Class TrendAnalysisTests
    Inherits DbTest

    <Fact>
    Public Sub MeanOutsideControlLimitsRaisesTrend2()
        Settings(Station, "PointsOutsideLimitMean", "Y", "TrendsUpMean", "Y", "TrendsRuns", 3)
        Assert.Equal("1/2", Analyse(1, 11.5))
        Assert.Equal("1/2@1", Actions())
        Assert.Equal(Station, Query("select StationNo from CorrectiveAction").Rows(0)(0))
    End Sub

End Class
