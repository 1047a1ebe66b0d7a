' Saves run counters for one job into the TrendForXBar table, using one row per job key. Each save
' method builds an eleven-column key from class fields: work order, both dates, the local host
' name as station, part, process, job serial, batch, machine, parameter code and start time. It
' selects with that key, then updates its own two counter columns if a row exists, or inserts the
' key with those two columns if none does. The first save for a key creates the row, and the later
' saves, in any order, fill in their own column pairs on it. InitializeZone separately clears the
' zone counters.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class ClsTrendAnalysis
    
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal without ending it
    ''' early. For example, AB'C becomes AB''C. An empty string comes back empty.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Writes UpMeanRuns and DownMeanRuns for the current job. It updates the row if one exists and
    ''' inserts one otherwise. The key fields and counters must be set before the call. It always
    ''' returns Nothing. Any exception is passed on to the caller.
    ''' </summary>
    Public Function TrendUpDownMeanRuns()

        Try
            ' The function declares no return type, so it returns Object. Setting the result to
            ' Nothing first makes every normal exit return Nothing.
            TrendUpDownMeanRuns = Nothing
            Dim lc_Query As String
            Dim lc_QueryUpdate As String

            ' The lookup uses the same eleven key columns as the WHERE clause of the update below,
            ' so a row found here is the row the update changes. ChangeDateFormat results are
            ' placed without quotes, so that helper's string must carry any delimiters the date
            ' needs. Trim turns the numeric job serial into plain digits, so 42 becomes 42 with no
            ' padding.
            lc_Query = "Select *  from TrendForXBar where  WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime =  '" & EscapeSqlText(s_lclJobStartTime) & "'"
            ' The dataset is kept in a class field. Only the row count of its first table is read
            ' here.
            DsUpMeanRuns = DatasetReturn(lc_Query)

            ' Any count above zero picks the update. If several rows share the key, the update
            ' changes all of them and no further row is inserted.
            If DsUpMeanRuns.Tables(0).Rows.Count > 0 Then
                lc_QueryUpdate = "Update TrendForXBar SET UpMeanRuns =" & Trim(i_lclTrendsRuns) & ",DownMeanRuns =" & Trim(i_lclTrendsRunsDown) & " Where WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            Else
                ' The new row gets only the key and this pair of counters. Its other counter
                ' columns take whatever the table defines for them until the other save methods
                ' update them.
                lc_QueryUpdate = "Insert into TrendForXBar (WorkOrderNo,JobStartDate,StationNo," & "WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime," & "UpMeanRuns,DownMeanRuns) values ('" & EscapeSqlText(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & "," & "'" & EscapeSqlText(Trim(s_lclPartNo)) & "', '" & EscapeSqlText(Trim(s_lclProcessCode)) & "'," & Trim(l_lclJobSrNo) & ",'" & EscapeSqlText(Trim(s_lclBatchNo)) & "','" & EscapeSqlText(Trim(s_lclMachineNo)) & "', '" & EscapeSqlText(Trim(s_lclPartParaCode)) & "','" & EscapeSqlText(Trim(s_lclJobStartTime)) & "'," & Trim(i_lclTrendsRuns) & "," & i_lclTrendsRunsDown & ")"
            End If
            ' The select and this write are separate calls, so the choice between update and
            ' insert rests on what the table held when the select ran.
            ExecuteNonQueryForDML(lc_QueryUpdate)
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so the
            ' caller sees the database error unchanged.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same lookup-then-update-or-insert pattern as TrendUpDownMeanRuns, but it writes UpRangeRuns
    ''' and DownRangeRuns. It always returns Nothing, and any exception is passed on.
    ''' </summary>
    Public Function TrendUpDownRangeRuns()
        Try
            TrendUpDownRangeRuns = Nothing
            Dim lc_Query As String
            Dim lc_QueryUpdate As String
            ' This key string matches the one in TrendUpDownMeanRuns field for field. A row
            ' created by either method is therefore found here and updated, not inserted again.
            lc_Query = "Select *  from TrendForXBar where  WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            DsUpRangeRuns = DatasetReturn(lc_Query)

            ' The row count picks the statement as in TrendUpDownMeanRuns. Here
            ' i_lclTrendsRunsRange and i_lclTrendsDownRange are written instead of the mean
            ' counters.
            If DsUpRangeRuns.Tables(0).Rows.Count > 0 Then
                lc_QueryUpdate = "Update TrendForXBar SET UpRangeRuns =" & Trim(i_lclTrendsRunsRange) & ",DownRangeRuns =" & Trim(i_lclTrendsDownRange) & " Where WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            Else
                ' A new row created here holds only the key and the two range-run counters. Later
                ' mean or above/below saves fill in the rest by update.
                lc_QueryUpdate = "Insert into TrendForXBar(WorkOrderNo,JobStartDate,StationNo," & "WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime," & "UpRangeRuns,DownRangeRuns) values ('" & EscapeSqlText(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & EscapeSqlText(Trim(s_lclPartNo)) & "','" & EscapeSqlText(Trim(s_lclProcessCode)) & "', '" & Trim(l_lclJobSrNo) & "','" & EscapeSqlText(Trim(s_lclBatchNo)) & "','" & EscapeSqlText(Trim(s_lclMachineNo)) & "','" & EscapeSqlText(Trim(s_lclPartParaCode)) & "', '" & EscapeSqlText(Trim(s_lclJobStartTime)) & "'," & Trim(i_lclTrendsRunsRange) & "," & i_lclTrendsDownRange & ")"
            End If

            ' Executes either the update or the insert built above. Any database error surfaces in
            ' the Catch and is rethrown.
            ExecuteNonQueryForDML(lc_QueryUpdate)

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Saves the counts of runs above and below the mean into GreaterThanMeanRuns and
    ''' LessThanMeansRuns. It uses the same key and the same update-or-insert rule as the other
    ''' methods. Any exception is passed on.
    ''' </summary>
    Private Sub GreaterLessthanMean()
        Try
            Dim lc_QueryUpdate As String
            Dim lc_Query As String
            ' The lookup is the same eleven-column key again, so all four save methods read and
            ' write the same row for a job.
            lc_Query = "Select *  from TrendForXBar where  WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            DsGreaterLessThan = DatasetReturn(lc_Query)

            ' An existing row gets only GreaterThanMeanRuns and LessThanMeansRuns changed, and its
            ' other counters keep their values.
            If DsGreaterLessThan.Tables(0).Rows.Count > 0 Then
                lc_QueryUpdate = "Update TrendForXBar SET GreaterThanMeanRuns =" & Trim(i_lclGreaterThanMean) & ",LessThanMeansRuns =" & Trim(i_lclLessThanMean) & " Where WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate =" & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate =" & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            Else
                ' The insert lists the key columns in the same order as the other inserts,
                ' followed by the two above/below-mean counters.
                lc_QueryUpdate = "Insert into TrendForXBar(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo," & "ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,GreaterThanMeanRuns,LessThanMeansRuns) " & "values ('" & EscapeSqlText(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & ",'" & EscapeSqlText(Trim(s_lclPartNo)) & "','" & EscapeSqlText(Trim(s_lclProcessCode)) & "', '" & Trim(l_lclJobSrNo) & "','" & EscapeSqlText(Trim(s_lclBatchNo)) & "','" & EscapeSqlText(Trim(s_lclMachineNo)) & "','" & EscapeSqlText(Trim(s_lclPartParaCode)) & "', '" & EscapeSqlText(Trim(s_lclJobStartTime)) & "'," & Trim(i_lclGreaterThanMean) & "," & i_lclLessThanMean & ")"
            End If
            ' Only one statement runs per call. Nothing is returned, and failures propagate
            ' through the rethrow below.
            ExecuteNonQueryForDML(lc_QueryUpdate)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Saves the counts of runs above and below the range into GreaterThanRangeRuns and
    ''' LessThanRangeRuns. It uses the same key and the same update-or-insert rule. Any exception is
    ''' passed on.
    ''' </summary>
    Private Sub GreaterLessthanRange()
        Try
            Dim lc_QueryUpdate As String
            Dim lc_Query As String
            ' The key is the same as in the other three save methods. A row may already exist from
            ' any one of them.
            lc_Query = "Select *  from TrendForXBar where  WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            DsGreaterLessThanRange = DatasetReturn(lc_Query)

            ' Update or insert is decided by row count as above, this time for
            ' GreaterThanRangeRuns and LessThanRangeRuns.
            If DsGreaterLessThanRange.Tables(0).Rows.Count > 0 Then
                lc_QueryUpdate = "Update TrendForXBar SET GreaterThanRangeRuns =" & Trim(i_lclGreaterThanRange) & ",LessThanRangeRuns =" & Trim(i_lclLessThanRange) & " Where WorkOrderNo = '" & EscapeSqlText(s_lclWorkorderNo) & "' and  JobStartDate = " & ChangeDateFormat(d_lclJobStartDate) & " and  StationNo = '" & gblLocalHostName & "' and  WorkOrderDate = " & ChangeDateFormat(d_lclWorkOrderDate) & " and  PartNo = '" & EscapeSqlText(s_lclPartNo) & "' and ProcessCode = '" & EscapeSqlText(s_lclProcessCode) & "' and  JobSerialno = " & Trim(l_lclJobSrNo) & " and  BatchNo = '" & EscapeSqlText(s_lclBatchNo) & "' and MachineNo = '" & EscapeSqlText(s_lclMachineNo) & "' and PartParaCode = '" & EscapeSqlText(s_lclPartParaCode) & "' and  JobStartTime = '" & EscapeSqlText(s_lclJobStartTime) & "'"
            Else
                ' The insert builds a new row from the key and the two above/below-range counters.
                ' The remaining counter columns are left to the table.
                lc_QueryUpdate = "Insert into TrendForXBar (WorkOrderNo,JobStartDate,StationNo," & "WorkOrderDate,PartNo,ProcessCode,JobSerialno,BatchNo,MachineNo,PartParaCode, JobStartTime," & "GreaterThanRangeRuns,LessThanRangeRuns) values ('" & EscapeSqlText(Trim(s_lclWorkorderNo)) & "'," & ChangeDateFormat(d_lclJobStartDate) & ", '" & gblLocalHostName & "'," & ChangeDateFormat(d_lclWorkOrderDate) & " ,'" & EscapeSqlText(Trim(s_lclPartNo)) & "','" & EscapeSqlText(Trim(s_lclProcessCode)) & "', '" & Trim(l_lclJobSrNo) & "','" & EscapeSqlText(Trim(s_lclBatchNo)) & "','" & EscapeSqlText(Trim(s_lclMachineNo)) & "','" & EscapeSqlText(s_lclPartParaCode) & "', '" & EscapeSqlText(Trim(s_lclJobStartTime)) & "'," & Trim(i_lclGreaterThanRange) & "," & i_lclLessThanRange & ")"
            End If
            ' Writes the chosen statement. Errors go to the caller through the rethrow.
            ExecuteNonQueryForDML(lc_QueryUpdate)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets the six mean-zone counters and the six range-zone counters to zero. The empty Catch
    ''' means this method never raises an error to its caller.
    ''' </summary>
    Private Sub InitializeZone()
        Try
            i_lclZoneCPlus = 0
            i_lclZoneCMinus = 0
            i_lclZoneBPlus = 0
            i_lclZoneBMinus = 0
            i_lclZoneAPlus = 0
            i_lclZoneAMinus = 0


            ' The range-zone counters are cleared in the same call as the mean-zone ones, so both
            ' sets restart from zero together.
            i_lclZoneRangeCPlus = 0
            i_lclZoneRangeCMinus = 0
            i_lclZoneRangeBPlus = 0
            i_lclZoneRangeBMinus = 0
            i_lclZoneRangeAPlus = 0
            i_lclZoneRangeAMinus = 0
        Catch ex As Exception
        End Try
    End Sub
End Class
