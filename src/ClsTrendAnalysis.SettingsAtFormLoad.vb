Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Partial Class ClsTrendAnalysis

    ''' <summary>
    ''' Restores the run counters for the current job when its form loads. Stored counts come from
    ''' TrendForXBar, are recomputed against the job's samples, and the trend lines are then drawn.
    ''' The function always returns Nothing, and any failure is turned into flags instead of being
    ''' passed on.
    ''' </summary>
    Public Function TrendSettingsAtFormLoad()
        Try
            TrendSettingsAtFormLoad = Nothing
            Dim s_lclSqlstr As String
            ' s_lclActiveForm is cleared before RaisingTrendSetting so that the check below
            ' reloads counters only when that call leaves it empty. The up/down raising routines
            ' also leave the i_lclCurrentRdChg markers untouched while this field is empty.
            s_lclActiveForm = ""

            RaisingTrendSetting()

            If s_lclActiveForm = "" Then
                ' Values are passed in the order of the ? placeholders. gblLocalHostName fills
                ' StationNo, so the stored counts are specific to this station as well as to the
                ' job.
                s_lclSqlstr = "Select UpMeanRuns,DownMeanRuns,UpRangeRuns,DownRangeRuns,GreaterThanMeanRuns,LessThanMeansRuns,GreaterThanRangeRuns, LessThanRangeRuns  from TrendForXBar where  WorkOrderNo = ? and   JobStartDate = ? and StationNo = ? and  WorkOrderDate = ? and PartNo = ? and ProcessCode = ? and  JobSerialno = ?  and MachineNo = ? and PartParaCode = ? and  JobStartTime = ?"
                DsUpMeanRuns = DatasetReturn(s_lclSqlstr, s_lclWorkorderNo, d_lclJobStartDate, gblLocalHostName, d_lclWorkOrderDate, s_lclPartNo, s_lclProcessCode, l_lclJobSrNo, s_lclMachineNo, s_lclPartParaCode, s_lclJobStartTime)

                If DsUpMeanRuns.Tables(0).Rows.Count > 0 Then         'if exist null then can't read
                    ' Row 0 of DsXBarSetting must already be loaded; if it is missing, the
                    ' indexing throws and the catch block handles it. A count is read only when
                    ' its trend is on at level 1 or level 2. Counters for trends that are off keep
                    ' whatever value they already had.
                    If DsXBarSetting.Tables(0).Rows(0)("TrendsUpMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsUpMeanLevel2") = "Y" Then
                        ' CShort on a DBNull column throws, which sends the whole load to the
                        ' catch block.
                        i_lclTrendsRuns = CShort(DsUpMeanRuns.Tables(0).Rows(0)("UpMeanRuns"))
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("TrendsDownMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsDownMeanLevel2") = "Y" Then
                        i_lclTrendsRunsDown = CShort(DsUpMeanRuns.Tables(0).Rows(0)("DownMeanRuns"))
                    End If

                    ' The up-range check reads the s_lclTrendsUpRange field rather than the
                    ' settings row, so that field must already be set before this point.
                    If s_lclTrendsUpRange = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsUpRangeLevel2") = "Y" Then
                        i_lclTrendsRunsRange = CShort(DsUpMeanRuns.Tables(0).Rows(0)("UpRangeRuns"))
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("TrendsDownRange") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsDownRangeLevel2") = "Y" Then
                        i_lclTrendsDownRange = CShort(DsUpMeanRuns.Tables(0).Rows(0)("DownRangeRuns"))
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("GreaterThanMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("GreaterThanMeanLevel2") = "Y" Then
                        i_lclGreaterThanMean = CShort(DsUpMeanRuns.Tables(0).Rows(0)("GreaterThanMeanRuns"))
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("LessThanMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("LessThanMeanLevel2") = "Y" Then
                        i_lclLessThanMean = CShort(DsUpMeanRuns.Tables(0).Rows(0)("LessThanMeansRuns"))
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("GreaterThanMeanRange") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("GreaterThanMeanRangeLevel2") = "Y" Then
                        i_lclGreaterThanRange = CShort(DsUpMeanRuns.Tables(0).Rows(0)("GreaterThanRangeRuns"))
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("LessThanMeanRange") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("LessThanMeanRangeLevel2") = "Y" Then
                        i_lclLessThanRange = CShort(DsUpMeanRuns.Tables(0).Rows(0)("LessThanRangeRuns"))
                    End If
                    ' Only samples with HomogenizationInd 'N' are kept, in sample-number order.
                    ' The job serial number is placed in the text, while machine and parameter are
                    ' bound.
                    s_lclSqlstr = " Select xbar,SampleRange From JobSample WHERE jobserialno=" & Trim(CStr(l_lclJobSrNo)) & " and MachineNo = ? and partparacode= ? and HomogenizationInd = 'N' order by sampleno"
                    ' DsSamplesFormLoad holds these readings until it is cleared, after the last
                    ' recount and drawing call below.
                    DsSamplesFormLoad = DatasetReturn(s_lclSqlstr, s_lclMachineNo, s_lclPartParaCode)
                    'To store TrendsRunsUp value 
                    If i_lclTrendsRuns > 0 Then                          ' TrendsRuns
                        ' Only a stored count above zero is recomputed, and the value that is
                        ' returned replaces the stored count. A count of 0 stays 0.
                        i_lclTrendsRuns = ReverseRaisingOfTrendsUpMean(l_lclSampleNo, i_lclTrendsRuns)

                    End If
                    If i_lclTrendsRunsDown > 0 Then ' TrendsRunsDown
                        ' Both mean counters are recomputed before TrendUpDownMeanRuns draws their
                        ' line.
                        i_lclTrendsRunsDown = ReverseRaisingOfTrendsDownMean(l_lclSampleNo, i_lclTrendsRunsDown)
                    End If
                    'It shows Up & Down Trend mean runs line
                    TrendUpDownMeanRuns()

                    'To store TrendsUpRange value
                    If i_lclTrendsRunsRange > 0 Then
                        ' The range counters follow the same pattern and are drawn afterward by
                        ' TrendUpDownRangeRuns.
                        i_lclTrendsRunsRange = ReverseRaisingOfTrendsUpRange(l_lclSampleNo, i_lclTrendsRunsRange)
                    End If
                    If i_lclTrendsDownRange > 0 Then
                        i_lclTrendsDownRange = ReverseRaisingOfTrendsDownRange(l_lclSampleNo, i_lclTrendsDownRange)
                    End If
                    'It shows Up & Down Trend range runs line
                    TrendUpDownRangeRuns()
                    'To store GreaterThanMean value
                    If i_lclGreaterThanMean > 0 Then
                        ' The greater-than and less-than mean counters are both settled before
                        ' GreaterLessthanMean runs.
                        i_lclGreaterThanMean = ReverseRaisingOfGreaterThMean(l_lclSampleNo, i_lclGreaterThanMean)
                    End If
                    'To store lessthanmean value
                    If i_lclLessThanMean > 0 Then
                        i_lclLessThanMean = ReverseRaisingOfLessThMean(l_lclSampleNo, i_lclLessThanMean)
                    End If
                    GreaterLessthanMean()
                    'To store GreaterThanRange value
                    If i_lclGreaterThanRange > 0 Then
                        ' The greater-than and less-than range counters are settled next, and
                        ' GreaterLessthanRange draws them.
                        i_lclGreaterThanRange = ReverseRaisingOfGreaterThRange(l_lclSampleNo, i_lclGreaterThanRange)
                    End If
                    'To store LessThanRange value
                    If i_lclLessThanRange > 0 Then
                        i_lclLessThanRange = ReverseRaisingOfLessThRange(l_lclSampleNo, i_lclLessThanRange)
                    End If
                    'It shows greater than range & less than range line
                    GreaterLessthanRange()
                    ' The sample rows are dropped so the next form load starts from an empty
                    ' table. This is skipped if an earlier step throws.
                    DsSamplesFormLoad.Clear()
                Else

                    ' No stored row exists for this job, so each enabled counter starts from zero.
                    ' Counters for trends that are off are left unchanged, exactly as in the
                    ' branch above.
                    If DsXBarSetting.Tables(0).Rows(0)("TrendsUpMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsUpMeanLevel2") = "Y" Then
                        i_lclTrendsRuns = 0
                    End If

                    If DsXBarSetting.Tables(0).Rows(0)("TrendsDownMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsDownMeanLevel2") = "Y" Then
                        i_lclTrendsRunsDown = 0
                    End If

                    If s_lclTrendsUpRange = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsUpRangeLevel2") = "Y" Then
                        i_lclTrendsRunsRange = 0
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("TrendsDownRange") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("TrendsDownRangeLevel2") = "Y" Then
                        i_lclTrendsDownRange = 0
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("GreaterThanMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("GreaterThanMeanLevel2") = "Y" Then
                        i_lclGreaterThanMean = 0
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("LessThanMean") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("LessThanMeanLevel2") = "Y" Then
                        i_lclLessThanMean = 0
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("GreaterThanMeanRange") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("GreaterThanMeanRangeLevel2") = "Y" Then
                        i_lclGreaterThanRange = 0
                    End If
                    If DsXBarSetting.Tables(0).Rows(0)("LessThanMeanRange") = "Y" Or DsXBarSetting.Tables(0).Rows(0)("LessThanMeanRangeLevel2") = "Y" Then
                        i_lclLessThanRange = 0
                    End If
                End If ' end count check 
            End If
            ' The flag is cleared on both the normal path and the error path. An error path also
            ' sets b_lclSettingNotDone.
            b_lclFormIsLoad = False
        Catch ex As Exception
            ' Settings that could not be loaded fail the analysis, as a station without them does.
            b_lclSettingNotDone = True : b_lclFormIsLoad = False
        End Try
    End Function


End Class
