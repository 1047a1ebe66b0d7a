' Holds the inputs and settings for an X-bar/range trend check on one station and sample, and
' reads back two results. Callers fill the state through write-only Set properties: job, machine,
' part, sample, limits and mean/range values. PreviousMeanRange then uses some of that state to
' load the prior sample's XBar and SampleRange from JobSample. RaisingTrendSetting loads the
' station's row from XBarSettings into the flag, limit and run-length fields, and reports whether
' that station has a usable setting. The reset-only properties clear individual run counters
' between analyses, and TrendLevel and TrendAnalysisSuccess expose what the analysis leaves in the
' shared fields.
Partial Class ClsTrendAnalysis

    ''' <summary>
    ''' Loads XBar and SampleRange for the sample just before the current one, matched by job
    ''' serial, machine and part parameter code. Only rows with HomogenizationInd 'N' count. Set
    ''' SetJobSrNo, SetMachineNo, SetPartParameterCode and SetSampleNo before calling. Any exception
    ''' is passed on to the caller.
    ''' </summary>
    Public Sub PreviousMeanRange()
        ' Any exception is rethrown unchanged, so a missing table or column reaches the caller
        ' instead of leaving the previous mean and range quietly stale.
        Try
            Dim str As String = ""
            ' The query targets the sample one below l_lclSampleNo, so SetSampleNo = 5 reads
            ' sampleno 4, and sample 1 looks for sampleno 0. Machine and part codes have single
            ' quotes doubled to keep the SQL literal intact, while the numeric job serial number
            ' is left unquoted.
            str = "Select xbar,SampleRange From JobSample WHERE jobserialno=" & Trim(l_lclJobSrNo) & _
             " and MachineNo = '" & Replace(s_lclMachineNo, "'", "''") & "' and partparacode='" & Replace(s_lclPartParaCode, "'", "''") & _
             "' and HomogenizationInd = 'N' and sampleno= " & (l_lclSampleNo - 1)
            DsJobSample = DatasetReturn(str)
            ' With no matching row, d_lclPrevMean and d_lclPrevRange keep whatever they held
            ' before, so callers should check i_JobSampleCnt rather than assume these values
            ' belong to this sample.
            If DsJobSample.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read. If several unhomogenized rows share the same keys,
                ' the others are ignored.
                d_lclPrevMean = DsJobSample.Tables(0).Rows(0).Item("XBar")
                d_lclPrevRange = DsJobSample.Tables(0).Rows(0).Item("SampleRange")
            End If
            ' The row count is stored even when it is zero, so callers can tell "no previous
            ' sample" apart from a found one.
            i_JobSampleCnt = DsJobSample.Tables(0).Rows.Count
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace, which Throw ex would reset.
            Throw
        End Try
    End Sub
#Region "Functions And Subs"
    ''' <summary>
    ''' Loads the XBar settings for s_lclSettingStationNo and returns b_lclSettingNotDone. True
    ''' means the station has no usable trend setting. False means the flags, limits and run lengths
    ''' were loaded. Any exception is caught, and the function then returns True.
    ''' </summary>
    Public Function RaisingTrendSetting() As Boolean
        Try
            Dim str As String = ""
            CheckingCompanySetting()
            ' Resetting the flag first stops a True left by an earlier call from leaking into this
            ' station's result.
            b_lclSettingNotDone = False
            ' The station number has single quotes doubled so that it stays one SQL string
            ' literal.
            str = " Select * from XBarSettings where stationno= '" & Replace(s_lclSettingStationNo, "'", "''") & "'"
            DsXBarSetting = DatasetReturn(str)
            ' There are three outcomes. With no settings row, the fields are reinitialized, two
            ' trends are assumed, and True is returned at once. With every trend flag "N" and no
            ' PpkLimit, True is returned and nothing is loaded. In every other case all columns
            ' are copied into fields and False is returned.
            If DsXBarSetting.Tables(0).Rows.Count = 0 Then  '###########################################################################
                ' This early return skips the clearing of s_lclActiveForm at the end of the
                ' method, so the active form name survives when the station has no settings row.
                b_lclSettingNotDone = True : InitializationOfVariables() : i_lclNoOfTrends = 2 : Return b_lclSettingNotDone
            ElseIf (DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("LessThanMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("MiddleThirdMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("MiddleThirdRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("ZoneAMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("ZoneBMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("ZoneCMean") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("ZoneARange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("ZoneBRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("ZoneCRange") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMeanLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMeanLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRangeLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRangeLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRangeLevel2") = "N" And
               DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRangeLevel2") = "N" And
               IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("PpkLimit")) = True) Then  '###########################################################################
                ' The False written to the function name here is replaced at the end by
                ' b_lclSettingNotDone, so the caller still receives True for a station whose rules
                ' are all switched off.
                RaisingTrendSetting = False : b_lclSettingNotDone = True
            Else
                ' NoOfTrends runs before any column is copied, so it sees the field values from
                ' before this load rather than the new row's flags.
                b_lclSettingNotDone = False : NoOfTrends() : b_lclFormIsLoad = True
                ' From here on, each DBNull column is skipped and its field keeps its earlier
                ' value. A station with partial settings can therefore inherit flags from a
                ' previously loaded station unless InitializationOfVariables ran in between.
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LevelOneMandatory")) = False Then s_lclLevelOneMandatory = DsXBarSetting.Tables(0).Rows(0).Item("LevelOneMandatory")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LevelTwoMandatory")) = False Then s_lclLevelTwoMandatory = DsXBarSetting.Tables(0).Rows(0).Item("LevelTwoMandatory")
                ' PpkLimit and CpkLimit are stored in d_lclPpkValue and d_lclCpkValue as limits.
                ' These are separate from d_lclPpk and d_lclCpk, which callers supply through
                ' SetPpkValue and SetCpkValue.
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("PpkLimit")) = False Then d_lclPpkValue = DsXBarSetting.Tables(0).Rows(0).Item("PpkLimit")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("CpkLimit")) = False Then d_lclCpkValue = DsXBarSetting.Tables(0).Rows(0).Item("CpkLimit")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("PointsOutsideLimitMean")) = False Then s_lclTrendsPointsOutsideLimitMean = DsXBarSetting.Tables(0).Rows(0).Item("PointsOutsideLimitMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("PointsOutsideLimitRange")) = False Then s_lclTrendsPointsOutsideLimitRange = DsXBarSetting.Tables(0).Rows(0).Item("PointsOutsideLimitRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMean")) = False Then s_lclTrendsUpMean = DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMean")) = False Then s_lclTrendsDownMean = DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMeanLevel2")) = False Then s_lclTrendsUpMeanLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpMeanLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMeanLevel2")) = False Then s_lclTrendsDownMeanLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownMeanLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRange")) = False Then s_lclTrendsUpRange = DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRange")) = False Then s_lclTrendsDownRange = DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRangeLevel2")) = False Then s_lclTrendsUpRangeLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsUpRangeLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRangeLevel2")) = False Then s_lclTrendsDownRangeLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsDownRangeLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMean")) = False Then s_lclTrendsGreaterThanMean = DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LessThanMean")) = False Then s_lclTrendsLessThanMean = DsXBarSetting.Tables(0).Rows(0).Item("LessThanMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanLevel2")) = False Then s_lclTrendsGreaterThanMeanLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanLevel2")) = False Then s_lclTrendsLessThanMeanLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRange")) = False Then s_lclTrendsGreaterThanMeanRange = DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRange")) = False Then s_lclLessThanMeanRange = DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRangeLevel2")) = False Then s_lclTrendsGreaterThanMeanRangeLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("GreaterThanMeanRangeLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRangeLevel2")) = False Then s_lclTrendsLessThanMeanRangeLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("LessThanMeanRangeLevel2")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("MiddleThirdMean")) = False Then s_lclTrendsMiddleThirdMean = DsXBarSetting.Tables(0).Rows(0).Item("MiddleThirdMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("MiddleThirdRange")) = False Then s_lclTrendsMiddleThirdRange = DsXBarSetting.Tables(0).Rows(0).Item("MiddleThirdRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("ZoneAMean")) = False Then s_lclTrendsZoneAMean = DsXBarSetting.Tables(0).Rows(0).Item("ZoneAMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("ZoneBMean")) = False Then s_lclTrendsZoneBMean = DsXBarSetting.Tables(0).Rows(0).Item("ZoneBMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("ZoneCMean")) = False Then s_lclTrendsZoneCMean = DsXBarSetting.Tables(0).Rows(0).Item("ZoneCMean")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("ZoneARange")) = False Then s_lclTrendsZoneARange = DsXBarSetting.Tables(0).Rows(0).Item("ZoneARange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("ZoneBRange")) = False Then s_lclTrendsZoneBRange = DsXBarSetting.Tables(0).Rows(0).Item("ZoneBRange")
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("ZoneCRange")) = False Then s_lclTrendsZoneCRange = DsXBarSetting.Tables(0).Rows(0).Item("ZoneCRange")
                ' Run lengths are stored one above the configured count. For example, TrendsRuns =
                ' 6 leaves i_lclTrendSettingRunsLevel1 = 7. A zero leaves the field unchanged
                ' rather than setting a zero-length run. The same rule applies to the three lines
                ' that follow.
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsRuns") <> 0 Then i_lclTrendSettingRunsLevel1 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsRuns") + 1
                If DsXBarSetting.Tables(0).Rows(0).Item("TrendsRunsLevel2") <> 0 Then i_lclTrendSettingRunsLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("TrendsRunsLevel2") + 1
                If DsXBarSetting.Tables(0).Rows(0).Item("Runs") <> 0 Then i_lclTrendSettingGreaterLessRunsLevel1 = DsXBarSetting.Tables(0).Rows(0).Item("Runs") + 1
                If DsXBarSetting.Tables(0).Rows(0).Item("RunsLevel2") <> 0 Then i_lclTrendSettingGreaterLessRunsLevel2 = DsXBarSetting.Tables(0).Rows(0).Item("RunsLevel2") + 1
                If IsDBNull(DsXBarSetting.Tables(0).Rows(0).Item("RaisePpkTrend")) = False Then s_lclRaisePpkTrend = DsXBarSetting.Tables(0).Rows(0).Item("RaisePpkTrend")
            End If
            ' The return value always mirrors b_lclSettingNotDone, so the field and the result
            ' agree on every path that reaches this line.
            RaisingTrendSetting = b_lclSettingNotDone
            ' The active form name is cleared only after a settings row was found, whether usable
            ' or not.
            s_lclActiveForm = ""
        Catch ex As Exception
            ' On any failure the station is treated as having no usable setting. Fields already
            ' copied before the exception stay as they were.
            b_lclSettingNotDone = True : RaisingTrendSetting = True
        End Try
    End Function
#End Region

#Region "Properties SetStationNo "
    Public WriteOnly Property SetStationNo() As String
        Set(ByVal value As String)
            ' s_lclStationNo is a different field from s_lclSettingStationNo, which is the one
            ' RaisingTrendSetting queries on.
            s_lclStationNo = value
        End Set
    End Property
#End Region

#Region "Properties SetPartParameterCode "
    Public WriteOnly Property SetPartParameterCode() As String
        Set(ByVal value As String)
            ' This value is matched against partparacode in PreviousMeanRange, with its single
            ' quotes doubled there.
            s_lclPartParaCode = value
        End Set
    End Property
#End Region

#Region "Properties SetJobSrNo "
    Public WriteOnly Property SetJobSrNo() As Integer
        Set(ByVal value As Integer)
            ' The job serial number is written into the PreviousMeanRange query unquoted and
            ' passed through Trim, so it must be set before that call.
            l_lclJobSrNo = value
        End Set
    End Property
#End Region

#Region "Properties SetSampleCount "
    Public WriteOnly Property SetSampleCount() As Integer
        Set(ByVal value As Integer)
            l_lclSampleCount = value
        End Set
    End Property
#End Region

#Region "Properties SetMachineNo "
    Public WriteOnly Property SetMachineNo() As String
        Set(ByVal value As String)
            ' The machine number is compared as a quoted string in PreviousMeanRange, so it has to
            ' match the stored MachineNo exactly.
            s_lclMachineNo = value
        End Set
    End Property
#End Region

#Region "Properties SetSampleNo "
    Public WriteOnly Property SetSampleNo() As Integer
        Set(ByVal value As Integer)
            ' PreviousMeanRange subtracts one from this value to find the prior sample, so it
            ' should be the current sample number, not the previous one.
            l_lclSampleNo = value
        End Set
    End Property
#End Region

#Region "Properties SetWorkOrderNo "
    Public WriteOnly Property SetWorkOrderNo() As String
        Set(ByVal value As String)
            s_lclWorkorderNo = value
        End Set
    End Property
#End Region

#Region "Properties SetMean "
    Public WriteOnly Property SetMean() As Double
        Set(ByVal value As Double)
            ' The current sample mean is stored here, apart from d_lclPrevMean, which
            ' PreviousMeanRange loads for the prior sample.
            d_lclXMean = value
        End Set
    End Property
#End Region

#Region "Properties SetRange "
    Public WriteOnly Property SetRange() As Double
        Set(ByVal value As Double)
            d_lclRange = value
        End Set
    End Property
#End Region

#Region "Properties SetXDoubleBar "
    Public WriteOnly Property SetXDoubleBar() As Double
        Set(ByVal value As Double)
            ' The centre line for means is held in d_lclXDoubleBar, separate from the per-sample
            ' mean in d_lclXMean.
            d_lclXDoubleBar = value
        End Set
    End Property
#End Region

#Region "Properties SetRangeBar "
    Public WriteOnly Property SetRangeBar() As Double
        Set(ByVal value As Double)
            ' The centre line for ranges is held in d_lclRangeBar, separate from the per-sample
            ' range in d_lclRange.
            d_lclRangeBar = value
        End Set
    End Property
#End Region

#Region "Properties SetJobStartDate "
    Public WriteOnly Property SetJobStartDate() As Date
        Set(ByVal value As Date)
            d_lclJobStartDate = value
        End Set
    End Property
#End Region

#Region "Properties SetWorkOrderDate "
    Public WriteOnly Property SetWorkOrderDate() As Date
        Set(ByVal value As Date)
            d_lclWorkOrderDate = value
        End Set
    End Property
#End Region


#Region "Properties SetPartNo "
    Public WriteOnly Property SetPartNo() As String
        Set(ByVal value As String)
            s_lclPartNo = value
        End Set
    End Property
#End Region

#Region "Properties SetPrecision "
    Public WriteOnly Property SetPrecision() As Int16
        Set(ByVal value As Int16)
            ' The precision is an Int16, so values outside its range fail at the caller's
            ' conversion before they reach this setter.
            i_lclPrecision = value
        End Set
    End Property
#End Region

#Region "Properties SetProcessCode "
    Public WriteOnly Property SetProcessCode() As String
        Set(ByVal value As String)
            s_lclProcessCode = value
        End Set
    End Property
#End Region

#Region "Properties SetBatchNo "
    Public WriteOnly Property SetBatchNo() As String
        Set(ByVal value As String)
            s_lclBatchNo = value
        End Set
    End Property
#End Region

#Region "Properties SetJobStartTime "
    Public WriteOnly Property SetJobStartTime() As String
        Set(ByVal value As String)
            s_lclJobStartTime = value
            ' Dots become colons, so "10.30" is stored as "10:30". Text that contains no dot is
            ' stored unchanged.
            s_lclJobStartTime = Replace(s_lclJobStartTime, ".", ":")
        End Set
    End Property
#End Region

#Region "Properties TrendLevel "
    Public ReadOnly Property TrendLevel() As String
        Get
            ' The integer level count is returned as its string form, for example 2 becomes "2".
            Return i_lclLevels
        End Get
    End Property
#End Region

#Region "Properties SetUCLx "
    Public WriteOnly Property SetUCLx() As Double
        Set(ByVal value As Double)
            ' The four control limits for mean and range (UCLx, LCLx, UCLr, LCLr) are each stored
            ' in their own field. None of these setters checks that the lower limit is below the
            ' upper.
            d_lclUClx = value
        End Set
    End Property
#End Region

#Region "Properties SetLCLx "
    Public WriteOnly Property SetLCLx() As Double
        Set(ByVal value As Double)
            d_lclLCLx = value
        End Set
    End Property
#End Region


#Region "Properties SetUCLr "
    Public WriteOnly Property SetUCLr() As Double
        Set(ByVal value As Double)
            d_lclUCLr = value
        End Set
    End Property
#End Region

#Region "Properties SetLCLr "
    Public WriteOnly Property SetLCLr() As Double
        Set(ByVal value As Double)
            d_lclLCLr = value
        End Set
    End Property
#End Region

#Region "Properties SetReCalcLimitAfterSamples "
    Public WriteOnly Property SetReCalcLimitAfterSamples() As Int16
        Set(ByVal value As Int16)
            ' The sample interval for recalculating limits is stored as given. Zero and negative
            ' values are not rejected here.
            i_lclReCalcLimitAfterSamples = value
        End Set
    End Property
#End Region


#Region "Properties SetLSL "
    Public WriteOnly Property SetLSL() As Double
        Set(ByVal value As Double)
            d_lclLSL = value
        End Set
    End Property
#End Region

#Region "Properties SetManned "
    Public WriteOnly Property SetManned() As String
        Set(ByVal value As String)
            ' The incoming text is compared with the Boolean True under VB conversion rules. Text
            ' that converts to True, such as "True", stores "Y", and anything that converts to
            ' False stores "N".
            If value = True Then
                value = "Y"
            Else
                value = "N"
            End If
            s_lclManned = value
        End Set
    End Property
#End Region

#Region "Properties SetUSL "
    Public WriteOnly Property SetUSL() As Double
        Set(ByVal value As Double)
            d_lclUSL = value
        End Set
    End Property
#End Region

    Public WriteOnly Property SetTrendRuns() As Int16
        Set(ByVal value As Int16)
            ' SetTrendRuns stores the given count in i_lclTrendsRuns. TrendRun writes to the same
            ' field but always sets it to zero.
            i_lclTrendsRuns = value
        End Set
    End Property


#Region "Properties TrendAnalysisSuccess "
    Public ReadOnly Property TrendAnalysisSuccess() As Boolean
        Get
            ' This returns b_lclTrendAnalysisSuccess exactly as the analysis left it. The field is
            ' never reset by the properties shown here.
            Return b_lclTrendAnalysisSuccess
        End Get
    End Property
#End Region

#Region "Properties SetSample100Percent "
    Public WriteOnly Property SetSample100Percent() As String
        Set(ByVal value As String)
            s_lclsample100Perc = value
        End Set
    End Property
#End Region

#Region "Properties SetPpkValue "
    Public WriteOnly Property SetPpkValue() As Double
        Set(ByVal value As Double)
            ' The Ppk passed in by the caller goes to d_lclPpk, not to the PpkLimit field
            ' d_lclPpkValue, so setting it does not change the configured limit.
            d_lclPpk = value
        End Set
    End Property
#End Region

#Region "Properties SetCpkValue "
    Public WriteOnly Property SetCpkValue() As Double
        Set(ByVal value As Double)
            ' The Cpk passed in by the caller goes to d_lclCpk, kept apart from d_lclCpkValue,
            ' which is loaded from CpkLimit.
            d_lclCpk = value
        End Set
    End Property
#End Region

#Region "Properties SetCenterMean "
    Public WriteOnly Property SetCenterMean() As Double
        Set(ByVal value As Double)
            d_lclCenterMean = value
        End Set
    End Property
#End Region

#Region "Properties SetCenterRange "
    Public WriteOnly Property SetCenterRange() As Double
        Set(ByVal value As Double)
            d_lclCenterRange = value
        End Set
    End Property
#End Region


#Region "Properties ReadingTaken "
    Public WriteOnly Property ReadingTaken() As Boolean
        Set(ByVal value As Boolean)
            ' This only records whether a reading was taken. Nothing in these properties reads
            ' b_ReadingTaken back.
            b_ReadingTaken = value
        End Set
    End Property
#End Region

#Region "Properties TrendRuns "
    Public WriteOnly Property TrendRun() As Int16
        Set(ByVal value As Int16)
            ' The assigned value is ignored, and any assignment resets the upward mean run counter
            ' to zero. The properties below follow the same pattern for their own counters.
            i_lclTrendsRuns = 0
        End Set
    End Property
#End Region

#Region "Properties TrendRunsDown "
    Public WriteOnly Property TrendRunDown() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the downward mean run counter, whatever value is passed.
            i_lclTrendsRunsDown = 0
        End Set
    End Property
#End Region

#Region "Properties RunRange "
    Public WriteOnly Property RunRange() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the upward range run counter, whatever value is passed.
            i_lclTrendsRunsRange = 0
        End Set
    End Property
#End Region

#Region "Properties DownRange "
    Public WriteOnly Property DownRange() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the downward range run counter, whatever value is passed.
            i_lclTrendsDownRange = 0
        End Set
    End Property
#End Region

#Region "Properties LessThanMean "
    Public WriteOnly Property LessThanMean() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the below-mean run counter, whatever value is passed.
            i_lclLessThanMean = 0
        End Set
    End Property
#End Region

    Public WriteOnly Property GreaterThanMean() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the above-mean run counter, whatever value is passed.
            i_lclGreaterThanMean = 0
        End Set
    End Property

#Region "Properties LessThanRange"
    Public WriteOnly Property LessThanRange() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the below-range run counter, whatever value is passed.
            i_lclLessThanRange = 0
        End Set
    End Property
#End Region

#Region "Properties GreaterThanRange"
    Public WriteOnly Property GreaterThanRange() As Int16
        Set(ByVal value As Int16)
            ' Any assignment clears the above-range run counter, whatever value is passed.
            i_lclGreaterThanRange = 0
        End Set
    End Property
#End Region

#Region "Properties ActiveForm "
    Public WriteOnly Property ActiveForm() As String
        Set(ByVal value As String)
            ' RaisingTrendSetting blanks this field whenever it finds a settings row, so set it
            ' again after calling that function if it is still needed.
            s_lclActiveForm = value
        End Set
    End Property
#End Region

#Region "Properties CurrentChart "
    Public WriteOnly Property CurrentChart() As String
        Set(ByVal value As String)
            ' The chart name is stored as given, with no check against any known list of charts.
            s_lclCurrentChart = value
        End Set
    End Property
#End Region

#Region "Properties LocalHostName "
    Public WriteOnly Property LocalHostName() As String
        Set(ByVal value As String)
            ' The host name is stored as given, without trimming or validation.
            s_lclLocalHostName = value
        End Set
    End Property
#End Region

End Class
