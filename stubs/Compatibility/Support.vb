' Stand-in for Microsoft.VisualBasic.Compatibility.VB6, which is not to be had on this machine:
' only Support.Format, for the VB6 date and time patterns the add-in's trace log uses.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public NotInheritable Class Support

        ''' <summary>
        ''' Formats a date with a VB6 pattern: yyyy, mm (month, or minutes after an hour), dd, hh, nn
        ''' (minutes) and ss, in any case; other characters are kept.
        ''' </summary>
        Public Shared Function Format(ByVal expression As Object, Optional ByVal style As String = "") As String
            Dim d As Date = CDate(expression)
            Dim result As New System.Text.StringBuilder
            Dim afterHour As Boolean = False
            Dim i As Integer = 0
            Do While i < style.Length
                Dim c As Char = Char.ToLowerInvariant(style(i))
                Dim n As Integer = 1
                Do While i + n < style.Length AndAlso Char.ToLowerInvariant(style(i + n)) = c
                    n += 1
                Loop
                Dim token As String = New String(c, n)
                Select Case token
                    Case "yyyy" : result.Append(d.Year.ToString("0000"))
                    Case "mm" : result.Append(If(afterHour, d.Minute, d.Month).ToString("00"))
                    Case "dd" : result.Append(d.Day.ToString("00"))
                    Case "hh" : result.Append(d.Hour.ToString("00"))
                    Case "nn" : result.Append(d.Minute.ToString("00"))
                    Case "ss" : result.Append(d.Second.ToString("00"))
                    Case Else : result.Append(style, i, n)
                End Select
                If c = "h"c Then afterHour = True
                i += n
            Loop
            Return result.ToString()
        End Function

    End Class

End Namespace
