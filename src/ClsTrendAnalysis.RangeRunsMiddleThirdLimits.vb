' Evaluates control-chart trend rules for the current sample and records each rule that fires. The
' rules are runs of sample ranges above or below the range centre line, mean or range values
' gathering in the middle third of the control band, and mean or range points outside control or
' specification limits. A rule that fires calls InsertIntoCorrectiveAction with a level and a
' trend number. It can also store that pair in column i_lclInd of i_lclarrTrendsIdAndLevels and
' advance i_lclInd; the points-outside checks skip this while b_ReadingTaken is set. The run
' counters i_lclGreaterThanRange and i_lclLessThanRange are class fields, so runs carry across
' calls, and SettingOfTrendsIdAndLevelsToZero clears the pair array.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Friend Class ClsTrendAnalysis

	''' <summary>
	''' Updates the above-centre and below-centre range run counters for the current sample, picks
	''' the run length for level 1 or level 2, and raises trend 10 (above) or trend 11 (below) when
	''' a run reaches that length.
	''' </summary>
	Private Sub RaisingOfTrendsGreaterLessThanRange()
		Try
			' With i_lclReCalcLimitAfterSamples at zero, a zero counter is lifted to 1 for the
			' tests below; the block near the end turns any counter still at 1 back to 0.
			If i_lclReCalcLimitAfterSamples = 0 Then
				If i_lclGreaterThanRange = 0 Then
					i_lclGreaterThanRange = 1
				End If
				If i_lclLessThanRange = 0 Then
					i_lclLessThanRange = 1
				End If
			End If
			' Level 1 flags take priority when choosing the run length. When s_lclActiveForm is
			' non-empty, the level indicators are set too, and a level 2 indicator of 2 later
			' decides whether a counter is zeroed after its trend fires.
			If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Then
				i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel1
				i_lclLevels = 1
				If s_lclActiveForm <> "" Then
					i_lclCurrentRdChgGLRangeLevel1 = 1
					i_lclCurrentRdChgGLRangeLevel2 = 0
				End If
			Else
				If s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
					i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel2
					i_lclLevels = 2
					If s_lclActiveForm <> "" Then
						i_lclCurrentRdChgGLRangeLevel1 = 0
						i_lclCurrentRdChgGLRangeLevel2 = 2
					End If
				End If
			End If
			If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Or s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
				' VB's And binds tighter than Or, so each comparison pairs with its own level 2
				' flag: once a counter has reached the current length, the level 2 length applies.
				If i_lclGreaterLessTrendsRange <= i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or i_lclGreaterLessTrendsRange <= i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
					i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel2
					i_lclLevels = 2
					If s_lclActiveForm <> "" Then
						i_lclCurrentRdChgGLRangeLevel1 = 0
						i_lclCurrentRdChgGLRangeLevel2 = 2
					End If
				Else
					If s_lclTrendsGreaterThanMeanRange = "Y" Or s_lclLessThanMeanRange = "Y" Then
						i_lclGreaterLessTrendsRange = i_lclTrendSettingGreaterLessRunsLevel1
						i_lclLevels = 1
						If s_lclActiveForm <> "" Then
							i_lclCurrentRdChgGLRangeLevel1 = 1
							i_lclCurrentRdChgGLRangeLevel2 = 0
						End If
					End If
				End If
				' A run extends only when both the current and the previous range are above the
				' centre. For example, with length 7, only the level 1 flag set and a counter of
				' 6, the counter becomes 7 and the below-centre counter is zeroed.
				If d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "Y" Or d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Then
					If d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "Y" And (d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y") Then
						i_lclGreaterThanRange = i_lclGreaterThanRange + 1
						i_lclLessThanRange = 0
					ElseIf d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "Y" And s_lclTrendsGreaterThanMeanRangeLevel2 = "N" And i_lclGreaterLessTrendsRange <> i_lclGreaterThanRange Then 
						i_lclGreaterThanRange = i_lclGreaterThanRange + 1
						i_lclLessThanRange = 0
					ElseIf d_lclRange > d_lclCenterRange And d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" And s_lclTrendsGreaterThanMeanRange = "N" Then 
						i_lclGreaterThanRange = i_lclGreaterThanRange + 1
						i_lclLessThanRange = 0
					End If
				ElseIf d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "Y" Or d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then 
					If d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "Y" And (d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y") Then
						i_lclLessThanRange = i_lclLessThanRange + 1
						i_lclGreaterThanRange = 0
					ElseIf d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "Y" And s_lclTrendsLessThanMeanRangeLevel2 = "N" And i_lclGreaterLessTrendsRange <> i_lclLessThanRange Then 
						i_lclLessThanRange = i_lclLessThanRange + 1
						i_lclGreaterThanRange = 0
					ElseIf d_lclCenterRange > d_lclRange And d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" And s_lclLessThanMeanRange = "N" Then 
						i_lclLessThanRange = i_lclLessThanRange + 1
						i_lclGreaterThanRange = 0
					End If
				ElseIf d_lclCenterRange > d_lclRange Or d_lclCenterRange > d_lclPrevRange And s_lclLessThanMeanRange = "N" Or d_lclCenterRange > d_lclRange Or d_lclCenterRange > d_lclPrevRange And s_lclTrendsLessThanMeanRangeLevel2 = "N" Then 
					i_lclGreaterThanRange = 0
				End If
				' Runs whatever branch was taken above: it zeroes the below-centre counter when
				' the current range is above the centre, or the previous one is above it while an
				' above-centre flag is "N".
				If d_lclRange > d_lclCenterRange Or d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRange = "N" Or d_lclRange > d_lclCenterRange Or d_lclPrevRange > d_lclCenterRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "N" Then
					i_lclLessThanRange = 0
				End If

				' A counter that has reached the run length is replaced by RangeGreaterLessRBar's
				' result for this sample, length and direction ("G" or "L"). The trend tests below
				' compare against that returned value.
				If i_lclGreaterLessTrendsRange <= i_lclGreaterThanRange Then
					i_lclGreaterThanRange = RangeGreaterLessRBar(l_lclSampleNo, i_lclGreaterLessTrendsRange, "G")
				End If
				If i_lclGreaterLessTrendsRange <= i_lclLessThanRange Then
					i_lclLessThanRange = RangeGreaterLessRBar(l_lclSampleNo, i_lclGreaterLessTrendsRange, "L")
				End If


				' Trend 10 fires only when the counter equals the run length exactly, and the
				' level 2 only case also needs i_lclLevels = 2. With the level 2 indicator at 2,
				' the counter restarts from zero.
				If i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRange = "Y" Or i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Then
					If i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRange = "Y" And (i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y") Then
						If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
							i_lclGreaterThanRange = 0
						End If
						i_lclTrend = 10
						InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					ElseIf i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRange = "Y" And s_lclTrendsGreaterThanMeanRangeLevel2 = "N" Then 
						If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
							i_lclGreaterThanRange = 0
						End If
						i_lclTrend = 10
						InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					ElseIf i_lclGreaterLessTrendsRange = i_lclGreaterThanRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" And s_lclTrendsGreaterThanMeanRange = "N" And i_lclLevels = 2 Then 
						If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
							i_lclGreaterThanRange = 0
						End If
						i_lclTrend = 10
						InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					End If
				ElseIf i_lclGreaterLessTrendsRange <= i_lclLessThanRange And s_lclLessThanMeanRange = "Y" Or i_lclGreaterLessTrendsRange <= i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then 
					If i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclLessThanMeanRange = "Y" And (i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y") Then
						If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
							i_lclLessThanRange = 0
						End If
						i_lclTrend = 11
						InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					ElseIf i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclLessThanMeanRange = "Y" And s_lclTrendsLessThanMeanRangeLevel2 = "N" Then 
						If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
							i_lclLessThanRange = 0
						End If
						i_lclTrend = 11
						InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					ElseIf i_lclGreaterLessTrendsRange = i_lclLessThanRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" And s_lclLessThanMeanRange = "N" And i_lclLevels = 2 Then 
						If i_lclCurrentRdChgGLRangeLevel2 = 2 Then
							i_lclLessThanRange = 0
						End If
						i_lclTrend = 11
						InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					End If
				End If
			End If

			If i_lclReCalcLimitAfterSamples = 0 Then
				If i_lclGreaterThanRange = 1 Then
					i_lclGreaterThanRange = 0
				End If
				If i_lclLessThanRange = 1 Then
					i_lclLessThanRange = 0
				End If
			End If

			' GreaterLessthanRange is called while any enabled counter is still short of the run
			' length.
			If i_lclGreaterThanRange < i_lclGreaterLessTrendsRange And s_lclTrendsGreaterThanMeanRange = "Y" Or i_lclLessThanRange < i_lclGreaterLessTrendsRange And s_lclLessThanMeanRange = "Y" Or i_lclGreaterThanRange < i_lclGreaterLessTrendsRange And s_lclTrendsGreaterThanMeanRangeLevel2 = "Y" Or i_lclLessThanRange < i_lclGreaterLessTrendsRange And s_lclTrendsLessThanMeanRangeLevel2 = "Y" Then
				GreaterLessthanRange()
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub
	''' <summary>
	''' Counts stored non-homogenized samples of this job whose mean or range lies strictly inside
	''' the middle third of its control band, and raises trend 12 (mean) or trend 13 (range) at
	''' level 1.
	''' </summary>
	Private Sub RaisingOfTrendsMiddleThirdMeanRange()
		Try
			Dim s_lclSQLStr As String = ""
			Dim i_lclNoOfMeanHits As Short = 0
			Dim i_lclNoOfRangeHits As Short = 0
			Dim l_lclLoop As Integer = 0
			l_lclTotalSampleCount = l_lclSampleCount
			' The full count is kept in l_lclTotalSampleCount and the field is overwritten with
			' two thirds of it, for example 30 becomes 20, which is the hit total that fires a
			' trend.
			l_lclSampleCount = l_lclSampleCount * 2 / 3
			' Single quotes in the part parameter code are doubled so the value stays inside its
			' SQL literal.
			s_lclSQLStr = "Select jobsample.xbar,jobsample.SampleRange " & " from jobsample where " & " jobsample.partparacode = '" & Replace(s_lclPartParaCode, "'", "''") & "'" & " and  jobsample.jobserialno = " & Trim(l_lclJobSrNo) & " and jobsample.HomogenizationInd = 'N'"
			DsMiddleThird = DatasetReturn(s_lclSQLStr)

			' No trend is tested unless more than three samples are returned.
			If DsMiddleThird.Tables(0).Rows.Count > 3 Then
				For l_lclLoop = 0 To DsMiddleThird.Tables(0).Rows.Count - 1
					If s_lclTrendsMiddleThirdMean = "Y" Then
						' The bounds are rounded to i_lclPrecision before comparing. For example,
						' UCL 13 and LCL 7 give a width of 6, bounds 11 and 9, and a hit for any
						' mean strictly between them.
						If DsMiddleThird.Tables(0).Rows.Item(l_lclLoop).Item("XBar") < CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 2 / 6, i_lclPrecision)) And DsMiddleThird.Tables(0).Rows.Item(l_lclLoop).Item("XBar") > CDbl(DecToString(d_lclUClx - (d_lclUClx - d_lclLCLx) * 4 / 6, i_lclPrecision)) Then
							i_lclNoOfMeanHits = i_lclNoOfMeanHits + 1
							' Hits add up over all rows whether or not they are consecutive, and
							' the trend fires when the total equals the two-thirds count.
							If l_lclSampleCount = i_lclNoOfMeanHits Then
								i_lclLevels = 1
								i_lclTrend = 12
								InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
								i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
								i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
								i_lclInd = i_lclInd + 1
								' Exit For ends the whole loop, so after trend 12 fires the range
								' test is skipped for the remaining rows.
								Exit For
							End If
						End If
					End If
					If s_lclTrendsMiddleThirdRange = "Y" Then
						If DsMiddleThird.Tables(0).Rows.Item(l_lclLoop).Item("SampleRange") < CDbl(DecToString(d_lclUCLr - (d_lclUCLr - d_lclLCLr) * 2 / 6, i_lclPrecision)) And DsMiddleThird.Tables(0).Rows.Item(l_lclLoop).Item("SampleRange") > CDbl(DecToString(d_lclUCLr - (d_lclUCLr - d_lclLCLr) * 4 / 6, i_lclPrecision)) Then
							i_lclNoOfRangeHits = i_lclNoOfRangeHits + 1
							If l_lclSampleCount = i_lclNoOfRangeHits Then
								i_lclLevels = 1
								i_lclTrend = 13
								InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
								i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
								i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
								i_lclInd = i_lclInd + 1
								Exit For
							End If
						End If
					End If
				Next l_lclLoop
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub
	''' <summary>
	''' Raises trend 1 at level 2 when the sample mean is outside the specification limits;
	''' otherwise it raises trend 2 at level 1 when the mean is outside the control limits.
	''' b_lclPointsOutsideMeanRaise is set to show that either one was raised.
	''' </summary>
	Public Sub PointsOutsideLimitForMean()
		Try
			b_lclPointsOutsideMeanRaise = False
			' The specification limits are inclusive. For example, with LSL 0, USL 20 and UCL 15,
			' a mean of 16 gives trend 2 and a mean of 21 gives trend 1.
			If d_lclXMean <= d_lclUSL And d_lclXMean >= d_lclLSL Then
				If d_lclXMean > d_lclUClx Or d_lclXMean < d_lclLCLx Then
					i_lclLevels = 1
					i_lclTrend = 2
					b_lclPointsOutsideMeanRaise = True
					InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
					' The corrective action is inserted either way; only the pair array is skipped
					' once a reading is taken.
					If Not b_ReadingTaken Then
						i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
						i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
						i_lclInd = i_lclInd + 1
					End If
				End If
			Else
				i_lclLevels = 2
				i_lclTrend = 1
				b_lclPointsOutsideMeanRaise = True
				InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
				If Not b_ReadingTaken Then
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				End If
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub
	''' <summary>
	''' Raises trend 3 at level 1 when the sample range is strictly above UCLr or below LCLr, with
	''' no specification check.
	''' </summary>
	Public Sub PointsOutsideLimitForRange()
		Try
			If d_lclRange > d_lclUCLr Or d_lclRange < d_lclLCLr Then
				i_lclLevels = 1
				i_lclTrend = 3
				InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
				If Not b_ReadingTaken Then
					i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
					i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
					i_lclInd = i_lclInd + 1
				End If
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub
	''' <summary>
	''' Zeroes both rows of the trend id and level array for columns 0 through i_lclNoOfTrends
	''' inclusive, so the array needs at least i_lclNoOfTrends + 1 columns.
	''' </summary>
	Private Sub SettingOfTrendsIdAndLevelsToZero()
		' Unlike the other methods here, an exception in this method is caught and not rethrown.
		Try
			Dim i_lclColumn As Short = 0
			Dim i_lclRow As Short = 0

			For i_lclRow = 0 To 1
				For i_lclColumn = 0 To i_lclNoOfTrends
					i_lclarrTrendsIdAndLevels(i_lclRow, i_lclColumn) = 0
				Next 
			Next 
		Catch ex As Exception
			
		End Try
	End Sub
End Class
