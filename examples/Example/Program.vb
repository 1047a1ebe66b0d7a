''' <summary>
''' Plays the caller of SaveReadings for one job: each line of the readings file is a sample,
''' stored in JobSample, analysed by ClsTrendAnalysis and shown to the operator.
''' </summary>
Module Program

    ''' <summary>
    ''' The one shared connection is built from the SAVEREADINGS_ODBC environment variable and is
    ''' used by every insert below.
    ''' </summary>
    Sub Main(args As String())
        gblConnectionStr = Environment.GetEnvironmentVariable("SAVEREADINGS_ODBC")
        gblCnn = New OdbcConnection(gblConnectionStr)
        gblLocalHostName = "EXAMPLE"
        gblServerName = "EXAMPLE"
        Dim measure As New Form With {.Text = "Measure"}
        Dim sampleNo = 0

        ' The first argument, when given, replaces the default readings path. Each non-blank line
        ' is one sample of comma-separated readings. The readings are parsed with the invariant
        ' culture, so the decimal point is always '.', and a field that is not a number throws and
        ' ends the run.
        For Each line In IO.File.ReadAllLines(If(args.Length > 0, args(0), "examples/readings.csv"))
            If line.Trim() = "" Then Continue For
            Dim readings = line.Split(","c).Select(Function(r) Double.Parse(r, Globalization.CultureInfo.InvariantCulture)).ToArray()
            sampleNo += 1
            ' Example: readings 10.1, 10.4 and 9.9 give an x-bar of 10.133 and a range of 0.5.
            Dim xBar = readings.Average()
            Dim range = readings.Max() - readings.Min()
            Dim deviation = StandardDeviation(readings, readings.Length)

            ' The connection is opened on the first sample and then reused for every later sample.
            If gblCnn.State <> ConnectionState.Open Then gblCnn.Open()
            Using cmd As New OdbcCommand("insert into JobSample (JobSerialNo, MachineNo, PartParaCode, SampleNo, XBar, SampleRange, StdDeviation, HomogenizationInd) values (?, ?, ?, ?, ?, ?, ?, ?)", gblCnn)
                For Each value In New Object() {1001, "M1", "DIA-01", sampleNo, xBar, range, deviation, "N"}
                    ' ODBC binds parameters by position to the question marks, so the array order
                    ' must follow the column list. The names p0 to p7 only keep each parameter
                    ' distinct.
                    cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, value)
                Next
                cmd.ExecuteNonQuery()
            End Using

            ' The job fields and limits are fixed. Every sample is judged against a mean centre of
            ' 10 with limits 9 and 11, and a range centre of 1 with limits 0 and 2.
            Dim analysis As New ClsTrendAnalysis With {
                .SetJobSrNo = 1001, .SetWorkOrderNo = "WO-2026-118", .SetWorkOrderDate = #12/14/2026#,
                .SetPartNo = "SHAFT-20", .SetProcessCode = "TURN", .SetMachineNo = "M1", .SetPartParameterCode = "DIA-01",
                .SetBatchNo = "B7", .SetJobStartDate = #12/15/2026#, .SetJobStartTime = "08.00",
                .SetSampleNo = sampleNo, .SetMean = xBar, .SetRange = range, .SetSampleCount = sampleNo,
                .SetUCLx = 11, .SetLCLx = 9, .SetCenterMean = 10, .SetUSL = 12, .SetLSL = 8,
                .SetUCLr = 2, .SetLCLr = 0, .SetCenterRange = 1, .SetPrecision = 3,
                .SetSample100Percent = "N", .SetManned = "True"}
            Dim trends = analysis.TrendAnalysis()

            Dim found As New List(Of String)
            ' Row 0 of the result holds the level and row 1 the trend id. Columns with id 0 are
            ' skipped, so a level-1 trend 8 prints as 1/8.
            For i = 0 To trends.GetUpperBound(1)
                If trends(1, i) <> 0 Then found.Add(trends(0, i) & "/" & trends(1, i))
            Next
            Console.WriteLine("sample {0}: x-bar {1:0.000} range {2:0.000} sd {3:0.000} trends {4}",
                              sampleNo, xBar, range, deviation, If(found.Count = 0, "-", String.Join(" ", found)))
            analysis.RaisingOfTrendMessage(trends, measure)
        Next
    End Sub

End Module
