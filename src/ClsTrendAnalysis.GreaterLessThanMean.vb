' Detects runs of samples whose current and previous means both lie on one side of the center
' mean, using two configurable levels, and records a corrective action when a run reaches its
' length. The run length comes from the level 1 or level 2 setting, and is raised to level 2 once
' a counter has reached the level 1 length. One counter tracks runs above the center and one
' tracks runs below it. When a counter reaches the length, MeanGreaterLessXBar recounts it. A
' match then calls InsertIntoCorrectiveAction with trend 8 or 9 and appends the level and trend to
' i_lclarrTrendsIdAndLevels. The counters, level markers and array index live outside the method,
' so each call carries the run state forward, and GreaterLessthanMean is called at the end while a
' run is still short.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb


Partial Friend Class ClsTrendAnalysis



    ''' <summary>
    ''' Reads d_lclXMean, d_lclPrevMean, d_lclCenterMean, l_lclSampleNo and the Y/N flags for each
    ''' direction and level, then updates the run counters, level markers and trend list in place.
    ''' </summary>
    Private Sub RaisingOfTrendsGreaterLessThanMean()

        ' Any exception ends this pass and is passed on, leaving the counters, the level markers
        ' and i_lclInd as they were changed up to that point.
        Try
            ' With i_lclReCalcLimitAfterSamples at 0, an empty counter is seeded to 1 so that the
            ' first qualifying sample takes it straight to 2. Example: counter 0 becomes 1, a
            ' sample above the center makes it 2, and the block at the end keeps it.
            If i_lclReCalcLimitAfterSamples = 0 Then
                If i_lclGreaterThanMean = 0 Then
                    i_lclGreaterThanMean = 1
                End If
                If i_lclLessThanMean = 0 Then
                    i_lclLessThanMean = 1
                End If
            End If

            ' Level 1 takes precedence: its run length is used whenever either level 1 flag is Y,
            ' and level 2 is picked here only when both level 1 flags are off. The Rd markers
            ' change only while s_lclActiveForm is not empty.
            If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Then
                i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel1
                i_lclLevels = 1

                If s_lclActiveForm <> "" Then
                    i_lclCurrentRdChgGLMeanLevel1 = 1
                    i_lclCurrentRdChgGLMeanLevel2 = 0
                End If
            Else
                If s_lclTrendsGreaterThanMeanLevel2 = "Y" Or s_lclTrendsLessThanMeanLevel2 = "Y" Then
                    i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel2
                    i_lclLevels = 2

                    If s_lclActiveForm <> "" Then
                        i_lclCurrentRdChgGLMeanLevel1 = 0

                        i_lclCurrentRdChgGLMeanLevel2 = 2
                    End If
                End If
            End If
            If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" _
            Or s_lclTrendsGreaterThanMeanLevel2 = "Y" Or s_lclTrendsLessThanMeanLevel2 = "Y" Then
                ' Escalation: once a counter has already reached the chosen run length and level 2
                ' is on for that direction, the level 2 length replaces it. Example: level 1
                ' length 7, level 2 length 9, greater counter 7 and level 2 greater Y give length
                ' 9 and level 2, so counting goes on toward 9. And binds tighter than Or, so each
                ' half pairs one counter with its own flag.
                If i_lclGreaterLessTrendsMean <= i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" _
                Or i_lclGreaterLessTrendsMean <= i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then
                    i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel2
                    i_lclLevels = 2
                    If s_lclActiveForm <> "" Then
                        i_lclCurrentRdChgGLMeanLevel1 = 0

                        i_lclCurrentRdChgGLMeanLevel2 = 2
                    End If
                Else
                    ' Repeats the level 1 choice when level 1 is on; with only level 2 on, the
                    ' level 2 choice made above stays.
                    If s_lclTrendsGreaterThanMean = "Y" Or s_lclTrendsLessThanMean = "Y" Then
                        i_lclGreaterLessTrendsMean = i_lclTrendSettingGreaterLessRunsLevel1
                        i_lclLevels = 1
                        If s_lclActiveForm <> "" Then
                            i_lclCurrentRdChgGLMeanLevel1 = 1
                            i_lclCurrentRdChgGLMeanLevel2 = 0
                        End If
                    End If
                End If

                '1. Consider the central line mean also
                If d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "Y" _
                Or d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Then
                    ' Both means above the center advance the greater counter and clear the less
                    ' counter. The three branches cover both levels Y, only level 1 Y (and then
                    ' only while the counter is not already at the run length), and only level 2
                    ' Y. A flag that is neither Y nor N matches no branch, so no counter changes.
                    If d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "Y" _
                    And (d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "Y") Then

                        i_lclGreaterThanMean = i_lclGreaterThanMean + 1
                        i_lclLessThanMean = 0
                    ElseIf d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "Y" And s_lclTrendsGreaterThanMeanLevel2 = "N" _
                    And i_lclGreaterLessTrendsMean <> i_lclGreaterThanMean Then
                        i_lclGreaterThanMean = i_lclGreaterThanMean + 1
                        i_lclLessThanMean = 0
                    ElseIf d_lclXMean > d_lclCenterMean And d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" And s_lclTrendsGreaterThanMean = "N" Then
                        i_lclGreaterThanMean = i_lclGreaterThanMean + 1
                        i_lclLessThanMean = 0
                    End If
                Else
                    ' Mirror of the block above for both means below the center: advances the less
                    ' counter and clears the greater one.
                    If d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "Y" _
                    Or d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then

                        If d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "Y" _
                        And (d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "Y") Then

                            i_lclLessThanMean = i_lclLessThanMean + 1
                            i_lclGreaterThanMean = 0
                        ElseIf d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "Y" And s_lclTrendsLessThanMeanLevel2 = "N" _
                        And i_lclGreaterLessTrendsMean <> i_lclLessThanMean Then
                            i_lclLessThanMean = i_lclLessThanMean + 1
                            i_lclGreaterThanMean = 0
                        ElseIf d_lclCenterMean > d_lclXMean And d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "Y" And s_lclTrendsLessThanMean = "N" Then
                            i_lclLessThanMean = i_lclLessThanMean + 1
                            i_lclGreaterThanMean = 0
                        End If
                    Else
                        ' Because And binds tighter than Or, the greater counter is cleared
                        ' whenever the current mean is below the center, or when the previous mean
                        ' is below it and either less flag is N.
                        If d_lclCenterMean > d_lclXMean Or d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMean = "N" _
                        Or d_lclCenterMean > d_lclXMean Or d_lclCenterMean > d_lclPrevMean And s_lclTrendsLessThanMeanLevel2 = "N" Then

                            i_lclGreaterThanMean = 0
                        End If

                    End If
                End If

                ' Same rule for the less counter, checked on every sample: it is cleared whenever
                ' the current mean is above the center, or when the previous mean is above it and
                ' either greater flag is N.
                If d_lclXMean > d_lclCenterMean Or d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMean = "N" _
                Or d_lclXMean > d_lclCenterMean Or d_lclPrevMean > d_lclCenterMean And s_lclTrendsGreaterThanMeanLevel2 = "N" Then

                    i_lclLessThanMean = 0
                End If

                ' Once a counter reaches or passes the run length, it is replaced by what
                ' MeanGreaterLessXBar returns for this sample number, run length and direction
                ' ("G" or "L"). Only that returned value is compared with the run length below.
                If Not i_lclGreaterLessTrendsMean > i_lclGreaterThanMean Then
                    i_lclGreaterThanMean = MeanGreaterLessXBar(l_lclSampleNo, i_lclGreaterLessTrendsMean, "G")
                End If
                If Not i_lclGreaterLessTrendsMean > i_lclLessThanMean Then
                    i_lclLessThanMean = MeanGreaterLessXBar(l_lclSampleNo, i_lclGreaterLessTrendsMean, "L")
                End If

                ' A trend is raised only when a counter equals the run length exactly. The less
                ' side is examined only when this greater condition fails, so at most one trend is
                ' added per call.
                If i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMean = "Y" Or i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" Then

                    If i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMean = "Y" _
                    And (i_lclGreaterLessTrendsMean <= i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y") Then

                        ' The counter is cleared only when the level 2 marker is 2, which is set
                        ' only for level 2 with a non-empty s_lclActiveForm; otherwise it stays at
                        ' the run length.
                        If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                            i_lclGreaterThanMean = 0
                        End If
                        ' Trend 8 marks a run above the center. The level and trend go into rows 0
                        ' and 1 of column i_lclInd, which then advances so the next raised trend
                        ' takes the next column.
                        i_lclTrend = 8
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                    ElseIf i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMean = "Y" And s_lclTrendsGreaterThanMeanLevel2 = "N" Then
                        If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                            i_lclGreaterThanMean = 0
                        End If
                        i_lclTrend = 8
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                    ElseIf i_lclGreaterLessTrendsMean = i_lclGreaterThanMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" And s_lclTrendsGreaterThanMean = "N" And i_lclLevels = 2 Then
                        If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                            i_lclGreaterThanMean = 0
                        End If
                        i_lclTrend = 8
                        InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                        i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                        i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                        i_lclInd = i_lclInd + 1
                    End If
                Else
                    ' Entered for a less counter at or above the run length, but each branch
                    ' inside still needs exact equality. Trend 9 marks a run below the center and
                    ' is recorded the same way as trend 8.
                    If i_lclGreaterLessTrendsMean <= i_lclLessThanMean And s_lclTrendsLessThanMean = "Y" Or i_lclGreaterLessTrendsMean <= i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then

                        If i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMean = "Y" _
                            And (i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y") Then
                            If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                                i_lclLessThanMean = 0
                            End If
                            i_lclTrend = 9
                            InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                        ElseIf i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMean = "Y" And s_lclTrendsLessThanMeanLevel2 = "N" Then

                            If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                                i_lclLessThanMean = 0
                            End If
                            i_lclTrend = 9
                            InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                        ElseIf i_lclGreaterLessTrendsMean = i_lclLessThanMean And s_lclTrendsLessThanMeanLevel2 = "Y" And s_lclTrendsLessThanMean = "N" And i_lclLevels = 2 Then
                            If i_lclCurrentRdChgGLMeanLevel2 = 2 Then
                                i_lclLessThanMean = 0
                            End If
                            i_lclTrend = 9
                            InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                            i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                            i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                            i_lclInd = i_lclInd + 1
                        End If
                    End If
                End If

            End If

            ' Undoes the seeding from the start: a counter left at 1 becomes 0, so a sample that
            ' advanced nothing leaves no partial run.
            If i_lclReCalcLimitAfterSamples = 0 Then
                If i_lclGreaterThanMean = 1 Then
                    i_lclGreaterThanMean = 0
                End If
                If i_lclLessThanMean = 1 Then
                    i_lclLessThanMean = 0
                End If
            End If

            ' GreaterLessthanMean is called while any enabled direction's counter is still short
            ' of the run length. It is skipped only when every enabled counter has reached that
            ' length.
            If i_lclGreaterThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsGreaterThanMean = "Y" _
            Or i_lclLessThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsLessThanMean = "Y" _
            Or i_lclGreaterThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsGreaterThanMeanLevel2 = "Y" _
            Or i_lclLessThanMean < i_lclGreaterLessTrendsMean And s_lclTrendsLessThanMeanLevel2 = "Y" Then

                GreaterLessthanMean()
            End If
        Catch ex As Exception
            Throw
        End Try


    End Sub
End Class
