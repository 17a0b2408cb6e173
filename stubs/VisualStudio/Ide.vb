' Stand-in for Visual Studio, a whole host program that can't be had here: the IDE that opens
' projects as a solution, loads the add-in by its ProgId, and takes typed commands.
Imports System.IO
Imports EnvDTE
Imports EnvDTE80
Imports Extensibility

<SeenAs(GetType(DTE), GetType(DTE2))>
Public Class PlainDte
    Public ReadOnly Property Solution As New PlainSolution
    Public ReadOnly Property Windows As New PlainWindows With {.Items = New List(Of PlainWindow) From {
        New PlainWindow("Solution Explorer", "Tool"), New PlainWindow("Properties", "Tool"),
        New PlainWindow("Toolbox", "Tool"), New PlainWindow("Output", "Tool")}}
    Public ReadOnly Property MainWindow As New PlainWindow("Microsoft Visual Studio", "MainWindow")
    Public ReadOnly Property StatusBar As New PlainStatusBar
    Public ReadOnly Property Commands As New PlainCommands
    Public ReadOnly Property CommandBars As New PlainCommandBars
    ''' <summary>
    ''' LocaleID is fixed at 1033 here, whereas Visual Studio reports the locale of its own user
    ''' interface.
    ''' </summary>
    Public ReadOnly Property LocaleID As Integer = 1033
End Class

<SeenAs(GetType(EnvDTE.Windows))>
Public Class PlainWindows
    Inherits PlainCollection(Of PlainWindow)

    Public Function Item(index As Object) As PlainWindow
        Return Find(index, Function(w) w.Caption)
    End Function
End Class

<SeenAs(GetType(Window))>
Public Class PlainWindow
    Private form As Form
    Public Property Caption As String
    Public ReadOnly Property Kind As String
    Public Property Visible As Boolean = True
    Public Property [Object] As Object
    Public Property ProjectItem As PlainProjectItem
    Public Property Document As PlainDocument

    Public Sub New(caption As String, kind As String)
        Me.Caption = caption
        Me.Kind = kind
    End Sub

    ''' <summary>The window's handle: only a document window is shown, with its designer's view.</summary>
    Public ReadOnly Property HWnd As IntPtr
        Get
            Return Frame.Handle
        End Get
    End Property

    Private ReadOnly Property Frame As Form
        Get
            If form Is Nothing Then form = New Form With {.Text = Caption}
            Return form
        End Get
    End Property

    ''' <summary>Shows a designer's view in the window, so that it is laid out as on screen.</summary>
    Friend Sub Show(view As Control)
        view.Dock = DockStyle.Fill
        Frame.Controls.Add(view)
        Frame.Show()
    End Sub

    Friend Sub Hide()
        If form IsNot Nothing Then form.Dispose()
        form = Nothing
    End Sub

    ''' <summary>
    ''' Activate only marks the window visible here; unlike Visual Studio, it neither shows a frame
    ''' nor gives the window focus.
    ''' </summary>
    Public Sub Activate()
        Visible = True
    End Sub

    Public Sub Close(saveChanges As vsSaveChanges)
        ProjectItem.CloseDesigner(saveChanges)
    End Sub
End Class

<SeenAs(GetType(EnvDTE.Document))>
Public Class PlainDocument
    Public ReadOnly Property Windows As New PlainWindows
    Public Property ProjectItem As PlainProjectItem
End Class

<SeenAs(GetType(StatusBar))>
Public Class PlainStatusBar
    Private shown As String = ""
    Private textValue As String = ""

    Public Property Text As String
        Get
            Return textValue
        End Get
        Set(value As String)
            textValue = value
            Show(value)
        End Set
    End Property

    Public Sub Progress(inProgress As Boolean, label As String, amountCompleted As Integer, total As Integer)
        ' Progress only prints the label and the counts here, and no progress bar is drawn;
        ' turning it off prints a fixed message instead of clearing the bar.
        Show(If(inProgress, label & " [" & amountCompleted & "/" & total & "]", "progress off"))
    End Sub

    ''' <summary>
    ''' Highlight has an empty body, so the status bar is never highlighted, unlike in Visual
    ''' Studio.
    ''' </summary>
    Public Sub Highlight(highlight As Boolean)
    End Sub

    Public Sub Clear()
        textValue = ""
        Show("")
    End Sub

    ''' <summary>Prints each change of what the status bar shows.</summary>
    Private Sub Show(value As String)
        ' The text goes to the console rather than onto a bar, and text that is already shown is
        ' not printed again.
        If value = shown Then Return
        shown = value
        Console.WriteLine("Status bar: " & value)
    End Sub
End Class

''' <summary>The IDE: a solution of projects, the add-in loaded into it, and the typed commands.</summary>
Public Class Ide
    Public Const AddInProgId As String = "CNETHelp8.Connect"

    Public ReadOnly Property Plain As New PlainDte
    Public ReadOnly Property Dte As DTE = CType(Proxy(Plain), DTE)
    Public ReadOnly Property AddIn As Object

    ''' <summary>A path as Visual Studio reports it, with "\".</summary>
    Public Shared Function VsPath(path As String) As String
        Return path.Replace("/", "\")
    End Function

    ''' <summary>Opens the projects as the solution; the first is the start-up project.</summary>
    Public Sub New(ParamArray paths As String())
        For Each path In paths
            Plain.Solution.Projects.Items.Add(New PlainProject(path) With {.Windows = Plain.Windows})
        Next
        If Plain.Solution.Projects.Items.Count > 0 Then Plain.Solution.Properties.Item("StartUpProject").Value = Plain.Solution.Projects.Items(0).Name
        Dim tools As New PlainPopup With {.Caption = "&Tools"}
        tools.CommandBar.Name = "Tools"
        tools.Controls.Insert(0, New PlainControl With {.Caption = "Options..."})
        Dim menuBar As New PlainCommandBar With {.Name = "MenuBar"}
        menuBar.Controls.Insert(0, tools)
        Plain.CommandBars.Bars.AddRange({menuBar, tools.CommandBar})
    End Sub

    ''' <summary>Makes the add-in by its ProgId, as Visual Studio makes a COM add-in, and connects it.</summary>
    Public Sub Load(Optional mode As ext_ConnectMode = ext_ConnectMode.ext_cm_AfterStartup)
        _AddIn = CreateObject(AddInProgId)
        Dim custom As Array = New Object() {}
        CType(AddIn, IDTExtensibility2).OnConnection(Dte, mode, Proxy(New PlainAddIn With {.ProgID = AddInProgId}), custom)
    End Sub

    Public Sub Unload()
        Dim custom As Array = New Object() {}
        CType(AddIn, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        ' As Visual Studio shuts down, it closes the designers left open.
        For Each window In Plain.Windows.Items.Where(Function(w) w.ProjectItem IsNot Nothing).ToList()
            window.Close(vsSaveChanges.vsSaveChangesNo)
        Next
    End Sub

    Public Function QueryStatus(command As String) As vsCommandStatus
        Dim status As vsCommandStatus = vsCommandStatus.vsCommandStatusUnsupported
        Dim text As Object = Nothing
        CType(AddIn, IDTCommandTarget).QueryStatus(AddInProgId & "." & command, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        Return status
    End Function

    Public Function Exec(command As String) As Boolean
        Dim handled As Boolean = False
        Dim varIn As Object = Nothing, varOut As Object = Nothing
        CType(AddIn, IDTCommandTarget).Exec(AddInProgId & "." & command, vsCommandExecOption.vsCommandExecOptionDoDefault, varIn, varOut, handled)
        Return handled
    End Function

    ''' <summary>The Tools menu as it stands, a line a control, "---" where a group begins.</summary>
    Public Function Menu() As String
        Dim text As New Text.StringBuilder("Tools" & vbLf)
        WriteControls(text, Plain.CommandBars.get_Item("Tools").Controls, "  ")
        Return text.ToString()
    End Function

    Private Shared Sub WriteControls(text As Text.StringBuilder, controls As PlainControls, indent As String)
        For Each control In controls.Items
            If control.BeginGroup Then text.Append(indent & "---" & vbLf)
            Dim popup = TryCast(control, PlainPopup)
            text.Append(indent & control.Caption & If(popup Is Nothing, "", " >") & If(control.Visible, "", " (hidden)") & vbLf)
            If popup IsNot Nothing Then WriteControls(text, popup.Controls, indent & "  ")
        Next
    End Sub

    ''' <summary>Runs one typed command and prints what comes back; False once it is "quit".</summary>
    Public Function Run(line As String) As Boolean
        Dim words = line.Trim().Split({" "c}, 2)
        Select Case words(0).ToLowerInvariant()
            Case ""
            Case "menu"
                Console.Write(Menu())
            Case "status"
                Dim status = QueryStatus(words(1))
                Console.WriteLine(If(status = vsCommandStatus.vsCommandStatusUnsupported, "unsupported",
                                     If(status.HasFlag(vsCommandStatus.vsCommandStatusSupported), "supported", "") &
                                     If(status.HasFlag(vsCommandStatus.vsCommandStatusEnabled), ", enabled", "")))
            Case "exec"
                Console.WriteLine("handled = " & Exec(words(1)))
            Case "windows"
                For Each window In Plain.Windows.Items
                    Console.WriteLine(window.Caption & " (" & window.Kind & ")" & If(window.Visible, "", " hidden"))
                Next
            Case "quit"
                Unload()
                Console.Write(Menu())
                Return False
            Case Else
                If line.TrimStart().StartsWith("<cmd") Then
                    Console.WriteLine(HelpGen.CHelpGenServer.Instance.Send(line.Trim()))
                Else
                    Console.WriteLine("Commands: menu, status <Command>, exec <Command>, windows, <cmd ...>, quit")
                End If
        End Select
        Return True
    End Function
End Class
