' The user's program whose help is made: one main form.
Module Program
    <STAThread>
    Sub Main()
        Application.Run(New dlgMain)
    End Sub
End Module
