Public Class TrendAnalysisTests
    Inherits DbTest

    Private Shared ReadOnly Rising As Double() = {10.0, 10.1, 10.2, 10.3, 10.4}

    <Fact>
    Public Sub MeanOutsideControlLimitsRaisesTrend2()
        Settings(Station, "PointsOutsideLimitMean", "Y", "TrendsUpMean", "Y", "TrendsRuns", 3)
        Assert.Equal("1/2", Analyse(1, 11.5))
        Assert.Equal("1/2@1", Actions())
        Assert.Equal(Station, Query("select StationNo from CorrectiveAction").Rows(0)(0))
        ' A quote in the job's fields is stored as it is.
        Store(2, 11.5)
        Dim t = NewAnalysis(2, 11.5, 1)
        t.SetWorkOrderNo = "WO'2"
        Assert.Equal("1/2", Found(t.TrendAnalysis()))
        Assert.True(t.TrendAnalysisSuccess)
        Assert.Equal("WO'2", Query("select WorkOrderNo from CorrectiveAction where SampleNo = 2").Rows(0)(0))
        ' A corrective action that can't be stored fails the analysis.
        Store(3, 11.5)
        t = NewAnalysis(3, 11.5, 1)
        t.SetWorkOrderNo = New String("W"c, 60)
        Assert.Equal("", Found(t.TrendAnalysis()))
        Assert.False(t.TrendAnalysisSuccess)
    End Sub

    <Fact>
    Public Sub PointsOutsideLimits()
        Settings(Station, "PointsOutsideLimitMean", "Y")
        ' Outside the specification limits: trend 1 at level 2; the range is then not checked.
        Assert.Equal("2/1", Analyse(1, 12.5, 2.5))
        Assert.Equal("1/3", Analyse(2, 10, 2.5))
        ' A reading already taken keeps 2 and 3 out of the array but records them, and records
        ' no other trend.
        Dim taken As Action(Of ClsTrendAnalysis) = Sub(t) t.ReadingTaken = True
        Assert.Equal("", Analyse(3, 11.5, 1, taken))
        Assert.Equal("", Analyse(4, 12.5, 1, taken))
        ' The "PCT" chart records nothing.
        Assert.Equal("1/2", Analyse(5, 11.5, 1, Sub(t) t.CurrentChart = "PCT"))
        Assert.Equal("2/1@1 1/3@2 1/2@3", Actions())
    End Sub

    <Fact>
    Public Sub RisingAndFallingRunsOfMeans()
        Settings(Station, "TrendsUpMean", "Y", "TrendsDownMean", "Y", "TrendsUpMeanLevel2", "Y", "TrendsRuns", 3, "TrendsRunsLevel2", 5)
        Assert.Equal("||1/4||2/4||1/5", Run({10.0, 10.1, 10.2, 10.3, 10.4, 10.3, 10.2}))
        Assert.Equal("0,1,2,3,4,5,", Query("select TrendSampleNos from CorrectiveAction where Levels = 2").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub RisingAndFallingRunsOfRanges()
        Settings(Station, "TrendsUpRange", "Y", "TrendsDownRange", "Y", "TrendsUpRangeLevel2", "Y", "TrendsRuns", 3, "TrendsRunsLevel2", 5)
        Assert.Equal("||1/6||2/6||1/7", Run({10, 10, 10, 10, 10, 10, 10}, {0.5, 0.7, 0.9, 1.1, 1.3, 1.1, 0.9}))
        Assert.Equal("1/6@3 2/6@5 1/7@7", Actions())
    End Sub

    <Fact>
    Public Sub RunsAboveAndBelowTheCentreLine()
        Dim flags As Object() = {"GreaterThanMean", "Y", "LessThanMean", "Y", "GreaterThanMeanRange", "Y", "LessThanMeanRange", "Y", "Runs", 4}
        Settings(Station, flags)
        Assert.Equal("||||1/8 1/10|||||1/9 1/11",
                     Run({10.1, 10.2, 10.1, 10.2, 10.1, 9.9, 9.8, 9.9, 9.8, 9.9}, {1.1, 1.2, 1.1, 1.2, 1.1, 0.9, 0.8, 0.9, 0.8, 0.9}))
        Assert.Equal("1,2,3,4,5,", Query("select TrendSampleNos from CorrectiveAction where Trend = 8").Rows(0)(0))
        ' ReCalcLimitAfterSamples holds the rules back until that sample number.
        Restart(flags)
        Assert.Equal("|||||||||1/8", Run({10.1, 10.2, 10.1, 10.2, 10.1, 10.2, 10.1, 10.2, 10.1, 10.2}, Nothing, Sub(t) t.SetReCalcLimitAfterSamples = 6))
    End Sub

    <Fact>
    Public Sub MiddleThird()
        Settings(Station, "MiddleThirdMean", "Y")
        Assert.Equal("|||1/12", Run({10, 10.1, 9.9, 10}))
        Restart("MiddleThirdRange", "Y")
        Assert.Equal("|||1/13", Run({10.5, 10.5, 10.5, 10.5}, {1, 1.1, 0.9, 1}))
    End Sub

    <Fact>
    Public Sub ZonesOfMeans()
        Settings(Station, "ZoneAMean", "Y")
        Assert.Equal("|1/18|1/18|1/18 1/19", Run({10.9, 10.9, 9.1, 9.1}))
        Restart("ZoneBMean", "Y")
        Assert.Equal("|||1/16|1/16|1/16|1/16|1/16 1/17", Run({10.5, 10.5, 10.5, 10.5, 9.5, 9.5, 9.5, 9.5}))
        Restart("ZoneCMean", "Y")
        Assert.Equal("|||||||1/14||||||||1/15", Run({10.1, 10.1, 10.1, 10.1, 10.1, 10.1, 10.1, 10.1, 9.9, 9.9, 9.9, 9.9, 9.9, 9.9, 9.9, 9.9}))
    End Sub

    <Fact>
    Public Sub ZonesOfRanges()
        Dim tens As Double() = {10, 10, 10, 10, 10, 10, 10, 10, 10, 10}
        ' A zone trend keeps its own column: the Cpk trend after it does not overwrite it.
        Settings(Station, "ZoneARange", "Y", "RaisePpkTrend", "Y", "CpkLimit", 1.33, "PpkLimit", 1.33)
        Assert.Equal("|1/24 1/28|1/24 1/28|1/28|1/28|1/25 1/28", Run(tens.Take(6).ToArray(), {1.9, 1.9, 0.1, 0.1, 0.1, 0.1}, Sub(t) t.SetCpkValue = 1))
        Restart("ZoneBRange", "Y")
        Assert.Equal("||1/22|1/22|1/22||||1/23", Run(tens.Take(9).ToArray(), {1.5, 1.5, 1.5, 0.5, 0.5, 0.5, 0.5, 0.5, 0.5}))
        Restart("ZoneCRange", "Y")
        Assert.Equal("||||||1/20", Run(tens.Take(7).ToArray(), {1.1, 1.1, 1.1, 1.1, 1.1, 1.1, 1.1}))
        Restart("ZoneCRange", "Y")
        Assert.Equal("|||||||||1/21", Run(tens, {0.9, 0.9, 0.9, 0.9, 0.9, 0.9, 0.9, 0.9, 0.9, 0.9}))
        ' From ten samples on, the last seven above the centre line still raise trend 20.
        Restart("ZoneCRange", "Y")
        Assert.Equal("|||||||||1/20", Run(tens, {0.9, 0.9, 0.9, 1.1, 1.1, 1.1, 1.1, 1.1, 1.1, 1.1}))
    End Sub

    <Fact>
    Public Sub PpkAndCpk()
        Dim flags As Object() = {"RaisePpkTrend", "Y", "PpkLimit", 1.33, "CpkLimit", 1.33, "TrendsUpMean", "Y", "TrendsRuns", 1}
        Settings(Station, flags)
        ' With 100% sampling only the Ppk rule runs.
        Assert.Equal("1/26|1/26", Run({10, 11.5}, Nothing, Sub(t)
                                                               t.SetSample100Percent = "Y"
                                                               t.SetPpkValue = 1
                                                           End Sub))
        Restart(flags)
        Assert.Equal("|1/2 1/4 1/28", Run({10, 11.5}, Nothing, Sub(t) t.SetCpkValue = 1))
    End Sub

    <Fact>
    Public Sub StationSettings()
        ' No XBarSettings row: the limits are cleared and the analysis fails, raising nothing.
        Assert.Equal("|||", Run(Rising.Take(3).Concat({11.5}).ToArray()))
        Dim t = NewAnalysis(4, 11.5, 1)
        t.TrendAnalysis()
        Assert.False(t.TrendAnalysisSuccess)
        ' A row with every rule off fails too, after the outside-limit check.
        Settings(Station)
        t = NewAnalysis(4, 11.5, 1)
        Assert.Equal("1/2", Found(t.TrendAnalysis()))
        Assert.False(t.TrendAnalysisSuccess)
        ' GlobalTrendSetting "Y" takes the settings of the server's station.
        Restart()
        Exec("delete from XBarSettings")
        Exec("update company set GlobalTrendSetting = 'Y'")
        ' Its runs of two are reached on sample 2: the first sample of a job raises no run trend.
        Settings("SERVER", "TrendsUpMean", "Y", "TrendsRuns", 1)
        Assert.Equal("|1/4", Run(Rising.Take(2).ToArray()))
        ' A LocalHostName set on the class is the station of its corrective actions.
        Assert.Equal("1/2", Analyse(3, 8.5, 1, Sub(c) c.LocalHostName = "ST9"))
        Assert.Equal("ST1 ST9", String.Join(" ", Query("select StationNo from CorrectiveAction order by SampleNo").Rows.Cast(Of DataRow).Select(Function(r) r(0))))
        ' A run length or a stored run count with no value fails the analysis.
        Restart("TrendsUpMean", "Y")
        Exec("alter table XBarSettings alter column Runs drop not null")
        Exec("alter table TrendForXBar alter column UpMeanRuns drop not null")
        Try
            Exec("update XBarSettings set Runs = null")
            t = NewAnalysis(1, 10, 1)
            t.TrendAnalysis()
            Assert.False(t.TrendAnalysisSuccess)
            Exec("update XBarSettings set Runs = 0")
            Exec("insert into TrendForXBar values ('WO1', ?, 'ST1', ?, 'PN1', 'PC1', 7, 'B1', 'M1', 'P1', '08:30', null, 0, 0, 0, 0, 0, 0, 0)", #12/1/2026#, #11/30/2026#)
            t = NewAnalysis(1, 10, 1)
            t.TrendAnalysis()
            Assert.False(t.TrendAnalysisSuccess)
        Finally
            Dispose()
            Exec("alter table XBarSettings alter column Runs set not null")
            Exec("alter table TrendForXBar alter column UpMeanRuns set not null")
        End Try
    End Sub

End Class
