Imports System.IO
Imports System.Windows.Forms
Imports EnvDTE
Imports Xunit

' Jobs 5, 10 and 11: the help generator's questions about the solution, saving, and feedback in
' the IDE, answered by the add-in loaded into the Visual Studio stand-in.
Public Class SolutionTests
    Implements IDisposable

    Private ReadOnly vbPath As String = VbProject("Orders", "WinExe")
    Private ReadOnly csPath As String = CsProject("Billing", "Library")
    ''' <summary>
    ''' Billing comes first and Orders second, the order GetSourceProjectsList reports and the index
    ''' 2 in OrdersItem assumes.
    ''' </summary>
    Private ReadOnly ide As New VisualStudio.Ide(csPath, vbPath)

    Public Sub New()
        ' Each test loads a fresh IDE over fresh projects, so a cleared start-up project or a
        ' switched current project does not carry over.
        Printed(Sub() ide.Load())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Printed(AddressOf ide.Unload)
    End Sub

    <Fact>
    Public Sub TheStartUpProjectIsDescribed()
        Assert.Equal("True", Ask("AreThereAnySourceProjectsOpened"))
        Assert.Equal("Billing", Ask("CurrentSourceProjectName"))
        ' Paths are compared with backslashes; the location is the project's folder with a
        ' trailing backslash.
        Assert.Equal(csPath.Replace("/", "\"), Ask("CurrentSourceProjectFullPath"))
        Assert.Equal(Path.GetDirectoryName(csPath).Replace("/", "\") & "\", Ask("CurrentSourceProjectLocation"))
        Assert.Equal("C#", Ask("CurrentSourceProjectTypeName"))
        ' Project names are joined with a pipe, in solution order.
        Assert.Equal("Billing|Orders", Ask("GetSourceProjectsList"))
    End Sub

    <Fact>
    Public Sub SetCurrentSourceProjectChoosesAnother()
        Send("SetCurrentSourceProject", "ProjectName=""Orders""")
        Assert.Equal("Orders", Ask("CurrentSourceProjectName"))
        Assert.Equal("VB.NET", Ask("CurrentSourceProjectTypeName"))
    End Sub

    <Fact>
    Public Sub WithoutAStartUpProjectAWindowsApplicationIsChosen()
        ' Only Orders is a WinExe and Billing is a Library, so with no start-up project Orders is
        ' the one chosen.
        ide.Dte.Solution.Properties.Item("StartUpProject").Value = ""
        Assert.Equal("Orders", Ask("CurrentSourceProjectName"))
    End Sub

    <Fact>
    Public Sub AnUnsavedItemMakesTheProjectDirty()
        ' Orders is not the start-up project.
        Send("SetCurrentSourceProject", "ProjectName=""Orders""")
        Assert.Equal("False", Ask("CurrentSourceProjectIsDirty"))
        ' Only the designer file, nested under dlgOrder.vb, is marked unsaved, so nested items
        ' count toward dirtiness too.
        OrdersItem("dlgOrder.vb").ProjectItems.Item("dlgOrder.Designer.vb").Saved = False
        Assert.Equal("True", Ask("CurrentSourceProjectIsDirty"))
        Assert.Equal("False", Ask("CurrentSourceProjectIsNewUnsaved"))
    End Sub

    Private Function OrdersItem(name As String) As ProjectItem
        ' EnvDTE collections count from 1, so item 2 is Orders, the second project given to the
        ' IDE.
        Return ide.Dte.Solution.Projects.Item(2).ProjectItems.Item(name)
    End Function

    <Fact>
    Public Sub SaveMakeRunSavesTheUnsavedItemsThenTheProject()
        Send("SetCurrentSourceProject", "ProjectName=""Orders""")
        ' With nothing unsaved yet, saving prints nothing.
        Assert.Equal("", Printed(Sub() Send("SaveMakeRun", "SaveAppChanges=""True"" MakeApp=""False"" RunApp=""False""")))
        OrdersItem("Module1.vb").Saved = False
        OrdersItem("dlgOrder.vb").ProjectItems.Item("dlgOrder.Designer.vb").Saved = False
        ' Each saved item prints one line, the nested designer file before Module1.vb and the
        ' project last; removing vbCr makes the comparison ignore CRLF versus LF.
        Assert.Equal("Saved dlgOrder.Designer.vb" & vbLf & "Saved Module1.vb" & vbLf & "Saved project Orders" & vbLf,
                     Printed(Sub() Send("SaveMakeRun", "SaveAppChanges=""True"" MakeApp=""False"" RunApp=""False""")).Replace(vbCr, ""))
        Assert.True(OrdersItem("Module1.vb").Saved)
    End Sub

    <Fact>
    Public Sub TheProgressMeterShowsItsTextAndValue()
        Dim output = Printed(Sub()
                                 Send("ProgressMeterInit", "Message=""Reading forms"" MaxVal=""10""")
                                 Send("ProgressMeterUpdate", "CurrentValue=""4""")
                                 Send("ProgressMeterToggle", "OnFlag=""True""")
                                 Send("ProgressMeterUpdate", "CurrentValue=""6""")
                                 Send("ProgressMeterToggle", "OnFlag=""True""")
                                 Send("ProgressMeterRemove")
                             End Sub)
        ' The six commands print one status line each, in order; TrimEnd drops the last line end
        ' so Split gives no empty final entry.
        Assert.Equal({"Status bar: Reading forms [1/10]", "Status bar: Reading forms [4/10]", "Status bar: ",
                      "Status bar: Reading forms [4/10]", "Status bar: progress off", "Status bar: "},
                     output.Replace(vbCr, "").TrimEnd(CChar(vbLf)).Split(CChar(vbLf)))
    End Sub

    <Fact>
    Public Sub HourglassCallsNest()
        ' Starting from the default cursor makes the later checks show what the hourglass calls
        ' changed.
        Cursor.Current = Cursors.Default
        Send("HourglassOn")
        Send("HourglassOn")
        Send("HourglassOff")
        ' Hourglass calls count: two On and one Off leave the wait cursor up until the matching
        ' second Off.
        Assert.Same(Cursors.WaitCursor, Cursor.Current)
        Send("HourglassOff")
        Assert.Same(Cursors.Default, Cursor.Current)
        Send("HourglassOn")
        Send("HourglassOn")
        ' HourglassOffFinal restores the default cursor however many On calls are still open.
        Send("HourglassOffFinal")
        Assert.Same(Cursors.Default, Cursor.Current)
    End Sub

    <Fact>
    Public Sub HideIDEWindowsThenResetIDEWindows()
        Send("HideIDEWindows")
        Assert.All(ide.Dte.Windows.Cast(Of Window), Sub(w) Assert.False(w.Visible))
        Send("ResetIDEWindows")
        ' ResetIDEWindows makes every window visible again, the same windows HideIDEWindows hid.
        Assert.All(ide.Dte.Windows.Cast(Of Window), Sub(w) Assert.True(w.Visible))
    End Sub
End Class
