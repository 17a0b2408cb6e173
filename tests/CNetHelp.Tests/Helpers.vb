Imports System.IO
Imports System.Xml

''' <summary>Small projects of the tests' own, and what the stand-ins print.</summary>
Friend Module Helpers
    ''' <summary>Runs the action and gives what it printed to standard output and error.</summary>
    Function Printed(action As Action) As String
        ' Standard output and standard error share this one writer, so the returned text
        ' interleaves both in the order they were written.
        Dim out As New StringWriter
        Dim savedOut = Console.Out, savedError = Console.Error
        Console.SetOut(out)
        Console.SetError(out)
        Try
            action()
        Finally
            ' Restoring in Finally leaves the console as it was even when the action throws; the
            ' exception then propagates and no text is returned.
            Console.SetOut(savedOut)
            Console.SetError(savedError)
        End Try
        Return out.ToString()
    End Function

    ''' <summary>Writes a project folder: the project file and the given files, by relative path.</summary>
    Function MakeProject(name As String, projectFile As String, ParamArray files As String()) As String
        ' A new GUID folder per call keeps projects with the same name apart; the project sits in
        ' a subfolder called name, so callers who want the GUID folder take its parent.
        Dim folder = Path.Combine(Path.GetTempPath(), "cnethelp-tests", Guid.NewGuid().ToString("N"), name)
        Directory.CreateDirectory(folder)
        ' files holds pairs, relative path then content: the pair a.vb, x writes a.vb containing x
        ' under the folder; an odd count fails on the missing content.
        For i = 0 To files.Length - 1 Step 2
            Dim file = Path.Combine(folder, files(i))
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.WriteAllText(file, files(i + 1))
        Next
        If projectFile Is Nothing Then Return folder
        Dim projectPath = Path.Combine(folder, projectFile)
        ' The project file gets only the count of file arguments; VbProject and CsProject
        ' overwrite it with project XML.
        IO.File.WriteAllText(projectPath, files.Length.ToString())
        Return projectPath
    End Function

    Function VbProject(name As String, outputType As String) As String
        Dim path = MakeProject(name, name & ".vbproj",
            "dlgOrder.vb", "Public Class dlgOrder" & vbLf & "End Class",
            "dlgOrder.Designer.vb", "Partial Class dlgOrder" & vbLf & "End Class",
            "Module1.vb", "Module Module1" & vbLf & "End Module")
        ' The Compile items mark dlgOrder.vb as a form and nest its designer file under it, the
        ' layout SolutionTests reaches through dlgOrder.vb's child items.
        IO.File.WriteAllText(path,
            "<Project Sdk=""Microsoft.NET.Sdk""><PropertyGroup><OutputType>" & outputType & "</OutputType><TargetFramework>net48</TargetFramework></PropertyGroup>" &
            "<ItemGroup><Compile Update=""dlgOrder.vb""><SubType>Form</SubType></Compile>" &
            "<Compile Update=""dlgOrder.Designer.vb""><DependentUpon>dlgOrder.vb</DependentUpon></Compile></ItemGroup></Project>")
        Return path
    End Function

    Function CsProject(name As String, outputType As String) As String
        Dim path = MakeProject(name, name & ".csproj", "Class1.cs", "public class Class1 { }")
        IO.File.WriteAllText(path, "<Project Sdk=""Microsoft.NET.Sdk""><PropertyGroup><OutputType>" & outputType & "</OutputType></PropertyGroup></Project>")
        Return path
    End Function

    ''' <summary>Sends a callback command through the help generator's server stand-in.</summary>
    Function Send(name As String, Optional params As String = "") As XmlElement
        Dim doc As New XmlDocument
        ' params goes in as raw attribute text, so callers quote and escape values themselves; a
        ' reply that is not well-formed XML makes LoadXml throw.
        doc.LoadXml(HelpGen.CHelpGenServer.Instance.Send("<cmd name=""" & name & """><params " & params & " /></cmd>"))
        Return doc.DocumentElement
    End Function

    Function Ask(name As String, Optional params As String = "") As String
        ' GetAttribute gives an empty string when RetValue is absent, so Ask cannot tell a missing
        ' value from an empty one.
        Return CType(Send(name, params).SelectSingleNode("params"), XmlElement).GetAttribute("RetValue")
    End Function
End Module
