''' <summary>
''' Calls the shared modData helpers directly against the test database. They cover the status
''' colour drawn from control limits and a capability index, and the sample standard deviation. They
''' also cover the data-access and SQL-building functions, including whether a database error is
''' swallowed or reaches the caller.
''' </summary>
Public Class ModDataTests
    Inherits DbTest

    <Fact>
    Public Sub ProcessStatusColorFromControlAndCapability()
        Settings(Station, "CpkLimit", 1.33, "PpkLimit", 1.0)
        ' Mean 10 lies within 9 to 11 and range 1 within 0 to 2. A Cpk of 1.5 above the 1.33 limit
        ' gives "G", and 1.0 below it gives "B".
        Assert.Equal("G", ProcessStatusColor(10, 9, 11, 1.5, 0, "Cpk", 1, 0, 2))
        Assert.Equal("B", ProcessStatusColor(10, 9, 11, 1.0, 0, "Cpk", 1, 0, 2))
        ' Mean 12 lies above the upper limit 11. A Ppk of 1.2 over the 1.0 limit gives "Y", and
        ' 0.9 under it gives "R".
        Assert.Equal("Y", ProcessStatusColor(12, 9, 11, 0, 1.2, "Ppk", 3, 0, 2))
        Assert.Equal("R", ProcessStatusColor(12, 9, 11, 0, 0.9, "Ppk", 3, 0, 2))
        ' The lower-case index name "cpk", with both index values given, yields an empty colour.
        Assert.Equal("", ProcessStatusColor(10, 9, 11, 1.5, 1.5, "cpk", 1, 0, 2))
        ' Without a range only the mean decides.
        Assert.Equal("Y", ProcessStatusColor(12, 9, 11, 1.5, 0, "Cpk"))
        ' A limit of 0 stands for 1.66.
        Exec("update XBarSettings set CpkLimit = 0")
        ' With the limit now 1.66, the same Cpk of 1.5 falls below it and gives "B" where it gave
        ' "G" before.
        Assert.Equal("B", ProcessStatusColor(10, 9, 11, 1.5, 0, "Cpk", 1, 0, 2))
    End Sub

    <Fact>
    Public Sub StandardDeviationOfTheSample()
        ' The mean is 4 and the squared deviations sum to 8. Dividing by n - 1 = 2 gives 4, whose
        ' root is 2. A single value gives 0 rather than a division by zero.
        Assert.Equal(2.0, StandardDeviation({2.0, 4.0, 6.0}, 3), 10)
        Assert.Equal(0.0, StandardDeviation({5.0}, 1))
    End Sub

    <Fact>
    Public Sub DataAccess()
        ' Trends is the one table the base class never clears. A max over an empty JobSample comes
        ' back as 0.
        Assert.Equal(28, ExecuteReaderSelectAggFuntion("select count(*) from Trends"))
        Assert.Equal(0, ExecuteReaderSelectAggFuntion("select max(XBar) from JobSample"))
        ExecuteNonQueryForDML("update company set GlobalTrendSetting = 'Y'")
        Assert.Equal("Y", Query("select GlobalTrendSetting from company").Rows(0)(0))
        ' DatasetReturn gives an empty DataSet for a failing query, unlike ExecuteReaderSelect and
        ' ExecuteNonQueryForDML below.
        Assert.Equal(0, DatasetReturn("select * from NoSuchTable").Tables.Count)
        Assert.Equal("12.5", ReplaceCommaByDecimal("12,5"))
        Assert.Equal("'12/15/2026'", ChangeDateFormat(#12/15/2026#))
        Assert.Null(ChangeDateFormat("no date"))
        ' SumXRSDBar doubles a quote in the part code and takes the given number of rows. A
        ' SampleNo bound is appended only when that argument is passed.
        Dim sql = SumXRSDBar(7, "P'1", 5)
        Assert.Contains("partparacode = 'P''1'", sql)
        Assert.Contains("select top 5 ", sql)
        Assert.DoesNotContain("SampleNo>", sql)
        Assert.EndsWith(" And jobsample.SampleNo>3", SumXRSDBar(7, "P1", 5, 3))
        ' Failures reach the caller.
        Assert.ThrowsAny(Of OdbcException)(Function() ExecuteReaderSelect("select * from NoSuchTable"))
        Assert.ThrowsAny(Of OdbcException)(Sub() ExecuteNonQueryForDML("update NoSuchTable set x = 1"))
    End Sub

End Class
