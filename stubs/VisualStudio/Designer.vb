' Stand-in for Visual Studio, a whole host program that can't be had here: its designer. A form or
' user control is loaded from the project's built assembly into a real designer host
' (DesignSurface); an ASP.NET page gets a plain designer host around an instance of its class.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions

Public Module Designer
    ''' <summary>The designer host of an item, or Nothing for a WPF window (its XAML is read instead).</summary>
    Function Load(item As PlainProjectItem) As Object
        Select Case Path.GetExtension(item.Name).ToLowerInvariant()
            Case ".xaml"
                Return Nothing
            Case ".aspx", ".ascx"
                Return LoadPage(item)
        End Select
        Dim project = item.ContainingProject
        Dim output = Directory.GetFiles(Path.Combine(project.Folder, "bin"), CStr(project.Properties.Item("OutputFileName").Value), SearchOption.AllDirectories).First()
        Dim className = Path.GetFileNameWithoutExtension(item.Name)
        Dim type = Assembly.LoadFrom(output).GetTypes().First(Function(t) t.Name = className)

        Dim surface As New DesignSurface
        Dim changes = CType(surface.GetService(GetType(IComponentChangeService)), IComponentChangeService)
        ' Visual Studio's designer keeps the Text the root's class gives it; Mono's clears it, so it is put back.
        Dim rootText As String = Nothing
        AddHandler changes.ComponentAdding, Sub(sender, e) If e.Component.GetType() Is type Then rootText = CType(e.Component, Windows.Forms.Control).Text
        surface.BeginLoad(type)
        Dim host = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
        CType(host.RootComponent, Windows.Forms.Control).Text = rootText
        ' As in Visual Studio, the root's components that are not controls are sited under their field names.
        For Each field In type.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            Dim component = TryCast(field.GetValue(host.RootComponent), IComponent)
            If component Is Nothing OrElse TypeOf component Is Windows.Forms.Control Then Continue For
            ' The designer's container stands in for the form's own "components".
            If component.Site IsNot Nothing AndAlso component.Site.Container IsNot host.Container Then component.Site.Container.Remove(component)
            If component.Site Is Nothing Then host.Container.Add(component, field.Name.TrimStart("_"c))
        Next
        AddHandler changes.ComponentAdded, Sub(sender, e)
                                               item.Saved = False
                                               Console.WriteLine("Added " & e.Component.Site.Name & " to " & item.Name)
                                           End Sub
        item.Surface = surface
        Return host
    End Function

    ''' <summary>Prints what a save would write into the designer's code for each HelpProvider on it.</summary>
    Sub PrintHelp(surface As DesignSurface)
        Dim host = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
        For Each provider In host.Container.Components.OfType(Of Windows.Forms.HelpProvider)()
            Console.WriteLine("  " & provider.Site.Name & ".HelpNamespace = " & provider.HelpNamespace)
            PrintKeywords(provider, CType(host.RootComponent, Windows.Forms.Control))
        Next
    End Sub

    ''' <summary>The control's help keyword, if it has one, then those of the controls inside it.</summary>
    Private Sub PrintKeywords(provider As Windows.Forms.HelpProvider, control As Windows.Forms.Control)
        Dim keyword = provider.GetHelpKeyword(control)
        If Not String.IsNullOrEmpty(keyword) Then Console.WriteLine("  " & provider.Site.Name & ".HelpKeyword(" & control.Name & ") = " & keyword)
        For Each child As Windows.Forms.Control In control.Controls
            PrintKeywords(provider, child)
        Next
    End Sub

    ''' <summary>A designer host around an instance of the class the page's Inherits names, from the site's bin folder.</summary>
    Private Function LoadPage(item As PlainProjectItem) As Object
        Dim className = Regex.Match(File.ReadAllText(item.FullPath), "Inherits\s*=\s*""([^""]+)""", RegexOptions.IgnoreCase).Groups(1).Value
        Dim type = Directory.GetFiles(Path.Combine(item.ContainingProject.Folder, "bin"), "*.dll").
            Select(Function(f) Assembly.LoadFrom(f).GetType(className)).First(Function(t) t IsNot Nothing)
        Dim page = CType(Activator.CreateInstance(type), IComponent)
        page.Site = New PageSite(page, type.Name)
        Return Proxy(New PlainPageHost With {.RootComponent = page})
    End Function

    <SeenAs(GetType(IDesignerHost))>
    Public Class PlainPageHost
        Public Property RootComponent As IComponent
    End Class

    Private Class PageSite
        Implements ISite

        Public Sub New(component As IComponent, name As String)
            Me.Component = component
            Me.Name = name
        End Sub

        Public ReadOnly Property Component As IComponent Implements ISite.Component
        Public Property Name As String Implements ISite.Name

        Public ReadOnly Property Container As IContainer Implements ISite.Container
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DesignMode As Boolean Implements ISite.DesignMode
            Get
                Return True
            End Get
        End Property

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Nothing
        End Function
    End Class
End Module
