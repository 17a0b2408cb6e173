' Reports runtime errors from VB error objects or .NET exceptions by passing their details to the
' Help Generator server object's RuntimeErrorMessage. Only when that call throws do the handlers
' fall back to local reporting: a support text is wrapped around both errors, written to
' Connect.TraceLog, and shown in a message box. The dialog's answer then goes to ShowLogInNotePad,
' which opens the trace log file in Notepad when the answer is OK. Both handlers share the support
' text helpers and the trace log path.
Option Compare Text
Option Strict Off
Option Explicit On

Imports helpgen8

Module thisErrorHandle
    Public Sub ErrorHandle(ByRef ErrObj As ErrObject, Optional ByRef Line As Integer = 0, Optional ByRef ExtraInfo As String = "", Optional ByRef Procedure_ As String = "", Optional ByRef Module_ As String = "")
        Dim strDescription As String
        Dim lngNumber As Long
        Dim strSource As String
        Dim mdebug As Boolean = False
        Dim mboxresp As DialogResult = DialogResult.Cancel
        Dim Title, strError As String
        Dim objHelpGenClient As CHelpGenServer
        Dim ex As Exception

        Dim IamCatchingWith As Integer = 10

        IamCatchingWith = 20
        Title = "CNetHelp Error"

        IamCatchingWith = 30
        lngNumber = ErrObj.Number

        IamCatchingWith = 40
        strDescription = ErrObj.Description

        IamCatchingWith = 50
        strSource = ErrObj.Source

        IamCatchingWith = 60
        strError = lngNumber & ": " & strDescription

        IamCatchingWith = 70
        If Len(Procedure_) > 0 Or Len(Module_) > 0 Or Line > 0 Then
            IamCatchingWith = 80
            strError = strError & vbCrLf & "in " & Procedure_ & "." & Module_

            IamCatchingWith = 90
            If Line > 0 Then
                IamCatchingWith = 100
                strError = strError & " line " & Line

                IamCatchingWith = 110
            End If
            IamCatchingWith = 120
        End If

        IamCatchingWith = 130
        If Len(ExtraInfo) > 0 Then
            IamCatchingWith = 140
            strError = strError & vbCrLf & ExtraInfo

            IamCatchingWith = 150
        End If

        IamCatchingWith = 160
        Try
            IamCatchingWith = 170
            objHelpGenClient = CHelpGenClientAgent.HelpGenServerProxy.HelpGenServerObject
            IamCatchingWith = 180
            ' The server receives the separate raw fields, not strError, so the composed text is
            ' only used if this call fails.
            objHelpGenClient.RuntimeErrorMessage(lngNumber, Line, strSource, strDescription, ExtraInfo, Procedure_, Module_, False)
            IamCatchingWith = 190
            objHelpGenClient = Nothing

            IamCatchingWith = 200
        Catch innerEx As Exception
            ex = innerEx
            IamCatchingWith = 210
            mdebug = True

            IamCatchingWith = 220
            ' Section 1 is the original error and section 2 is the failure to reach the server,
            ' followed by its stack trace.
            strError = "1: " & strError & vbCrLf & vbCrLf & "2: " & ex.Message & vbCrLf & vbCrLf & ex.StackTrace

            IamCatchingWith = 230
            strError = supportRequest() & strError & (supportSignature())

            IamCatchingWith = 240
            Connect.TraceLog.addMessage(strError, True)

            IamCatchingWith = 250
            ' OK and Cancel are offered so the user's choice decides below whether the log opens
            ' in Notepad.
            mboxresp = MessageBox.Show(strError, "Error in Help Generator Add-In for Visual Studio 2005", MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
            IamCatchingWith = 260

        End Try
        IamCatchingWith = 270
        ' mdebug is set only in the Catch block, so a successful hand-off to the server never
        ' opens Notepad.
        If mdebug Then
            ShowLogInNotePad(mboxresp)
        End If

    End Sub


    ''' <summary>
    ''' Puts the full trace log path ahead of the error details so the user knows which file to
    ''' send.
    ''' </summary>
    Private Function supportRequest() As String
        Dim s As String
        s = "Runtime Error: please send xml log file " & vbNewLine
        s = s & "'" & Connect.TraceLog.traceLogFullPath & "'" & vbNewLine
        s = s & "to Help Generator support support@vendor.example" & vbNewLine
        s = s & vbNewLine
        supportRequest = s
    End Function


    Private Function supportSignature() As String
        Dim s As String
        s = vbNewLine & vbNewLine
        s = s & "If you click [OK] button now then XML trace log will be opened in" & vbCrLf
        s = s & "MS Notepad to copy and paste the text of this XML trace into" & vbCrLf
        s = s & " an e-mail message for us to promptly locate and fix this issue." & vbNewLine
        s = s & vbCrLf
        s = s & "Thank you." & vbCrLf
        s = s & "--" & vbNewLine
        s = s & "Help Generator Support Team" & vbNewLine
        s = s & "support@vendor.example" & vbNewLine
        s = s & vbNewLine & vbNewLine
        ' Ends the text with the current local date and time as a timestamp.
        s = s & Date.Now.ToString
        supportSignature = s
    End Function


    ''' <summary>
    ''' Exceptions have no error number or line, so -1 is sent for both, and ExtraInfo is appended
    ''' with an "EXTRA:" prefix.
    ''' </summary>
    Public Sub SEHErrorHandle(ByRef ex As Exception, Optional ByRef ExtraInfo As String = "", Optional ByRef Procedure_ As String = "", Optional ByRef Module_ As String = "")

        Dim strDescription As String
        Dim intNumber As Integer = -1
        Dim strSource As String = ""
        Dim strError As String = ""
        Dim mdebug As Boolean = False
        Dim mboxresp As DialogResult = DialogResult.Cancel
        Dim Title As String = "Error in Help Generator Add-In for Visual Studio 2005"
        Dim vsGotError, resp, debugErr As String
        Dim lngNumber As Long = -1

        strDescription = ex.Message()
        strError &= strDescription
        If Len(ExtraInfo) > 0 Then strError &= vbNewLine & "EXTRA: " & ExtraInfo

        vsGotError = ""
        resp = ""
        debugErr = strError

        Try
            Dim objHelpGenClient As CHelpGenServer
            objHelpGenClient = CHelpGenClientAgent.HelpGenServerProxy.HelpGenServerObject
            objHelpGenClient.RuntimeErrorMessage(lngNumber, intNumber, strSource, strDescription, ExtraInfo, Procedure_, Module_, False)
            objHelpGenClient = Nothing

        Catch e1 As Exception
            mdebug = True


            strError = supportRequest() & "1(SEH): " & debugErr & vbCrLf & vbCrLf & "2(SEH): " & e1.Message() & vbCrLf & vbCrLf & supportSignature()

            Connect.TraceLog.addMessage(strError, True)

            ' MsgBoxStyle.Exclamation alone gives only an OK button, so the result converts to
            ' DialogResult.OK and the log is then opened.
            mboxresp = MsgBox(strError, MsgBoxStyle.Exclamation, Title)
        End Try

        If mdebug Then
            ShowLogInNotePad(mboxresp)
        End If

    End Sub


    ''' <summary>
    ''' Anything other than OK does nothing. Notepad is started with the log path as its argument
    ''' and is not waited on, and any launch error is ignored so reporting never throws.
    ''' </summary>
    Public Sub ShowLogInNotePad(ByVal ret As System.Windows.Forms.DialogResult)
        Try
            If ret = DialogResult.OK Then
                Using proc As New Process
                    With proc.StartInfo
                        .FileName = "Notepad.exe"
                        .Arguments = Connect.TraceLog.traceLogFullPath
                    End With
                    proc.Start()
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub
End Module
