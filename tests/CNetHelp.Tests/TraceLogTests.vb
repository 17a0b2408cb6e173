Imports System.IO
Imports System.Xml
Imports Xunit

' Job 14: the trace log beside the add-in's assembly.
Public Class TraceLogTests
    Implements IDisposable

    ''' <summary>
    ''' The log files sit next to the assembly holding CTraceLog, so every test here works on the
    ''' same files.
    ''' </summary>
    Private ReadOnly folder As String = Path.GetDirectoryName(GetType(CTraceLog).Assembly.Location)

    Private Function LogFile(name As String) As String
        Return Path.Combine(folder, name)
    End Function

    Public Sub New()
        ' Clearing in the constructor too means each test starts with no log and no trace.txt
        ' switch file, even after an earlier run stopped midway.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name In {"trace.txt", "trace.xml", "trace_back.xml"}
            ' File.Delete raises no error for a missing file, so clearing can run any number of
            ' times.
            File.Delete(LogFile(name))
        Next
    End Sub

    Private Function Messages(name As String) As XmlNodeList
        Dim doc As New XmlDocument
        doc.Load(LogFile(name))
        Return doc.SelectNodes("/dataroot/msg")
    End Function

    <Fact>
    Public Sub WritesNothingWhileTheSwitchFileIsAbsent()
        ' addMessage returns 0 here though nothing is written, because tracing stays off while
        ' trace.txt is absent.
        Assert.Equal(0, New CTraceLog().addMessage("quiet"))
        Assert.False(File.Exists(LogFile("trace.xml")))
        Assert.False(File.Exists(LogFile("trace.txt")))
    End Sub

    <Fact>
    Public Sub ForcedMessageTurnsTracingOnAndKeepsTheLogWellFormed()
        Dim log As New CTraceLog
        ' The second argument forces the message and creates trace.txt; after that, unforced
        ' messages such as the next one are logged too.
        Assert.Equal(0, log.addMessage("first <a href=""x"">&</a>", True))
        Assert.True(File.Exists(LogFile("trace.txt")))
        Assert.Equal(1, Messages("trace.xml").Count)

        Assert.Equal(0, log.addMessage("second"))
        Dim msgs = Messages("trace.xml")
        Assert.Equal(2, msgs.Count)
        ' InnerText gives back the markup characters as plain text, so they were escaped on
        ' writing.
        Assert.Equal("first <a href=""x"">&</a>", msgs(0).InnerText)
        Assert.Equal("second", msgs(1).InnerText)
        ' Each message on a line of its own: none overwrites the line end before it.
        Assert.EndsWith(vbCrLf & "<msg>second</msg>" & vbCrLf & "</dataroot>", File.ReadAllText(LogFile("trace.xml")))
        ' Written in the UTF-8 the log declares.
        Assert.Equal(0, log.addMessage("café"))
        Assert.Equal("café", Messages("trace.xml")(2).InnerText)

        Dim doc As New XmlDocument
        doc.Load(LogFile("trace.xml"))
        ' started holds a date and a time to the second, with no fraction and no zone suffix.
        Assert.Matches("^\d{4}-\d{2}-\d{2}T\d{2}:\d{2}:\d{2}$", doc.DocumentElement.GetAttribute("started"))
    End Sub

    <Fact>
    Public Sub PastTheLimitTheOldLogBecomesTheBackup()
        Dim log As New CTraceLog
        ' Each message is 65,536 x characters plus its digit, 65,537 in all; four make 262,148,
        ' past the 262,144 of 256 KB.
        Dim big As New String("x"c, 64 * 1024)
        ' Four messages take the log past 256 KB, so the fifth starts a new one.
        For i = 1 To 5
            log.addMessage(big & i, True)
        Next
        Assert.Equal(4, Messages("trace_back.xml").Count)
        Dim msgs = Messages("trace.xml")
        Assert.Equal(1, msgs.Count)
        Assert.Equal(big & 5, msgs(0).InnerText)
    End Sub
End Class
