' Models a menu entry as a node in a tree: a name, a header text, a parent reference and a
' collection of child CMenuItem objects. Name and Header each fall back to the other when empty,
' so setting either one gives both a value. AddControl appends children to the same underlying
' Collection that Controls reads and replaces.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System
Imports System.ComponentModel

Public Class CMenuItem
    ''*************************************************************************
    ''   Module     CMenuItem.cls
    ''
    ''   Synopsis   Class to encapsulate WinControl menu item
    ''
    ''   Date Written     4/23/99
    ''
    ''   ---------------------------------------------------------------------*
    ''   REVISION HISTORY
    ''   Date   Modifier   Reason    Description
    ''
    ''*************************************************************************

    Private mCol As New Collection
    ''' <summary>
    ''' Starts as a fresh plain object rather than Nothing, so Parent reads as a non-Nothing
    ''' placeholder until a caller assigns a real parent.
    ''' </summary>
    Private mParent As Object = New System.Object  ''Parent object
    Private mstrName As String
    Private mstrHeader As String

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Property Name() As String
        Get
            ' Len treats Nothing as length 0, so an unset name falls back to the header; if both
            ' are unset the result is the header's Nothing.
            If Len(mstrName) = 0 Then
                Name = mstrHeader
            Else
                Name = mstrName
            End If
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Property Header() As String
        Get
            ' Same fallback in the other direction, so Name and Header agree whenever only one of
            ' them has been set.
            If Len(mstrHeader) = 0 Then
                Header = mstrName
            Else
                Header = mstrHeader
            End If
        End Get
        Set(ByVal Value As String)
            mstrHeader = Value
        End Set
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Property Controls() As Object
        Get
            Controls = mCol
        End Get
        Set(ByVal Value As Object)
            ' Replaces the whole child list. With Option Strict Off the value is converted to
            ' Collection at runtime, so anything that is not a Collection throws here.
            mCol = Value
        End Set
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Property Parent() As Object
        Get
            Parent = mParent
        End Get
        Set(ByVal Value As Object)
            mParent = Value
        End Set
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub AddControl(ByRef rctl As CMenuItem)
        ' Added without a key, so duplicates are kept and children stay in insertion order.
        mCol.Add(rctl)
    End Sub


    ''*************************************************************************
    ''
    ''*************************************************************************
End Class
