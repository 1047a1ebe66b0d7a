Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Partial Friend Class ClsTrendAnalysis
    'variables for getting the part Para and shift
    '------------------
    '----variables for trend level and trend id
    '----

    'variables for Trends*********
    '*************
    '----trends and its level
    '****

    ''' <summary>
    ''' Walks the trend array filled as in PpKTrend and CpkTrend: row 0 holds the level and row 1
    ''' the trend id, one column per raised trend. For each column it shows one message box and then
    ''' runs the level 1 or level 2 action. Any exception ends the whole loop silently, so later
    ''' columns are skipped.
    ''' </summary>
    Public Sub RaisingOfTrendMessage(ByRef LevelTrendId As Object, ByRef Measure As System.Windows.Forms.Form)
        Dim s_lclLevel As String
        Try
            Dim i_lclII As Short
            s_lclLevel = ""

            ' The upper bound is inclusive, so the loop visits i_lclNoOfTrends + 1 columns; with a
            ' count of 3 it reads columns 0, 1, 2 and 3. LevelTrendId must have at least that many
            ' columns. Otherwise the out-of-range access is caught below and the remaining columns
            ' are not raised.
            For i_lclII = 0 To i_lclNoOfTrends
                ' Row 1 is the trend id. Ids with no case here, and columns still holding 0, raise
                ' no message and no action.
                Select Case LevelTrendId(1, i_lclII)
                    ' Id 1 is always shown and handled as level 2, whatever row 0 holds.
                    Case 1
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((1), "")
                        '-------------------------------
                        'viewing the message
                        s_lclLevel = 2
                        ' s_lclLevel is a String, so the number assigned above is turned into
                        ' text, giving "<part code>: Level - 2 - <message>". The box shows
                        ' s_lclTrendMessage as it stands after CustomisedMessage, so that call has
                        ' to stay first.
                        MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                        'Call the function which will do the action for level 2
                        ActionForTrendsAtLevel2((1), Measure)
                    ' Ids 2 and 3 are always shown and handled as level 1, whatever row 0 holds.
                    Case 2
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((2), "")
                        '-------------------------------
                        'viewing the message
                        s_lclLevel = 1
                        MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((2), Measure)
                    Case 3
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((3), "")
                        '-------------------------------
                        'viewing the message
                        s_lclLevel = 1
                        MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((3), Measure)
                    Case 4
                        ' For ids 4 to 11 the level comes from row 0: exactly 1 gives level 1, and
                        ' any other value gives level 2. Ids 1 to 3 ignore row 0 and use the fixed
                        ' level of their case.
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((4), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((4), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((4), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((4), Measure)
                        End If
                    Case 5
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((5), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((5), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((5), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((5), Measure)
                        End If
                    Case 6
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((6), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((6), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((6), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((6), Measure)
                        End If
                    Case 7
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((7), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((7), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((7), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((7), Measure)
                        End If
                    Case 8
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((8), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((8), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((8), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((8), Measure)
                        End If
                    Case 9
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((9), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((9), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((9), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((9), Measure)
                        End If
                    Case 10
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((10), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((10), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((10), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((10), Measure)
                        End If
                    Case 11
                        If LevelTrendId(0, i_lclII) = 1 Then
                            s_lclLevel = 1
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((11), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            ActionForTrendsAtLevel1((11), Measure)
                        Else
                            s_lclLevel = 2
                            '----Condition to register the function which will give the automatic customized message
                            CustomisedMessage((11), "")
                            '-------------------------------
                            'viewing the message
                            MsgBox(s_lclPartParaCode & ": Level - " & s_lclLevel & " - " & s_lclTrendMessage)
                            'Call the function which will do the action for level 2
                            ActionForTrendsAtLevel2((11), Measure)
                        End If
                    ' From id 12 on, the message carries no level text and the level 1 action is
                    ' always used.
                    Case 12
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((12), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((12), Measure)
                    Case 13
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((13), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((13), Measure)
                    Case 14
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((14), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((14), Measure)
                    Case 15
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((15), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((15), Measure)
                    Case 16
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((16), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((16), Measure)
                    Case 17
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((17), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((17), Measure)
                    Case 18
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((18), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((18), Measure)
                    Case 19
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((19), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((19), Measure)
                    Case 20
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((20), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((20), Measure)
                    Case 21
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((21), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((21), Measure)
                    Case 22
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((22), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((22), Measure)
                    Case 23
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((23), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((23), Measure)
                    Case 24
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((24), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((24), Measure)
                    Case 25
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((25), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((25), Measure)
                    Case 26
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((26), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((26), Measure)
                    Case 28
                        '----Condition to register the function which will give the automatic customized message
                        CustomisedMessage((28), "")
                        '-------------------------------
                        'viewing the message
                        MsgBox(s_lclPartParaCode & ": " & s_lclTrendMessage)
                        'Call the function which will do the action for level 1
                        ActionForTrendsAtLevel1((28), Measure)
                End Select
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Measure is typed Object here and used late-bound. It is passed on where a Form is required,
    ''' so a value that is not a Form fails at that call and the exception is caught here.
    ''' </summary>
    Private Sub ActionForTrendsAtLevel2(ByRef Trendid As Short, ByRef Measure As Object)
        Try
            ' The match is exact and case-sensitive. Only "Y" takes the mandatory branch; "y", an
            ' empty string or Nothing take the other branch.
            If s_lclLevelTwoMandatory = "Y" Then
                'Disabling the screen and only that trend observation 
                'Disabling the screen and carrying out the corrective action
                Measure.Enabled = False
                'Since not possible pass the form as load when more than one trend is raised at one shift
                'storing the trend id
                i_lclCurrentTrend = Trendid
                ' Must be set before the reset call, because the reset reads this field to decide
                ' whether to clear the counters.
                i_lclCurrentLevel = 2
                'calling the function to reset the variables which are used for trend observation 
                'so that the trend can again be raised
                ResettingOfDecisionCorrectiveAction(Trendid, Measure)

            Else
                'storing the current level as 2
                i_lclCurrentLevel = 2
                ResettingOfDecisionCorrectiveAction(Trendid, Measure)

            End If
            ' The mandatory branch leaves the form disabled, even where the reset enabled it; the
            ' other branch leaves it enabled.
            Measure.Enabled = (s_lclLevelTwoMandatory <> "Y")

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears the run counters of the trend just raised and recounts them, so that the same trend
    ''' can be raised again. Each id pair has its own counters: 4 and 5 the runs, 6 and 7 the range
    ''' runs, and 8 and 9 the greater and less than mean runs.
    ''' </summary>
    Private Sub ResettingOfDecisionCorrectiveAction(ByRef Trendid As Short, ByRef Measure As System.Windows.Forms.Form)
        Try
            'Resetting the Variables storing the observations and Level 2 Decision Corrective Actions 
            'Which are used to capture the trend incidence and Trend Action;if these are not reset,the trend 
            'will not be raised for 1st time
            If (Trendid = 4 Or Trendid = 5) And i_lclCurrentLevel = 2 Then
                'Reassigning the variables of trend runs to 0 
                i_lclTrendsRuns = 0
                ' Both directions are zeroed before the recount, so the up and down runs restart
                ' together.
                i_lclTrendsRunsDown = 0
                'Calling function to recount the trend runs of observation limits
                TrendUpDownMeanRuns()
                'Once context menu is clicked and level 1 decision and corrective action is entered
                'Enable the observation limit text box for receiving readings 
                Measure.Enabled = True
            ElseIf (Trendid = 6 Or Trendid = 7) And i_lclCurrentLevel = 2 Then
                'Reassigning the variables of trend runs to 0 
                i_lclTrendsRunsRange = 0
                i_lclTrendsDownRange = 0
                'Calling function to recount the trend runs of moving difference limits
                TrendUpDownRangeRuns()
                'Once context menu is clicked and level 1 decision and corrective action is entered
                'Enable the range  text box for receiving readings
                Measure.Enabled = True
            ElseIf (Trendid = 8 Or Trendid = 9) And i_lclCurrentLevel = 2 Then
                'Reassigning the variables of trend runs to 0 
                i_lclGreaterThanMean = 0
                i_lclLessThanMean = 0
                'Calling function to recount the trend runs of Greater than Mean and less than Mean
                GreaterLessthanMean()
                'Once context menu is clicked and level 1 decision and corrective action is entered
                'Enable the observation limit text box that means GT/LT mean limits for receiving readings
                Measure.Enabled = True
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Level 1 handling never changes Measure.Enabled. The mandatory branch differs only in that it
    ''' records the trend id in i_lclCurrentTrend.
    ''' </summary>
    Private Sub ActionForTrendsAtLevel1(ByRef Trendid As Short, ByRef Measure As System.Windows.Forms.Form)
        Try
            If s_lclLevelOneMandatory = "Y" Then
                'Storing the trend id
                i_lclCurrentTrend = Trendid
                ' The level is always 1 here, so the reset below never meets its level 2
                ' conditions and clears no counters.
                i_lclCurrentLevel = 1
                'calling the function to reset the variables which are used for trend observation 
                'so that the trend can again be raised
                ResettingOfDecisionCorrectiveAction(Trendid, Measure)
            Else
                'storing the current level as 1
                i_lclCurrentLevel = 1
                ResettingOfDecisionCorrectiveAction(Trendid, Measure)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the row count of the Trends table into i_lclNoOfTrends. RaisingOfTrendMessage uses
    ''' that count as its inclusive loop bound.
    ''' </summary>
    Private Sub NoOfTrends()
        Try
            Dim s_lclquery As String
            s_lclquery = " Select count(Trend)as TrendId from Trends "
            Using odbc_lclcmdData As OdbcDataReader = ExecuteReaderSelect(s_lclquery)
                ' When the query returns no rows, i_lclNoOfTrends keeps its earlier value.
                If odbc_lclcmdData.HasRows AndAlso odbc_lclcmdData.Read() Then
                    i_lclNoOfTrends = CShort(odbc_lclcmdData.Item("Trendid"))
                End If
            End Using
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Raises trend 26 at level 1 only when d_lclPpk is strictly below d_lclPpkValue; equal values
    ''' raise nothing.
    ''' </summary>
    Private Sub PpKTrend()
        Try
            ' '----Condition to see if pp kis less than 1.67 then standard deviation is adjusted
            '------Raising Pp k trend
            If d_lclPpk < d_lclPpkValue Then
                'registering the trends and its level in the array i_lclarrTrendsIdAndLevels
                i_lclLevels = 1
                ' RaisingOfTrendMessage handles id 26 with the level 1 action, and 26 is not among
                ' the ids whose counters the reset clears.
                i_lclTrend = 26
                'The corrective action for ttend Level is made available (Inserts all trends and
                'its CAs by the analysis against operator input which will be attained in the level 2
                'decision corrective action screen)
                InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                ' The corrective action is inserted before the array entry is written. If the
                ' write fails, the insert stays and i_lclInd does not advance.
                i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                ' Moves on to the next free column so the next trend does not overwrite this one.
                ' i_lclInd must stay below the array's column count.
                i_lclInd = i_lclInd + 1
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Works like PpKTrend but raises trend 28 when d_lclCpk is strictly below d_lclCpkValue.
    ''' RaisingOfTrendMessage handles 28 with the level 1 action.
    ''' </summary>
    Private Sub CpkTrend()
        Try
            '------Raising Cp k trend
            If d_lclCpk < d_lclCpkValue Then
                'registering the trends and its level in the array i_lclarrTrendsIdAndLevels
                i_lclLevels = 1
                i_lclTrend = 28
                'The corrective action for ttend Level is made available (Inserts all trends and
                'its PsCAs by the analysis against operator input which will be attained in the level 2
                'decision corrective action screen)
                InsertIntoCorrectiveAction(i_lclLevels, i_lclTrend)
                ' Row 0 takes the level and row 1 the trend id, the layout RaisingOfTrendMessage
                ' reads back.
                i_lclarrTrendsIdAndLevels(0, i_lclInd) = i_lclLevels
                i_lclarrTrendsIdAndLevels(1, i_lclInd) = i_lclTrend
                i_lclInd = i_lclInd + 1
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
End Class
