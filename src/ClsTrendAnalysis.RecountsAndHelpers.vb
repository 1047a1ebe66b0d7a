' Supports trend raising for one job, machine and part parameter by counting, back from the newest
' sample, how many consecutive points sit above or below the centre line or keep rising or
' falling. Two data sources feed the counters: MeanGreaterLessXBar and RangeGreaterLessRBar query
' JobSample for an explicit list of sample numbers, while the ReverseRaising functions walk the
' rows already held in DsSamplesFormLoad. All of them read shared fields such as d_lclCenterMean,
' d_lclCenterRange, l_lclJobSrNo, s_lclMachineNo and s_lclPartParaCode, which must be set before
' the calls. InitializationOfVariables blanks s_lclSettingStationNo, so calling it after
' CheckingCompanySetting would discard the station that method chose.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class ClsTrendAnalysis
	
	''This where the user will be able to set parrticular trend's settings ,custom it's reaction
	'  and check the analysis module for the trends
	
	'To check middle third
	
	'to check zones
	
	
	
	Private Sub CheckingCompanySetting()
		
		Dim rsRdr As Odbc.OdbcDataReader
		Dim Ls_GetQuery As String
		
		Ls_GetQuery = "Select * from company"
		rsRdr = modData.ExecuteReaderSelect(Ls_GetQuery)
		' Only the first company row is read; when the table is empty s_lclSettingStationNo keeps
		' whatever value it had.
		If rsRdr.HasRows = True AndAlso rsRdr.Read() Then
			If Not IsDbNull(rsRdr.Item("GlobalTrendSetting")) Then
				' With Option Strict Off this compares the database object to "Y" late-bound; any
				' other non-null value, like a null, selects the local host.
				If rsRdr.Item("GlobalTrendSetting") = "Y" Then
					s_lclSettingStationNo = modData.gblServerName
				Else
					s_lclSettingStationNo = modData.gblLocalHostName
				End If
			Else
				s_lclSettingStationNo = modData.gblLocalHostName
			End If
		End If
		rsRdr.Close()
	End Sub
	
	''' <summary>
	''' Trend ids come in pairs that share counters (4/5, 6/7, 8/9, 10/11); both counters of the
	''' pair are zeroed and the matching check routine runs again at once. Any other id does
	''' nothing, and an error jumps to err_ and leaves silently.
	''' </summary>
	Public Sub ResettingOfTrends(ByRef Trendid As Short)
		'routine to reset various counters and flags used in raising
		'of various trends after a trend is raised.
		
		On Error GoTo err_
		Select Case Trendid
			Case 4, 5
				i_lclTrendsRuns = 0
				i_lclTrendsRunsDown = 0
				TrendUpDownMeanRuns()
			Case 6, 7
				i_lclTrendsRunsRange = 0
				i_lclTrendsDownRange = 0
				TrendUpDownRangeRuns()
			Case 8, 9
				i_lclGreaterThanMean = 0
				i_lclLessThanMean = 0
				GreaterLessthanMean()
			Case 10, 11
				i_lclGreaterThanRange = 0
				i_lclLessThanRange = 0
				GreaterLessthanRange()
		End Select
		Exit Sub
err_: 
		
	End Sub
	
	''' <summary>
	''' Pads or rounds the text of Decval to exactly Precision decimals: 2.5 with Precision 3 gives
	''' "2.5", dot at position 2, length 3, so one decimal and "2.500"; 3 gives "3.000"; 1.23456
	''' with Precision 2 has five decimals and is rounded to "1.23".
	''' </summary>
	Private Function DecToString(ByRef Decval As Double, ByRef Precision As Short) As String
		
		Dim DecValLen As Short
		Dim CharVal As String
		Dim Addedstring As String
		
		On Error GoTo Err_
		' DecValLen first holds the dot's position, then is turned into the count of digits after
		' it; 0 means no dot was found.
		CharVal = CStr(Decval)
		DecValLen = InStr(1, CharVal, ".")
		If DecValLen <> 0 Then
			DecValLen = Len(CharVal) - DecValLen
		End If
		' Longer fractions are rounded to Precision decimals. Math.Round with no mode rounds an exact
		' half to the even digit.
		If DecValLen > Precision Then
			DecToString = System.Math.Round(CDbl(CharVal), CInt(Precision)).ToString("F" & Precision)
			Exit Function
		ElseIf DecValLen = 0 Then 
			DecToString = CharVal & "." & New String("0", CInt(Precision))
		Else
			' Here DecValLen is between 1 and Precision, so the pad is never negative; when they
			' are equal the pad is empty and CharVal is returned unchanged.
			Addedstring = New String("0", CInt(Precision - DecValLen))
			DecToString = CharVal & Addedstring
		End If
		
' The success paths reach this label too; on an error the function returns Nothing because no
' value was assigned.
Err_: 
		Exit Function
	End Function
	
	''' <summary>
	''' Sets every listed flag, string, counter and limit back to its empty or zero value.
	''' d_lclCenterMean, d_lclCenterRange, l_lclJobSrNo, s_lclMachineNo and s_lclPartParaCode are
	''' not touched, so values from the previous run remain.
	''' </summary>
	Private Sub InitializationOfVariables()
		'initialization of variable to their default value.
		
		On Error GoTo Err_
		b_lclTrendAnalysisSuccess = False
		b_lclPointsOutsideMeanRaise = False
		
		s_lclLevelOneMandatory = ""
		s_lclLevelTwoMandatory = ""
		s_lclManned = ""
		s_lclSettingStationNo = ""
		
		s_lclTrendsPointsOutsideLimitMean = ""
		s_lclTrendsPointsOutsideLimitRange = ""
		s_lclTrendsUpMean = ""
		s_lclTrendsDownRange = ""
		s_lclTrendsDownMean = ""
		s_lclTrendsGreaterThanMean = ""
		s_lclTrendsUpRange = ""
		s_lclTrendsLessThanMean = ""
		s_lclTrendsGreaterThanMeanRange = ""
		s_lclLessThanMeanRange = ""
		s_lclTrendsMiddleThirdMean = ""
		s_lclTrendsMiddleThirdRange = ""
		s_lclTrendsZoneAMean = ""
		s_lclTrendsZoneBMean = ""
		s_lclTrendsZoneCMean = ""
		s_lclTrendsZoneARange = ""
		s_lclTrendsZoneBRange = ""
		s_lclTrendsZoneCRange = ""
		
		s_lclTrendsUpMeanLevel2 = ""
		s_lclTrendsDownRangeLevel2 = ""
		s_lclTrendsUpRangeLevel2 = ""
		s_lclTrendsGreaterThanMeanLevel2 = ""
		s_lclTrendsLessThanMeanRangeLevel2 = ""
		s_lclTrendsDownMeanLevel2 = ""
		s_lclTrendsLessThanMeanLevel2 = ""
		s_lclTrendsGreaterThanMeanRangeLevel2 = ""
		
		s_lclRaisePpkTrend = ""
		s_lclRaiseCpkTrend = ""
		
		i_lclInd = 0
		i_lclTrend = 0
		i_lclLevels = 0
		i_lclNoOfTrends = 0
		i_lclPrecision = 0
		
		l_lclSampleNo = 0
		l_lclSampleCount = 0
		
		i_lclTrendsRuns = 0
		i_lclTrendsRunsDown = 0
		i_lclTrendsRunsRange = 0
		i_lclTrendsDownRange = 0
		
		i_lclGreaterThanMean = 0
		i_lclLessThanMean = 0
		i_lclGreaterThanRange = 0
		i_lclLessThanRange = 0
		
		'For Trend 4 and 5
		i_lclUpDownRunsTrendsMean = 0
		'for Trend 6 and 7
		i_lclUpDownRunsTrendsRange = 0
		
		i_lclGreaterLessTrendsMean = 0
		i_lclGreaterLessTrendsRange = 0
		i_lclZoneCPlus = 0
		i_lclZoneCMinus = 0
		i_lclZoneBPlus = 0
		i_lclZoneBMinus = 0
		i_lclZoneAPlus = 0
		i_lclZoneAMinus = 0
		i_lclZoneRangeCPlus = 0
		i_lclZoneRangeCMinus = 0
		i_lclZoneRangeBPlus = 0
		i_lclZoneRangeBMinus = 0
		i_lclZoneRangeAPlus = 0
		i_lclZoneRangeAMinus = 0
		i_lclCurrentTrend = 0
		i_lclCurrentLevel = 0
		i_lclTrendSettingRunsLevel1 = 0
		i_lclTrendSettingRunsLevel2 = 0
		i_lclTrendSettingGreaterLessRunsLevel1 = 0
		i_lclTrendSettingGreaterLessRunsLevel2 = 0
		
		d_lclPrevMean = 0
		d_lclPrevRange = 0
		d_lclXMean = 0
		d_lclRange = 0
		d_lclXDoubleBar = 0
		d_lclRangeBar = 0
		d_lclPpk = 0
		d_lclUClx = 0
		d_lclLCLx = 0
		d_lclUCLr = 0
		d_lclLSL = 0
		d_lclUSL = 0
		d_lclLCLr = 0
		d_lclPpkValue = 0
		Exit Sub
Err_: 
	End Sub
	
	Public Sub CustomisedMessage(ByRef i_Trendid As Short, Optional ByRef s_message As String = "")
		'selects the customisedreaction of the repective trend from trendlookup table
		Dim CustomisedmsgQuery As String
		Dim SrChkReaction As Odbc.OdbcDataReader
		' Cleared first so that a missing row or a null message leaves it empty rather than
		' holding the previous trend's text.
		s_lclTrendMessage = ""
		CustomisedmsgQuery = " Select CustomisedMessage from Trends " & " Where Trend = " & i_Trendid
		SrChkReaction = modData.ExecuteReaderSelect(CustomisedmsgQuery)
		If SrChkReaction.HasRows AndAlso SrChkReaction.Read() Then
			If Not IsDbNull(SrChkReaction.Item("CustomisedMessage")) Then
				s_lclTrendMessage = SrChkReaction.Item("CustomisedMessage")
				
				' Only trend 27 on a manned station shows a box, with s_message appended; for
				' other trends the text is only stored in s_lclTrendMessage.
				If (i_Trendid = 27) And (s_lclManned = "Y") Then
					MsgBox(s_lclTrendMessage & s_message)
				End If
			End If
		End If
		SrChkReaction.Close()
	End Sub
	
	''' <summary>
	''' Returns how many of the newest samples in a row have a range strictly above (s_string "G")
	''' or below ("L") d_lclCenterRange, counting back from LastSampleNos over at most Nos samples.
	''' Returns 0 when no rows come back or s_string is neither letter.
	''' </summary>
	Public Function RangeGreaterLessRBar(ByRef LastSampleNos As Integer, ByRef Nos As Short, ByRef s_string As String) As Short
		Dim SrRangeRbarQry As String
		Dim SamplenoStr As String
		Dim DsRbar As DataSet
		Dim colno, greaterthanmeanno, sample, CntRows As Short
		
		colno = 0
		greaterthanmeanno = 0
		CntRows = 0
		
		' The list covers Nos numbers ending at LastSampleNos: LastSampleNos 20 and Nos 5 give
		' "16,17,18,19,20"; Nos 1 leaves the loop empty and gives "20".
		SamplenoStr = CStr(LastSampleNos - Nos + 1)
		
		' CShort overflows once sample numbers go past 32767.
		For sample = CShort(LastSampleNos - Nos + 2) To CShort(LastSampleNos)
			SamplenoStr = SamplenoStr & "," & CStr(sample)
		Next 
		
		' Single quotes in machine and part code are doubled so the string literals stay closed;
		' rows with HomogenizationInd other than 'N' are excluded.
		SrRangeRbarQry = " Select xbar,SampleRange From JobSample " & "WHERE jobserialno=" & CStr(l_lclJobSrNo) & " and MachineNo = " & "'" & Replace(s_lclMachineNo, "'", "''") & "'" & " and partparacode=" & "'" & Replace(s_lclPartParaCode, "'", "''") & "'" & " and HomogenizationInd = 'N' and (sampleno) in (" & SamplenoStr & ") order by sampleno"
		DsRbar = modData.DatasetReturn(SrRangeRbarQry)
		
		If DsRbar.Tables(0).Rows.Count > 0 Then
			
			If s_string = "G" Then
				
				CntRows = CShort(DsRbar.Tables(0).Rows.Count - 1)
				
				' Walks the returned rows, in sample order, from last to first,
				' and stops at the first range not above d_lclCenterRange.
				For colno = CShort(LastSampleNos) To CShort(LastSampleNos - Nos + 1) Step -1
					' The walk follows the returned rows rather than colno, so a sample number
					' with no row is skipped and the previous returned row is used; a range equal
					' to the centre ends the run.
					If DsRbar.Tables(0).Rows(CntRows).Item("SampleRange") > d_lclCenterRange Then
						greaterthanmeanno = CShort(greaterthanmeanno + 1)
						
						CntRows = CShort(CntRows - 1)
						' Stops when the returned rows run out, which happens before Nos steps if
						' fewer rows came back.
						If CntRows < 0 Then Exit For
					Else
						Exit For
					End If
				Next 
				
				RangeGreaterLessRBar = greaterthanmeanno
				
			End If
			If s_string = "L" Then
				
				greaterthanmeanno = 0
				CntRows = CShort(DsRbar.Tables(0).Rows.Count - 1)
				
				For colno = CShort(LastSampleNos) To CShort(LastSampleNos - Nos + 1) Step -1
					If d_lclCenterRange > DsRbar.Tables(0).Rows(CntRows).Item("SampleRange") Then
						greaterthanmeanno = CShort(greaterthanmeanno + 1)
						
						CntRows = CShort(CntRows - 1)
						If CntRows < 0 Then Exit For
					Else
						Exit For
					End If
				Next 
				
				RangeGreaterLessRBar = greaterthanmeanno
				
			End If
		End If
		DsRbar.Clear()
		
	End Function
	
	''' <summary>
	''' Same count as RangeGreaterLessRBar but on XBar against d_lclCenterMean: ranges 5,7,9 above a
	''' centre of 6 read from the newest give 2, stopping at 5.
	''' </summary>
	Public Function MeanGreaterLessXBar(ByRef LastSampleNos As Integer, ByRef Nos As Short, ByRef s_string As String) As Short
		
		Dim Query_s, SamplenoStr As String
		Dim DsXbar As DataSet
		Dim colno, greaterthanmeanno, sample, CntRows As Short
		
		'finding out the no of point greater than the mean value.
		
		colno = 0
		greaterthanmeanno = 0
		CntRows = 0
		
		SamplenoStr = CStr(LastSampleNos - Nos + 1)
		
		For sample = CShort(LastSampleNos - Nos + 2) To CShort(LastSampleNos)
			SamplenoStr = SamplenoStr & "," & CStr(sample)
		Next 
		
		Query_s = " Select xbar,SampleRange From JobSample " & "WHERE jobserialno=" & CStr(l_lclJobSrNo) & " and MachineNo = " & "'" & Replace(s_lclMachineNo, "'", "''") & "'" & " and partparacode=" & "'" & Replace(s_lclPartParaCode, "'", "''") & "'" & " and HomogenizationInd = 'N' and (sampleno) in (" & SamplenoStr & ") order by sampleno"
		DsXbar = modData.DatasetReturn(Query_s)
		
		If DsXbar.Tables(0).Rows.Count > 0 Then
			
			If s_string = "G" Then
				
				' CntRows holds the row count here, not the last index, so rows are read at
				' CntRows - 1 and the walk ends at zero.
				CntRows = DsXbar.Tables(0).Rows.Count
				For colno = CShort(LastSampleNos) To CShort(LastSampleNos - Nos + 1) Step -1
					If DsXbar.Tables(0).Rows(CntRows - 1).Item("XBar") > d_lclCenterMean Then
						greaterthanmeanno = CShort(greaterthanmeanno + 1)
						CntRows = CntRows - 1
						If CntRows <= 0 Then Exit For
					Else
						Exit For
					End If
				Next 
				
				MeanGreaterLessXBar = greaterthanmeanno
			End If
			
			If s_string = "L" Then
				
				greaterthanmeanno = 0
				CntRows = DsXbar.Tables(0).Rows.Count
				For colno = CShort(LastSampleNos) To CShort(LastSampleNos - Nos + 1) Step -1
					If d_lclCenterMean > DsXbar.Tables(0).Rows(CntRows - 1).Item("XBar") Then
						greaterthanmeanno = CShort(greaterthanmeanno + 1)
						CntRows = CntRows - 1
						If CntRows <= 0 Then Exit For
					Else
						Exit For
					End If
				Next 
				
				MeanGreaterLessXBar = greaterthanmeanno
			End If
		End If
		DsXbar.Clear()
		
	End Function
	
	''' <summary>
	''' Length of the strictly rising XBar run that ends at the newest loaded row, reading
	''' DsSamplesFormLoad backwards for up to Nos comparisons. XBar 4,5,7,9 gives 4; if the point
	''' before the newest is equal or higher the result is 0, not 1. The result can reach Nos + 1,
	''' and fewer than two rows give 0.
	''' </summary>
	Public Function ReverseRaisingOfTrendsUpMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		Dim LastVal As Double
		Dim CurVal As Double
		
		' Starts at 1 because the newest point itself counts as part of a run once one rise is
		' found.
		ReverseRaisingOfTrendsUpMean = 1
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			LastVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("XBar")
			
			For j = Nos To 1 Step -1
				
				RowCount = RowCount - 1
				If RowCount < 0 Then
					Exit For
				End If
				CurVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("XBar")
				If LastVal > CurVal Then
					'raised
					ReverseRaisingOfTrendsUpMean = ReverseRaisingOfTrendsUpMean + 1
					LastVal = CurVal
				Else
					' Only a break on the very first comparison resets to 0; a break later keeps
					' the run counted so far.
					If ReverseRaisingOfTrendsUpMean = 1 Then
						ReverseRaisingOfTrendsUpMean = 0
					End If
					'added on 25th feb
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfTrendsUpMean = 0
		End If
		
	End Function
	
	''' <summary>
	''' Mirror of ReverseRaisingOfTrendsUpMean for a strictly falling XBar run: 9,7,5 ending at the
	''' newest gives 3.
	''' </summary>
	Public Function ReverseRaisingOfTrendsDownMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		Dim LastVal As Double
		Dim CurVal As Double
		
		ReverseRaisingOfTrendsDownMean = 1
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			LastVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("XBar")
			
			For j = Nos To 1 Step -1
				RowCount = RowCount - 1
				If RowCount < 0 Then
					Exit For
				End If
				
				CurVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("XBar")
				
				If LastVal < CurVal Then
					'falling
					ReverseRaisingOfTrendsDownMean = ReverseRaisingOfTrendsDownMean + 1
					LastVal = CurVal
				Else
					If ReverseRaisingOfTrendsDownMean = 1 Then
						ReverseRaisingOfTrendsDownMean = 0
					End If
					'added on 25th feb
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfTrendsDownMean = 0
		End If
		
	End Function
	
	''' <summary>
	''' Same rising-run count as ReverseRaisingOfTrendsUpMean, applied to SampleRange.
	''' </summary>
	Public Function ReverseRaisingOfTrendsUpRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		Dim LastVal As Double
		Dim CurVal As Double
		
		ReverseRaisingOfTrendsUpRange = 1
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			LastVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("SampleRange")
			
			For j = Nos To 1 Step -1
				RowCount = RowCount - 1
				If RowCount < 0 Then
					Exit For
				End If
				
				CurVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("SampleRange")
				If LastVal > CurVal Then
					'raised
					ReverseRaisingOfTrendsUpRange = ReverseRaisingOfTrendsUpRange + 1
					LastVal = CurVal
				Else
					If ReverseRaisingOfTrendsUpRange = 1 Then
						ReverseRaisingOfTrendsUpRange = 0
					End If
					'added on 25th feb
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfTrendsUpRange = 0
		End If
		
	End Function
	
	''' <summary>
	''' Same falling-run count as ReverseRaisingOfTrendsDownMean, applied to SampleRange.
	''' </summary>
	Public Function ReverseRaisingOfTrendsDownRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		Dim LastVal As Double
		Dim CurVal As Double
		
		ReverseRaisingOfTrendsDownRange = 1
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			LastVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("SampleRange")
			
			For j = Nos To 1 Step -1
				RowCount = RowCount - 1
				If RowCount < 0 Then
					Exit For
				End If
				
				CurVal = DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("SampleRange")
				
				If LastVal < CurVal Then
					'falling
					ReverseRaisingOfTrendsDownRange = ReverseRaisingOfTrendsDownRange + 1
					LastVal = CurVal
				Else
					If ReverseRaisingOfTrendsDownRange = 1 Then
						ReverseRaisingOfTrendsDownRange = 0
					End If
					'added on 25th feb
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfTrendsDownRange = 0
		End If
		
	End Function
	
	''' <summary>
	''' Counts up to Nos newest loaded rows in a row whose XBar is strictly above d_lclCenterMean,
	''' starting from 0. With XBar 8,4,7,9 and a centre of 6 the result is 2.
	''' </summary>
	Public Function ReverseRaisingOfGreaterThMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		
		ReverseRaisingOfGreaterThMean = 0
		
		' With a single loaded row the result is 0 even when that row lies above the centre.
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			For j = Nos To 1 Step -1
				
				If RowCount < 0 Then Exit For
				If DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("XBar") > d_lclCenterMean Then
					ReverseRaisingOfGreaterThMean = ReverseRaisingOfGreaterThMean + 1
					RowCount = RowCount - 1
				Else
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfGreaterThMean = 0
		End If
		
	End Function
	
	''' <summary>
	''' Counts up to Nos newest loaded rows in a row whose XBar is strictly below d_lclCenterMean; a
	''' value equal to the centre ends the run.
	''' </summary>
	Public Function ReverseRaisingOfLessThMean(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		
		ReverseRaisingOfLessThMean = 0
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			For j = Nos To 1 Step -1
				
				If RowCount < 0 Then Exit For
				If DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("XBar") < d_lclCenterMean Then
					ReverseRaisingOfLessThMean = ReverseRaisingOfLessThMean + 1
					RowCount = RowCount - 1
				Else
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfLessThMean = 0
		End If
		
	End Function
	
	''' <summary>
	''' Counts up to Nos newest loaded rows in a row whose SampleRange is strictly above
	''' d_lclCenterRange; fewer than two rows give 0.
	''' </summary>
	Public Function ReverseRaisingOfGreaterThRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		
		ReverseRaisingOfGreaterThRange = 0
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			For j = Nos To 1 Step -1
				
				If RowCount < 0 Then Exit For
				If DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("SampleRange") > d_lclCenterRange Then
					ReverseRaisingOfGreaterThRange = ReverseRaisingOfGreaterThRange + 1
					RowCount = RowCount - 1
				Else
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfGreaterThRange = 0
		End If
		
	End Function
	
	''' <summary>
	''' Counts up to Nos newest loaded rows in a row whose SampleRange is strictly below
	''' d_lclCenterRange.
	''' </summary>
	Public Function ReverseRaisingOfLessThRange(ByRef LastSampleNos As Integer, ByRef Nos As Short) As Short
		Dim j, RowCount As Integer
		
		ReverseRaisingOfLessThRange = 0
		
		If DsSamplesFormLoad.Tables(0).Rows.Count > 1 Then
			RowCount = DsSamplesFormLoad.Tables(0).Rows.Count - 1
			For j = Nos To 1 Step -1
				
				If RowCount < 0 Then Exit For
				If DsSamplesFormLoad.Tables(0).Rows(RowCount).Item("SampleRange") < d_lclCenterRange Then
					ReverseRaisingOfLessThRange = ReverseRaisingOfLessThRange + 1
					RowCount = RowCount - 1
				Else
					Exit For
				End If
			Next 
		Else
			ReverseRaisingOfLessThRange = 0
		End If
		
	End Function
	
	''' <summary>
	''' Write-only; the date and time are only stored in s_lclSampleDate and s_lclSampleTime for
	''' other members to read.
	''' </summary>
	Public WriteOnly Property SampleDate As String
		Set(ByVal Value As String)
			s_lclSampleDate = Value
		End Set
	End Property
	
	Public WriteOnly Property SampleTime As String
		Set(ByVal Value As String)
			s_lclSampleTime = Value
		End Set
	End Property
	
	Private Sub Class_Terminate()
		Dispose()
	End Sub
	''' <summary>
	''' When the garbage collector finalizes the object, Dispose runs through Class_Terminate before
	''' the base finalizer.
	''' </summary>
	Protected Overrides Sub Finalize()
		Class_Terminate()
		MyBase.Finalize()
	End Sub

    
End Class
