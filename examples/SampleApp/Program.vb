' The user's program whose help is made: one main form. Given a help project (.hgp) path, it lets
' the help generator document its form at run time through cnethelp.Screenshots, then ends.
Imports System.IO
Imports Microsoft.Win32

Module Program
    <STAThread>
    Sub Main(args As String())
        Dim form As New dlgMain
        If args.Length > 0 Then
            ' As an installer would, record where the add-in is (its build folder), ending in a separator.
            Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\4TOPS\HTML Help Generator\Visual Studio 2003")
                key.SetValue("InstallPath", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "CNetHelp", "bin", "Debug", "net48")) & Path.DirectorySeparatorChar)
            End Using
            cnethelp.Screenshots.Init(args(0))
            ' The form's own picture is the last thing the help generator writes: then the program ends.
            Dim started = Date.Now
            Dim picture = Path.Combine(Path.GetDirectoryName(args(0)), form.Name & ".bmp")
            Dim documented As New Timer With {.Interval = 250}
            AddHandler documented.Tick, Sub()
                                            If File.Exists(picture) AndAlso File.GetLastWriteTime(picture) >= started Then form.Close()
                                        End Sub
            documented.Start()
        End If
        Application.Run(form)
        If args.Length > 0 Then cnethelp.Screenshots.Dispose()
    End Sub
End Module
