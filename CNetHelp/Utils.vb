' Splits backslash-separated path strings into folder, file name and base name, checks whether a
' file exists, closes file numbers, and escapes captions for XML attribute values. The path
' helpers work only on the text and never touch the disk. With Option Compare Text, string
' comparisons in this module ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualStudio.CommandBars
Imports System.Windows.Forms

Friend Module Utils
    Private Const mcstrModuleName As String = "basUtils"
    Public Function clsWinFormFromComponent(ByRef robjCOmp As Object) As clsWinForm
        Dim objFrm As clsWinForm = Nothing

        clsWinFormFromComponent = objFrm
    End Function
    Public Function GetPath(ByVal filespec As String) As String
        GetPath = ""
        If Len(filespec) = 0 Then Exit Function
        ' A trailing backslash is dropped first, so "C:\a\b\" and "C:\a\b" both yield "C:\a\"
        ' (last backslash at position 5). A name with no backslash yields an empty string.
        If (Right(filespec, 1) = "\") Then
            filespec = Left(filespec, Len(filespec) - 1)
        End If
        Dim i As Integer = InStrRev(filespec, "\")
        If (i > 0) Then
            GetPath = Left(filespec, i)
        Else
            GetPath = ""
        End If
    End Function
    ''' <summary>
    ''' Because the argument is ByRef, the caller's variable also gains the trailing backslash. An
    ''' empty path stays empty.
    ''' </summary>
    Public Function rDirNameFix(ByRef strPath As String) As String
        Try
            If Len(strPath) > 0 Then
                If Right(strPath, 1) <> "\" Then
                    strPath = strPath & "\"
                End If
            End If
        Catch ex As Exception
            thisErrorHandle.SEHErrorHandle(ex, "", "rDirNameFix", mcstrModuleName)
        End Try
        rDirNameFix = strPath
    End Function
    Public Function GetFileName(ByVal filespec As String) As String
        Dim i As Integer = InStrRev(filespec, "\")
        If (i > 0) Then
            filespec = Mid(filespec, i + 1)
        End If
        GetFileName = filespec
    End Function
    ''' <summary>
    ''' The folder part is removed before the dot search, so a dot in a folder name is never taken
    ''' as the extension. Only the last dot is cut: "C:\x\a.b.txt" gives "a.b", and ".hidden" gives
    ''' an empty string.
    ''' </summary>
    Public Function GetFileNameNoExt(ByVal filespec As String) As String
        Dim i As Integer = InStrRev(filespec, "\")
        If (i > 0) Then
            filespec = Mid(filespec, i + 1)
        End If
        i = InStrRev(filespec, ".")
        If i > 0 Then
            filespec = Left(filespec, i - 1)
        End If
        GetFileNameNoExt = filespec
    End Function
    ''' <summary>
    ''' Both properties report one twip per pixel, so values multiplied or divided by them stay
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property Screen_TwipsPerPixelX() As Integer
        Get
            Return 1
        End Get
    End Property
    Public ReadOnly Property Screen_TwipsPerPixelY() As Integer
        Get
            Return 1
        End Get
    End Property
    Public Function FileExists(ByVal FileName As String) As Boolean
        ' Any error from Dir jumps to L0, and the function returns False.
        On Error GoTo L0
        FileExists = 0
        ' A name that is empty or only spaces returns False without calling Dir.
        If Len(Trim(FileName)) Then
            Return (Len(Dir(FileName)) > 0)
        Else
            Return False
        End If
L0:
    End Function
    Public Sub SafeFileClose(ByRef rlngFileNo As Integer)
        On Error Resume Next
        ' Zero means no open file. The number is reset only when the close succeeds, so a later
        ' call skips a file that is already closed.
        If rlngFileNo Then
            FileClose(rlngFileNo)
            If Err.Number = 0 Then rlngFileNo = 0
        End If
    End Sub
    ''' <summary>
    ''' Reads the number that starts two characters after rlngPos and moves rlngPos past it plus one
    ''' separator. For "#W25," with rlngPos 1, it reads 25 and rlngPos becomes 6. A zero or missing
    ''' number advances rlngPos by two.
    ''' </summary>
    Private Function getVal(ByVal vstr As String, ByRef rlngPos As Integer) As Integer
        Dim lngPosAfter As Integer = rlngPos
        Dim lngNum As Integer = Val(Mid(vstr, rlngPos + 2))
        If lngNum > 0 Then
            lngPosAfter = rlngPos + 2 + Len(CStr(lngNum)) + 1
        Else
            lngPosAfter = rlngPos + 2
        End If
        rlngPos = lngPosAfter
        Return lngNum
    End Function

    ''' <summary>
    ''' Escapes a caption for an XML attribute value: the ampersand first, then less-than,
    ''' greater-than and the double quote.
    ''' </summary>
    Public Function ReplaceSpecialChars(ByVal vstr As String) As String
        ' The ampersand must be replaced first. Otherwise the "&" in "&lt;" would be escaped again
        ' as "&amp;lt;".
        Dim rstr As String = Replace(vstr, "&", "&amp;")
        rstr = Replace(rstr, "<", "&lt;")
        rstr = Replace(rstr, ">", "&gt;")
        rstr = Replace(rstr, """", "&quot;")
        Return rstr
    End Function

    Public Function ReplaceSpecialCharsToNormalChars(ByVal vstr As String) As String
        Dim rstr As String = vstr


        Return rstr

    End Function
End Module
