' Provides shared data-access helpers that all run SQL over the single module-level ODBC
' connection, plus statistical helpers for process-control charts. SumXRSDBar only builds query
' text. Callers then run that text through ExecuteReaderSelect, ExecuteReaderSelectAggFuntion,
' ExecuteNonQueryForDML or DatasetReturn, each of which opens gblCnn first if it is not open.
' ProcessStatusColor reads its capability limits through ExecuteReaderSelect, so gblCnn must be
' assigned before any of these are called.
Option Explicit On

Imports System.Data.Odbc
Module modData

    ''' <summary>
    ''' Shared by every query helper here; it is never created in this module, and the helpers open
    ''' it on demand but never close it.
    ''' </summary>
    Public gblCnn As OdbcConnection

    Public gblConnectionStr As String

    Public gblServerName As String

    Public gblLocalHostName As String

    Public g_SellanexCommonFile As Boolean
    Public g_BRATAVIKSqlToolNet As Boolean
    Public g_CalCtrlLimit As Boolean
    Public Const g_AMPM As String = "AM/PM"

    ''' <summary>
    ''' Returns SQL text rather than running it, or an empty string on error; the single quotes in
    ''' the part code are doubled before being embedded.
    ''' </summary>
    Public Function SumXRSDBar(l_JobSrNo As Integer, ByRef s_PartParaCode As String, ByRef i_RecalSample As Short, Optional l_BRATAVIKSampleNo As Long = 0) As String
        Try
            SumXRSDBar = ""
            ' The inner query picks the first i_RecalSample non-homogenized sample numbers in
            ' ascending order, so with i_RecalSample = 25 only the 25 lowest-numbered samples are
            ' summed.
            SumXRSDBar = "Select sum(jobsample.xbar), sum(jobsample.Samplerange), sum(jobsample.Stddeviation),count(*) from jobsample where jobsample.partparacode = '" & Trim(s_PartParaCode).Replace("'", "''") & "' and jobsample.jobserialno = " & Trim(CStr(l_JobSrNo)) & " and jobsample.HomogenizationInd = 'N' and jobsample.sampleno in (select top " & i_RecalSample & " js.SampleNo from Jobsample js where js.partparacode = '" & Trim(s_PartParaCode).Replace("'", "''") & "' and  js.jobserialno = " & Trim(CStr(l_JobSrNo)) & " And js.HomogenizationInd = 'N' order by Js.sampleno)"
            ' This filter applies to the outer query, so it narrows the top-N set: if samples 1 to
            ' 25 are selected and l_BRATAVIKSampleNo is 20, only samples 21 to 25 are summed.
            If l_BRATAVIKSampleNo > 0 Then SumXRSDBar = SumXRSDBar & " And jobsample.SampleNo>" & CStr(l_BRATAVIKSampleNo)
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Returns the first column of the first row as an integer, or 0 when there is no row or the
    ''' query fails, in which case the error is shown in a message box.
    ''' </summary>
    Public Function ExecuteReaderSelectAggFuntion(s_Sql As String) As Integer

        Dim cm As OdbcCommand
        Dim Obj As Object
        Dim iCount As Integer = 0
        Try

            If gblCnn.State = ConnectionState.Closed Then
                gblCnn.Open()
            End If

            cm = New OdbcCommand(s_Sql, gblCnn)

            Obj = cm.ExecuteScalar()
            If Obj IsNot Nothing Then
                ' Val then Convert.ToInt32 rounds a fractional result, so "12.7" becomes 13, and a
                ' DBNull's empty text becomes 0.
                iCount = Convert.ToInt32(Val(Obj.ToString()))
            Else
                Obj = ""
                iCount = Val(Obj.ToString())
            End If
            cm.Dispose()
            Return iCount

        Catch ex As Exception
            If cm IsNot Nothing Then cm.Dispose()
            MsgBox(ex.Message)
            Return iCount
        End Try

    End Function

    ''' <summary>
    ''' Errors are rethrown, and the caller owns the open reader returned and must dispose it, as
    ''' ProcessStatusColor does with Using.
    ''' </summary>
    Public Function ExecuteReaderSelect(s_Sql As String) As OdbcDataReader

        Dim odrRecordSet As OdbcDataReader
        Dim ocmCommand As OdbcCommand
        Try

            If gblCnn.State = ConnectionState.Closed Then
                gblCnn.Open()
            End If

            ocmCommand = New OdbcCommand(s_Sql, gblCnn)

            odrRecordSet = ocmCommand.ExecuteReader()
            ocmCommand.Dispose()
            Return odrRecordSet

        Catch ex As Exception
            If ocmCommand IsNot Nothing Then ocmCommand.Dispose()
            Throw
        End Try

    End Function

    ' The values, if any, go to the ? markers of s_Sql in order.
    Public Sub ExecuteNonQueryForDML(s_Sql As String, ParamArray values() As Object)

        Dim ocmCommand As OdbcCommand
        Try

            ' Parameters are added with empty names because ODBC binds them by position rather
            ' than by name.
            ocmCommand = New OdbcCommand(s_Sql, gblCnn)
            For Each value In values
                ocmCommand.Parameters.AddWithValue("", value)
            Next

            If gblCnn.State <> ConnectionState.Open Then
                gblCnn.Open()
            End If

            ocmCommand.ExecuteNonQuery()
            ocmCommand.Dispose()

        Catch ex As Exception
            If ocmCommand IsNot Nothing Then ocmCommand.Dispose()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other helpers, any error is swallowed, so a failed query yields an empty or
    ''' partly filled DataSet rather than an exception.
    ''' </summary>
    Public Function DatasetReturn(s_Sql As String, ParamArray values() As Object)


        Dim OdCmd As New OdbcDataAdapter(s_Sql, gblCnn)
        For Each value In values
            OdCmd.SelectCommand.Parameters.AddWithValue("", value)
        Next
        Dim DsTemp As New DataSet
        Try  'Set connection object

            If gblCnn.State <> ConnectionState.Open Then
                gblCnn.Open()
            End If
            OdCmd.Fill(DsTemp)  'Fill Data Set
        Catch ex As Exception
        End Try

        Return DsTemp
    End Function

    ''' <summary>
    ''' Converts the value to text and swaps commas for dots, so "12,5" becomes "12.5"; on error the
    ''' result is Nothing.
    ''' </summary>
    Public Function ReplaceCommaByDecimal(ByRef d_Reading) As Object

        Try

            ReplaceCommaByDecimal = Replace(CStr(d_Reading), ",", ".")

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Quotes the date's text for use as a SQL literal, so the format follows CStr; input that is
    ''' not a date returns Nothing.
    ''' </summary>
    Public Function ChangeDateFormat(ByRef dt) As String
        Dim dat As String
        Try
            If IsDate(dt) Then
                dat = CStr(dt)

                ChangeDateFormat = "'" & dat & "'"
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Sample standard deviation over the first Count values, computed from the sums as (sum of
    ''' squares − n·mean²)/(n−1); for 2, 4 and 6 this gives (56 − 48)/2 = 4, whose square root is 2.
    ''' A Count of 0 or 1 returns 0.
    ''' </summary>
    Public Function StandardDeviation(ByRef Values() As Double, ByRef Count As Integer) As Double
        Try
            Dim i As Integer
            Dim MeanValue As Double = 0.0
            Dim MeanSquareValue As Double = 0.0
            Dim TestValue As Double

            For i = 0 To Count - 1
                MeanValue += Values(i)
                MeanSquareValue += Values(i) ^ 2
            Next

            MeanValue /= Count

            If Count > 1 Then
                TestValue = (MeanSquareValue - Count * (MeanValue ^ 2)) / (Count - 1)

                ' When all values are equal, rounding can push the variance slightly below zero,
                ' so anything that is not positive returns 0.
                If TestValue > 0.0 Then
                    StandardDeviation = System.Math.Sqrt(TestValue)
                Else
                    StandardDeviation = 0.0
                End If
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns "R", "B", "Y" or "G", or an empty string when s_CpkOrPpk is neither "Ppk" nor "Cpk"
    ''' (the match is case-sensitive), when a comparison involves NaN, or when reading the limits
    ''' fails. The range arguments default to 0, so the range test passes when they are omitted.
    ''' Example: XBar 10.2 within 9 to 11 with Cpk 1.2 against a limit of 1.33 gives in control but
    ''' not capable, so "B".
    ''' </summary>
    Public Function ProcessStatusColor(ByRef d_XBar As Double, ByRef d_LCL As Double, ByRef d_UCL As Double _
          , ByRef d_Cpk As Double, ByRef d_Ppk As Double, Optional ByVal s_CpkOrPpk As String = "", Optional ByRef d_Range As Double = 0 _
          , Optional ByRef d_LCLr As Double = 0 _
          , Optional ByRef d_UCLr As Double = 0) As String
        Dim SPCStatus, CapStatus, sql As String
        Dim CpkValue, PpkValue As Double
        Try

            SPCStatus = ""
            CapStatus = ""
            ProcessStatusColor = ""
            CpkValue = 0
            PpkValue = 0

            sql = "Select CPKLimit,PpkLimit  from XBarSettings"

            Using dr As OdbcDataReader = ExecuteReaderSelect(sql)
                ' Only the first settings row is used; a missing row or a zero limit falls back to
                ' 1.66 below.
                If dr.HasRows AndAlso dr.Read() Then
                    CpkValue = dr("CpkLimit")
                    PpkValue = dr("PpkLimit")
                End If
            End Using

            If s_CpkOrPpk = "Ppk" Then
                If PpkValue = 0 Then
                    PpkValue = 1.66
                End If
                If d_Ppk >= PpkValue Then
                    CapStatus = "CAP"
                ElseIf d_Ppk < PpkValue Then
                    CapStatus = "NCAP"
                End If
            ElseIf s_CpkOrPpk = "Cpk" Then
                If CpkValue = 0 Then
                    CpkValue = 1.66
                End If
                If d_Cpk >= CpkValue Then
                    CapStatus = "CAP"
                ElseIf d_Cpk < CpkValue Then
                    CapStatus = "NCAP"
                End If
            End If

            ' The process counts as in control when both the mean and the range lie within their
            ' limits, and out of control when either lies outside.
            If (d_XBar >= d_LCL And d_XBar <= d_UCL) And (d_Range >= d_LCLr And d_Range <= d_UCLr) Then
                SPCStatus = "WIC"
            ElseIf (d_XBar > d_UCL Or d_XBar < d_LCL) Or (d_Range > d_UCLr Or d_Range < d_LCLr) Then
                SPCStatus = "NIC"
            End If
            If SPCStatus = "NIC" And CapStatus = "NCAP" Then
                '2 Red
                ProcessStatusColor = "R"
            ElseIf SPCStatus = "WIC" And CapStatus = "NCAP" Then
                '1 Blue
                ProcessStatusColor = "B"
            ElseIf SPCStatus = "NIC" And CapStatus = "CAP" Then
                '3 Yellow
                ProcessStatusColor = "Y"
            ElseIf SPCStatus = "WIC" And CapStatus = "CAP" Then
                '0 Green
                ProcessStatusColor = "G"
            End If

        Catch ex As Exception

        End Try

    End Function
End Module
