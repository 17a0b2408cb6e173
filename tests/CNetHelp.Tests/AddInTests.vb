Imports EnvDTE
Imports Extensibility
Imports Xunit

' Jobs 1 to 4: the add-in loaded into the Visual Studio stand-in, as Visual Studio loads it.
Public Class AddInTests
    Implements IDisposable

    ''' <summary>
    ''' The Tools menu as the tests expect ide.Menu() to render it once the popup is built: two
    ''' spaces of indent per level, a popup marked by " &gt;", separators as "---", and the host's
    ''' own Options item last.
    ''' </summary>
    Private Const FullMenu As String = "Tools" & vbLf & "  Help Generator >" & vbLf & "    New Help Project" & vbLf & "    Open Help Project..." & vbLf &
        "    ---" & vbLf & "    License..." & vbLf & "    ---" & vbLf & "    Help Contents" & vbLf & "    About..." & vbLf & "  Options..." & vbLf
    ''' <summary>
    ''' The same menu with only the host's Options item, as before the popup is built or after the
    ''' add-in has taken it away.
    ''' </summary>
    Private Const EmptyMenu As String = "Tools" & vbLf & "  Options..." & vbLf

    Private ReadOnly ide As New VisualStudio.Ide(VbProject("Orders", "WinExe"))

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Unloads only if the add-in was loaded, going through Printed like every other host call
        ' here.
        If ide.AddIn IsNot Nothing Then Printed(AddressOf ide.Unload)
    End Sub

    <Fact>
    Public Sub LoadingBuildsThePopupAndConnectsTheClient()
        ' A plain Load builds the popup at once, and the answer "Orders" to
        ' CurrentSourceProjectName shows the client reached the help generator's server.
        Dim output = Printed(Sub() ide.Load())
        Assert.Equal(FullMenu, ide.Menu())
        Assert.Contains("client connected", output)
        Assert.Equal("Orders", Ask("CurrentSourceProjectName"))
    End Sub

    <Fact>
    Public Sub UISetupBuildsNothingAndStartupWaitsForStartupComplete()
        ' In UISetup mode the add-in builds no menu; in Startup mode it waits, and the popup
        ' appears only after OnStartupComplete.
        Printed(Sub() ide.Load(ext_ConnectMode.ext_cm_UISetup))
        Assert.Equal(EmptyMenu, ide.Menu())

        Printed(Sub() ide.Load(ext_ConnectMode.ext_cm_Startup))
        Assert.Equal(EmptyMenu, ide.Menu())
        Dim custom As Array = New Object() {}
        Printed(Sub() CType(ide.AddIn, IDTExtensibility2).OnStartupComplete(custom))
        Assert.Equal(FullMenu, ide.Menu())
    End Sub

    <Fact>
    Public Sub ASecondLoadLeavesOneSetOfCommands()
        Printed(Sub() ide.Load())
        ' The first add-in instance is kept so it can still be disconnected at the end; the reload
        ' must leave exactly the five commands, not ten.
        Dim first = CType(ide.AddIn, IDTExtensibility2)
        Printed(Sub() ide.Load())
        Assert.Equal(5, ide.Dte.Commands.Cast(Of Command).Count())
        Dim custom As Array = New Object() {}
        ' Disconnects the first instance with host shutdown; Dispose unloads the second one.
        Printed(Sub() first.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom))
    End Sub

    <Fact>
    Public Sub TheFiveCommandsAreEnabledAndOthersUnsupported()
        Printed(Sub() ide.Load())
        ' Each of the five commands is both supported and enabled; a name the add-in does not own,
        ' such as Build, is unsupported.
        For Each command In {"NewProject", "OpenProject", "License", "OpenHelpContents", "About"}
            Assert.Equal(vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled, ide.QueryStatus(command))
        Next
        Assert.Equal(vsCommandStatus.vsCommandStatusUnsupported, ide.QueryStatus("Build"))
    End Sub

    <Theory>
    <InlineData("NewProject", "New help project for Orders (")>
    <InlineData("OpenProject", "offering: Orders")>
    <InlineData("License", "not licensed")>
    <InlineData("OpenHelpContents", "help contents")>
    <InlineData("About", "About window")>
    Public Sub EachCommandReachesTheHelpGeneratorsMenu(command As String, expected As String)
        Printed(Sub() ide.Load())
        Dim handled As Boolean
        Assert.Contains(expected, Printed(Sub() handled = ide.Exec(command)))
        Assert.True(handled)
    End Sub

    <Fact>
    Public Sub ACommandBeforeTheClientIsSetIsNotHandledAndReported()
        ' Startup mode without OnStartupComplete leaves no client, so Exec prints an error naming
        ' CHelpGenPopupMenuVS8.Exec and returns False.
        Printed(Sub() ide.Load(ext_ConnectMode.ext_cm_Startup))
        Dim handled As Boolean = True
        Assert.Contains("CHelpGenPopupMenuVS8.Exec", Printed(Sub() handled = ide.Exec("About")))
        Assert.False(handled)
    End Sub

    <Fact>
    Public Sub UnloadingDisconnectsAndTakesThePopupAway()
        Printed(Sub() ide.Load())
        Dim output = Printed(AddressOf ide.Unload)
        Assert.Contains("client disconnected", output)
        Assert.Equal(EmptyMenu, ide.Menu())
        Assert.Empty(ide.Dte.Commands.Cast(Of Command))
        ' With the client disconnected, the server answers a command with an empty string.
        Assert.Equal("", HelpGen.CHelpGenServer.Instance.Send("<cmd name=""FormNamePrefix""><params /></cmd>"))
    End Sub
End Class
