' Wraps one designer element behind a single set of late-bound getters: name, caption, position,
' size, handle, tab order, children, parent, tab details and reflected properties. The element can
' be a Windows Forms control, a web control, a component read as a menu item, a grid column or any
' other object. Each constructor fills one holder field, sets the matching flag and captures a
' TypeDescriptor property list. Most getters branch first on the component flag, then on whether
' mctl is set, then on the grid column flag, and otherwise fall through to the web control. The
' indexer turns entries of the captured list into clsWinFormProperty objects, creating a new one
' on every access.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.CommandBars
Imports EnvDTE80
Imports EnvDTE


Class clsWinFormControl

    Implements IDisposable
    ''*************************************************************************
    ''   Module     clsWinFormControl.cls
    ''
    ''   Synopsis   Helper class to represent controls
    ''
    ''   Date Written       2/02/02, refactored 11/24/03
    ''
    ''   ---------------------------------------------------------------------*
    ''   REVISION HISTORY
    ''   Date   Modifier   Reason    Description
    ''
    ''*************************************************************************

    Private mapp As DTE = Nothing
    ''' <summary>
    ''' Holds a Windows Forms control, a grid column or any other object. Because Option Strict is
    ''' Off, members such as Name, Top or HeaderText are resolved on it at runtime, so a missing
    ''' member throws only when it is read.
    ''' </summary>
    Private mctl As Object = Nothing
    ''' <summary>
    ''' Set only by the web control constructor. When mctl is Nothing and the component flag is
    ''' clear, the getters fall through to this field.
    ''' </summary>
    Private mwebCtl As System.Web.UI.Control = Nothing
    ''' <summary>
    ''' Set only by the component constructor and read only when mfIsComponent is True.
    ''' </summary>
    Private mcmp As System.ComponentModel.Component = Nothing
    Private mfrm As clsWinForm = Nothing
    Private mpdc As PropertyDescriptorCollection
    ''' <summary>
    ''' Passed in by the control, web control, grid column and general constructors; the component
    ''' constructor leaves it empty.
    ''' </summary>
    Private mstrPicFileNamePrefix As String = ""
    ''' <summary>
    ''' Most getters test this flag before anything else. It becomes True only when the component
    ''' constructor reaches its last step.
    ''' </summary>
    Private mfIsComponent As Boolean = False
    ''' <summary>
    ''' A column is held in mctl like a control, so getters test this flag to keep from treating it
    ''' as an ordinary control.
    ''' </summary>
    Private mfIsGridViewColumn As Boolean = False

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property App() As DTE
        Get
            App = mapp
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Form() As clsWinForm
        Get
            Form = mfrm
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Control() As System.Object
        Get
            ' Prefers mctl, then the web control. A component wrapper returns Nothing here because
            ' mcmp is not considered.
            If Not mctl Is Nothing Then
                Control = mctl
            ElseIf Not mwebCtl Is Nothing Then
                Control = mwebCtl
            Else
                Control = Nothing
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Releases the held references first, then tells the runtime that no finalizer work is
        ' left for this object.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not mctl Is Nothing Then
                mctl = Nothing
            End If
            If Not mcmp Is Nothing Then
                mcmp = Nothing
            End If
            If Not mwebCtl Is Nothing Then
                mwebCtl = Nothing
            End If
            If Not mfrm Is Nothing Then
                ' The form wrapper is disposed together with this control wrapper, so a clsWinForm
                ' shared by several control wrappers is disposed by whichever of them is released
                ' first. The cast requires clsWinForm to implement IDisposable.
                DirectCast(mfrm, IDisposable).Dispose()
                mfrm = Nothing
            End If
            If Not mpdc Is Nothing Then
                mpdc = Nothing
            End If
            If Not mapp Is Nothing Then
                mapp = Nothing
            End If
        End If
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub New(ByVal rctl As System.Windows.Forms.Control, ByVal rfrm As clsWinForm, _
                    ByVal rapp As EnvDTE.DTE, ByVal vstrPicFileNamePrefix As String)
        ' Because the Catch is empty, a failure keeps whichever fields were assigned before it and
        ' can leave mpdc Nothing. PropertiesCount and the indexer then fail later instead of here.
        Try
            mapp = rapp
            mctl = rctl
            mfrm = rfrm
            mpdc = TypeDescriptor.GetProperties(mctl)
            mstrPicFileNamePrefix = vstrPicFileNamePrefix
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal rctl As System.Web.UI.Control, ByVal rfrm As clsWinForm, _
                    ByVal rapp As EnvDTE.DTE, ByVal vstrPicFileNamePrefix As String)
        ' Same steps as the control constructor, but the object goes to mwebCtl, so the getters
        ' take their web control branches.
        Try
            mapp = rapp
            mwebCtl = rctl
            mfrm = rfrm
            mpdc = TypeDescriptor.GetProperties(mwebCtl)
            mstrPicFileNamePrefix = vstrPicFileNamePrefix
        Catch ex As Exception
        End Try
    End Sub


    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub New(ByVal rcmp As System.ComponentModel.Component, ByVal rfrm As clsWinForm, _
                    ByVal rapp As EnvDTE.DTE)
        ' Takes no picture prefix. The component flag is set last, so if GetProperties throws, the
        ' wrapper stays unflagged with mctl and mwebCtl both Nothing.
        Try
            mapp = rapp
            mcmp = rcmp
            mfrm = rfrm
            mpdc = TypeDescriptor.GetProperties(mcmp)
            mfIsComponent = True
        Catch ex As Exception
        End Try
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub New(ByVal rctl As System.Windows.Forms.DataGridViewColumn, ByVal rfrm As clsWinForm, _
                    ByVal rapp As EnvDTE.DTE, ByVal vstrPicFileNamePrefix As String)
        Try
            ' Set before anything else so the column flag holds even if a later step throws.
            mfIsGridViewColumn = True
            mapp = rapp
            mctl = rctl
            mfrm = rfrm
            mpdc = TypeDescriptor.GetProperties(mctl)
            mstrPicFileNamePrefix = vstrPicFileNamePrefix
        Catch ex As Exception
        End Try
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub New(ByVal rctl As System.Object, ByVal rfrm As clsWinForm, _
                    ByVal rapp As EnvDTE.DTE, ByVal vstrPicFileNamePrefix As String)
        ' Handles any other object. It is stored in mctl and treated like a Windows Forms control,
        ' so the getters need it to expose the same members by name.
        Try
            mapp = rapp
            mctl = rctl
            mfrm = rfrm
            mpdc = TypeDescriptor.GetProperties(mctl)
            mstrPicFileNamePrefix = vstrPicFileNamePrefix
        Catch ex As Exception
        End Try
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property PropertiesCount() As Integer
        Get
            ' Number of reflected properties captured at construction; throws if mpdc was never
            ' set.
            PropertiesCount = mpdc.Count
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Default Public ReadOnly Property [Properties](ByVal vstrPrpIndex As Object) As clsWinFormProperty
        Get
            ' The index can be a position or a property name, and with Option Strict Off the
            ' matching Item overload is chosen at runtime. A name that matches nothing gives a
            ' wrapper around a Nothing descriptor. A position out of range throws, is caught here,
            ' and returns Nothing.
            Try
                ' Branch order follows the constructors: component first, then mctl (grid column
                ' or not), then the web control.
                If Not mfIsComponent Then
                    If Not mctl Is Nothing Then
                        If Not mfIsGridViewColumn Then
                            [Properties] = New clsWinFormProperty(mctl, mpdc.Item(vstrPrpIndex))
                        Else
                            ' For a grid column, "caption" (any case) is its HeaderText, because
                            ' caption is not in the reflected property list.
                            If IsNumeric(vstrPrpIndex) = False AndAlso _
                                String.Compare(vstrPrpIndex.ToString.ToLower, "caption", True) = 0 _
                                    Then ''We cannot reflect caption
                                [Properties] = New clsWinFormProperty(mctl, mpdc.Item("HeaderText"))
                            Else
                                [Properties] = New clsWinFormProperty(mctl, mpdc.Item(vstrPrpIndex))
                            End If
                        End If
                    Else
                        ' Also reached when every holder is Nothing after a failed constructor, so
                        ' the resulting wrapper carries a Nothing object.
                        [Properties] = New clsWinFormProperty(mwebCtl, mpdc.Item(vstrPrpIndex))
                    End If
                Else
                    [Properties] = New clsWinFormProperty(mcmp, mpdc.Item(vstrPrpIndex))
                End If
            Catch ex As Exception
                [Properties] = Nothing
            End Try
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub ListControlProperties()
        ' Walks each reflected property by position and reads its value as text. A read that
        ' throws, or a Nothing value whose ToString fails, is swallowed for that property alone,
        ' so the loop continues.
        Dim lngIndex As Integer
        Dim strName As String
        Dim strValue As String
        For lngIndex = 0 To PropertiesCount - 1
            strName = [Properties](lngIndex).Name
            Try
                strValue = [Properties](strName).Value.ToString
            Catch ex As Exception
                ''The property is not shown to the user
            End Try
        Next
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Name() As String
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    Name = mctl.Name
                Else
                    ' A web control is identified by its ID.
                    Name = mwebCtl.ID
                End If
            Else
                ' For a component the name comes from its site, so the component must be sited.
                ' The conversion to MenuItem happens at runtime and throws for any other component
                ' type.
                Dim rmni As MenuItem
                rmni = mcmp.Site.Component
                Name = rmni.Site.Name
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property HasCaption() As Boolean
        Get
            ' A grid column always reports a caption, which Caption takes from HeaderText.
            If mfIsGridViewColumn Then
                Return True
            End If
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    ' Matches the exact full type name. A class derived from Button, for example,
                    ' does not match, falls to Case Else and is judged by its caption member.
                    Dim strControlType As String = mctl.GetType.ToString
                    Select Case strControlType
                        Case "System.Windows.Forms.Label", "System.Windows.Forms.LinkLabel", "System.Windows.Forms.Button", _
                             "System.Windows.Forms.CheckBox", "System.Windows.Forms.RadioButton", _
                             "System.Windows.Forms.GroupBox", "System.Windows.Forms.DataGridViewColumn"
                            Return True
                        Case Else
                            Dim str As String = Nothing
                            Try
                                ' Late-bound lookup of a caption member, which VB late binding
                                ' matches without regard to case. A control without one throws,
                                ' str stays Nothing, and Len(Nothing) = 0 gives False.
                                str = mctl.caption
                            Catch ex As Exception
                            End Try
                            Return (Len(str) <> 0)
                    End Select
                Else
                    ' Reached for web controls, which never report a caption here.
                    Return False
                End If
            Else
                ' A component always reports a caption, which Caption reads from the menu item's
                ' Text.
                Return True
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Caption() As String
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        ' Falls back to the control's name when its text is empty; a panel with
                        ' empty Text, for example, reports its Name.
                        Dim str As String = mctl.Text
                        If str.Length = 0 Then
                            str = mctl.Name
                        End If
                        Caption = str
                    Else
                        Return mctl.HeaderText
                    End If
                Else
                    ' A web control uses its ID as its caption, the same value Name gives.
                    Caption = mwebCtl.ID
                End If
            Else
                Dim rmni As MenuItem
                rmni = mcmp.Site.Component
                Caption = rmni.Text
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Top() As Integer
        Get
            ' Only ordinary controls have a position of their own; columns, web controls and
            ' components report 0.
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        Top = mctl.Top
                    Else
                        Top = 0
                    End If
                Else
                    Top = 0
                End If
            Else
                Top = 0
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Private _mintGridViewColLeft As Integer = -1
    Public ReadOnly Property Left() As Integer
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        Left = mctl.Left
                    Else
                        If _mintGridViewColLeft > -1 Then
                            Return _mintGridViewColLeft
                        Else
                            Dim rv As DataGridView = mctl.DataGridView
                            ' Left is the row header width plus the widths of all visible columns
                            ' shown before this one. For example, headers of 41 and preceding
                            ' columns of 100 and 60 give 201.
                            _mintGridViewColLeft = rv.RowHeadersWidth
                            Dim rcol As DataGridViewColumn
                            ' Columns count by display order, and hidden ones take no width.
                            For Each rcol In rv.Columns
                                ' The test is strictly less than, so the column's own width is
                                ' never added.
                                If rcol.Visible AndAlso rcol.DisplayIndex < mctl.DisplayIndex Then
                                    _mintGridViewColLeft += rcol.Width
                                End If
                            Next rcol
                            Return _mintGridViewColLeft
                        End If
                    End If
                Else
                    Left = 0
                End If
            Else
                Left = 0
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Width() As Integer
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    ' A grid column also has a Width, so this branch serves both ordinary controls
                    ' and columns.
                    Width = mctl.Width
                Else
                    Width = 0
                End If
            Else
                Width = 0
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Height() As Integer
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        Height = mctl.Height
                    Else
                        Dim rv As DataGridView = mctl.DataGridView
                        ' A column is as tall as the grid's column header row.
                        Return rv.ColumnHeadersHeight
                    End If
                Else
                    Height = 0
                End If
            Else
                Height = 0
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Handle() As IntPtr
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        ' Reading Control.Handle creates the window handle if it does not exist
                        ' yet.
                        Handle = mctl.Handle
                    Else
                        Handle = IntPtr.Zero
                    End If
                Else
                    Handle = IntPtr.Zero
                End If
            Else
                Handle = IntPtr.Zero
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property TabIndex() As Integer
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        TabIndex = mctl.TabIndex
                    Else
                        ' A column reports Index, its position in the Columns collection, not its
                        ' DisplayIndex.
                        Return mctl.Index
                    End If
                Else
                    TabIndex = 0
                End If
            Else
                TabIndex = 0
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Function [GetType]() As Type
        ' Hides Object.GetType, so a call made through a clsWinFormControl reference returns the
        ' wrapped object's type rather than clsWinFormControl.
        If Not mfIsComponent Then
            If Not mctl Is Nothing Then
                [GetType] = mctl.GetType
            Else
                [GetType] = mwebCtl.GetType
            End If
        Else
            [GetType] = mcmp.GetType
        End If
    End Function

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Controls() As Object
        Get
            If Not mfIsComponent Then
                If Not mctl Is Nothing Then
                    ' Only the string DataGridView gets special handling; any other value takes
                    ' the late-bound Controls member.
                    Dim strControlType As String = ClassName(mctl)
                    Select Case strControlType
                        Case "DataGridView"
                            Dim rv As DataGridView = mctl
                            Dim rcol As New Collection
                            For Each col As DataGridViewColumn In rv.Columns
                                ' Each column is keyed by its name, and Collection keys ignore
                                ' case, so two columns whose names differ only in case, or not at
                                ' all, make Add throw.
                                rcol.Add(col, col.Name, Nothing)
                            Next col
                            Return rcol
                        Case Else
                            ' Returns whatever the control's own Controls member gives; an object
                            ' with no such member throws here.
                            Controls = mctl.Controls
                    End Select
                Else
                    Controls = mwebCtl.Controls
                End If
            Else
                Controls = Nothing
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Parent() As Object
        Get
            If mfIsComponent Then
                ' A component is not placed in a control, so it has no parent.
                Parent = Nothing
            ElseIf Not mctl Is Nothing Then
                If Not mfIsGridViewColumn Then
                    Parent = mctl.Parent
                Else
                    ' A column's parent is the grid that owns it.
                    Return CType(mctl, DataGridViewColumn).DataGridView
                End If
            Else
                Parent = mwebCtl.Parent
            End If
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property TabsQTy() As Integer
        Get
            Try
                If Not mctl Is Nothing Then
                    If Not mfIsGridViewColumn Then
                        ' The conversion to TabControl happens at runtime, so any other control
                        ' throws and the Catch returns 0. A tab control with 3 pages gives 3.
                        Dim ts As TabControl = mctl
                        TabsQTy = ts.TabPages.Count
                    Else
                        Return 0
                    End If
                Else
                    TabsQTy = 0
                End If
            Catch ex As Exception
                TabsQTy = 0
            End Try
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property TabsPerRow() As Integer
        Get
            ' Reports all tabs as a single row, so TabsPerRow always equals TabsQTy.
            TabsPerRow = TabsQTy
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property TabFixedHeight() As Integer
        Get
            ' A constant that is not read from the control; TabFixedWidth below works the same
            ' way.
            TabFixedHeight = 20
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property TabFixedWidth() As Integer
        Get
            TabFixedWidth = 80
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property IsForm() As Boolean
        Get
            ' A control wrapper is never a form.
            IsForm = False
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Property HelpContextId() As Long
        Get
            ' Always 0, and the setter discards whatever value it is given.
            HelpContextId = 0
        End Get
        Set(ByVal Value As Long)
        End Set
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property IsWebControl() As Boolean
        Get
            ' True only for a wrapper around a web control.
            IsWebControl = (Not mwebCtl Is Nothing)
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
End Class
