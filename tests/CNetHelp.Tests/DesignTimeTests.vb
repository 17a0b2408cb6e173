Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports EnvDTE
Imports Xunit

' Jobs 6, 8 and 9 at design time: the add-in opens the item in the Visual Studio stand-in's
' designer and works on its root component. The forms are the tests' own, built into this assembly.
Public Class DesignTimeTests
    Implements IDisposable

    ''' <summary>
    ''' A WPF window whose Title holds an escaped ampersand, so "Order &amp; pay" is expected. It
    ''' has named menu items, one of which (mnuHelp) has no Header, plus a named TextBox and Button
    ''' and a Cancel button with no Name.
    ''' </summary>
    Private Const Xaml As String = "<Window x:Class=""Orders.Window1"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""" &
        " xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" Title=""Order &amp; pay""><DockPanel><Menu><MenuItem Header=""_File"" Name=""mnuFile"">" &
        "<MenuItem Header=""_Close"" Name=""mnuClose"" /></MenuItem><MenuItem Name=""mnuHelp"" /></Menu><StackPanel><TextBox Name=""txtAmount"" /><Button Name=""btnPay"">Pay</Button>" &
        "<Button>Cancel</Button>" &
        "</StackPanel></DockPanel></Window>"

    Private ReadOnly ide As VisualStudio.Ide

    Public Sub New()
        ' MakeProject's result is the project file's path, which is then overwritten with an
        ' SDK-style file whose Update and Include items give each file its SubType.
        Dim path = MakeProject("Orders", "Orders.vbproj",
            "dlgSample.vb", "Public Class dlgSample" & vbLf & "End Class",
            "dlgClassic.vb", "Public Class dlgClassic" & vbLf & "End Class",
            "ctlAddress.vb", "Public Class ctlAddress" & vbLf & "End Class",
            "Window1.xaml", Xaml)
        File.WriteAllText(path, "<Project Sdk=""Microsoft.NET.Sdk""><PropertyGroup><AssemblyName>CNetHelp.Tests</AssemblyName></PropertyGroup><ItemGroup>" &
            "<Compile Update=""dlgSample.vb""><SubType>Form</SubType></Compile><Compile Update=""dlgClassic.vb""><SubType>Form</SubType></Compile>" &
            "<Compile Update=""ctlAddress.vb""><SubType>UserControl</SubType></Compile><Page Include=""Window1.xaml""><SubType>Designer</SubType></Page></ItemGroup></Project>")
        Dim bin = IO.Path.Combine(IO.Path.GetDirectoryName(path), "bin", "Debug")
        Directory.CreateDirectory(bin)
        File.Copy(GetType(dlgSample).Assembly.Location, IO.Path.Combine(bin, "CNetHelp.Tests.dll"))
        ide = New VisualStudio.Ide(path)
        Printed(Sub() ide.Load())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Printed(AddressOf ide.Unload)
    End Sub

    Private Function Item(name As String) As ProjectItem
        Return ide.Dte.Solution.Projects.Item(1).ProjectItems.Item(name)
    End Function

    ''' <summary>
    ''' ObjectType 2 asks for one component by name. The Boolean keepOpen is concatenated into the
    ''' XML as "True" or "False", and projectType defaults to "VB.NET".
    ''' </summary>
    Friend Shared Function ProcessComponent(name As String, Optional keepOpen As Boolean = False, Optional projectType As String = "VB.NET") As XmlElement
        Return Send("ProcessComponent", "ObjectType=""2"" ComponentName=""" & name & """ HostAppIDEHwnd=""0"" IsInDesignView=""True"" ReplaceHtml=""False""" &
                    " PictureSaveType=""1"" PicFullPath="""" HtmlFullPath="""" PicSubFolder="""" CaptureRptPreviewAreaOnly=""False"" NoReportsScreenShots=""False""" &
                    " SourceProjectTypeName=""" & projectType & """ KeepSourceObjectOpened=""" & keepOpen & """")
    End Function

    ''' <summary>
    ''' Asserts success (RetValue "0"), then parses the contents of the reply's text element as a
    ''' document of its own: the component's description.
    ''' </summary>
    Friend Shared Function ComponentXml(reply As XmlElement) As XmlElement
        Assert.Equal("0", CType(reply.SelectSingleNode("params"), XmlElement).GetAttribute("RetValue"))
        Dim doc As New XmlDocument
        doc.LoadXml(reply.SelectSingleNode("text").InnerXml)
        Return doc.DocumentElement
    End Function

    ''' <summary>
    ''' Name attributes are sorted so that comparisons do not depend on the order of the controls.
    ''' </summary>
    Private Shared Function Names(xml As XmlElement, xpath As String) As String()
        Return xml.SelectNodes(xpath).Cast(Of XmlElement).Select(Function(e) e.GetAttribute("Name")).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub AWindowsFormIsDocumentedAndClosedAfterwards()
        Dim xml = ComponentXml(ProcessComponent("dlgSample"))
        Assert.Equal("dlgSample", xml.GetAttribute("Name"))
        Assert.Equal("Sample", xml.GetAttribute("Text"))
        ' Every control other than a tab page appears exactly once in the whole description and
        ' carries Location, Size and TabIndex; the failure message shows the offending element.
        For Each control As XmlElement In xml.SelectNodes("//Controls/*[not(self::Page)]")
            Assert.Single(xml.SelectNodes("//*[@Name='" & control.GetAttribute("Name") & "']"))
            Assert.True(control.HasAttribute("Location") AndAlso control.HasAttribute("Size") AndAlso control.HasAttribute("TabIndex"), control.OuterXml)
        Next
        ' The TabControl's pages are listed under its own Controls as Page elements named
        ' tabMain_0 and tabMain_1.
        Assert.Equal({"tabMain_0", "tabMain_1"}, Names(xml, "Controls/TabControl[@Name='tabMain']/Controls/Page"))
        Dim page = CType(xml.SelectSingleNode("//Page[@Name='tabMain_1']"), XmlElement)
        Assert.True(page.HasAttribute("TabPageTab"))
        ' Laid out in its document window as at run time: the pages of a 300 x 150 TabControl.
        Assert.Equal({"4, 21", "293, 125"}, {page.GetAttribute("Location"), page.GetAttribute("Size")})
        Assert.Equal({"txtName"}, Names(xml, "//Page[@Name='tabMain_0']/Controls/*"))
        Assert.Equal({"optSmall"}, Names(xml, "//Page[@Name='tabMain_1']/Controls/GroupBox[@Name='grpSize']/Controls/*"))
        Assert.Equal({"colItem", "colQuantity"}, Names(xml, "Controls/DataGridView/Controls/*"))
        ' Both a top-level menu and one of its sub-items appear as MenuEntry elements directly
        ' under Menu.
        Assert.Equal({"mnuFile", "mnuFileOpen"}, Names(xml, "Menu/MenuEntry"))
        Assert.Equal("Size <> ""quoted""", CType(xml.SelectSingleNode("//GroupBox"), XmlElement).GetAttribute("Caption"))
        ' Without KeepSourceObjectOpened, the designer opened for processing is closed again.
        Assert.False(Item("dlgSample.vb").IsOpen)
    End Sub

    <Fact>
    Public Sub KeepSourceObjectOpenedLeavesTheDesignerOpen()
        ComponentXml(ProcessComponent("dlgSample", keepOpen:=True))
        Assert.True(Item("dlgSample.vb").IsOpen)
    End Sub

    <Fact>
    Public Sub AMainMenuAndAUserControl()
        ' dlgClassic's main menu gives a single entry, and a user control is described under its
        ' own name with its one text box.
        Assert.Equal({"mnuEdit"}, Names(ComponentXml(ProcessComponent("dlgClassic")), "Menu/MenuEntry"))
        Dim control = ComponentXml(ProcessComponent("ctlAddress"))
        Assert.Equal("ctlAddress", control.GetAttribute("Name"))
        Assert.Equal({"txtStreet"}, Names(control, "Controls/*"))
    End Sub

    <Fact>
    Public Sub AWpfWindowIsReadFromItsXaml()
        Dim xml = ComponentXml(ProcessComponent("Window1"))
        Assert.Equal("Order & pay", xml.GetAttribute("Caption"))
        Assert.Equal({"btnPay", "txtAmount"}, Names(xml, "//Controls/*[@Name='txtAmount' or @Name='btnPay']"))
        ' A control without a Name is named by its caption.
        Assert.NotNull(xml.SelectSingleNode("//Controls/Button[@Name='Cancel']"))
        ' A menu item without a header is named by its Name.
        Assert.Equal({"mnuClose", "mnuFile", "mnuHelp"}, Names(xml, "Menu/MenuEntry"))
    End Sub

    <Fact>
    Public Sub ANameThatMatchesNoItemIsReported()
        Dim reply As XmlElement = Nothing
        ' An unknown name prints a not-found message, and the reply's params element then has no
        ' RetValue attribute at all.
        Assert.Contains("Source object not found -> [dlgNone]", Printed(Sub() reply = ProcessComponent("dlgNone")))
        Assert.False(CType(reply.SelectSingleNode("params"), XmlElement).HasAttribute("RetValue"))
        ' ComponentExistsTest with CompType 5 answers "True" or "False" by name.
        Assert.Equal("True", Ask("ComponentExistsTest", "CompType=""5"" CompName=""dlgSample"""))
        Assert.Equal("False", Ask("ComponentExistsTest", "CompType=""5"" CompName=""dlgNone"""))
    End Sub

    <Fact>
    Public Sub ActivateComponentAndControlThenClose()
        ' ActivateComponent returns the designer root form's window handle as a decimal string, or
        ' "-1" when the name matches no item.
        Dim hwnd = Ask("ActivateComponent", "ObjType=""2"" ObjName=""dlgSample""")
        Dim host = CType(Item("dlgSample.vb").Open().Object, System.ComponentModel.Design.IDesignerHost)
        Dim form = CType(host.RootComponent, dlgSample)
        Assert.Equal(form.Handle.ToInt32().ToString(), hwnd)
        Assert.Equal("-1", Ask("ActivateComponent", "ObjType=""2"" ObjName=""dlgNone"""))

        ' The control path leads through the form, the TabControl tabMain and its Page tabMain_1.
        ' Activating that path selects the page, so SelectedIndex becomes 1.
        Assert.Equal("True", Ask("ActivateControl", "ControlFullPath=""Form.dlgSample.TabControl.tabMain.Page.tabMain_1.[1]"" RuntimeFlag=""False"" SetFocusFlag=""False"""))
        Assert.Equal(1, form.tabMain.SelectedIndex)

        Assert.Equal("", Printed(Sub() Send("CloseComponent", "ObjType=""2"" ObjName=""dlgSample"" SaveComponentFlag=""False""")))
        Assert.False(Item("dlgSample.vb").IsOpen)
        Item("dlgSample.vb").Open()
        Assert.Contains("Saved dlgSample.vb", Printed(Sub() Send("CloseComponent", "ObjType=""2"" ObjName=""dlgSample"" SaveComponentFlag=""True""")))
        Assert.False(Item("dlgSample.vb").IsOpen)
    End Sub

    <Fact>
    Public Sub HelpGoesOnTheFormAndItsControlsThenIsSaved()
        ' The first call adds a help provider and reports it. The second prints nothing, and the
        ' check that follows finds exactly one provider.
        Dim setHelp = Sub() Send("SetComponentHelpContextId", "ObjType=""2"" ObjName=""dlgSample"" HelpContextId=""0""")
        Assert.Contains("Added CNetHelpProvider to dlgSample.vb", Printed(setHelp))
        Assert.Equal("", Printed(setHelp))
        Dim host = CType(Item("dlgSample.vb").Open().Object, System.ComponentModel.Design.IDesignerHost)
        Dim providers = host.Container.Components.OfType(Of HelpProvider).ToList()
        Assert.Single(providers)
        Dim form = CType(host.RootComponent, dlgSample)
        ' The help file is named after the project. Each keyword is the form's topic page, with an
        ' anchor of form and control name for a control; for pgTwo the expected anchor ends in
        ' "_1".
        Assert.Equal("Orders.chm", providers(0).HelpNamespace)
        Assert.Equal("Orders_Form_dlgSample.htm", providers(0).GetHelpKeyword(form))
        Assert.Equal("Orders_Form_dlgSample.htm#dlgSample_txtName", providers(0).GetHelpKeyword(form.txtName))
        Assert.Equal("Orders_Form_dlgSample.htm#dlgSample_pgTwo_1", providers(0).GetHelpKeyword(form.pgTwo))

        Assert.False(Item("dlgSample.vb").Saved)
        Assert.Contains("Saved dlgSample.vb", Printed(Sub() Send("SaveMakeRun", "SaveAppChanges=""True"" MakeApp=""False"" RunApp=""False""")))
        Assert.True(Item("dlgSample.vb").Saved)
    End Sub
End Class

' Job 6 for an ASP.NET page of a web site: its web controls, the ignored types left out.
Public Class WebSiteTests
    <Fact>
    Public Sub APageIsDocumentedWithoutItsIgnoredControls()
        Dim folder = MakeProject("Shop", Nothing, "Order.aspx", "<%@ Page Language=""VB"" Inherits=""CNetHelp.Tests.pgOrder"" %><html></html>")
        Directory.CreateDirectory(Path.Combine(folder, "bin"))
        File.Copy(GetType(pgOrder).Assembly.Location, Path.Combine(folder, "bin", "CNetHelp.Tests.dll"))
        Dim ide As New VisualStudio.Ide(folder)
        Printed(Sub() ide.Load())
        Try
            Dim xml = DesignTimeTests.ComponentXml(DesignTimeTests.ProcessComponent("pgOrder", projectType:="ASP.NET"))
            Assert.Equal("pgOrder", xml.GetAttribute("Name"))
            ' Only btnSend and txtCustomer are expected among the page's top-level controls;
            ' controls of the ignored types do not appear.
            Assert.Equal({"btnSend", "txtCustomer"}, xml.SelectNodes("Controls/*").Cast(Of XmlElement).Select(Function(e) e.GetAttribute("Name")).OrderBy(Function(n) n))
        Finally
            ' The site is unloaded in Finally, so a failed assertion does not leave the add-in
            ' loaded.
            Printed(AddressOf ide.Unload)
        End Try
    End Sub
End Class
