Imports System.IO
Imports System.Xml
Imports Xunit

' The help generator asks, the add-in answers: a client connected in runtime mode, as
' Connect.InitScreenshotDispatcher connects it, answers commands the server stand-in sends.
Public Class CallbackTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own client, connected in runtime mode by the constructor and disconnected
    ''' in Dispose.
    ''' </summary>
    Private ReadOnly client As New CHelpGenClient
    Private ReadOnly server As HelpGen.CHelpGenServer = HelpGen.CHelpGenServer.Instance

    Public Sub New()
        client.Connect(New CScreenshotRuntimeContext)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Disconnect()
    End Sub

    ''' <summary>
    ''' Parses a reply string and returns its root cmd element.
    ''' </summary>
    Friend Shared Function Reply(xml As String) As XmlElement
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc.DocumentElement
    End Function

    ''' <summary>
    ''' The RetValue attribute of the reply's params element, or an empty string when the attribute
    ''' is absent.
    ''' </summary>
    Friend Shared Function RetValue(xml As String) As String
        Return CType(Reply(xml).SelectSingleNode("params"), XmlElement).GetAttribute("RetValue")
    End Function

    <Fact>
    Public Sub SendReachesTheAddInAndTheReplyComesBack()
        ' In the runtime context the form prefix is "dlg" and the display model is MDI, which this
        ' client reports as "True".
        Assert.Equal("dlg", RetValue(server.Send("<cmd name=""FormNamePrefix""><params /></cmd>")))
        Assert.Equal("True", RetValue(server.Send("<cmd name=""IDEDisplayModelIsMDI""><params /></cmd>")))
    End Sub

    <Fact>
    Public Sub DisconnectRemovesTheHandlerAndDisconnectsTheServer()
        Dim out As New StringWriter
        Dim saved = Console.Out
        ' Console.Out is captured only around Disconnect and restored in Finally, so later output
        ' is not lost even if Disconnect throws.
        Console.SetOut(out)
        Try
            client.Disconnect()
        Finally
            Console.SetOut(saved)
        End Try
        Assert.Contains("client disconnected", out.ToString())
        ' Once disconnected, the server gets an empty answer, as it does when no client is
        ' present.
        Assert.Equal("", server.Send("<cmd name=""FormNamePrefix""><params /></cmd>"))
    End Sub

    <Fact>
    Public Sub AnUndefinedCommandIsReportedAndStillAnswered()
        Dim err As New StringWriter
        Dim saved = Console.Error
        Console.SetError(err)
        Dim answer As String
        Try
            ' An unknown command still gets a reply that carries its name back; the error goes to
            ' Console.Error, naming the callback method that failed.
            answer = server.Send("<cmd name=""NoSuchCommand""><params a=""1"" /></cmd>")
        Finally
            Console.SetError(saved)
        End Try
        Assert.Equal("NoSuchCommand", Reply(answer).GetAttribute("name"))
        Assert.Contains("C4_IDEVSNetContext.IHostIDEContext_ProcessCallBack", err.ToString())
        Assert.Contains("Undefined callback command", err.ToString())
    End Sub
End Class
