Partial Friend Class ClsTrendAnalysis

' to reset the counter for every control limit
''' <summary>
''' Processes one mean reading against d_lclPrevMean. The counters persist between calls, so each
''' call extends, clears or records a run. It always returns Nothing, and any exception is
''' passed on.
''' </summary>
Public Function RaisingOfTrendsUpDownRunsMean()
    Try
        RaisingOfTrendsUpDownRunsMean = Nothing
        ' everytime this function call we start with zero but if the previous counter has values
        ' then according to the trendsdownmean or trendsupmean we increment the counter by 1
        If (i_lclTrendsRuns = 0) Then
            ' The counter includes the reading before the first rise. With a setting of 3, two
            ' consecutive rises (three readings) reach the limit.
            i_lclTrendsRuns = 1
        End If
        If (i_lclTrendsRunsDown = 0) Then
            i_lclTrendsRunsDown = 1
        End If
        'if raise by 1 sigma is on set the counter according to 1 sigma and store in a variable for future compare with next value
        If (s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y") Then
            i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel1
            i_lclLevels = 1
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgLevel1 = 1
                i_lclCurrentRdChgLevel2 = 0
            End If
            'if raise by 2 sigma is on set the counter according to 2 sigma and store in a variable for future compare with next value
        ElseIf s_lclTrendsUpMeanLevel2 = "Y" Or s_lclTrendsDownMeanLevel2 = "Y" Then
            i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel2
            i_lclLevels = 2
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgLevel2 = 2
                i_lclCurrentRdChgLevel1 = 0
            End If
        End If
        ' call this loop if raise by 1 sigma or 2 sigma is selected
        If s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y" Or s_lclTrendsUpMeanLevel2 = "Y" Or s_lclTrendsDownMeanLevel2 = "Y" Then
            ' to take care when the raise by 1 sigma and raise by 2 sigma on the same time and
            ' user clicks the 1 sigma button and later the qc values inserted are according 2 sigma limit.
            ' the 1 sigma will disabled but the following is to take care when any settings inserted before changing
            If ((i_lclUpDownRunsTrendsMean) <= i_lclTrendsRuns And (s_lclTrendsUpMeanLevel2 = "Y") Or (i_lclUpDownRunsTrendsMean) <= i_lclTrendsRunsDown And (s_lclTrendsDownMeanLevel2 = "Y")) Then
                ' And binds tighter than Or here, so this reads as (up run at or past the limit
                ' And up level 2 on) Or (down run at or past the limit And down level 2 on). Once
                ' a run has reached the level-1 limit, the limit moves to the level-2 setting and
                ' the same run keeps counting toward it. Example with level-1 setting 3, level-2
                ' setting 5 and both up flags on: two rising calls take the counter to 2, then 3,
                ' and trend 4 is recorded at level 1. On the next call 3 >= 3 switches the limit
                ' to 5, and two more rises record trend 4 at level 2.
                i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel2
                i_lclLevels = 2
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgLevel2 = 2
                    i_lclCurrentRdChgLevel1 = 0
                End If
            ElseIf (s_lclTrendsUpMean = "Y" Or s_lclTrendsDownMean = "Y") Then
                i_lclUpDownRunsTrendsMean = i_lclTrendSettingRunsLevel1
                i_lclLevels = 1
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgLevel1 = 1
                    i_lclCurrentRdChgLevel2 = 0
                End If
            End If
            ' when the previous mean is smaller than current mean and the trendsupmean or sup 2 sigma is selected
            If (d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "Y") Or (d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "Y") Then
                If (d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "Y") And (d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "Y") Then
                    ' when the previous mean is smaller than current mean and the trendsupmean and sup 2 sigma both are checked
                    i_lclTrendsRuns = i_lclTrendsRuns + 1
                    ' With both up levels on there is no cap, because the switch above raises the
                    ' limit to the level-2 setting once the level-1 count is reached.
                    i_lclTrendsRunsDown = 0
                ElseIf d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "Y" And s_lclTrendsUpMeanLevel2 = "N" And i_lclUpDownRunsTrendsMean <> i_lclTrendsRuns Then
                    ' when the previous mean is smaller than current mean and the trendsupmean is selected but sup 2 sigma is not selected
                    i_lclTrendsRuns = i_lclTrendsRuns + 1
                    ' The <> guard stops the counter at the limit. While only level-1 up is on,
                    ' each further rise after the limit records trend 4 again, until a reading
                    ' that is not a rise clears the count.
                    i_lclTrendsRunsDown = 0
                ElseIf d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "Y" And s_lclTrendsUpMean = "N" Then
                    ' when the previous mean is smaller than current mean and the trendsupmean is not selected but sup 2 sigma is selected
                    i_lclTrendsRuns = i_lclTrendsRuns + 1
                    i_lclTrendsRunsDown = 0
                End If
                ' when the previous mean is grater than current mean and the trendsdownmean or trendsdown 2 sigma is selected
            ElseIf d_lclXMean < d_lclPrevMean And s_lclTrendsDownMean = "Y" Or d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "Y" Then
                If d_lclXMean < d_lclPrevMean And s_lclTrendsDownMean = "Y" And d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "Y" Then
                    ' when the previous mean is grater than current mean and the trendsdownmean and trendsdown 2 sigma both are checked
                    i_lclTrendsRunsDown = i_lclTrendsRunsDown + 1
                    i_lclTrendsRuns = 0
                ElseIf d_lclXMean < d_lclPrevMean And s_lclTrendsDownMean = "Y" And s_lclTrendsDownMeanLevel2 = "N" And i_lclUpDownRunsTrendsMean <> i_lclTrendsRunsDown Then
                    ' when the previous mean is grater than current mean and the trendsdownmean is selected but trendsdown 2 sigma is not selected
                    i_lclTrendsRunsDown = i_lclTrendsRunsDown + 1
                    i_lclTrendsRuns = 0
                ElseIf d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "Y" And s_lclTrendsDownMean = "N" Then
                    ' when the previous mean is grater than current mean and the trendsdownmean is not selected but trendsdown 2 sigma is selected
                    i_lclTrendsRunsDown = i_lclTrendsRunsDown + 1
                    i_lclTrendsRuns = 0
                End If
            ElseIf (d_lclXMean <= d_lclPrevMean And s_lclTrendsDownMean = "N") Or (d_lclXMean < d_lclPrevMean And s_lclTrendsDownMeanLevel2 = "N") Then
                ' A fall ends the up run. Because of <=, an unchanged mean ends it too when
                ' down-mean level 1 is "N". When down-mean level 1 is "Y" and level 2 is "N", an
                ' unchanged mean leaves both counters as they are.
                i_lclTrendsRuns = 0
            End If
            ' Because of the Or, a rise clears the down run whenever either up flag is "N", even
            ' if the other is "Y".
            If (d_lclPrevMean < d_lclXMean And s_lclTrendsUpMean = "N") Or (d_lclPrevMean < d_lclXMean And s_lclTrendsUpMeanLevel2 = "N") Then
                ' when the previous mean is smaller than current mean and the trendsupmean is not selected
                ' so make the counter zero
                i_lclTrendsRunsDown = 0
            End If
            ' this function will not let the code to go to the loop unless the current counter becomes equal to setting counter
            If (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMean = "Y") Or (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y") Then
                If (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMean = "Y") And (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y") Then
                    ' setting counter 1 sigma is equal to current counter and the trendsupmean is true and sup 2 sigma is also checked
                    ' insert the qc group id and trendid
                    If i_lclCurrentRdChgLevel2 = 2 Then
                        ' Only a level-2 record clears the counter, so in the example above the
                        ' next run starts again at level 1. A level-1 record keeps the count so
                        ' the run can go on to level 2. i_lclCurrentRdChgLevel2 is set to 2 only
                        ' together with a level-2 limit and only when s_lclActiveForm is set.
                        i_lclTrendsRuns = 0
                    End If
                    ' Trend ids used in this file: 4 rising mean, 5 falling mean, 6 rising range,
                    ' 7 falling range.
                    i_lclTrend = 4
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    ' Nothing in these two methods resets i_lclInd, and it grows by one per
                    ' recorded trend. If it passes the array's last column, the assignment throws,
                    ' and the call ends before the counters are cleared or the follow-up call runs.
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMean = "Y" And s_lclTrendsUpMeanLevel2 = "N") Then
                    ' setting counter 1 sigma is equal to current counter and the trendsupmean is true and sup 2 sigma is also not checked
                    ' insert the qc group id and trendid
                    If i_lclCurrentRdChgLevel2 = 2 Then
                        i_lclTrendsRuns = 0
                    End If
                    i_lclTrend = 4
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRuns And s_lclTrendsUpMeanLevel2 = "Y" And s_lclTrendsUpMean = "N" And i_lclLevels = 2) Then
                    ' setting counter 2 sigma is equal to current counter and the sup 2 sigma is true and trendsupmean is also not checked but i_lclLevels = 2 to ensure if the QC is below this level
                    ' insert the qc group id and trendid
                    If i_lclCurrentRdChgLevel2 = 2 Then
                        ' Records only at level 2. If a level-1 down flag keeps the level at 1, a
                        ' count equal to the level-1 limit records nothing here until the switch
                        ' above moves the level to 2.
                        i_lclTrendsRuns = 0
                    End If
                    i_lclTrend = 4
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                End If
            ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMean = "Y") Or (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y") Then
                ' Checked only when no up run matched, so an up trend wins when both counters
                ' equal the limit.
                If (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMean = "Y") And (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y") Then
                    ' setting counter 1 sigma is equal to current counter and the trendsdownmean is true and down 2 sigma is also checked
                    ' insert the qc group id and trendid
                    If i_lclCurrentRdChgLevel2 = 2 Then
                        i_lclTrendsRunsDown = 0
                    End If
                    i_lclTrend = 5
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMean = "Y" And s_lclTrendsDownMeanLevel2 = "N") Then
                    ' setting counter 1 sigma is equal to current counter and the trendsdownmean is true and down 2 sigma is not checked
                    ' insert the qc group id and trendid
                    If i_lclCurrentRdChgLevel2 = 2 Then
                        i_lclTrendsRunsDown = 0
                    End If
                    i_lclTrend = 5
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsMean = i_lclTrendsRunsDown And s_lclTrendsDownMeanLevel2 = "Y" And s_lclTrendsDownMean = "N" And i_lclLevels = 2) Then
                    ' setting counter 2 sigma is equal to current counter and the down 2 sigma is true and trendsdownmean is not checked but i_lclLevels = 2 to ensure if the QC is below this level
                    ' insert the qc group id and trendid
                    If i_lclCurrentRdChgLevel2 = 2 Then
                        i_lclTrendsRunsDown = 0
                    End If
                    i_lclTrend = 5
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                End If
            End If
        End If
        ' A counter still at 1 holds only the starting reading, with no rise after it. Clearing it
        ' leaves 0 between calls, and the next call sets it back to 1.
        If i_lclTrendsRuns = 1 Then
            i_lclTrendsRuns = 0
        End If
        If i_lclTrendsRunsDown = 1 Then
            i_lclTrendsRunsDown = 0
        End If
        ' when the current counter has not reached the setting counter
        If (i_lclTrendsRuns < i_lclUpDownRunsTrendsMean And s_lclTrendsUpMean = "Y") Or (i_lclTrendsRunsDown < i_lclUpDownRunsTrendsMean And s_lclTrendsDownMean = "Y") Or (i_lclTrendsRuns < i_lclUpDownRunsTrendsMean And s_lclTrendsUpMeanLevel2 = "Y") Or (i_lclTrendsRunsDown < i_lclUpDownRunsTrendsMean And s_lclTrendsDownMeanLevel2 = "Y") Then
            ' Skipped only when the counter of every enabled direction has reached or passed the
            ' current limit.
            Call TrendUpDownMeanRuns()
        End If
    Catch ex As Exception
        Throw
    End Try
End Function

''' <summary>
''' Range counterpart of RaisingOfTrendsUpDownRunsMean. It uses the same steps on d_lclRange and
''' d_lclPrevRange with its own counters, and records trend 6 for a rising and 7 for a falling
''' range. It shares the run settings, i_lclLevels, i_lclInd and the trend array with the mean
''' check.
''' </summary>
Private Sub RaisingOfTrendsUpDownRunsRange()

    Try
        If i_lclTrendsRunsRange = 0 Then
            i_lclTrendsRunsRange = 1
        End If
        If i_lclTrendsDownRange = 0 Then
            i_lclTrendsDownRange = 1
        End If
        If s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y" Then
            i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel1
            i_lclLevels = 1
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgLevel1 = 1
                i_lclCurrentRdChgLevel2 = 0
            End If
        ElseIf s_lclTrendsUpRangeLevel2 = "Y" Or s_lclTrendsDownRangeLevel2 = "Y" Then
            i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel2
            i_lclLevels = 2
            If s_lclActiveForm <> "" Then
                i_lclCurrentRdChgRangeLevel1 = 0
                i_lclCurrentRdChgRangeLevel2 = 2
            End If
        End If
        If s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y" Or s_lclTrendsUpRangeLevel2 = "Y" Or s_lclTrendsDownRangeLevel2 = "Y" Then
            If (i_lclUpDownRunsTrendsRange <= i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y") Or (i_lclUpDownRunsTrendsRange <= i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y") Then
                ' Same switch as for the mean. And binds before Or, and a range run at or past the
                ' level-1 limit moves to the level-2 setting when that direction's level-2 flag is
                ' "Y".
                i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel2
                i_lclLevels = 2
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgRangeLevel1 = 0
                    i_lclCurrentRdChgRangeLevel2 = 2
                End If
            ElseIf (s_lclTrendsUpRange = "Y" Or s_lclTrendsDownRange = "Y") Then
                i_lclUpDownRunsTrendsRange = i_lclTrendSettingRunsLevel1
                i_lclLevels = 1
                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgRangeLevel1 = 1
                    i_lclCurrentRdChgRangeLevel2 = 0
                End If
            End If
            If (d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "Y") Or (d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "Y") Then
                If (d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "Y") And (d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "Y") Then
                    i_lclTrendsRunsRange = i_lclTrendsRunsRange + 1
                    i_lclTrendsDownRange = 0
                ElseIf d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "Y" And s_lclTrendsUpRangeLevel2 = "N" And i_lclUpDownRunsTrendsRange <> i_lclTrendsRunsRange Then
                    i_lclTrendsRunsRange = i_lclTrendsRunsRange + 1
                    i_lclTrendsDownRange = 0
                ElseIf d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "Y" And s_lclTrendsUpRange = "N" Then
                    i_lclTrendsRunsRange = i_lclTrendsRunsRange + 1
                    i_lclTrendsDownRange = 0
                End If
            ElseIf d_lclRange < d_lclPrevRange And s_lclTrendsDownRange = "Y" Or d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "Y" Then
                If d_lclRange < d_lclPrevRange And s_lclTrendsDownRange = "Y" And d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "Y" Then
                    i_lclTrendsDownRange = i_lclTrendsDownRange + 1
                    i_lclTrendsRunsRange = 0
                ElseIf d_lclRange < d_lclPrevRange And s_lclTrendsDownRange = "Y" And s_lclTrendsDownRangeLevel2 = "N" And i_lclUpDownRunsTrendsRange <> i_lclTrendsDownRange Then
                    ' when current mean is smaller than prev mean and range is selected and down 2sigma not selected and upanddownrunstrendsrange(setting)<> last trendsdownrange then pass this loop
                    ' this is  to continue up the range counter where it misses in some cases. for eg if the user selects 3
                    ' runs on first data entry then gives a data when the current mean is smaller than prev mean and then
                    ' if the user gives next one as current mean is larger than the prev mean then according to the
                    ' code in trendupdownmean counter should become 0, it will not if the previous value has met the
                    ' 3 runs condition after this there is nothing which make it 0 in trend.bas. therefore if any data is
                    ' entered at the calcualtepoint will insert trendid 6
                    i_lclTrendsDownRange = i_lclTrendsDownRange + 1
                    i_lclTrendsRunsRange = 0
                ElseIf d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "Y" And s_lclTrendsDownRange = "N" Then
                    ' when current mean is smaller than prev mean and range is selected and down 2sigma selected then pass this loop this is  to continue up the range counter where it misses in some cases. for eg if the user selects 3 runs on first data entry then gives a data when the current mean is smaller than prev mean and then if the user gives next one as current mean is larger than the prev mean then according to the code int rendupdownmean counter should become 0, it will not if the previous value has met the 3 runs condition after this there is nothing which make it 0 in trend.bas. therefore if any data is entered at the calcualtepoint will insert trendid 6
                    i_lclTrendsDownRange = i_lclTrendsDownRange + 1
                    i_lclTrendsRunsRange = 0
                End If
            ElseIf (d_lclRange <= d_lclPrevRange And s_lclTrendsDownRange = "N") Or (d_lclRange < d_lclPrevRange And s_lclTrendsDownRangeLevel2 = "N") Then
                ' As with the mean, an unchanged range ends the up run only when down-range level
                ' 1 is "N".
                i_lclTrendsRunsRange = 0
            End If
            If (d_lclPrevRange < d_lclRange And s_lclTrendsUpRange = "N") Or (d_lclPrevRange < d_lclRange And s_lclTrendsUpRangeLevel2 = "N") Then
                ' when current mean is larger than prev mean and range is not selected then set the counter zero
                i_lclTrendsDownRange = 0
            End If
            If (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRange = "Y") Or (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y") Then
                If (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRange = "Y") And (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y") Then
                    ' i_lclCurrentRdChgRangeLevel2 is set to 2 where the limit is taken from level
                    ' 2, so a level-1 range record keeps its count.
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then
                        i_lclTrendsRunsRange = 0  '1 sigma change and no change in 2sigma then make the 2 sigma counter zero to begin from level 1 again
                    End If
                    i_lclTrend = 6
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRange = "Y" And s_lclTrendsUpRangeLevel2 = "N") Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then
                        i_lclTrendsRunsRange = 0  '1 sigma change and no change in 2sigma then make the 2 sigma counter zero to begin from level 1 again
                    End If
                    i_lclTrend = 6
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsRange = i_lclTrendsRunsRange And s_lclTrendsUpRangeLevel2 = "Y" And s_lclTrendsUpRange = "N" And i_lclLevels = 2) Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then
                        i_lclTrendsRunsRange = 0  '1 sigma change and no change in 2sigma then make the 2 sigma counter zero to begin from level 1 again
                    End If
                    i_lclTrend = 6
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                End If
            ElseIf (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRange = "Y") Or (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y") Then
                ' Checked only when no up-range run matched, so trend 6 wins when both counters
                ' equal the limit.
                If (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRange = "Y") And (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y") Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then
                        i_lclTrendsDownRange = 0  '1 sigma change and no change in 2sigma then make the 2 sigma counter zero to begin from level 1 again
                    End If
                    i_lclTrend = 7
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRange = "Y" And s_lclTrendsDownRangeLevel2 = "N") Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then
                        i_lclTrendsDownRange = 0  '1 sigma change and no change in 2sigma then make the 2 sigma counter zero to begin from level 1 again
                    End If
                    i_lclTrend = 7
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                ElseIf (i_lclUpDownRunsTrendsRange = i_lclTrendsDownRange And s_lclTrendsDownRangeLevel2 = "Y" And s_lclTrendsDownRange = "N" And i_lclLevels = 2) Then
                    If i_lclCurrentRdChgRangeLevel2 = 2 Then
                        i_lclTrendsDownRange = 0  '1 sigma change and no change in 2sigma then make the 2 sigma counter zero to begin from level 1 again
                    End If
                    i_lclTrend = 7
                    Call InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                    i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                    i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                    i_lclInd = i_lclInd + 1
                End If
            End If
        End If
        ' Same clearing of a run that holds only its starting reading.
        If i_lclTrendsRunsRange = 1 Then
            i_lclTrendsRunsRange = 0
        End If
        If i_lclTrendsDownRange = 1 Then
            i_lclTrendsDownRange = 0
        End If
        If (i_lclTrendsRunsRange < i_lclUpDownRunsTrendsRange And s_lclTrendsUpRange = "Y") Or (i_lclTrendsDownRange < i_lclUpDownRunsTrendsRange And s_lclTrendsDownRange = "Y") Or (i_lclTrendsRunsRange < i_lclUpDownRunsTrendsRange And s_lclTrendsUpRangeLevel2 = "Y") Or (i_lclTrendsDownRange < i_lclUpDownRunsTrendsRange And s_lclTrendsDownRangeLevel2 = "Y") Then
            'when the runs have not reached the specified limit
            Call TrendUpDownRangeRuns()
        End If
    Catch ex As Exception
        Throw
    End Try
End Sub

End Class
