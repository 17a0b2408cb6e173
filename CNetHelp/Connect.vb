Option Compare Text
Option Explicit On 

Imports System
Imports EnvDTE
Imports System.Environment
Imports System.Runtime.InteropServices
Imports helpgen8


''' <summary>
''' The object for implementing an Add-in.
''' </summary>
<ProgId("CNETHelp8.Connect"), ComVisible(True), Guid("DE1A3F80-6175-4963-A5A3-CBE8E2368787")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2, EnvDTE.IDTCommandTarget

    ''' <summary>
    ''' Runtime context used to run the HelpGenerator .Net App for screenshots
    ''' </summary>
    ''' <remarks>This class is a wrapper around the HTML Help Generator App 
    ''' so that to allow the possibility to initiate its runtime context without menu 
    ''' interractions with the user. This allows to bypass a constraint which is being in 
    ''' single instance thanks to the MUTEX object implemented in CHelpGenPopupMenu::doStuff()</remarks>
    Private mobjScreenshotRuntimeContext As CScreenshotRuntimeContext
    ''' <summary>
    ''' Created by InitScreenshotDispatcher and released by DisposeScreenshotDispatcher.
    ''' </summary>
    Private mobjScreenshotDispatcher As ScreenshotDispatcher
    ''' <summary>
    ''' Holds the client created in OnStartupComplete until InitScreenshotDispatcher replaces it
    ''' with one bound to the screenshot runtime context. The menu keeps its own reference to the
    ''' first client.
    ''' </summary>
    Private mobjHelpGenClient As CHelpGenClient
    ''' <summary>
    ''' Created together with Connect, so forwarding calls always have a target, even before
    ''' OnConnection runs.
    ''' </summary>
    Private menu As New CHelpGenPopupMenuVS8

    ' Reference to VS8 DTE interface
    Private _applicationObject As EnvDTE.DTE
    ' Reference to plug-in AddIn interface
    Private _addInInstance As EnvDTE.AddIn
    ''' <summary>
    ''' Stored because OnStartupComplete passes this mode to the menu and also checks it for
    ''' External.
    ''' </summary>
    Private _ConnectMode As Extensibility.ext_ConnectMode

    Private Const mcstrModuleName As String = "Connect"
    ''' <summary>
    ''' Shared by every Connect instance. It is created on first read of TraceLog.
    ''' </summary>
    Private Shared mobjTraceLog As CTraceLog = Nothing

    Public Shared ReadOnly Property TraceLog() As CTraceLog
        Get
            If mobjTraceLog Is Nothing Then mobjTraceLog = New CTraceLog()
            Return mobjTraceLog
        End Get
    End Property


    ''' <summary>
    ''' Implements the OnConnection method of the IDTExtensibility2 interface.
    ''' </summary>
    ''' <param name="application">Root object of the host application.</param>
    ''' <param name="connectMode">Describes how the Add-in is being loaded.</param>
    ''' <param name="addInInst">Object representing this Add-in.</param>
    ''' <remarks></remarks>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' Errors here are logged and the call returns without rethrowing.
        On Error GoTo ErrHandler

100:    _applicationObject = CType(application, EnvDTE.DTE)
200:    _addInInstance = CType(addInInst, EnvDTE.AddIn)
300:    _ConnectMode = connectMode

        ' For AfterStartup, the menu and client are built immediately. For Startup, this waits for
        ' the host's own OnStartupComplete call.
        Select Case connectMode

            ' UISetup builds nothing, and the menu class exits early for this mode as well.
            Case Extensibility.ext_ConnectMode.ext_cm_UISetup
                ' With VS2005 SP1, menu items are created by the AddInWizard so we don't need
                ' to re-create them for not case

            Case Extensibility.ext_ConnectMode.ext_cm_Startup
                ' Never add menu items while processing commands requests
                ' This has been pointed in the VS2003 Transition FAQ from the .Net SDK
                ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dv_vstechart/html/vs2003transtocs.asp?frame=true#vs2003transtocs_add-ins

            Case Extensibility.ext_ConnectMode.ext_cm_AfterStartup
                ' Create commands and menu items
400:            OnStartupComplete(Nothing)

        End Select

        ' NOTA BENE : The commands created by the AddInWizard are not visible in:
        '  View - Other Windows - Command Browser
        ' But they can be customized in View - Toolbars - Customize - Commands : Look at Inside tool bar
        ' to get Tools popup item end have to select the commands at the end of its position list (which contains
        ' a lot of default commands.
NormalExit:
        Exit Sub

ErrHandler:
        ' The procedure name logged here differs from the method name.
        thisErrorHandle.ErrorHandle(Err(), Erl(), "", "AddinInstance_OnConnection", mcstrModuleName)

        Resume NormalExit
    End Sub

    ''' <summary>
    ''' Implements the OnDisconnection method of the IDTExtensibility2 interface.
    ''' </summary>
    ''' <param name="disconnectMode">Describes how the Add-in is being unloaded.</param>
    ''' <remarks></remarks>
    Public Sub OnDisconnection(ByVal disconnectMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        ' Cleanup is done entirely by the menu class.
        menu.OnDisconnection(disconnectMode, custom)
    End Sub

    ''' <summary>
    ''' Implements the OnAddInsUpdate method of the IDTExtensibility2 interface.
    ''' </summary>
    ''' <param name="custom"></param>
    ''' <remarks></remarks>
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        ' do nothing
    End Sub

    ''' <summary>
    ''' Implements the OnStartupComplete method of the IDTExtensibility2 interface.
    ''' </summary>
    ''' <param name="custom"></param>
    ''' <remarks></remarks>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' Builds the menu first, then creates and connects a client, except when the mode is
        ' External. The client is handed to the menu last, so Exec before that finds none.
        On Error GoTo ErrHandler

        'If the add-in was executed at startup by the AddinWizard, the menu entry 
        ' will be created only with VS2005 version SP1 or even with the original release of VS2005 (!)
        ' because here we don't create the menu entries ourselves.
10:     menu.OnConnection(_applicationObject, _ConnectMode, _addInInstance, custom)

20:     If Not _ConnectMode = Extensibility.ext_ConnectMode.ext_cm_External Then
30:         mobjHelpGenClient = New CHelpGenClient
40:         mobjHelpGenClient.Connect(_applicationObject)
50:         menu.HelpGenClient = mobjHelpGenClient
        End If

NormalExit:
        Exit Sub

ErrHandler:
        thisErrorHandle.ErrorHandle(Err(), Erl(), "", "AddinInstance_OnStartupComplete", mcstrModuleName)
        Resume NormalExit

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' do nothing
    End Sub

#Region "IDTCommandTarget Implementation"


    ''' <summary>
    ''' Implements the QueryStatus method of the IDTCommandTarget interface.
    ''' This is called when the command's availability is updated
    ''' </summary>
    ''' <param name="commandName">The command to query.</param>
    ''' <param name="neededText">Text that is needed for the command.</param>
    ''' <param name="status">The state of the command in the user interface.</param>
    ''' <param name="commandText">Text requested by the neededText parameter.</param>
    ''' <remarks></remarks>
    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As EnvDTE.vsCommandStatusTextWanted, ByRef status As EnvDTE.vsCommandStatus, ByRef commandText As Object) Implements EnvDTE.IDTCommandTarget.QueryStatus

        menu.QueryStatus(commandName, neededText, status, commandText)

    End Sub

    ''' <summary>
    ''' Implements the Exec method of the IDTCommandTarget interface.
    ''' This is called when the command is invoked.
    ''' </summary>
    ''' <param name="commandName">The command to execute.</param>
    ''' <param name="executeOption">Describes how the command should be run.</param>
    ''' <param name="varIn">Parameters passed from the caller to the command handler.</param>
    ''' <param name="varOut">Parameters passed from the command handler to the caller.</param>
    ''' <param name="handled">Informs the caller if the command was handled or not.</param>
    ''' <remarks></remarks>
    Public Sub Exec(ByVal commandName As String, ByVal executeOption As EnvDTE.vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements EnvDTE.IDTCommandTarget.Exec

        menu.Exec(commandName, executeOption, varIn, varOut, handled)

    End Sub

#End Region

    ''' <summary>
    ''' Returns Init4DotNetApp's result, or the fixed code RET_FAIL when any step throws. Each
    ''' call creates a new runtime context, client and dispatcher.
    ''' </summary>
    Public Function InitScreenshotDispatcher(Optional ByVal vstrHgpFullPath As String = "") As Long
        ' /// Description : screenshot threads pooling requires to dispose the disp proxy object
        ' /// or this may result in an unexpected closure of the screenshot process
        ' ///  Dispose allows to solve this problem but an instance must persist so that to ensure 
        ' /// the screenshot process to run

        Try
            ' Context must exist before the client connects to it.
            mobjScreenshotRuntimeContext = New CScreenshotRuntimeContext

            mobjHelpGenClient = New CHelpGenClient
            mobjHelpGenClient.Connect(mobjScreenshotRuntimeContext)

            ' Kept in a field so the instance persists while screenshots run, as the note above
            ' requires.
            mobjScreenshotDispatcher = New ScreenshotDispatcher
            InitScreenshotDispatcher = mobjScreenshotDispatcher.Init4DotNetApp(vstrHgpFullPath)

        Catch ex As Exception
            ' Fixed failure code, returned in place of the dispatcher's result.
            InitScreenshotDispatcher = RET_FAIL
        End Try

    End Function


    ''' <summary>
    ''' Disposes the dispatcher, drops the context, then disconnects the client. Without a context
    ''' InitScreenshotDispatcher never ran and the client, if any, is the menu's, so nothing is done.
    ''' Any exception ends the method silently, and the steps after it are skipped.
    ''' </summary>
    Public Sub DisposeScreenshotDispatcher()

        Try
            If mobjScreenshotRuntimeContext Is Nothing Then Exit Try
            If Not mobjScreenshotDispatcher Is Nothing Then mobjScreenshotDispatcher.Dispose()
            ' Cleared so that the next screenshot starts a new dispatcher.
            mobjScreenshotDispatcher = Nothing

            mobjScreenshotRuntimeContext = Nothing

            ' Throws if no client exists. The empty Catch absorbs this, and GC.Collect is then
            ' skipped.
            mobjHelpGenClient.Disconnect()
            mobjHelpGenClient = Nothing

            ' Forces released objects to be collected now rather than at an arbitrary later point.
            GC.Collect()

        Catch : End Try

    End Sub


    ''' <summary>
    ''' Returns the Screenshot result, with errMessage "OK". If anything throws, it returns 1 with
    ''' the exception message in errMessage.
    ''' </summary>
    Public Function TakeWindowScreenshot(ByVal hwnd As Integer, ByVal picType As Integer, ByVal targetFolder As String, _
        ByVal picFileNameExt As String, ByRef errMessage As String) As Long
        ' /// interface to Screenshot dispatcher object
        ' /// Delayed screenshot should not be used in multithread apps
        ' /// to avoid locking conditions and race events
        ' /// MSN recommendations for a partial solution about screenshots:
        '    http://support2.microsoft.com/kb/815409/en-us

        Try

            ' On first use the dispatcher is created with the default project path. If it fails to
            ' start, what was made is released and the Catch below reports the failure.
            If mobjScreenshotDispatcher Is Nothing Then
                Dim lngInitResult As Long = InitScreenshotDispatcher()
                If lngInitResult <> 0 Then
                    DisposeScreenshotDispatcher()
                    Throw New ApplicationException("InitScreenshotDispatcher failed: " & lngInitResult)
                End If
            End If

            ' Set before the capture so the success path reports "OK". The Catch overwrites it on
            ' failure.
            errMessage = "OK"
            ' Note : the screenshot process GetWindowBitmap fails on modal windows
            ' and put the application into a locked state when it is executed in 
            ' a VNC Viewer interactive session
            Dim comScreenshot As New Screenshot
            Dim ctr As Integer = 0
            ctr = comScreenshot.TakeWindowScreenshot(hwnd, picType, targetFolder, picFileNameExt)
            ' The Screenshot object is dropped and collected before returning, so it does not stay
            ' alive between calls.
            comScreenshot = Nothing
            GC.Collect()
            TakeWindowScreenshot = ctr

        Catch ex As Exception
            errMessage = ex.Message
            TakeWindowScreenshot = 1
        End Try


    End Function

End Class
