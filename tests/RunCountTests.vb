''' <summary>
''' Tests how the job's run counts are carried in its TrendForXBar row from one analysis to the
''' next. It also tests how ResettingOfTrends zeroes those counts in pairs, chosen by trend number.
''' Finally it checks how runs of samples above or below the centre line are counted from JobSample.
''' </summary>
Public Class RunCountTests
    Inherits DbTest

    <Fact>
    Public Sub RunCarriedToTheNextSampleThroughTrendForXBar()
        Settings(Station, "TrendsUpMean", "Y", "TrendsRuns", 3)
        ' Two rising means store an up-mean run of 2. Sample 3 makes it 3, reaching TrendsRuns and
        ' raising trend 4 at level 1.
        Run({10.0, 10.2})
        Assert.Equal("2,0,0,0,0,0,0,0", Counts())
        Assert.Equal("1/4", Analyse(3, 10.4))
        ' Without the stored run a new class counts afresh.
        Exec("delete from TrendForXBar")
        ' With no stored row, only the step from 10.4 to 10.6 is counted. That raises no trend,
        ' and the new row holds 2.
        Assert.Equal("", Analyse(4, 10.6))
        Assert.Equal("2,0,0,0,0,0,0,0", Counts())
    End Sub

    <Fact>
    Public Sub ResettingOfTrendsClearsBothCountsOfThePair()
        ' All eight counts start at 3, and the row's job fields match those NewAnalysis sets.
        Exec("insert into TrendForXBar values ('WO1', ?, 'ST1', ?, 'PN1', 'PC1', 7, 'B1', 'M1', 'P1', '08:30', 3, 3, 3, 3, 3, 3, 3, 3)", #12/1/2026#, #11/30/2026#)
        Dim t = NewAnalysis(1, 10, 1)
        ' Trend 12 zeroes no count. Trends 5, 6, 9 and 10 each zero one pair, in column order:
        ' mean up/down, range up/down, above/below mean, above/below range.
        t.ResettingOfTrends(12)
        Assert.Equal("3,3,3,3,3,3,3,3", Counts())
        t.ResettingOfTrends(5)
        Assert.Equal("0,0,3,3,3,3,3,3", Counts())
        t.ResettingOfTrends(6)
        Assert.Equal("0,0,0,0,3,3,3,3", Counts())
        t.ResettingOfTrends(9)
        Assert.Equal("0,0,0,0,0,0,3,3", Counts())
        t.ResettingOfTrends(10)
        Assert.Equal("0,0,0,0,0,0,0,0", Counts())
    End Sub

    <Fact>
    Public Sub CountOfTheLastSamplesAboveOrBelowTheCentreLine()
        Dim means = {10.1, 9.8, 9.9, 10.2, 10.3}
        Dim ranges = {1.1, 0.8, 0.9, 1.2, 1.3}
        ' Stored last first and read by a table scan: the samples are still taken in their order.
        For i = 4 To 0 Step -1
            Store(i + 1, means(i), ranges(i))
        Next
        ' With index and bitmap scans off, PostgreSQL reads JobSample sequentially, in last-first
        ' storage order. The settings are restored by reset all at the end.
        Exec("set enable_indexscan = off")
        Exec("set enable_bitmapscan = off")
        Dim t = NewAnalysis(5, 10.3, 1.3)
        ' Counting stops at the first sample on the other side.
        Assert.Equal(2S, t.MeanGreaterLessXBar(5, 4, "G"))
        Assert.Equal(2S, t.RangeGreaterLessRBar(5, 4, "G"))
        ' Going back from sample 3, 9.9 and 9.8 lie below and 10.1 stops the count at 2. Going
        ' back from sample 5, the first range, 1.3, is not below 1, so the count is 0.
        Assert.Equal(2S, t.MeanGreaterLessXBar(3, 2, "L"))
        Assert.Equal(2S, t.RangeGreaterLessRBar(3, 2, "L"))
        Assert.Equal(0S, t.RangeGreaterLessRBar(5, 2, "L"))
        Exec("reset all")
    End Sub

End Class
