<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points modData at the test database as a caller does, with a company row, and clears every
''' table but Trends afterwards. Job 7 on machine M1, part parameter P1, at station ST1.
''' </summary>
Public MustInherit Class DbTest
    Implements IDisposable

    Protected Const Station As String = "ST1"

    Protected Sub New()
        gblConnectionStr = Environment.GetEnvironmentVariable("SAVEREADINGS_ODBC")
        If gblCnn Is Nothing Then gblCnn = New OdbcConnection(gblConnectionStr)
        gblLocalHostName = Station
        gblServerName = "SERVER"
        Exec("insert into company (GlobalTrendSetting) values ('N')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t In {"company", "XBarSettings", "JobSample", "TrendForXBar", "CorrectiveAction"}
            Exec("delete from " & t)
        Next
    End Sub

    Protected Shared Function Command(sql As String, values() As Object) As OdbcCommand
        If gblCnn.State <> ConnectionState.Open Then gblCnn.Open()
        Dim cmd As New OdbcCommand(sql, gblCnn)
        For Each v In values
            cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, v)
        Next
        Return cmd
    End Function

    Protected Shared Sub Exec(sql As String, ParamArray values() As Object)
        Using cmd = Command(sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
        Dim table As New DataTable
        Using cmd = Command(sql, values), adapter As New OdbcDataAdapter(cmd)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>The XBarSettings row of a station: column names and values in pairs.</summary>
    Protected Shared Sub Settings(station As String, ParamArray pairs() As Object)
        Exec("insert into XBarSettings (StationNo) values (?)", station)
        For i = 0 To pairs.Length - 1 Step 2
            Exec("update XBarSettings set " & pairs(i) & " = ? where StationNo = ?", pairs(i + 1), station)
        Next
    End Sub

    Protected Shared Sub Store(sampleNo As Integer, mean As Double, Optional range As Double = 1)
        Exec("insert into JobSample (JobSerialNo, MachineNo, PartParaCode, SampleNo, XBar, SampleRange, StdDeviation) values (7, 'M1', 'P1', ?, ?, ?, 0)", sampleNo, mean, range)
    End Sub

    ''' <summary>A class set up for sample n of the job: mean limits 9 to 11 about 10,
    ''' specification 8 to 12, range limits 0 to 2 about 1.</summary>
    Friend Shared Function NewAnalysis(sampleNo As Integer, mean As Double, range As Double) As ClsTrendAnalysis
        Dim t As New ClsTrendAnalysis
        t.SetJobSrNo = 7 : t.SetMachineNo = "M1" : t.SetPartParameterCode = "P1"
        t.SetWorkOrderNo = "WO1" : t.SetPartNo = "PN1" : t.SetProcessCode = "PC1" : t.SetBatchNo = "B1"
        t.SetJobStartDate = #12/1/2026# : t.SetWorkOrderDate = #11/30/2026# : t.SetJobStartTime = "08.30"
        t.SetSampleNo = sampleNo : t.SetMean = mean : t.SetRange = range : t.SetSampleCount = sampleNo
        t.SetUCLx = 11 : t.SetLCLx = 9 : t.SetCenterMean = 10 : t.SetUSL = 12 : t.SetLSL = 8
        t.SetUCLr = 2 : t.SetLCLr = 0 : t.SetCenterRange = 1 : t.SetPrecision = 2
        t.SetSample100Percent = "N" : t.SetManned = "False"
        Return t
    End Function

    ''' <summary>Stores sample n, analyses it and gives the trends found as "level/id" pairs.</summary>
    Friend Shared Function Analyse(sampleNo As Integer, mean As Double, Optional range As Double = 1,
                                      Optional setUp As Action(Of ClsTrendAnalysis) = Nothing) As String
        Store(sampleNo, mean, range)
        Dim t = NewAnalysis(sampleNo, mean, range)
        If setUp IsNot Nothing Then setUp(t)
        Return Found(t.TrendAnalysis())
    End Function

    ''' <summary>Stores and analyses samples 1, 2, ... in turn, giving what each found, split by "|".</summary>
    Friend Shared Function Run(means As Double(), Optional ranges As Double() = Nothing,
                               Optional setUp As Action(Of ClsTrendAnalysis) = Nothing) As String
        Dim found As New List(Of String)
        For i = 0 To means.Length - 1
            found.Add(Analyse(i + 1, means(i), If(ranges Is Nothing, 1, ranges(i)), setUp))
        Next
        Return String.Join("|", found)
    End Function

    ''' <summary>Clears the tables and starts again with the company row and these settings.</summary>
    Protected Sub Restart(ParamArray pairs() As Object)
        Dispose()
        Exec("insert into company (GlobalTrendSetting) values ('N')")
        Settings(Station, pairs)
    End Sub

    ''' <summary>The eight run counts of the job's TrendForXBar row.</summary>
    Protected Shared Function Counts() As String
        Dim t = Query("select UpMeanRuns, DownMeanRuns, UpRangeRuns, DownRangeRuns, GreaterThanMeanRuns, LessThanMeansRuns, GreaterThanRangeRuns, LessThanRangeRuns from TrendForXBar")
        Return If(t.Rows.Count = 0, "", String.Join(",", t.Rows(0).ItemArray))
    End Function

    ''' <summary>Runs the action and closes each message box it shows, giving their texts.</summary>
    Protected Shared Function Boxes(action As Action, Optional measure As Form = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot measure).ToList()
                        texts.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                        f.Close()
                    Next
                End Sub
            timer.Start()
            action()
            timer.Stop()
        End Using
        Return texts
    End Function

    Protected Shared Function Found(arr As Integer(,)) As String
        Dim s As New List(Of String)
        For i = 0 To arr.GetUpperBound(1)
            If arr(1, i) <> 0 Then s.Add(arr(0, i) & "/" & arr(1, i))
        Next
        Return String.Join(" ", s)
    End Function

    ''' <summary>The CorrectiveAction rows as "level/id@sample", in order of insertion.</summary>
    Protected Shared Function Actions() As String
        Dim s As New List(Of String)
        For Each r As DataRow In Query("select Levels, Trend, SampleNo from CorrectiveAction order by ctid").Rows
            s.Add(r("Levels") & "/" & r("Trend") & "@" & r("SampleNo"))
        Next
        Return String.Join(" ", s)
    End Function

End Class
