' Binds one object to one PropertyDescriptor so that a single property can be named, read as text
' and written. The indexer of clsWinFormControl creates one of these on every lookup, passing the
' wrapped control, web control or component together with the descriptor it found. Dispose only
' drops the two references.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System
Imports System.ComponentModel

Class clsWinFormProperty

    Implements IDisposable
    ''*************************************************************************
    ''   Module     clsWinFormProperty.cls
    ''
    ''   Synopsis   Class to encapsulate WinForm property
    ''
    ''   Date Written       2/3/02, refactored on 11/26/03
    ''
    ''   ---------------------------------------------------------------------*
    ''   REVISION HISTORY
    ''   Date   Modifier   Reason    Description
    ''
    ''*************************************************************************
    Private mobj As Object
    Private mpd As PropertyDescriptor

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not mpd Is Nothing Then
                mpd = Nothing
            End If
            If Not mobj Is Nothing Then
                mobj = Nothing
            End If
        End If
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Sub New(ByVal robj As System.Object, ByVal rpd As PropertyDescriptor)
        ' Stored without checks. rpd is Nothing when the indexer was given a name that matched no
        ' property, and Name and Value then throw.
        mobj = robj
        mpd = rpd
    End Sub

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public ReadOnly Property Name() As String
        Get
            ' Returns DisplayName, which can differ from the name the indexer looks properties up
            ' by.
            Name = mpd.DisplayName
        End Get
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
    Public Property Value() As Object
        Get
            ' Always converts to String, so a property whose current value is Nothing throws here.
            Value = mpd.GetValue(mobj).ToString
        End Get
        Set(ByVal Value As Object)
            ' Passes the value straight to the descriptor with no conversion. A value read through
            ' this property is a String, so writing it back suits only String properties unless
            ' the descriptor accepts the other type.
            mpd.SetValue(mobj, Value)
        End Set
    End Property

    ''*************************************************************************
    ''
    ''*************************************************************************
End Class
