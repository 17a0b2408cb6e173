' Builds a "Help Generator" submenu under the Visual Studio Tools menu, removes it again, and
' routes its five commands to a help-generator client. OnConnection filters the connect mode and
' hands the startup modes to OnConnection1, which finds the localized Tools bar, registers the
' five named commands afresh and places them in a temporary popup. OnDisconnection1 later deletes
' those commands and the popup. QueryStatus reports the commands as enabled, and Exec forwards
' each one to HelpGenClient.Agent.MenuConnector, using the client that Connect assigns through
' HelpGenClient after calling OnConnection. Command names are matched as the add-in ProgID plus a
' suffix, and Option Compare Text makes those string comparisons case-insensitive.
Option Compare Text
Option Explicit On

Imports System
Imports EnvDTE
Imports EnvDTE80
Imports System.Globalization
Imports System.Resources
Imports Microsoft.VisualStudio.CommandBars
Imports helpgen8

''' <summary>
''' Connect keeps one instance in its menu field. It calls OnConnection from its own
''' OnStartupComplete and forwards OnDisconnection, QueryStatus and Exec here.
''' </summary>
Public Class CHelpGenPopupMenuVS8
    Implements Extensibility.IDTExtensibility2, EnvDTE.IDTCommandTarget

    Private _applicationObject As DTE2
    ''' <summary>
    ''' Its ProgID is the prefix of every command name tested in Exec and QueryStatus. It is also
    ''' the base name of the CommandBar resources used to localize the Tools caption.
    ''' </summary>
    Private _addInInstance As AddIn

    ''' <summary>
    ''' Exec dereferences this client without a check. If a command runs before Connect sets it, the
    ''' exception is caught in Exec and handled stays False.
    ''' </summary>
    Private mobjHelpGenClient As CHelpGenClient

    ''' <summary>
    ''' This field and the four below hold the commands that OnConnection1 creates and
    ''' OnDisconnection1 deletes. OnConnection1 registers each with the status Supported plus
    ''' Enabled, the same status QueryStatus reports.
    ''' </summary>
    Private newProjectCommand As Command

    Private openProjectCommand As Command

    Private licenseCommand As Command

    Private helpContentsCommand As Command

    Private aboutCommand As Command

    ''' <summary>
    ''' The popup is added to the Tools bar with the temporary flag, before the control at index
    ''' Count. Every item goes in at position 1, so the last one added ends up on top. Adding About,
    ''' Help Contents, License, Open Project and New Project in that order leaves the menu reading
    ''' New Project, Open Project, License, Help Contents, About.
    ''' </summary>
    Private myTemporaryCommandBarPopup As CommandBarPopup

    ''' <summary>
    ''' The property is write-only. Connect sets it after OnConnection has built the menu, and
    ''' OnDisconnection clears the field.
    ''' </summary>
    Friend WriteOnly Property HelpGenClient() As CHelpGenClient
        Set(ByVal Value As CHelpGenClient)
            mobjHelpGenClient = Value
        End Set
    End Property


    ''' <summary>
    ''' Both references are stored for every mode, but menu building runs only for Startup and
    ''' AfterStartup. In any other mode, such as External, nothing more is done.
    ''' </summary>
    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
100:    On Error GoTo ErrHandler

200:    _applicationObject = Application
300:    _addInInstance = AddInInst

400:    If ConnectMode = Extensibility.ext_ConnectMode.ext_cm_UISetup Then
            ' UI setup leaves without creating commands or controls.
            Exit Sub
        ElseIf ConnectMode = Extensibility.ext_ConnectMode.ext_cm_AfterStartup Or ConnectMode = Extensibility.ext_ConnectMode.ext_cm_Startup Then
500:        OnConnection1(Application, ConnectMode, AddInInst, custom)
        End If

NormalExit:
        Exit Sub

ErrHandler:
        ' Erl gives the last numbered label reached, so a failure on the assignment labelled 300
        ' is reported with 300.
        thisErrorHandle.ErrorHandle(Err(), Erl(), "", "OnConnection", "CHelpGenPopupMenuVS8")

        ' Resume clears the error state before leaving, so no error reaches the host.
        Resume NormalExit

    End Sub


    ''' <summary>
    ''' Each run writes its progress to a new local CTraceLog. With ProgID "CNETHelp8.Connect" and
    ''' LocaleID 1033, the resource set is "CNETHelp8.Connect.CommandBar" and the key is "en" plus
    ''' "Tools", giving "enTools".
    ''' </summary>
    Private Sub OnConnection1(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array)
        ' /// This function initializes the addin.

        On Error GoTo ErrHandler

10:     Dim mobjTraceLog As New helpgen8.CTraceLog
        ' The flag is set to True unconditionally, so every step message below is written.
        Dim mblnTraceLogEnabled As Boolean
20:     mblnTraceLogEnabled = True

30:     If mblnTraceLogEnabled Then mobjTraceLog.addMessage("1. Entering OnConnection1...", False)

40:     Dim myCommandBar As CommandBar
50:     Dim myCommandBarControl As CommandBarControl
60:     Dim iNumControls As Integer
70:     Dim lCommandBarControl As CommandBarControl
        ' These two hold the controls returned by AddControl for Help Contents and License.
        ' BeginGroup is set on each, which draws a separator above it in the submenu.
        Dim lCommandBarControl2 As CommandBarControl

80:     _applicationObject = application
90:     _addInInstance = addInInst

        ' ===========================================================================
        ' Create Menu Items
        ' ===========================================================================

100:    Select Case connectMode
            ' Any other connect mode skips the whole build and ends at NormalExit.
            Case Extensibility.ext_ConnectMode.ext_cm_AfterStartup, Extensibility.ext_ConnectMode.ext_cm_Startup
110:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("2. Casting Commands2 interface ...", False)

130:            Dim commands As Commands2 = CType(_applicationObject.Commands, Commands2)

                ' ===========================================================================
                ' There is no direct way to refer to a CommandBar in Visual Studio 2005
                ' (like tools bar): you must instead find it from the collection that the
                ' application has created, using the name of the command bar.
                ' We must also be prepared that the client is running on a different
                ' CultureInfo than English. Therefore,
                ' the highest level popup menu "Tools" cannot be referenced directly in
                ' English. To solve this we localize this text using a ResourceManager.
                ' ===========================================================================

150:            On Error GoTo lblHandler1
160:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("3. Getting 'Tools' localized menu name...", False)
170:            Dim cmdBarResxManager As New ResourceManager(_addInInstance.ProgID + ".CommandBar", System.Reflection.Assembly.GetExecutingAssembly())
180:            Dim cultureInfo2 As New CultureInfo(_applicationObject.LocaleID)
190:            Dim toolsCmdBarCaption As String = cmdBarResxManager.GetString(cultureInfo2.TwoLetterISOLanguageName + "Tools")
200:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("4. Localized 'Tools' menu name = " + toolsCmdBarCaption, False)
210:            GoTo lblNext1

' The handler runs only when the ResourceManager, the CultureInfo or the resource lookup fails.
lblHandler1:
                Dim lngErr As Integer
                Dim lngErl As Integer
                Dim strErrDesc As String
                lngErr = Err.Number
                lngErl = Erl()
                strErrDesc = Err.Description
                ' The error details are copied first because a new On Error statement resets Err.
                ' Resume Next then keeps the fallback caption and logging from raising again.
                On Error Resume Next
                ' Get the "Tools" menu name in English => fails for non English Locale customers
220:            toolsCmdBarCaption = "Tools"
230:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("4. Exception while getting 'Tools' menu name = " + "OnConnection1.CHelpGenPopupMenuVS8(internal): " + lngErr.ToString + "(" + lngErl.ToString + ") - " + strErrDesc, False)
240:            Resume lblNext1
' The general handler is restored here. Any later failure, such as no command bar carrying the
' caption, is reported and stepped past.
lblNext1:
250:            On Error GoTo ErrHandler

                ' ===========================================================================
                ' There is no direct way to refer to a CommandBar in Visual Studio 2005
                ' (like tools bar): you must instead find it from the collection that the
                ' application has created, using the name of the command bar.
                ' ===========================================================================
260:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("5. Getting commandbars...", False)
270:            Dim cmdBars As CommandBars = _applicationObject.CommandBars

280:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("6. Getting menuBarCommandBar...", False)
290:            Dim menuBarCommandBar As CommandBar = cmdBars.Item("MenuBar")

310:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("6. Getting 'Tools' MenuBar CommandBar...", False)
320:            myCommandBar = cmdBars.Item(toolsCmdBarCaption)
330:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("7. Getting 'Tools' CommandBar control...", False)
340:            myCommandBarControl = myCommandBar.Parent

350:            iNumControls = myCommandBar.Controls.Count

                ' ===========================================================================
                ' Create the New Project command
                ' ===========================================================================
370:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("8. Creating 'New project' menu entry...", False)
                ' Each Delete fails while the command does not exist yet, as on a first load, and
                ' Resume Next ignores that. Deleting first lets AddNamedCommand2 register the
                ' names afresh rather than meet commands left by an earlier session.
                On Error Resume Next
                commands.Item("cnethelp8.Connect.NewProject").Delete()
                commands.Item("cnethelp8.Connect.OpenProject").Delete()
                commands.Item("cnethelp8.Connect.License").Delete()
                commands.Item("cnethelp8.Connect.OpenHelpContents").Delete()
                commands.Item("cnethelp8.Connect.About").Delete()
                ' From here on, a failing step goes to ErrHandler and is reported.
                On Error GoTo ErrHandler

380:            newProjectCommand = commands.AddNamedCommand2 _
                                    (_addInInstance, "NewProject", _
                                     "New Help Project", "Creates new Help Generator project", _
                                     False, 1, Nothing, _
                                     CType(vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled, Integer), _
                                     CType(vsCommandStyle.vsCommandStylePictAndText, vsCommandStyle), _
                                     vsCommandControlType.vsCommandControlTypeButton)

                ' ===========================================================================
                ' Create the Open Project command
                ' ===========================================================================
390:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("9. Creating 'Open project' menu entry...", False)
400:            openProjectCommand = commands.AddNamedCommand2 _
                                    (_addInInstance, "OpenProject", _
                                     "Open Help Project...", "Opens existing Help Generator project", _
                                     False, 2, Nothing, _
                                     CType(vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled, Integer), _
                                     CType(vsCommandStyle.vsCommandStylePictAndText, vsCommandStyle), _
                                     vsCommandControlType.vsCommandControlTypeButton)

                ' ===========================================================================
                ' Create the License command
                ' ===========================================================================
410:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("10. Creating 'License' menu entry...", False)
420:            licenseCommand = commands.AddNamedCommand2 _
                                    (_addInInstance, "License", _
                                     "License...", "Opens license dialog form", _
                                     False, Nothing, Nothing, _
                                     CType(vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled, Integer), _
                                     CType(vsCommandStyle.vsCommandStyleText, vsCommandStyle), _
                                     vsCommandControlType.vsCommandControlTypeButton)

                ' ===========================================================================
                ' Create the Open help contents command
                ' ===========================================================================
430:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("11. Creating 'Open Help' menu entry...", False)
440:            helpContentsCommand = commands.AddNamedCommand2 _
                                    (_addInInstance, "OpenHelpContents", _
                                     "Help Contents", "Opens help contents", _
                                     False, Nothing, Nothing, _
                                     CType(vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled, Integer), _
                                     CType(vsCommandStyle.vsCommandStyleText, vsCommandStyle), _
                                     vsCommandControlType.vsCommandControlTypeButton)

                ' ===========================================================================
                ' Create the About command
                ' ===========================================================================
450:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("12. Creating 'About' menu entry...", False)
460:            aboutCommand = commands.AddNamedCommand2 _
                                    (_addInInstance, "About", _
                                     "About...", "Opens about dialog", _
                                     False, Nothing, Nothing, _
                                     CType(vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled, Integer), _
                                     CType(vsCommandStyle.vsCommandStyleText, vsCommandStyle), _
                                     vsCommandControlType.vsCommandControlTypeButton)

                ' ===========================================================================
                ' Add the "Help Generator" subMenu popup into the "Tools" menu
                ' ===========================================================================

470:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("13. Creating myTemporaryCommandBarPopup...", False)
480:            myTemporaryCommandBarPopup = CType(myCommandBar.Controls.Add(MsoControlType.msoControlPopup, _
                                           [Type].Missing, [Type].Missing, iNumControls, True), _
                                           CommandBarPopup)


490:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("14. Setting myTemporaryCommandBarPopup properties...", False)
500:            myTemporaryCommandBarPopup.CommandBar.Name = "HtmlHelpGenerator"
510:            myTemporaryCommandBarPopup.Caption = "Help Generator"

                ' ===========================================================================
                ' Add the "Help Generator" subMenu popup menu items
                ' ===========================================================================
                ' Add a control for each command to the menu

520:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("15. Adding 'About' command...", False)
530:            aboutCommand.AddControl(myTemporaryCommandBarPopup.CommandBar, 1)

540:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("16. Adding 'Help Context' command...", False)
550:            lCommandBarControl = CType(helpContentsCommand.AddControl(myTemporaryCommandBarPopup.CommandBar, 1), CommandBarControl)

560:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("17. Setting Begin group = true...", False)
570:            lCommandBarControl.BeginGroup = True

580:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("18. Adding 'License' command...", False)
590:            lCommandBarControl2 = CType(licenseCommand.AddControl(myTemporaryCommandBarPopup.CommandBar, 1), CommandBarControl)
600:            lCommandBarControl2.BeginGroup = True

610:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("19. Adding 'Open Project' command...", False)
620:            openProjectCommand.AddControl(myTemporaryCommandBarPopup.CommandBar, 1)

630:            If mblnTraceLogEnabled Then mobjTraceLog.addMessage("20. Adding 'New Project' command...", False)
640:            newProjectCommand.AddControl(myTemporaryCommandBarPopup.CommandBar, 1)

                ' ===========================================================================
                ' Display the "Help Generator" subMenu popup
                ' ===========================================================================
650:            myTemporaryCommandBarPopup.Visible = True
        End Select

NormalExit:
        Exit Sub

ErrHandler:

        ' Erl reports the label of the failing step, such as 400 for the Open Project command.
        thisErrorHandle.ErrorHandle(Err(), Erl(), "", "OnConnection1", "CHelpGenPopupMenuVS8")

        ' Resume Next continues at the statement after the one that failed, so one bad step is
        ' reported and the rest of the menu is still built. If a command field is still Nothing,
        ' its AddControl fails in turn and is reported the same way.
        Resume Next
        Resume NormalExit

    End Sub


    ''' <summary>
    ''' OnDisconnection1 traps its own errors, so the client reference is always cleared here.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        ' /// Dispose all resources

        OnDisconnection1(RemoveMode, custom)

        mobjHelpGenClient = Nothing


    End Sub

    ''' <summary>
    ''' The client is disconnected first, whether or not the menu was built. Command and popup
    ''' deletion runs only when OnConnection1 got far enough to create the popup.
    ''' </summary>
    Private Sub OnDisconnection1(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array)
        ' /// Dispose all resources

        On Error GoTo ErrHandler

10:     If Not mobjHelpGenClient Is Nothing Then
20:         mobjHelpGenClient.Disconnect()
30:     End If

40:     If myTemporaryCommandBarPopup Is Nothing = False Then
50:         Connect.TraceLog.addMessage("Deleting commandBars", False)

            ' A Delete that fails is logged below, and the next one in this list is tried.
            On Error GoTo ErrHandlerDeletingCommandBars

60:         newProjectCommand.Delete()
70:         openProjectCommand.Delete()
80:         licenseCommand.Delete()
90:         helpContentsCommand.Delete()
100:        aboutCommand.Delete()

110:        myTemporaryCommandBarPopup.Delete()
            ' The jump skips the handler block that sits between here and lblNext.
            GoTo lblNext

' Logs the deletion failure without rethrowing, then goes on with the next Delete.
ErrHandlerDeletingCommandBars:
            ' The message uses Connect's shared trace log, which is created on first use. A Delete
            ' on a command field that is still Nothing fails here too and is logged like any
            ' other.
            Connect.TraceLog.addMessage("Deleting commandBars: " & Err.Number & "(" & Erl() & ") - " & Err.Description, False)
            ' Execution resumes at the next Delete, so every command and the popup are still
            ' attempted after one failure.
            Resume Next
        End If

' This point is reached either after the deletions or directly when no popup was ever created.
lblNext:
        ' The general handler replaces the deletion-only handler, so any later failure is reported
        ' rather than only logged.
        On Error GoTo ErrHandler
NormalExit:
        Exit Sub


ErrHandler:
        thisErrorHandle.ErrorHandle(Err(), Erl(), "", "OnDisconnection1", "CHelpGenPopupMenuVS8")
        Resume NormalExit


    End Sub

    ''' <summary>
    ''' Connect's own OnStartupComplete calls OnConnection on this class and does not forward here.
    ''' The same holds for the two empty handlers below.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' /// Do nothing
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        ' /// Do nothing
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' /// Do nothing
    End Sub

    Public Sub Exec(ByVal commandName As String, ByVal executeOption As EnvDTE.vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements EnvDTE.IDTCommandTarget.Exec
        ' /// Launch commands
        Try
            ' The flag stays False for other execute options and unknown names, and when the
            ' client call throws.
            handled = False
            ' The command runs only for the default execute option; any other option leaves it
            ' unhandled.
            If (executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault) Then

                ' Option Compare Text makes this comparison case-insensitive, so a name such as
                ' "cnethelp8.connect.NewProject" also matches. Each branch calls one MenuConnector
                ' method and sets handled only after it returns.
                If commandName = _addInInstance.ProgID + ".NewProject" Then
                    mobjHelpGenClient.Agent.MenuConnector.NewProject()
                    handled = True
                    Exit Sub

                ElseIf commandName = _addInInstance.ProgID + ".OpenProject" Then
                    mobjHelpGenClient.Agent.MenuConnector.OpenProject()
                    handled = True
                    Exit Sub

                ElseIf commandName = _addInInstance.ProgID + ".License" Then
                    mobjHelpGenClient.Agent.MenuConnector.LicenseForm()
                    handled = True
                    Exit Sub

                ElseIf commandName = _addInInstance.ProgID + ".OpenHelpContents" Then
                    mobjHelpGenClient.Agent.MenuConnector.HelpTopics()
                    handled = True
                    Exit Sub

                ElseIf commandName = _addInInstance.ProgID + ".About" Then
                    mobjHelpGenClient.Agent.MenuConnector.AboutForm()
                    handled = True
                    Exit Sub

                End If
            End If
        Catch e As Exception
            ' Any exception from the client call, including a client that is still Nothing, is
            ' passed to SEHErrorHandle and not rethrown.
            thisErrorHandle.SEHErrorHandle(e, "", "Exec", "CHelpGenPopupMenuVS8")
        End Try
    End Sub

    ''' <summary>
    ''' A status is given only when no text is requested; for any other request, status is left as
    ''' the caller passed it.
    ''' </summary>
    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As EnvDTE.vsCommandStatusTextWanted, ByRef status As EnvDTE.vsCommandStatus, ByRef commandText As Object) Implements EnvDTE.IDTCommandTarget.QueryStatus
        ' /// Display commands
        If neededText = EnvDTE.vsCommandStatusTextWanted.vsCommandStatusTextWantedNone Then
            ' Each of the five names gets the same Supported-plus-Enabled status, so the items are
            ' never greyed out.
            If commandName = _addInInstance.ProgID + ".NewProject" Then
                status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)

            ElseIf commandName = _addInInstance.ProgID + ".OpenProject" Then
                status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)

            ElseIf commandName = _addInInstance.ProgID + ".License" Then
                status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)

            ElseIf commandName = _addInInstance.ProgID + ".OpenHelpContents" Then
                status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)

            ElseIf commandName = _addInInstance.ProgID + ".About" Then
                status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)

            Else
                ' Any other command name routed here is reported as unsupported.
                status = vsCommandStatus.vsCommandStatusUnsupported

            End If
        End If
    End Sub

End Class
