Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Partial Class ClsTrendAnalysis
    ''' <summary>
    ''' Writes at most one row to CorrectiveAction for the trend just raised, using the job fields
    ''' already held by the class. Level and Trend are only read. Nothing is written for the PCT
    ''' chart. When b_ReadingTaken is True, only ids 2 and 3 are written. Otherwise every id is
    ''' written, and ids outside the listed set of the inner Select also get the TrendSampleNos
    ''' column.
    ''' </summary>
    Public Sub InsertIntoCorrectiveAction(ByRef Level As Short, ByRef Trend As Short)
        Try
            Dim lclSqlCommand As String = ""
            Dim lclcaTimeinfo As String = ""
            ' This stays empty for ids outside 4 to 11, so those rows get an empty TrendSampleNos
            ' when they reach the Case Else insert.
            Dim localTrendNumbers As String = ""

            ' The sample time is the current time of day in 12-hour form with an AM/PM suffix.
            lclcaTimeinfo = VB6.Format(TimeOfDay, "HH:MM:SS AM/PM")
            ' The colon in a VB6 format string stands for the system time separator, so a dot
            ' produced under some regional settings is turned back into a colon here.
            lclcaTimeinfo = Replace(lclcaTimeinfo, ".", ":")

            ' The start sample stays 0 for ids outside 4 to 11, where no run of samples is listed.
            Dim lclTrendStartSampleNo As Short = 0
            Dim lclTrendSampleNo As Short = 0
            Dim trendPtsCount As Short = 0

            ' The run is taken to end at the current sample, so its first sample is the current
            ' sample number minus the run length plus one. Example: sample 12 with a run length of
            ' 5 gives 12 - 5 + 1 = 8.
            Select Case Trend
                ' Ids 4 and 5 take their run length from i_lclUpDownRunsTrendsMean.
                Case 4, 5  ' Upward Run,' Downward Run
                    lclTrendStartSampleNo = l_lclSampleNo - i_lclUpDownRunsTrendsMean
                    lclTrendStartSampleNo = lclTrendStartSampleNo + 1
                ' Ids 6 and 7 take their run length from i_lclUpDownRunsTrendsRange.
                Case 6, 7 'Upward Run,' Downward Run
                    lclTrendStartSampleNo = l_lclSampleNo - i_lclUpDownRunsTrendsRange
                    lclTrendStartSampleNo = lclTrendStartSampleNo + 1
                ' Ids 8 and 9 take their run length from i_lclGreaterLessTrendsMean.
                Case 8, 9 ' Greater Less,' Upward Trend
                    lclTrendStartSampleNo = l_lclSampleNo - i_lclGreaterLessTrendsMean
                    lclTrendStartSampleNo = lclTrendStartSampleNo + 1
                ' Ids 10 and 11 take their run length from i_lclGreaterLessTrendsRange.
                Case 10, 11 'Greater Less,' Upward Trend
                    lclTrendStartSampleNo = l_lclSampleNo - i_lclGreaterLessTrendsRange
                    lclTrendStartSampleNo = lclTrendStartSampleNo + 1
            End Select

            ' Builds a comma list of sample numbers from the first sample of the run up to the
            ' current one.
            Select Case Trend
                Case 4, 5, 6, 7, 8, 9, 10, 11
                    localTrendNumbers = lclTrendStartSampleNo
                    lclTrendSampleNo = lclTrendStartSampleNo
                    ' trendPtsCount only counts passes, while lclTrendSampleNo carries the number
                    ' that is written. Example: a start of 8 at sample 12 runs four passes and
                    ' appends 9, 10, 11 and 12. A start equal to the current sample gives no pass
                    ' and leaves just the start number.
                    For trendPtsCount = lclTrendStartSampleNo To l_lclSampleNo - 1
                        lclTrendSampleNo = lclTrendSampleNo + 1
                        localTrendNumbers = localTrendNumbers & "," & lclTrendSampleNo
                    Next
                    ' The list always ends with a comma, so the example above is stored as
                    ' 8,9,10,11,12, and a one-sample run as 12,.
                    localTrendNumbers = localTrendNumbers & ","
            End Select


            ' No row is written while the current chart is PCT, whatever the trend id.
            If s_lclCurrentChart <> "PCT" Then
                ' With a reading taken, only ids 2 and 3 are recorded. Every other id leaves this
                ' call without a row.
                If b_ReadingTaken = True Then

                    If Trend >= 2 And Trend <= 3 Then
                        ' In Visual Basic a Nothing string equals an empty one, so Nothing here
                        ' also takes gblLocalHostName. The two branches differ only in the
                        ' StationNo value.
                        If s_lclLocalHostName = "" Then
                            lclSqlCommand = "Insert into CorrectiveAction" & _
                                            "(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode," & _
                                            "JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                            ' The values follow the column list one by one, 17 values for 17
                            ' placeholders, so the two must change together. Text fields are
                            ' trimmed. The sample date and time come from s_lclSampleDate and
                            ' s_lclSampleTime only when g_SellanexCommonFile is set and they are
                            ' not empty. Otherwise today's date, month first, and the time built
                            ' above are used. IIf evaluates both of its branches, so both formats
                            ' run every time.
                            ExecuteNonQueryForDML(lclSqlCommand, _
                                            Trim(s_lclWorkorderNo), _
                                            d_lclJobStartDate, _
                                            gblLocalHostName, _
                                            d_lclWorkOrderDate, _
                                            Trim(s_lclPartNo), _
                                            Trim(s_lclProcessCode), _
                                            l_lclJobSrNo, _
                                            Trim(s_lclBatchNo), _
                                            Trim(s_lclMachineNo), _
                                            Trim(s_lclPartParaCode), _
                                            Trim(s_lclJobStartTime), _
                                            Level, _
                                            Trend, _
                                            l_lclSampleNo, _
                                            IIf(g_SellanexCommonFile, IIf(s_lclSampleDate = "", VB6.Format(Date.Now, "mm/dd/yyyy"), s_lclSampleDate), VB6.Format(Date.Now, "mm/dd/yyyy")), _
                                            IIf(g_SellanexCommonFile, IIf(s_lclSampleTime = "", lclcaTimeinfo, s_lclSampleTime), lclcaTimeinfo), _
                                            s_lclManned)
                        ElseIf s_lclLocalHostName <> "" Then
                            lclSqlCommand = "Insert into CorrectiveAction" & _
                                            "(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode," & _
                                            "JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                            ' This is the same row as above, but StationNo takes the local host
                            ' name held by the class.
                            ExecuteNonQueryForDML(lclSqlCommand, _
                                            Trim(s_lclWorkorderNo), _
                                            d_lclJobStartDate, _
                                            s_lclLocalHostName, _
                                            d_lclWorkOrderDate, _
                                            Trim(s_lclPartNo), _
                                            Trim(s_lclProcessCode), _
                                            l_lclJobSrNo, _
                                            Trim(s_lclBatchNo), _
                                            Trim(s_lclMachineNo), _
                                            Trim(s_lclPartParaCode), _
                                            Trim(s_lclJobStartTime), _
                                            Level, _
                                            Trend, _
                                            l_lclSampleNo, _
                                            IIf(g_SellanexCommonFile, IIf(s_lclSampleDate = "", VB6.Format(Date.Now, "mm/dd/yyyy"), s_lclSampleDate), VB6.Format(Date.Now, "mm/dd/yyyy")), _
                                            IIf(g_SellanexCommonFile, IIf(s_lclSampleTime = "", lclcaTimeinfo, s_lclSampleTime), lclcaTimeinfo), _
                                            s_lclManned)

                        End If
                    End If
                Else
                    ' With no reading taken, the trend id picks one of two column sets.
                    Select Case Trend

                        ' These ids are written without TrendSampleNos, 17 placeholders as in the
                        ' reading-taken rows.
                        Case 1, 2, 3, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 28
                            ' StationNo again falls back to gblLocalHostName when the class holds
                            ' no local host name.
                            If s_lclLocalHostName = "" Then
                                lclSqlCommand = "Insert into CorrectiveAction" & _
                                                "(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode," & _
                                                "JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                ExecuteNonQueryForDML(lclSqlCommand, _
                                                Trim(s_lclWorkorderNo), _
                                                d_lclJobStartDate, _
                                                gblLocalHostName, _
                                                d_lclWorkOrderDate, _
                                                Trim(s_lclPartNo), _
                                                Trim(s_lclProcessCode), _
                                                l_lclJobSrNo, _
                                                Trim(s_lclBatchNo), _
                                                Trim(s_lclMachineNo), _
                                                Trim(s_lclPartParaCode), _
                                                Trim(s_lclJobStartTime), _
                                                Level, _
                                                Trend, _
                                                l_lclSampleNo, _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleDate = "", VB6.Format(Date.Now, "mm/dd/yyyy"), s_lclSampleDate), VB6.Format(Date.Now, "mm/dd/yyyy")), _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleTime = "", lclcaTimeinfo, s_lclSampleTime), lclcaTimeinfo), _
                                                s_lclManned)


                            ElseIf s_lclLocalHostName <> "" Then


                                lclSqlCommand = "Insert into CorrectiveAction" & _
                                                "(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode," & _
                                                "JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                ' This is the same row as above, with the class's local host name
                                ' as StationNo.
                                ExecuteNonQueryForDML(lclSqlCommand, _
                                                Trim(s_lclWorkorderNo), _
                                                d_lclJobStartDate, _
                                                s_lclLocalHostName, _
                                                d_lclWorkOrderDate, _
                                                Trim(s_lclPartNo), _
                                                Trim(s_lclProcessCode), _
                                                l_lclJobSrNo, _
                                                Trim(s_lclBatchNo), _
                                                Trim(s_lclMachineNo), _
                                                Trim(s_lclPartParaCode), _
                                                Trim(s_lclJobStartTime), _
                                                Level, _
                                                Trend, _
                                                l_lclSampleNo, _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleDate = "", VB6.Format(Date.Now, "mm/dd/yyyy"), s_lclSampleDate), VB6.Format(Date.Now, "mm/dd/yyyy")), _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleTime = "", lclcaTimeinfo, s_lclSampleTime), lclcaTimeinfo), _
                                                s_lclManned)

                            End If
                        ' Ids 4 to 11, and any id not listed above such as 27, add the
                        ' TrendSampleNos column, for 18 placeholders in all.
                        Case Else '  'Upward Run,' Downward Run,' Upward Run,' Upward Run,'upward/downward trend, greater less mean
                            If s_lclLocalHostName = "" Then
                                lclSqlCommand = "Insert into CorrectiveAction" & _
                                                "(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode," & _
                                                "JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned,TrendSampleNos) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                ' localTrendNumbers goes last, matching the TrendSampleNos column.
                                ' For ids outside 4 to 11 it is an empty string.
                                ExecuteNonQueryForDML(lclSqlCommand, _
                                                Trim(s_lclWorkorderNo), _
                                                d_lclJobStartDate, _
                                                gblLocalHostName, _
                                                d_lclWorkOrderDate, _
                                                Trim(s_lclPartNo), _
                                                Trim(s_lclProcessCode), _
                                                l_lclJobSrNo, _
                                                Trim(s_lclBatchNo), _
                                                Trim(s_lclMachineNo), _
                                                Trim(s_lclPartParaCode), _
                                                Trim(s_lclJobStartTime), _
                                                Level, _
                                                Trend, _
                                                l_lclSampleNo, _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleDate = "", VB6.Format(Date.Now, "mm/dd/yyyy"), s_lclSampleDate), VB6.Format(Date.Now, "mm/dd/yyyy")), _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleTime = "", lclcaTimeinfo, s_lclSampleTime), lclcaTimeinfo), _
                                                s_lclManned, _
                                                localTrendNumbers)

                            ElseIf s_lclLocalHostName <> "" Then
                                lclSqlCommand = "Insert into CorrectiveAction" & _
                                                "(WorkOrderNo,JobStartDate,StationNo,WorkOrderDate,PartNo,ProcessCode," & _
                                                "JobSerialno,BatchNo,MachineNo,PartParaCode,JobStartTime,Levels,Trend,SampleNo,Sampledate,sampletime,Manned,TrendSampleNos) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                ' This is the same row as above, with the class's local host name
                                ' as StationNo.
                                ExecuteNonQueryForDML(lclSqlCommand, _
                                                Trim(s_lclWorkorderNo), _
                                                d_lclJobStartDate, _
                                                s_lclLocalHostName, _
                                                d_lclWorkOrderDate, _
                                                Trim(s_lclPartNo), _
                                                Trim(s_lclProcessCode), _
                                                l_lclJobSrNo, _
                                                Trim(s_lclBatchNo), _
                                                Trim(s_lclMachineNo), _
                                                Trim(s_lclPartParaCode), _
                                                Trim(s_lclJobStartTime), _
                                                Level, _
                                                Trend, _
                                                l_lclSampleNo, _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleDate = "", VB6.Format(Date.Now, "mm/dd/yyyy"), s_lclSampleDate), VB6.Format(Date.Now, "mm/dd/yyyy")), _
                                                IIf(g_SellanexCommonFile, IIf(s_lclSampleTime = "", lclcaTimeinfo, s_lclSampleTime), lclcaTimeinfo), _
                                                s_lclManned, _
                                                localTrendNumbers)
                            End If

                    End Select




                End If

            End If
        Catch ex As Exception
            ' The exception is rethrown with its stack trace kept. PpKTrend, CpkTrend and the
            ' greater/less mean pass then skip the array entry for this trend, and i_lclInd does
            ' not advance.
            Throw
        End Try
    End Sub
End Class
