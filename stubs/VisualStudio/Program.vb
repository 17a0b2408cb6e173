' Stand-in for Visual Studio, a whole host program that can't be had here: the add-in's start.
' mono VisualStudio.exe <project file or web-site folder>... then typed commands, one a line.
Module Program
    Sub Main(args As String())
        Dim ide As New Ide(args)
        ide.Load()
        Console.WriteLine("Loaded " & Ide.AddInProgId & " into a solution of " & ide.Plain.Solution.Count & " project(s)")
        Do
            Dim line = Console.ReadLine()
            If line Is Nothing Then line = "quit"
            If Not ide.Run(line) Then Exit Do
        Loop
    End Sub
End Module
