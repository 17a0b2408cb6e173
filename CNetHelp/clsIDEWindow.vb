Option Compare Text

Imports System

''' <summary>
''' Summary of clsIDEWindow
''' </summary>
Friend Class clsIDEWindow
    Dim mobjWin As Object
    Dim mfWasVisible As Boolean
    Dim mlngTop, mlngLeft, mlngHeight, mlngWidth As Integer

    Public Sub Init(ByRef robjWin As Object)
        ' If a read fails, the later fields keep their previous values.
        On Error GoTo errExit
        mobjWin = robjWin

        With mobjWin
            'find out the current size and position
            mfWasVisible = .Visible
            mlngTop = .Top
            mlngLeft = .Left
            mlngHeight = .Height
            mlngWidth = .Width

        End With
errExit:
        Exit Sub
    End Sub

    Public Sub Reset()
        On Error Resume Next
        ' Only a window that was visible at Init is restored. Each assignment is still tried if an
        ' earlier one fails, and calling this before Init does nothing.
        If mfWasVisible Then
            With mobjWin
                .Top = mlngTop
                .Left = mlngLeft
                .Width = mlngWidth ' assumes that the taskbar is to the left
                .Height = mlngHeight 'assumes that the taskbar is to the left
                .Visible = True
            End With
        End If
    End Sub

    Public Sub Terminate()
        mobjWin = Nothing
    End Sub

End Class
