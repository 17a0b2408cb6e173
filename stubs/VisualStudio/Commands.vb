' Stand-in for Visual Studio, a whole host program that can't be had here: its commands and its
' command bars (menus), with just the members the add-in calls.
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.CommandBars

<SeenAs(GetType(EnvDTE.AddIn))>
Public Class PlainAddIn
    Public Property ProgID As String
End Class

<SeenAs(GetType(Commands), GetType(Commands2))>
Public Class PlainCommands
    Friend ReadOnly Items As New List(Of PlainCommand)

    ''' <summary>The command of that name; an absent one throws, as in Visual Studio.</summary>
    Public Function Item(index As Object, id As Integer) As PlainCommand
        ' Only a name is matched here, case-insensitively, and id is ignored; Visual Studio's
        ' Commands.Item also takes a numeric index.
        Dim found = Items.FirstOrDefault(Function(c) String.Equals(c.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
        If found Is Nothing Then Throw New ArgumentException("There is no command " & CStr(index))
        Return found
    End Function

    Public Function AddNamedCommand2(addIn As Object, name As String, buttonText As String, tooltip As String, msoButton As Boolean,
                                     bitmap As Object, ByRef contextUIGuids As Object(), statusValue As Integer,
                                     styleFlags As Integer, controlType As vsCommandControlType) As PlainCommand
        ' The stub ignores the tooltip, bitmap, context GUIDs, status, style and control type, and
        ' it adds a second command under a name already there, where Visual Studio throws.
        Dim command As New PlainCommand(Me, CType(Plain(addIn), PlainAddIn).ProgID & "." & name, buttonText)
        Items.Add(command)
        Return command
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

<SeenAs(GetType(Command))>
Public Class PlainCommand
    Private ReadOnly owner As PlainCommands
    Private ReadOnly controls As New List(Of PlainControl)
    Public ReadOnly Property Name As String
    Public ReadOnly Property ButtonText As String

    Public Sub New(owner As PlainCommands, name As String, buttonText As String)
        Me.owner = owner
        Me.Name = name
        Me.ButtonText = buttonText
    End Sub

    ''' <summary>Puts a button for the command on the bar at that 1-based position.</summary>
    Public Function AddControl(bar As Object, position As Integer) As Object
        Dim control As New PlainControl With {.Caption = ButtonText, .Command = Me}
        CType(Plain(bar), PlainCommandBar).Controls.Insert(position, control)
        controls.Add(control)
        Return control
    End Function

    ''' <summary>Removes the command and its buttons.</summary>
    Public Sub Delete()
        owner.Items.Remove(Me)
        For Each control In controls
            control.Delete(Nothing)
        Next
    End Sub
End Class

<SeenAs(GetType(CommandBars))>
Public Class PlainCommandBars
    Friend ReadOnly Bars As New List(Of PlainCommandBar)

    Public Function get_Item(index As Object) As PlainCommandBar
        Dim found = Bars.FirstOrDefault(Function(b) String.Equals(b.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
        If found Is Nothing Then Throw New ArgumentException("There is no command bar " & CStr(index))
        Return found
    End Function
End Class

<SeenAs(GetType(CommandBar))>
Public Class PlainCommandBar
    Public Property Name As String
    Public Property Parent As Object
    Public ReadOnly Property Controls As New PlainControls(Me)
End Class

<SeenAs(GetType(CommandBarControls))>
Public Class PlainControls
    Inherits PlainCollection(Of PlainControl)

    Private ReadOnly bar As PlainCommandBar

    Public Sub New(bar As PlainCommandBar)
        Me.bar = bar
    End Sub

    Public ReadOnly Property Parent As PlainCommandBar
        Get
            Return bar
        End Get
    End Property

    ''' <summary>Adds a popup or a button before the control at that 1-based position, else last.</summary>
    Public Function Add(type As Object, id As Object, parameter As Object, before As Object, temporary As Object) As PlainControl
        Dim control As PlainControl
        ' In this stub, every type but a popup gives a plain button, and id, parameter and
        ' temporary are ignored.
        If type IsNot Nothing AndAlso CType(type, MsoControlType) = MsoControlType.msoControlPopup Then
            control = New PlainPopup
        Else
            control = New PlainControl
        End If
        Dim position = If(TypeOf before Is Integer, CInt(before), 0)
        Insert(position, control)
        Return control
    End Function

    Friend Sub Insert(position As Integer, control As PlainControl)
        control.Parent = bar
        If position >= 1 AndAlso position <= Items.Count Then Items.Insert(position - 1, control) Else Items.Add(control)
    End Sub

    Public Function get_Item(index As Object) As PlainControl
        Return Items(CInt(index) - 1)
    End Function
End Class

<SeenAs(GetType(CommandBarControl))>
Public Class PlainControl
    Public Property Caption As String
    Public Property BeginGroup As Boolean
    Public Property Visible As Boolean = True
    Public Property Parent As PlainCommandBar
    Friend Property Command As PlainCommand

    ''' <summary>
    ''' The temporary argument is ignored here.
    ''' </summary>
    Public Sub Delete(temporary As Object)
        If Parent IsNot Nothing Then Parent.Controls.Items.Remove(Me)
    End Sub
End Class

<SeenAs(GetType(CommandBarPopup))>
Public Class PlainPopup
    Inherits PlainControl

    Public ReadOnly Property CommandBar As New PlainCommandBar

    Public Sub New()
        CommandBar.Parent = Me
    End Sub

    Public ReadOnly Property Controls As PlainControls
        Get
            Return CommandBar.Controls
        End Get
    End Property
End Class
