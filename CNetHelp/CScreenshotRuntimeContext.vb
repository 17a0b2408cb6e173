' Holds the window handle of the current form as an Integer for IScreenshotRuntimeContext; it
' reads 0 until a caller sets it.
Option Compare Text
Option Strict Off
Option Explicit On

Public Class CScreenshotRuntimeContext
    Implements IScreenshotRuntimeContext

    Private hwnd As Integer = 0
    Public Property CurrentFormHWND() As Integer Implements IScreenshotRuntimeContext.CurrentFormHWND
        Get
            CurrentFormHWND = Me.hwnd
        End Get
        Set(ByVal value As Integer)
            Me.hwnd = value
        End Set
    End Property
End Class
