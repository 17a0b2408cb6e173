' Two helpers: one lets Windows process pending messages while keeping whatever cursor was
' showing, the other reduces a trimmed folder path or URL to its last segment, ignoring a single
' trailing slash or backslash.
Option Compare Text
Option Explicit On

Module AddedAfterConversionToFixCompileErrors
	'the Application.doevents resets the cursor and destroys cursor handler, so this is the way around this MS Cursor.Current Bug
	Friend Sub myDoevents()
		Dim hc As Cursor
        hc = System.Windows.Forms.Cursor.Current
        Application.DoEvents()
        System.Windows.Forms.Cursor.Current = hc
	End Sub
	
	''' <summary>
	''' Example: " C:\Web\Site1\ " trims to "C:\Web\Site1\", loses the final "\", and the backward
	''' scan stops at the "\" before "Site1", returning "Site1". Input without separators comes back
	''' trimmed, and "/" alone yields "".
	''' </summary>
	Friend Function getVS8ASPNetProjectName(ByVal vstr As String) As String
        Dim i As Integer
		Dim cc, retstr As String
        retstr = Trim(vstr)
        If retstr.Length = 0 Then
            getVS8ASPNetProjectName = ""
            Exit Function
        End If
        cc = retstr.Substring(retstr.Length - 1, 1)
        If cc = "\" Or cc = "/" Then retstr = retstr.Substring(0, retstr.Length - 1)
        For i = retstr.Length - 1 To 0 Step -1
            cc = retstr.Substring(i, 1)
            If cc = "\" Or cc = "/" Then
                retstr = retstr.Substring(i + 1)
                Exit For
            End If
        Next i
        getVS8ASPNetProjectName = retstr
	End Function
End Module
