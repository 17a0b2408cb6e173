' Appends trace messages to an XML log file in the application folder, written only while a switch
' file exists there or when a caller forces logging. Each message is written over the closing
' </dataroot> tag, and closeLogFile then writes that tag again after it, so after each write the
' file again ends with that tag. getWritePosition finds the tag and creates a new log when the
' file cannot be measured, and writeLogMessage moves the log to a backup name once it grows past
' 256 KB. addMessage is the entry point; it turns any error into a return code and a text kept in
' LastErrorMessage.
Option Compare Text
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class CTraceLog

    'Assorted constants
    Const mcstrModuleName = "CTraceLog"

    'Trace switch button file name
    Const mcstrTraceSwitchOnFileName = "trace.txt"

    'Trace XML log file name
    Const mcstrTraceLogFileName = "trace.xml"

    'Backup XML log file name
    Const mcstrPreviousTraceLogFileName = "trace_back.xml"

    'Trace XML log file maximum length (256 Kb)
    Const mclngTraceLogFileMaxLen As Integer = 256 * 1024

    'Tag name for trace log message
    Const mcstrLogMessageXmlTagName = "msg"

    'Data that describe last error, if any
    Private mstrLastErrStr As String
    Private mlngLastErrNo As Integer

    'File descriptor to R/W trace data
    Private mintFileNumber As Short

    Private Function rDirNameFix(ByVal strPath As String) As String
        On Error GoTo L1
        If Len(strPath) > 0 Then
            If Right(strPath, 1) <> "\" Then
                strPath = strPath & "\"
            End If
        End If
        rDirNameFix = strPath
L0:
        Exit Function
L1:
        Resume L0
    End Function

    Private ReadOnly Property BaseFolder As String
        Get
            Return rDirNameFix(GlobalDefsAndVars.App_Path)
        End Get
    End Property

    Private ReadOnly Property traceSwitchOnFullPath As String
        Get
            Return BaseFolder & mcstrTraceSwitchOnFileName
        End Get
    End Property

    ''' <summary>
    ''' Only the presence of trace.txt switches tracing on; its contents are never read.
    ''' </summary>
    ReadOnly Property traceOn As Boolean
        Get
            Return System.IO.File.Exists(traceSwitchOnFullPath)
        End Get
    End Property

    ''' <summary>
    ''' Creating the switch file keeps tracing on for later calls; any error is ignored.
    ''' </summary>
    Public Function ForceTraceOn() As Boolean
        On Error Resume Next
        System.IO.File.WriteAllText(traceSwitchOnFullPath, "Auto created at " & Date.Now.ToString)
    End Function

    ReadOnly Property traceLogFullPath As String
        Get
            Return BaseFolder & mcstrTraceLogFileName
        End Get
    End Property

    Private ReadOnly Property previousTraceLogFullPath As String
        Get
            Return BaseFolder & mcstrPreviousTraceLogFileName
        End Get
    End Property

    Private ReadOnly Property startLogXmlString As String
        Get
            Return "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf _
                & "<dataroot xmlns:od=""urn:schemas-microsoft-com:officedata"" started=""" _
                & Support.Format(Today, "YYYY-MM-DD") _
                & "T" _
                & Support.Format(Now, "hh:nn:ss") _
                & """>" & vbCrLf
        End Get
    End Property

    Private ReadOnly Property endLogXmlString As String
        Get
            Return "</dataroot>"
        End Get
    End Property

    Friend ReadOnly Property LastErrorMessage As String
        Get
            Return mstrLastErrStr
        End Get
    End Property

    Private ReadOnly Property getWritePosition As Integer
        Get
            On Error GoTo L0
            ' The 1-based position of the closing "</dataroot>", which is 11 characters long. A
            ' 1000-byte file gives 990, so the next message is written over the old closing tag.
            Return CInt(FileLen(traceLogFullPath) - Len(endLogXmlString)) + 1
L0:
            Resume L1
L1:
            ' Error handling is off for the retry, so a log that still cannot be created or
            ' measured raises its error to the caller.
            On Error GoTo 0
            createNewLog()
            Return CInt(FileLen(traceLogFullPath) - Len(endLogXmlString)) + 1
        End Get
    End Property

    Private Sub clearLastErr()
        mstrLastErrStr = ""
        mlngLastErrNo = 0
    End Sub

    Private Sub closeLogFile()
        On Error Resume Next

        If (mintFileNumber <> 0) Then
            ' Without a position FilePut writes right after the last data written, so the tag
            ' follows the new message or header.
            FilePut(mintFileNumber, endLogXmlString)
            FileClose(mintFileNumber)
            mintFileNumber = 0
        End If
    End Sub

    Private Function createNewLog() As Integer
        mintFileNumber = CShort(FreeFile())
        FileOpen(mintFileNumber, traceLogFullPath, OpenMode.Binary, OpenAccess.Write)
        FilePut(mintFileNumber, startLogXmlString)
        closeLogFile()
    End Function

    Private Sub writeLogMessage( _
            ByVal vstrMessage As String _
            )

        Dim lngWritePos As Integer = getWritePosition()
        ' Past 256 KB the log is copied to the backup name and deleted, so the next
        ' getWritePosition starts a new one; a 262200-byte file gives 262190, which triggers this.
        If (lngWritePos > mclngTraceLogFileMaxLen) Then
            Try
                FileCopy( _
                    traceLogFullPath, _
                    previousTraceLogFullPath _
                )
                Kill( _
                    traceLogFullPath _
                )
            Catch errCopy As Exception
                'Ignore any error around here
            End Try
            lngWritePos = getWritePosition()
        End If
        ' A file shorter than 11 bytes gives a position of zero or less, and then nothing is
        ' written.
        If (lngWritePos > 0) Then
            mintFileNumber = CShort(FreeFile())
            FileOpen(mintFileNumber, traceLogFullPath, OpenMode.Binary, OpenAccess.Write)
            Seek(CInt(mintFileNumber), lngWritePos)
            ' Written as UTF-8 bytes, the encoding the log declares.
            FilePut(mintFileNumber, System.Text.Encoding.UTF8.GetBytes("<" & mcstrLogMessageXmlTagName & ">" & xmlValue(vstrMessage) & "</" & mcstrLogMessageXmlTagName & ">" & vbCrLf), lngWritePos)
            closeLogFile()
        End If
    End Sub


    Private Function xmlValue(ByVal vvarValue As Object) As String
        If (IsDBNull(vvarValue)) Then
            Return ""
        End If

        Dim strRes As String
        strRes = vvarValue.ToString()
        ' The ampersand goes first so later entities are not escaped twice: "a<b" becomes
        ' "a&lt;b", not "a&amp;lt;b".
        strRes = Replace(strRes, "&", "&amp;")
        strRes = Replace(strRes, """", "&quot;")
        strRes = Replace(strRes, "<", "&lt;")
        strRes = Replace(strRes, ">", "&gt;")

        Return strRes
    End Function

    Public Function addMessage( _
            ByVal vstrTraceMessage As String, _
            Optional ByVal forceLogging As Boolean = False _
            ) As Integer

        On Error GoTo L1
10:
        clearLastErr()

20:
        ' With tracing off and no force, this returns 0 without touching any file.
        If (Not traceOn And Not forceLogging) Then
            Exit Function
        End If

30:
        If forceLogging Then
            ForceTraceOn()
        End If

130:
        writeLogMessage(vstrTraceMessage)

        addMessage = 0

L0:
        ' If an error left the log open, this writes the closing tag and closes it.
        closeLogFile()

        Exit Function
L1:
        addMessage = Err.Number
        mlngLastErrNo = Err.Number
        ' Erl gives the last numbered label reached, 10, 20, 30 or 130, locating the failing step.
        mstrLastErrStr = Erl() & ": CTraceLog.Log: Err = " & _
            Err.Number & " - " & Err.Description + ", TraceMessage = " + vstrTraceMessage
        Resume L0
    End Function

End Class
