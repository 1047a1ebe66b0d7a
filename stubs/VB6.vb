' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is
' not to be had here: only the two members that src/ calls, CopyArray and Format.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module VB6Functions

        ' Returns a copy of the array passed; Nothing stays Nothing.
        Public Function CopyArray(ByVal Source As Array) As Array
            If Source Is Nothing Then Return Nothing
            Return CType(Source.Clone(), Array)
        End Function

        ' Formats a date or time by a VB6 format string. Tokens: yyyy, yy, mm/m (month, or minutes
        ' after an hour or before seconds), dd/d, hh/h, nn, ss/s and AM/PM, which also turns the
        ' hours to the 12-hour clock. Any other character is copied as it is.
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Not IsDate(Expression) Then Return CStr(Expression)
            Dim d As Date = CDate(Expression)
            Dim ampm As Boolean = Style.ToUpper().Contains("AM/PM")
            Dim result As New System.Text.StringBuilder()
            Dim lastWasHour As Boolean = False
            Dim i As Integer = 0
            While i < Style.Length
                Dim c As Char = Char.ToLower(Style(i))
                Dim n As Integer = 1
                While i + n < Style.Length AndAlso Char.ToLower(Style(i + n)) = c
                    n += 1
                End While
                If Style.Substring(i).ToUpper().StartsWith("AM/PM") Then
                    result.Append(If(d.Hour < 12, "AM", "PM"))
                    n = 5
                Else
                    Dim minuteNext As Boolean = c = "m"c AndAlso Style.Substring(i + n).TrimStart(":"c, " "c).ToLower().StartsWith("s")
                    Select Case c
                        Case "y"c
                            result.Append(If(n >= 4, d.Year.ToString("0000"), (d.Year Mod 100).ToString("00")))
                        Case "m"c
                            Dim v As Integer = If(lastWasHour OrElse minuteNext, d.Minute, d.Month)
                            result.Append(If(n >= 2, v.ToString("00"), v.ToString()))
                        Case "d"c
                            result.Append(If(n >= 2, d.Day.ToString("00"), d.Day.ToString()))
                        Case "h"c
                            Dim h As Integer = If(ampm, (d.Hour + 11) Mod 12 + 1, d.Hour)
                            result.Append(If(n >= 2, h.ToString("00"), h.ToString()))
                        Case "n"c
                            result.Append(If(n >= 2, d.Minute.ToString("00"), d.Minute.ToString()))
                        Case "s"c
                            result.Append(If(n >= 2, d.Second.ToString("00"), d.Second.ToString()))
                        Case Else
                            result.Append(Style.Substring(i, n))
                    End Select
                    If c <> ":"c AndAlso c <> " "c Then lastWasHour = (c = "h"c)
                End If
                i += n
            End While
            Return result.ToString()
        End Function

    End Module

End Namespace
