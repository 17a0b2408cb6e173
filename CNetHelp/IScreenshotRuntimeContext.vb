''' <summary>
''' Exposes the current form's window handle as a readable and settable Integer.
''' </summary>
Interface IScreenshotRuntimeContext
    Property CurrentFormHWND As Integer
End Interface
