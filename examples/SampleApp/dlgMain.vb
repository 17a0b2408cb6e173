''' <summary>
''' Both OK and Cancel only close the form; neither sets a dialog result.
''' </summary>
Public Class dlgMain
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
