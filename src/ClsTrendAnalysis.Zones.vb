' Scans a job's non-homogenised sample rows, in sample order, for runs of points beyond fixed
' fractions of the gap between the upper and lower limits, once for the range values and once for
' the means. Each pass first calls InitializeZone and stops if b_lclSettingNotDone is set, loads
' its rows into a dataset field, and picks start offsets that limit each zone test to the last
' rows. Run counts are class fields. A run that reaches its length records a level and trend code
' through InsertIntoCorrectiveAction and as a pair in i_lclarrTrendsIdAndLevels at i_lclInd, which
' both passes advance. Dispose releases the dataset fields that the passes fill. With Option
' Strict Off, the Object cell values are compared to Double limits through late binding.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.math
Partial Friend Class ClsTrendAnalysis

    ''' <summary>
    ''' Runs of range values are checked against five lines: one at the midpoint of d_lclUCLr and
    ''' d_lclLCLr (C), two at one third from each limit (B) and two at one sixth from each limit
    ''' (A). Each line is rounded to i_lclPrecision before comparing. Each enabled zone flag adds
    ''' its own run checks. Every pass uses the same trend level, 1.
    ''' </summary>
    Private Sub ZoneAnalysisForRange()
        Try
            Dim s_lclSql As String = ""
            Dim i_lclStartBMinus As Short = 0
            Dim i_lclStartAMinus As Short = 0
            Dim i_lclStartCMinus As Short = 0
            Dim i_lclStartBPlus As Short = 0
            Dim i_lclStartAPlus As Short = 0
            Dim i_lclStartCPlus As Short = 0
            Dim i As Short = 0
            Dim i_lclCounter As Short = 0
            Dim o_lclValue As Object

            ' InitializeZone has to run before anything else, because the flag it leaves in
            ' b_lclSettingNotDone decides whether there is anything to analyse.
            Call InitializeZone()
            If b_lclSettingNotDone = True Then
                Exit Sub
            End If
            ' The part code has its single quotes doubled so it can sit inside the SQL literal.
            ' The ordering by sample number puts row index order in sample order, and the run
            ' counts below depend on that.
            s_lclSql = "Select jobsample.xbar,jobsample.SampleRange from jobsample where " & _
            " jobsample.partparacode = '" & Replace(s_lclPartParaCode, "'", "''") & "' and " & _
            " jobsample.jobserialno = " & Trim(CStr(l_lclJobSrNo)) & " and " & _
            "jobsample.HomogenizationInd = 'N' " & _
            "order by sampleno "
            ' The dataset is kept in a field instead of a local, so Dispose can release it after
            ' the pass.
            DsZoneForRange = DatasetReturn(s_lclSql)
            ' Since ">= 10 Or >= 7" is true whenever the count is at least 7, this branch is taken
            ' for 7 or more rows when zone C for range is on.
            If ((DsZoneForRange.Tables(0).Rows.Count >= 10 Or DsZoneForRange.Tables(0).Rows.Count >= 7) And _
            s_lclTrendsZoneCRange = "Y") Then
                ' With 12 rows the offsets are CMinus 3, CPlus 5, BMinus 6, BPlus 9, AMinus 8 and
                ' APlus 10. The windows are then 10, 8, 7, 4, 5 and 3 rows, each one row longer
                ' than the run it must hold, except the 10-point C minus run.
                If DsZoneForRange.Tables(0).Rows.Count >= 10 Then
                    i_lclStartCMinus = DsZoneForRange.Tables(0).Rows.Count - 10
                    i_lclStartCMinus = i_lclStartCMinus + 1
                    '-----Population is of 10 rows or more
                    i_lclStartCPlus = DsZoneForRange.Tables(0).Rows.Count - 7
                    i_lclStartBMinus = DsZoneForRange.Tables(0).Rows.Count - 6
                    i_lclStartBPlus = DsZoneForRange.Tables(0).Rows.Count - 3
                    i_lclStartAMinus = DsZoneForRange.Tables(0).Rows.Count - 4
                    i_lclStartAPlus = DsZoneForRange.Tables(0).Rows.Count - 2
                Else
                    '-----Population is between 7 to 9
                    i_lclStartCPlus = DsZoneForRange.Tables(0).Rows.Count - 7
                    ' With 8 rows, CPlus becomes 2 and CMinus stays 0, so the below-midline count
                    ' covers all rows. BMinus is 2, BPlus 5, AMinus 4 and APlus 6.
                    i_lclStartCPlus = i_lclStartCPlus + 1
                    i_lclStartBMinus = DsZoneForRange.Tables(0).Rows.Count - 6
                    i_lclStartBPlus = DsZoneForRange.Tables(0).Rows.Count - 3
                    i_lclStartAMinus = DsZoneForRange.Tables(0).Rows.Count - 4
                    i_lclStartAPlus = DsZoneForRange.Tables(0).Rows.Count - 2
                End If
            Else
                If (DsZoneForRange.Tables(0).Rows.Count >= 6 And _
                s_lclTrendsZoneBRange = "Y") Then
                    '---Population is of 6 rows or more
                    i_lclStartBMinus = DsZoneForRange.Tables(0).Rows.Count - 6
                    ' With 6 rows, BMinus becomes 1 and so spans all six rows, which is exactly
                    ' the six-point run it needs. BPlus is 3, AMinus 2 and APlus 4. The C offsets
                    ' stay 0.
                    i_lclStartBMinus = i_lclStartBMinus + 1
                    i_lclStartBPlus = DsZoneForRange.Tables(0).Rows.Count - 3
                    i_lclStartAMinus = DsZoneForRange.Tables(0).Rows.Count - 4
                    i_lclStartAPlus = DsZoneForRange.Tables(0).Rows.Count - 2
                Else
                    ' With fewer than 4 rows, or with every range flag off, the offsets all stay 0.
                    If (DsZoneForRange.Tables(0).Rows.Count >= 4 And _
                    s_lclTrendsZoneARange = "Y") Then
                        '----For population of 4 rows or more
                        i_lclStartAMinus = DsZoneForRange.Tables(0).Rows.Count - 4
                        ' With 5 rows, AMinus becomes 2, leaving the last four rows for the
                        ' four-point run, and APlus is 3.
                        i_lclStartAMinus = i_lclStartAMinus + 1
                        i_lclStartAPlus = DsZoneForRange.Tables(0).Rows.Count - 2
                    End If
                End If
            End If

            ' Every row is scanned here, unlike the mean pass, which can start part way through.
            ' i follows the rows, so each "offset <= i" test counts its zone only over the last
            ' rows, from the offset on.
            For i_lclCounter = 0 To DsZoneForRange.Tables(0).Rows.Count - 1
                ' The offsets are one-based positions, so the zero-based row index is shifted by
                ' one before every window test.
                i = i_lclCounter + 1

                '---Zone range Plus c
                If (s_lclTrendsZoneCRange = "Y") Then
                    o_lclValue = DsZoneForRange.Tables(0).Rows(i_lclCounter).Item("SampleRange")
                    ' A point on or above the midline that falls inside the C plus window extends
                    ' the above run and clears the below run. With UCL 10 and LCL 4 the line is 10
                    ' - 6*3/6 = 7.
                    If ((o_lclValue >= CDbl(DecToString(d_lclUCLr - ((d_lclUCLr - d_lclLCLr) * 3) / 6, i_lclPrecision))) And _
                    (i_lclStartCPlus <= i)) Then
                        i_lclZoneRangeCPlus = i_lclZoneRangeCPlus + 1
                        i_lclZoneRangeCMinus = 0
                    Else
                        ' This branch is also reached for a point above the line that comes before
                        ' the C plus window. That point then counts toward the below run only if
                        ' it lies exactly on the midline.
                        o_lclValue = DsZoneForRange.Tables(0).Rows(i_lclCounter).Item("SampleRange")
                        If ((o_lclValue <= CDbl(DecToString(d_lclUCLr - ((d_lclUCLr - d_lclLCLr) * 3) / 6, i_lclPrecision))) And _
                        (i_lclStartCMinus <= i)) Then
                            i_lclZoneRangeCMinus = i_lclZoneRangeCMinus + 1
                            i_lclZoneRangeCPlus = 0
                        End If
                    End If
                    ' Seven points in a row at or above the midline record level 1, trend 20. The
                    ' counter is then cleared, so a longer run records again only after seven more
                    ' points.
                    If Me.i_lclZoneRangeCPlus = 7 Then
                        '--- 7 Consecutive points in zone c and plus
                        i_lclLevels = 1
                        i_lclTrend = 20
                        Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        ' Row 0 of the shared array holds the level and row 1 holds the trend, in
                        ' column i_lclInd. An index past the array's upper bound throws, and that
                        ' ends the pass.
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneRangeCPlus = 0
                    End If
                    ' Ten points in a row at or below the midline record trend 21. With 7 to 9
                    ' rows this count can never reach ten.
                    If i_lclZoneRangeCMinus = 10 Then
                        i_lclLevels = 1
                        i_lclTrend = 21
                        Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneRangeCMinus = 0
                    End If
                End If

                '---Zone range Plus b
                If (s_lclTrendsZoneBRange = "Y") Then
                    o_lclValue = DsZoneForRange.Tables(0).Rows(i_lclCounter).Item("SampleRange")
                    ' The B plus line sits two sixths below UCL, which is 8 for UCL 10 and LCL 4.
                    ' Three points in a row at or above it record trend 22. Any other point,
                    ' including one before the window, clears the run.
                    If ((o_lclValue >= CDbl(DecToString(d_lclUCLr - ((d_lclUCLr - d_lclLCLr) * 2) / 6, i_lclPrecision))) And _
                    (i_lclStartBPlus <= i)) Then
                        i_lclZoneRangeBPlus = i_lclZoneRangeBPlus + 1
                        If i_lclZoneRangeBPlus = 3 Then
                            '--- 3 Consecutive points in zone b and plus
                            i_lclLevels = 1
                            i_lclTrend = 22
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneRangeBPlus = 0
                        End If
                    Else
                        i_lclZoneRangeBPlus = 0
                    End If
                    o_lclValue = DsZoneForRange.Tables(0).Rows(i_lclCounter).Item("SampleRange")
                    ' The B minus line sits four sixths below UCL, which is 6 in the same example.
                    ' Six points in a row at or below it record trend 23, and any other point
                    ' clears the run.
                    If ((o_lclValue <= CDbl(DecToString(d_lclUCLr - ((d_lclUCLr - d_lclLCLr) * 4) / 6, i_lclPrecision))) And _
                    (i_lclStartBMinus <= i)) Then
                        i_lclZoneRangeBMinus = i_lclZoneRangeBMinus + 1
                        If i_lclZoneRangeBMinus = 6 Then
                            '--- 6 Consecutive points in zone b and minus
                            i_lclLevels = 1
                            i_lclTrend = 23
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneRangeBMinus = 0
                        End If
                    Else
                        i_lclZoneRangeBMinus = 0
                    End If
                End If

                '---Zone range Plus a
                If (s_lclTrendsZoneARange = "Y") Then
                    o_lclValue = DsZoneForRange.Tables(0).Rows(i_lclCounter).Item("SampleRange")
                    ' The A plus line sits one sixth below UCL, which is 9 in the example. Two
                    ' points in a row at or above it record trend 24.
                    If ((o_lclValue >= CDbl(DecToString(d_lclUCLr - (d_lclUCLr - d_lclLCLr) * 1 / 6, i_lclPrecision))) And _
                    (i_lclStartAPlus <= i)) Then
                        i_lclZoneRangeAPlus = i_lclZoneRangeAPlus + 1
                        If i_lclZoneRangeAPlus = 2 Then
                            '--- 2 Consecutive points in zone A and plus
                            i_lclLevels = 1
                            i_lclTrend = 24
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneRangeAPlus = 0
                        End If
                    Else
                        i_lclZoneRangeAPlus = 0
                    End If
                    o_lclValue = DsZoneForRange.Tables(0).Rows(i_lclCounter).Item("SampleRange")
                    ' Only this test is strict, so a value exactly on the A minus line (5 in the
                    ' example) breaks the run. Four points in a row strictly below the line record
                    ' trend 25.
                    If ((o_lclValue < CDbl(DecToString(d_lclUCLr - (d_lclUCLr - d_lclLCLr) * 5 / 6, i_lclPrecision))) And _
                    (i_lclStartAMinus <= i)) Then
                        i_lclZoneRangeAMinus = i_lclZoneRangeAMinus + 1
                        If i_lclZoneRangeAMinus = 4 Then
                            '--- 4 Consecutive points in zone A and minus
                            i_lclLevels = 1
                            i_lclTrend = 25
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneRangeAMinus = 0
                        End If
                    Else
                        i_lclZoneRangeAMinus = 0
                    End If
                End If
            Next i_lclCounter

        Catch ex As Exception
            ' The exception is rethrown with its stack trace kept. Run counts and array entries
            ' made before the failure stay as they are.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The XBar values go through the same midline, B and A lines, computed from d_lclUClx and
    ''' d_lclLCLx. The runs are eight points for C and shorter for B and A. The loop starts at
    ''' i_lclStartC, not at the first row.
    ''' </summary>
    Private Sub ZoneAnalysisForMean()
        Try

            Dim s_lclSql As String = ""
            Dim i_lclStartC As Short = 0
            Dim i_lclWindowStart As Integer = 0
            Dim i_lclStartB As Short = 0
            Dim i_lclCounter As Integer = 0
            Dim i_lclStartA As Short = 0
            Dim o_lclValue As Object

            Call InitializeZone()
            If b_lclSettingNotDone = True Then
                Exit Sub 'Selection of samples not done
            End If
            s_lclSql = "Select jobsample.xbar,jobsample.SampleRange from jobsample where " & _
            " jobsample.partparacode = '" & Replace(s_lclPartParaCode, "'", "''") & "' and " & _
            " jobsample.jobserialno = " & Trim(CStr(l_lclJobSrNo)) & " and " & _
            "jobsample.HomogenizationInd = 'N' " & _
            "order by sampleno"
            ' The query returns the column as lower-case xbar. The later Item("XBar") lookups
            ' still find it, because DataTable column lookup ignores case when only one column
            ' matches.
            DsZoneForMean = DatasetReturn(s_lclSql)

            ' From 8 rows with zone C on, i_lclStartC limits the loop to the last eight rows. In the
            ' other branches it stays 0, and every row is scanned.
            If DsZoneForMean.Tables(0).Rows.Count >= 8 And s_lclTrendsZoneCMean = "Y" Then
                '----For population between 8 or more
                i_lclStartC = DsZoneForMean.Tables(0).Rows.Count - 8
                ' i_lclWindowStart is the value that the B and A checks compare their offsets
                ' against. It stays 0 when no branch is taken.
                i_lclWindowStart = i_lclStartC + 1

                ' With 12 rows this branch sets StartB 8, StartA 10 and WindowStart 5.
                i_lclStartB = DsZoneForMean.Tables(0).Rows.Count - 4
                i_lclStartA = DsZoneForMean.Tables(0).Rows.Count - 2
            Else
                If DsZoneForMean.Tables(0).Rows.Count >= 5 And s_lclTrendsZoneBMean = "Y" Then
                    '-----For population between 5 to 7 
                    i_lclStartB = DsZoneForMean.Tables(0).Rows.Count - 5
                    ' With 6 rows StartB first becomes 1, then WindowStart and StartB both become
                    ' 2, and StartA becomes 4.
                    i_lclWindowStart = i_lclStartB + 1
                    i_lclStartB = i_lclWindowStart
                    i_lclStartA = DsZoneForMean.Tables(0).Rows.Count - 2
                Else
                    If DsZoneForMean.Tables(0).Rows.Count >= 3 And s_lclTrendsZoneAMean = "Y" Then
                        '----For population between >=3
                        i_lclStartA = DsZoneForMean.Tables(0).Rows.Count - 3
                        ' With 4 rows, StartA and WindowStart both end up as 2. StartB stays 0.
                        i_lclWindowStart = i_lclStartA + 1
                        i_lclStartA = i_lclWindowStart
                    End If
                End If
            End If
            ' With 12 rows and zone C on, i_lclStartC is 4 and rows 4 to 11 are examined. An
            ' exception anywhere, such as a null XBar or an index past the array bounds, ends the
            ' pass and is passed on. Counts and entries recorded up to that point are kept.
            For i_lclCounter = i_lclStartC To DsZoneForMean.Tables(0).Rows.Count - 1

                '---Zone c Plus 
                If (s_lclTrendsZoneCMean = "Y") And (i_lclStartC <= i_lclCounter) Then
                    o_lclValue = DsZoneForMean.Tables(0).Rows(i_lclCounter).Item("XBar")
                    ' Both midline tests run for every row. A value exactly on the line first
                    ' raises the above count, and the next test then clears it again.
                    If (o_lclValue >= CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 3 / 6, i_lclPrecision))) Then
                        i_lclZoneCPlus = i_lclZoneCPlus + 1
                        i_lclZoneCMinus = 0
                    End If
                    'Zone c 
                    o_lclValue = DsZoneForMean.Tables(0).Rows(i_lclCounter).Item("XBar")
                    ' A value equal to the midline therefore ends up counted only in the below
                    ' run.
                    If (o_lclValue <= CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 3 / 6, i_lclPrecision))) Then
                        i_lclZoneCMinus = i_lclZoneCMinus + 1
                        i_lclZoneCPlus = 0
                    End If

                    '---Zone c Plus
                    If i_lclZoneCPlus = 8 Then
                        '--- 8 Consecutive points in zone c and plus
                        i_lclLevels = 1
                        ' Eight consecutive means at or above the midline record level 1, trend
                        ' 14, and the counter is cleared.
                        i_lclTrend = 14
                        Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneCPlus = 0
                    End If


                    '---Zone c Minus
                    If i_lclZoneCMinus = 8 Then
                        '--- 8 Consecutive points in zone c and minus
                        i_lclLevels = 1
                        ' Eight consecutive means at or below the midline record trend 15.
                        i_lclTrend = 15
                        Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                        i_lclZoneCMinus = 0
                    End If
                End If
                '-----Zone b 
                If (s_lclTrendsZoneBMean = "Y") And (i_lclStartB <= i_lclWindowStart) Then

                    '---Zone b plus
                    o_lclValue = DsZoneForMean.Tables(0).Rows(i_lclCounter).Item("XBar")
                    ' The enclosing test compares i_lclStartB with i_lclWindowStart rather than
                    ' with the row index, so for one pass it holds for every row or for none. With
                    ' 12 rows in the C branch, 8 is more than 5 and zone B is skipped. With 6 rows
                    ' in the B branch, 2 equals 2 and every row is tested.
                    If (o_lclValue >= CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 2 / 6, i_lclPrecision))) Then
                        i_lclZoneBPlus = i_lclZoneBPlus + 1
                        If i_lclZoneBPlus = 5 Then
                            '--- 5 Consecutive points in zone b and plus
                            i_lclLevels = 1
                            i_lclTrend = 16
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneBPlus = 0
                        End If
                        ' The counter rises by one per point and is cleared at four, so a run
                        ' records trend 16 at its fourth point.
                        If i_lclZoneBPlus = 4 Then
                            '--- 4 Consecutive points in zone b and plus
                            i_lclLevels = 1
                            i_lclTrend = 16
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneBPlus = 0
                        End If
                    Else
                        ' A mean below the B plus line leaves i_lclZoneBPlus unchanged, so the
                        ' count keeps going across such rows instead of starting over.
                        If i_lclZoneBPlus = 4 Then
                            '--- 4 Consecutive points in zone b and plus
                            i_lclLevels = 1
                            i_lclTrend = 16
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneBPlus = 0
                        End If

                    End If

                    '---Zone b Minus
                    o_lclValue = DsZoneForMean.Tables(0).Rows(i_lclCounter).Item("XBar")
                    ' Means at or below the four-sixths line, 6 for UCL 10 and LCL 4, raise the
                    ' count. Trend 17 is recorded at the fourth point.
                    If (o_lclValue <= CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 4 / 6, i_lclPrecision))) Then
                        i_lclZoneBMinus = i_lclZoneBMinus + 1
                        If i_lclZoneBMinus = 5 Then
                            '--- 5 Consecutive points in zone b and minus
                            i_lclLevels = 1
                            i_lclTrend = 17
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneBMinus = 0
                        End If
                        If i_lclZoneBMinus = 4 Then
                            '--- 4 Consecutive points in zone b and minus
                            i_lclLevels = 1
                            i_lclTrend = 17
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneBMinus = 0
                        End If
                    Else
                        ' As on the plus side, a mean above the line does not clear
                        ' i_lclZoneBMinus.
                        If i_lclZoneBMinus = 4 Then
                            '--- 4 Consecutive points in zone b and minus
                            i_lclLevels = 1
                            i_lclTrend = 17
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneBMinus = 0
                        End If
                    End If
                End If

                '-----Zone a 
                If (s_lclTrendsZoneAMean = "Y") And (i_lclStartA <= i_lclWindowStart) Then

                    '---Zone a plus
                    o_lclValue = DsZoneForMean.Tables(0).Rows(i_lclCounter).Item("XBar")
                    ' The zone A test likewise compares fixed offsets. With 6 rows in the B
                    ' branch, StartA 4 is more than WindowStart 2, so zone A is skipped. In the A
                    ' branch the two are equal, so every row is tested.
                    If (o_lclValue >= CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 1 / 6, i_lclPrecision))) Then
                        i_lclZoneAPlus = i_lclZoneAPlus + 1
                        If i_lclZoneAPlus = 3 Then
                            '--- 3 Consecutive points in zone a and plus
                            i_lclLevels = 1
                            i_lclTrend = 18
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneAPlus = 0
                        End If
                        ' Because the counter is cleared here, trend 18 is recorded at the second
                        ' point at or above the one-sixth line, which is 9 in the example.
                        If i_lclZoneAPlus = 2 Then
                            '--- 2 Consecutive points in zone a and plus
                            i_lclLevels = 1
                            i_lclTrend = 18
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneAPlus = 0
                        End If
                    Else
                        If i_lclZoneAPlus = 2 Then
                            '--- 2 Consecutive points in zone a and plus
                            i_lclLevels = 1
                            i_lclTrend = 18
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneAPlus = 0
                        End If
                    End If

                    '---Zone a minus
                    o_lclValue = DsZoneForMean.Tables(0).Rows(i_lclCounter).Item("XBar")
                    ' Means at or below the five-sixths line, 5 in the example, count toward the
                    ' run. A value exactly on the line counts here, unlike the range pass. Trend
                    ' 19 is recorded at the second point.
                    If (o_lclValue <= CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 5 / 6, i_lclPrecision))) Then
                        i_lclZoneAMinus = i_lclZoneAMinus + 1
                        If i_lclZoneAMinus = 3 Then
                            '--- 3 Consecutive points in zone a and minus
                            i_lclLevels = 1
                            i_lclTrend = 19
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneAMinus = 0
                        End If
                        If i_lclZoneAMinus = 2 Then
                            '--- 2 Consecutive points in zone a and minus
                            i_lclLevels = 1
                            i_lclTrend = 19
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneAMinus = 0
                        End If

                    Else
                        ' A mean above the line leaves i_lclZoneAMinus unchanged, so the count
                        ' carries on across it.
                        If i_lclZoneAMinus = 2 Then
                            '--- 2 Consecutive points in zone a and minus
                            i_lclLevels = 1
                            i_lclTrend = 19
                            Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                            i_lclZoneAMinus = 0
                        End If
                    End If
                End If
            Next i_lclCounter

        Catch ex As Exception
            ' Rethrowing keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Releases the ten dataset fields in a fixed order. The first Dispose call that throws ends
    ''' the sequence, and that exception is discarded, so the datasets after it in the list are not
    ''' disposed by this call.
    ''' </summary>
    Public Sub Dispose()
        Try
            DsXBarSetting.Dispose()
            DsJobSample.Dispose()
            DsUpMeanRuns.Dispose()
            DsSamplesFormLoad.Dispose()
            DsUpRangeRuns.Dispose()
            DsGreaterLessThan.Dispose()
            DsGreaterLessThanRange.Dispose()
            DsZoneForMean.Dispose()
            DsZoneForRange.Dispose()
            DsMiddleThird.Dispose()
        Catch ex As Exception
        End Try
    End Sub

End Class
