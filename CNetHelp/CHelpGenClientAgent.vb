Option Compare Text

Imports System

Imports helpgen8
Imports Microsoft.VisualStudio.CommandBars
Imports EnvDTE
Imports System.Runtime.InteropServices

''' <summary>
''' Client Agent component implementation
''' </summary>
Friend Class CHelpGenClientAgent
    'Description    : Client Agent component implementation.
    'Dependencies   : Functions and types defined in following documents:
    '                 <None>
    Private Const mcstrModuleName As String = "CHelpGenClientAgent"

    'local variable(s) to hold property value(s)
    'pointer to the popupmenu connector collaboration
    Private WithEvents mobjMenuConnector As CHelpGenPopupMenu
    Private WithEvents mobjServer As CHelpGenServer 'Collaborator component
    ''' <summary>
    ''' These are Shared, so all instances use one proxy and one host context. Each Connect replaces
    ''' the context, and any Disconnect clears it for every instance.
    ''' </summary>
    Private Shared serverProxy As New CHelpGenServerProxy
    'The one Interface to a host IDE that we need
    Private Shared mobjHostIDEContext As IHostIDEContext

#Region "Public Methods/Properties"
    Friend ReadOnly Property MenuConnector() As CHelpGenPopupMenu
        Get
            MenuConnector = mobjMenuConnector
        End Get
    End Property

    ''' <summary>
    ''' This raises an error when no context is connected.
    ''' </summary>
    Friend Shared ReadOnly Property GeneratedHelpFileName() As String
        Get
            'currently the HG system generates as the same ProjectName as the source; e.g. C:\Blah\Blah\CNetHelp.chm
            GeneratedHelpFileName = (IDEContext).CurrentSourceProjectName & ".chm"
        End Get
    End Property

    Friend Shared ReadOnly Property HelpGenServerProxy() As CHelpGenServerProxy
        Get
            HelpGenServerProxy = serverProxy
        End Get
    End Property

    Friend Shared ReadOnly Property IDEContext() As IHostIDEContext
        Get
            IDEContext = mobjHostIDEContext
        End Get
    End Property

    Friend Shared ReadOnly Property IDEContextCommands() As IHostIDEContextCommands
        Get
            ' This is the same object as IDEContext, seen through its commands interface, so the
            ' context class must implement that interface.
            IDEContextCommands = mobjHostIDEContext
        End Get
    End Property

    Public Function Connect(ByVal robjApp As Object) As Integer
        'Description    : Connect the component to the host IDE.
        '  Argument     : robjApp - Is the application object (VSApp) of the host IDE.
        '  Called By    : Clients
        Const mcstrSubName As String = "Connect"
        ' Any failure skips the remaining steps. The return value is then whatever was assigned
        ' before the failure, or 0.
        On Error GoTo errorHandler

        'create a new instance of the context
        mobjHostIDEContext = New C4_IDEVSNetContext

        'connect a new instance of the host IDE context
        Call mobjHostIDEContext.Connect(robjApp)

        'Connect the serverProxy to the Help Generation system
        If TypeOf robjApp Is EnvDTE.DTE Then
            'we know that we are running in VS.NET
            HelpGenServerProxy.Connect(robjApp, "CnetHelp8")
        Else
            ' Hosts other than DTE connect the proxy without an application object.
            HelpGenServerProxy.Connect(Nothing, "CnetHelp8")
        End If

        'connect the VBDropClientAgent to the menu subsystem and then global HelpGen system
        mobjServer = HelpGenServerProxy.HelpGenServerObject

        Connect = mobjServer.Connect()

        'from here we only need to hook up the Help Menu subsystem if it is VStudio.NET
        If TypeOf robjApp Is EnvDTE.DTE Then
            mobjMenuConnector = New CHelpGenPopupMenu()
            ' For a DTE host, the menu connector's result replaces the server's result, so the
            ' server's result is returned only for other hosts.
            Connect = mobjMenuConnector.Connect8(robjApp)
        End If

errorHandlerExit:
        Exit Function

errorHandler:
        Dim strErrDescription As String
        Dim lngErrNumber As Long = Err.Number
        strErrDescription = Err.Description
        Call ErrorHandle(Err, Erl, "", mcstrSubName, mcstrModuleName)
        Resume errorHandlerExit
        Resume
    End Function

    Public Function Disconnect() As Integer
        'Description    : Disconnect the component  from the host IDE.
        '  Called By    : Clients
        Const mcstrSubName As String = "Disconnect"
        On Error GoTo errorHandler

        ' Forms are closed while the host context and menu are still connected; the server itself
        ' is disconnected last.
        If Not mobjServer Is Nothing Then
            'disconnect component's collaboration with other components
            Call mobjServer.CloseFormsOnDisconnection()
        End If

        If Not mobjHostIDEContext Is Nothing Then
            mobjHostIDEContext.Disconnect()
            mobjHostIDEContext = Nothing
        End If

        If Not mobjMenuConnector Is Nothing Then
            Call mobjMenuConnector.Disconnect8()
            mobjMenuConnector = Nothing
        End If

        If Not mobjServer Is Nothing Then
            Call mobjServer.Disconnect()
            mobjServer = Nothing
        End If
errorHandlerExit:
        Exit Function

errorHandler:
        Call ErrorHandle(Err, Erl, "", mcstrSubName, mcstrModuleName)
        Resume errorHandlerExit
    End Function
#End Region

#Region "Callback from the Pop Up Menu"
    Private Sub mobjMenuConnector_HelpGenClientCallBack(ByRef rstrResult As String, ByVal vstrXmlCommand As String) Handles mobjMenuConnector.HelpGenClientCallBack
        'Processes each XML command and pass the resulting XML result back to server
        Const mcstrSubName As String = "mobjMenuConnector_HelpGenClientCallBack"
        On Error GoTo errorHandler

        ' After Disconnect the context is Nothing, so this call raises an error, the handler
        ' reports it, and rstrResult keeps its incoming value.
        rstrResult = mobjHostIDEContext.ProcessCallBack(vstrXmlCommand)
errorHandlerExit:
        Exit Sub

errorHandler:
        Call ErrorHandle(Err, Erl, "", mcstrSubName, mcstrModuleName)
        Resume errorHandlerExit
    End Sub
#End Region

#Region "Callback from Server"
    Private Sub mobjServer_HelpGenClientCallBack(ByRef rstrResult As String, ByVal vstrXmlCommand As String) Handles mobjServer.HelpGenClientCallBack
        'Processes each XML command and pass the resulting XML result back to server
        Const mcstrSubName As String = "mobjServer_HelpGenClientCallBack"
        On Error GoTo errorHandler

        ' This works like the menu callback: both sources share the one host context.
        rstrResult = mobjHostIDEContext.ProcessCallBack(vstrXmlCommand)
errorHandlerExit:
        Exit Sub

errorHandler:
        Call ErrorHandle(Err, Erl, "", mcstrSubName, mcstrModuleName)
        Resume errorHandlerExit
    End Sub
#End Region

End Class
