' Stand-in for Visual Studio, a whole host program that can't be had here: the solution, its
' projects and their items, read from the project files and folders it opens.
Imports System.IO
Imports System.Xml.Linq
Imports EnvDTE

<SeenAs(GetType(EnvDTE.Properties))>
Public Class PlainProperties
    Inherits PlainCollection(Of PlainProperty)

    Public Sub New(ParamArray pairs As Object())
        For i = 0 To pairs.Length - 1 Step 2
            Items.Add(New PlainProperty With {.Name = CStr(pairs(i)), .Value = pairs(i + 1)})
        Next
    End Sub

    Public Function Item(index As Object) As PlainProperty
        Return Find(index, Function(p) p.Name)
    End Function
End Class

<SeenAs(GetType(EnvDTE.Property))>
Public Class PlainProperty
    Public Property Name As String
    Public Property Value As Object
End Class

<SeenAs(GetType(Solution))>
Public Class PlainSolution
    Public ReadOnly Property Projects As New PlainProjects
    ''' <summary>
    ''' StartUpProject is fixed to an empty string here, whereas Visual Studio gives the name of the
    ''' solution's startup project.
    ''' </summary>
    Public ReadOnly Property Properties As New PlainProperties("StartUpProject", "")

    Public ReadOnly Property Count As Integer
        Get
            Return Projects.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator
        Return Projects.GetEnumerator()
    End Function
End Class

<SeenAs(GetType(Projects))>
Public Class PlainProjects
    Inherits PlainCollection(Of PlainProject)

    Public Function Item(index As Object) As PlainProject
        Return Find(index, Function(p) p.UniqueName)
    End Function
End Class

<SeenAs(GetType(Project))>
Public Class PlainProject
    Public Const VBKind As String = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
    Public Const CSharpKind As String = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
    Public Const WebSiteKind As String = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"

    Public Property Name As String
    Public Property FullName As String
    Public Property UniqueName As String
    Public Property Kind As String
    Public Property Properties As PlainProperties
    Public Property ConfigurationManager As New PlainConfigurationManager
    Public ReadOnly Property ProjectItems As PlainProjectItems
    Public Property IsDirty As Boolean
    Public Property Saved As Boolean = True
    Friend ReadOnly Folder As String
    ''' <summary>The IDE's windows, where the designer windows of its items go.</summary>
    Friend Windows As PlainWindows

    Public ReadOnly Property FileName As String
        Get
            Return FullName
        End Get
    End Property

    ''' <summary>Opens a .vbproj or .csproj file, or a folder as a web site.</summary>
    Public Sub New(path As String)
        path = IO.Path.GetFullPath(path)
        If Directory.Exists(path) Then
            Folder = path.TrimEnd(IO.Path.DirectorySeparatorChar)
            Name = Ide.VsPath(Folder) & "\"
            FullName = Name
            UniqueName = Name
            Kind = WebSiteKind
            Properties = New PlainProperties("FullPath", Name, "WebSiteType", 0, "AspnetVersion", "2.0")
            ProjectItems = New PlainProjectItems(Me, Folder, New Dictionary(Of String, ItemInfo)(StringComparer.OrdinalIgnoreCase))
            Return
        End If
        Folder = IO.Path.GetDirectoryName(path)
        Dim file = XDocument.Load(path)
        Dim value = Function(n As String) file.Descendants().Where(Function(e) e.Name.LocalName = n).Select(Function(e) e.Value).FirstOrDefault()
        Name = IO.Path.GetFileNameWithoutExtension(path)
        FullName = Ide.VsPath(path)
        UniqueName = Name & IO.Path.GetExtension(path)
        Kind = If(path.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase), CSharpKind, VBKind)
        Dim outputType = If(value("OutputType"), "Library")
        Dim typeCode = If(outputType.Equals("WinExe", StringComparison.OrdinalIgnoreCase), 0, If(outputType.Equals("Exe", StringComparison.OrdinalIgnoreCase), 1, 2))
        Dim outputPath = value("OutputPath")
        If outputPath Is Nothing Then
            outputPath = "bin\Debug\" & If(file.Root.Attribute("Sdk") IsNot Nothing AndAlso value("TargetFramework") IsNot Nothing, value("TargetFramework") & "\", "")
        End If
        Properties = New PlainProperties("OutputType", typeCode, "OutputFileName", If(value("AssemblyName"), Name) & If(typeCode = 2, ".dll", ".exe"),
                                         "FullPath", Ide.VsPath(Folder) & "\")
        ConfigurationManager.ActiveConfiguration.Properties.Items.Add(New PlainProperty With {.Name = "OutputPath", .Value = outputPath})
        ProjectItems = New PlainProjectItems(Me, Folder, ItemInfo.Read(file))
    End Sub

    ''' <summary>
    ''' Only sets the flags and prints a line: fileName is ignored and nothing is written, whereas
    ''' Visual Studio's Project.Save writes the project file, under that name when one is given.
    ''' </summary>
    Public Sub Save(fileName As String)
        Saved = True
        IsDirty = False
        Console.WriteLine("Saved project " & Name)
    End Sub
End Class

''' <summary>What a project file says of one of its files.</summary>
Public Class ItemInfo
    Public SubType As String = ""
    Public DependentUpon As String = ""

    ''' <summary>The items of a project file, by their path relative to its folder.</summary>
    Public Shared Function Read(file As XDocument) As Dictionary(Of String, ItemInfo)
        Dim infos As New Dictionary(Of String, ItemInfo)(StringComparer.OrdinalIgnoreCase)
        For Each element In file.Descendants()
            Dim include = If(element.Attribute("Include"), element.Attribute("Update"))
            If include Is Nothing OrElse element.Parent Is Nothing OrElse element.Parent.Name.LocalName <> "ItemGroup" Then Continue For
            Dim meta = Function(n As String) If(element.Elements().Where(Function(e) e.Name.LocalName = n).Select(Function(e) e.Value).FirstOrDefault(),
                                                If(element.Attribute(n) Is Nothing, "", element.Attribute(n).Value))
            infos(include.Value.Replace("/", "\")) = New ItemInfo With {.SubType = meta("SubType"), .DependentUpon = meta("DependentUpon")}
        Next
        Return infos
    End Function
End Class

<SeenAs(GetType(ProjectItems))>
Public Class PlainProjectItems
    Inherits PlainCollection(Of PlainProjectItem)

    Public ReadOnly Property ContainingProject As PlainProject

    Public Sub New(project As PlainProject)
        ContainingProject = project
    End Sub

    ''' <summary>The files and folders of a folder (bin and obj aside), dependent files under their parent.</summary>
    Public Sub New(project As PlainProject, folder As String, infos As Dictionary(Of String, ItemInfo))
        Me.New(project)
        ' Items are whatever lies on disk under the folder, with bin, obj and dot-folders left
        ' out; the project file only lends SubType and DependentUpon. For a project file that
        ' lists its items, Visual Studio shows only those listed.
        For Each subFolder In Directory.GetDirectories(folder).OrderBy(Function(d) d)
            Dim name = Path.GetFileName(subFolder)
            If name.Equals("bin", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("obj", StringComparison.OrdinalIgnoreCase) OrElse name.StartsWith(".") Then Continue For
            Dim folderItem As New PlainProjectItem(project, subFolder, "")
            folderItem.ProjectItems = New PlainProjectItems(project, subFolder, infos)
            Items.Add(folderItem)
        Next
        Dim files As New Dictionary(Of String, PlainProjectItem)(StringComparer.OrdinalIgnoreCase)
        For Each file In Directory.GetFiles(folder).OrderBy(Function(f) f)
            If {".vbproj", ".csproj", ".user", ".sln"}.Contains(Path.GetExtension(file).ToLowerInvariant()) Then Continue For
            Dim relative = file.Substring(project.Folder.Length + 1).Replace("/", "\")
            Dim info As ItemInfo = Nothing
            If Not infos.TryGetValue(relative, info) Then info = New ItemInfo
            files(Path.GetFileName(file)) = New PlainProjectItem(project, file, info.SubType) With {.DependentUpon = info.DependentUpon}
        Next
        For Each fileItem In files.Values
            Dim parent As PlainProjectItem = Nothing
            If fileItem.DependentUpon <> "" AndAlso files.TryGetValue(Path.GetFileName(fileItem.DependentUpon), parent) Then
                parent.ProjectItems.Items.Add(fileItem)
            Else
                Items.Add(fileItem)
            End If
        Next
    End Sub

    Public Function Item(index As Object) As PlainProjectItem
        Return Find(index, Function(i) i.Name)
    End Function
End Class

<SeenAs(GetType(ProjectItem))>
Public Class PlainProjectItem
    Public ReadOnly Property Name As String
    Public ReadOnly Property Properties As PlainProperties
    Public Property ProjectItems As PlainProjectItems
    Public ReadOnly Property ContainingProject As PlainProject
    Public Property Saved As Boolean = True
    Public Property IsDirty As Boolean
    Public Property Document As PlainDocument
    Friend DependentUpon As String = ""
    Friend ReadOnly FullPath As String

    Public Sub New(project As PlainProject, fullPath As String, subType As String)
        ContainingProject = project
        Me.FullPath = fullPath
        Name = Path.GetFileName(fullPath)
        ProjectItems = New PlainProjectItems(project)
        Properties = New PlainProperties("FullPath", Ide.VsPath(fullPath), "SubType", subType, "Extension", Path.GetExtension(fullPath))
    End Sub

    Public ReadOnly Property FileCount As Short
        Get
            Return 1
        End Get
    End Property

    Friend Surface As ComponentModel.Design.DesignSurface
    Private window As PlainWindow

    ''' <summary>
    ''' viewKind is ignored, so this is true whenever this stub's designer window is open, whereas
    ''' Visual Studio answers for the view asked for.
    ''' </summary>
    Public Function get_IsOpen(viewKind As String) As Boolean
        Return window IsNot Nothing
    End Function

    ''' <summary>Opens the item in its designer: a document window; an open item gives its window again.</summary>
    Public Function Open(viewKind As String) As PlainWindow
        ' viewKind is ignored and the designer is always what opens, whereas Visual Studio opens
        ' the view asked for, such as the code view.
        If window Is Nothing Then
            window = New PlainWindow(Name & " [Design]", "Document") With {.ProjectItem = Me}
            window.Document = New PlainDocument With {.ProjectItem = Me}
            window.Document.Windows.Items.Add(window)
            window.Object = Designer.Load(Me)
            If Surface IsNot Nothing Then window.Show(CType(Surface.View, Control))
            Document = window.Document
            ContainingProject.Windows.Items.Add(window)
        End If
        Return window
    End Function

    ''' <summary>Closes the designer: saved first when asked, else its changes are dropped.</summary>
    Friend Sub CloseDesigner(saveChanges As vsSaveChanges)
        If saveChanges = vsSaveChanges.vsSaveChangesYes Then Save("")
        ContainingProject.Windows.Items.Remove(window)
        If Surface IsNot Nothing Then Surface.Dispose()
        Surface = Nothing
        window.Hide()
        window = Nothing
        Document = Nothing
        Saved = True
    End Sub

    ''' <summary>
    ''' Nothing goes to disk and fileName is ignored, unlike Visual Studio's ProjectItem.Save, which
    ''' writes the item's file.
    ''' </summary>
    Public Sub Save(fileName As String)
        Saved = True
        IsDirty = False
        Console.WriteLine("Saved " & Name)
        If Surface IsNot Nothing Then Designer.PrintHelp(Surface)
    End Sub
End Class

<SeenAs(GetType(ConfigurationManager))>
Public Class PlainConfigurationManager
    Public ReadOnly Property ActiveConfiguration As New PlainConfiguration
End Class

<SeenAs(GetType(Configuration))>
Public Class PlainConfiguration
    Public ReadOnly Property Properties As New PlainProperties
End Class
