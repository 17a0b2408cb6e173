Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Win32
Imports Xunit

' Jobs 7 and 8 at runtime: the help generator asks the add-in, inside the user's program, about
' its live forms, through a client connected in runtime mode as InitScreenshotDispatcher does.
Public Class RuntimeTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own client and form, set
    ''' up in the constructor and torn down in Dispose.
    ''' </summary>
    Private ReadOnly client As New CHelpGenClient
    Private ReadOnly form As New dlgSample

    Public Sub New()
        ' The client connects in runtime mode before the form is shown; its console output is
        ' captured and dropped.
        Printed(Sub() client.Connect(New CScreenshotRuntimeContext))
        form.Show()
        ' Pumping messages once lets the shown form create its window before any screenshot or
        ' handle lookup.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        Printed(Sub() client.Disconnect())
    End Sub

    Private ReadOnly Property Hwnd As String
        Get
            ' The window handle as decimal text, which the callbacks below take as the component
            ' or object name.
            Return form.Handle.ToInt32().ToString()
        End Get
    End Property

    Friend Shared Function ProcessComponent(component As String) As XmlElement
        ' ComponentName carries the form's window handle; the other parameters are the same on
        ' every call.
        Return Send("ProcessComponent", "ObjectType=""2"" ComponentName=""" & component & """ HostAppIDEHwnd=""0"" IsInDesignView=""False"" ReplaceHtml=""False""" &
                    " PictureSaveType=""1"" PicFullPath="""" HtmlFullPath="""" PicSubFolder="""" CaptureRptPreviewAreaOnly=""False"" NoReportsScreenShots=""False""" &
                    " SourceProjectTypeName=""VS.NET"" KeepSourceObjectOpened=""True""")
    End Function

    <Fact>
    Public Sub ProcessComponentGivesTheLiveFormsXml()
        Dim reply = ProcessComponent(Hwnd)
        Assert.Equal("0", CType(reply.SelectSingleNode("params"), XmlElement).GetAttribute("RetValue"))
        ' The form's control tree comes back as XML inside the reply's text element.
        Dim xml = CType(reply.SelectSingleNode("text/Form"), XmlElement)
        Assert.Equal("dlgSample", xml.GetAttribute("Name"))
        Assert.Equal(Hwnd, xml.GetAttribute("HWND"))
        ' Pages are named from the tab control's name and the page index, tabMain_0 and tabMain_1,
        ' not from their own names pgOne and pgTwo.
        Assert.Equal({"tabMain_0", "tabMain_1"}, xml.SelectNodes("Controls/TabControl[@Name='tabMain']/Controls/Page").Cast(Of XmlElement).Select(Function(p) p.GetAttribute("Name")))
        ' The descendant search checks the nesting built in dlgSample: optSmall inside grpSize on
        ' the second page.
        Assert.NotNull(xml.SelectSingleNode("//Page[@Name='tabMain_1']/Controls/GroupBox[@Name='grpSize']/Controls/RadioButton[@Name='optSmall']"))
    End Sub

    <Fact>
    Public Sub AHandleThatIsNoNumberGivesNoRetValueAndIsReported()
        Dim reply As XmlElement = Nothing
        ' The form's name is not a handle, so the reply has no RetValue and the add-in reports the
        ' failing callback on the console, which Printed captures.
        Dim output = Printed(Sub() reply = ProcessComponent("dlgSample"))
        Assert.False(CType(reply.SelectSingleNode("params"), XmlElement).HasAttribute("RetValue"))
        Assert.Contains("C4_IDEVSNetContext.IHostIDEContext_ProcessCallBack", output)
    End Sub

    <Fact>
    Public Sub TakeScreenshotAndTheFormsName()
        Dim folder = MakeProject("Shots", Nothing)
        ' Both files go into a fresh folder, so a picture left from an earlier run cannot pass the
        ' test.
        Dim picture = Path.Combine(folder, "dlgSample.bmp"), html = Path.Combine(folder, "dlgSample.htm")
        Assert.Equal("True", Ask("TakeScreenshot", "ObjName=""" & Hwnd & """ ObjType=""2"" PicFullPath=""" & picture & """ HTMLFullPath=""" & html & """"))
        Using shot As New Drawing.Bitmap(picture)
            ' Form.Width is the outer width, so the picture covers the whole window, frame
            ' included.
            Assert.Equal(form.Width, shot.Width)
        End Using
        Dim xml As New XmlDocument
        xml.Load(html)
        Assert.Equal("dlgSample", xml.DocumentElement.GetAttribute("Name"))
        Assert.Equal("dlgSample", Ask("GetWinFormNameByHWND", "HWND=""" & Hwnd & """"))
        ' A child control's handle is not a form's, so the name lookup answers with an empty
        ' string.
        Assert.Equal("", Ask("GetWinFormNameByHWND", "HWND=""" & form.txtName.Handle.ToInt32() & """"))
    End Sub

    <Fact>
    Public Sub ActivateComponentAndControlActOnTheProcessedForm()
        ' The form is processed first; the activation calls after it find the form by its name
        ' dlgSample.
        ProcessComponent(Hwnd)
        Assert.Equal(Hwnd, Ask("ActivateComponent", "ObjType=""2"" ObjName=""dlgSample"""))
        ' The path names form, tab control and page by type then name, ending in [1]; the add-in
        ' selects page 1 and the tab control ends up focused.
        Assert.Equal("True", Ask("ActivateControl", "ControlFullPath=""Form.dlgSample.TabControl.tabMain.Page.tabMain_1.[1]"" RuntimeFlag=""True"" SetFocusFlag=""True"""))
        Assert.Equal(1, form.tabMain.SelectedIndex)
        Assert.True(form.tabMain.Focused)
        Send("CloseComponent", "ObjType=""2"" ObjName=""dlgSample"" SaveComponentFlag=""False""")
        ' Once closed, the form is no longer found and ActivateComponent answers -1 instead of its
        ' handle.
        Assert.Equal("-1", Ask("ActivateComponent", "ObjType=""2"" ObjName=""dlgSample"""))
    End Sub
End Class

' Job 12: a user's program loads the add-in through cnethelp.Screenshots, and the help generator's
' screenshot dispatcher documents its forms.
Public Class ScreenshotsTests
    ''' <summary>
    ''' MakeProject's GUID folder, parent of the Help subfolder; Help.hgp and the pictures go here.
    ''' </summary>
    Private ReadOnly helpFolder As String = Path.GetDirectoryName(MakeProject("Help", Nothing))

    <Fact>
    Public Sub InitRunsTheDispatcherAndDisposeReleasesIt()
        ' The key is written before Init and points at the folder of the add-in's assembly, with a
        ' trailing separator.
        Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\4TOPS\HTML Help Generator\Visual Studio 2003")
            key.SetValue("InstallPath", Path.GetDirectoryName(GetType(Connect).Assembly.Location) & Path.DirectorySeparatorChar)
        End Using
        Dim result As Integer
        Printed(Sub() result = cnethelp.Screenshots.Init(Path.Combine(helpFolder, "Help.hgp")))
        Assert.Equal(0, result)

        Try
            Dim form As New dlgSample
            Dim picture = Path.Combine(helpFolder, "dlgSample.bmp")
            ' The dispatcher documents the form when the program is first idle; this handler comes after it.
            Dim documented As EventHandler = Sub() If File.Exists(picture) Then form.Close()
            AddHandler Application.Idle, documented
            ' Application.Run returns only when the handler closes the form, so the checks below
            ' run after documenting; if the picture never appears, the run does not end.
            Printed(Sub() Application.Run(form))
            RemoveHandler Application.Idle, documented
            Assert.True(File.Exists(picture))
            ' The second tab page gets a picture of its own, named from the form, the tab control
            ' and the page index.
            Assert.True(File.Exists(Path.Combine(helpFolder, "dlgSample_tabMain_1.bmp")))
            Dim xml As New XmlDocument
            xml.Load(Path.Combine(helpFolder, "dlgSample.xml"))
            Assert.Equal("dlgSample", xml.DocumentElement.GetAttribute("Name"))
        Finally
            ' Dispose sits in Finally, so a failed assertion still releases the dispatcher before
            ' the next test.
            Printed(AddressOf cnethelp.Screenshots.Dispose)
        End Try
        ' After Dispose the server replies with an empty string, not XML, so the raw Send is used;
        ' Helpers.Send would fail loading it.
        Assert.Equal("", HelpGen.CHelpGenServer.Instance.Send("<cmd name=""FormNamePrefix""><params /></cmd>"))
    End Sub

    <Fact>
    Public Sub TakeWindowScreenshotWritesTheWindowsPicture()
        Dim addIn As New Connect
        Dim form As New dlgSample
        form.Show()
        Application.DoEvents()
        Dim message As String = Nothing
        Dim result As Long
        ' Success shows as result 0 with message set to OK.
        Printed(Sub() result = addIn.TakeWindowScreenshot(form.Handle.ToInt32(), 2, helpFolder, "shot.jpg", message))
        Printed(AddressOf addIn.DisposeScreenshotDispatcher)
        Assert.Equal(0, result)
        Assert.Equal("OK", message)
        Using picture As New Drawing.Bitmap(Path.Combine(helpFolder, "shot.jpg"))
            Assert.Equal(form.Width, picture.Width)
        End Using

        ' After Dispose the next screenshot starts the dispatcher and its client again.
        Printed(Sub() result = addIn.TakeWindowScreenshot(form.Handle.ToInt32(), 1, helpFolder, "again.bmp", message))
        form.Close()
        ' While the restarted client is connected the server answers FormNamePrefix with dlg; the
        ' dispatcher is disposed only after this check.
        Assert.Equal("dlg", Ask("FormNamePrefix"))
        Printed(AddressOf addIn.DisposeScreenshotDispatcher)
        ' result still holds the return value of the second screenshot.
        Assert.Equal(0, result)
    End Sub

    <Fact>
    Public Sub DisposeWithoutInitLeavesTheAddInsClientConnected()
        Dim ide As New VisualStudio.Ide(VbProject("Orders", "WinExe"))
        Printed(Sub() ide.Load())
        Try
            ' The IDE loaded the add-in, but its screenshot dispatcher was never started by Init
            ' or a screenshot.
            Printed(AddressOf CType(ide.AddIn, Connect).DisposeScreenshotDispatcher)
            Assert.Equal("dlg", Ask("FormNamePrefix"))
        Finally
            Printed(AddressOf ide.Unload)
        End Try
    End Sub
End Class
