' Loads a screenshot dispatcher from an assembly found through the registry and drives it only by
' reflection. Init locates the install folder, loads the DLL, creates a Connect instance and
' starts it with the given file path. Dispose stops that instance and clears the shared type and
' object. Because all state is shared, one dispatcher exists at a time, and Init disposes any
' earlier one first.
Option Strict On

Imports System
Imports System.Windows.Forms
Imports System.Diagnostics.CodeAnalysis
Imports Microsoft.Win32
Imports System.Reflection

Public Class Screenshots
    ''' <summary>
    ''' The type and instance are set by Init and cleared by Dispose; Dispose calls into them, so
    ''' both must have been set.
    ''' </summary>
    Shared mt As Type = Nothing
    Shared mobj As Object = Nothing
    Shared mbflags As BindingFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    Shared mhgpFileFullPath As String = ""

    Public Shared Function Init(Optional ByVal hgpFileFullPath As String = "") As Integer
        Dim ipResult As Integer

        Try
            mhgpFileFullPath = hgpFileFullPath

            ' Re-initialising first releases the earlier dispatcher.
            If mobj IsNot Nothing Then
                Dispose()
            End If

            Dim strAssembliesPath As String
            Dim KeyHKLM As RegistryKey
            Dim strRegistryAgentPath As String
            Dim mhkey_path As String = "SOFTWARE\4TOPS\HTML Help Generator\Visual Studio 2003"
            ' Opened for reading only, which needs no administrator rights, and closed once read.
            KeyHKLM = Registry.LocalMachine.OpenSubKey(mhkey_path, False)
            Using KeyHKLM
                ' A missing key leaves KeyHKLM as Nothing, so GetValue throws and Init returns 1.
                strRegistryAgentPath = KeyHKLM.GetValue("InstallPath").ToString
            End Using
            ' For example, "C:\Tools" becomes "C:\Tools\". An empty path makes Substring throw, so
            ' Init returns 1.
            If strRegistryAgentPath.Substring(strRegistryAgentPath.Length - 1) <> "\" Then strRegistryAgentPath += "\"
            strAssembliesPath = strRegistryAgentPath & "CNetHelp.dll"

            Dim obj As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(strAssembliesPath)
            mt = obj.GetType("Connect")
            ' CreateInstance runs the Connect constructor with no arguments.
            mobj = mt.InvokeMember("InitScreenshotDispatcher", mbflags Or BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
            Dim args As Object() = {mhgpFileFullPath}
            ' A dispatcher that fails to start ends in the message box and a result of 1 as well.
            If CLng(mt.InvokeMember("InitScreenshotDispatcher", mbflags Or BindingFlags.InvokeMethod, Nothing, mobj, args)) <> 0 Then
                Throw New ApplicationException("the screenshot dispatcher did not start")
            End If
            ipResult = 0

        Catch ex As Exception
            MessageBox.Show("HelpgenScreenshots.Init: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ipResult = 1
        End Try

        Return ipResult
    End Function

    Public Shared Sub Dispose()
        Try
            ' Any failure is swallowed, including a call made before Init, and the shared fields
            ' are then left as they were.
            mt.InvokeMember("DisposeScreenshotDispatcher", mbflags Or BindingFlags.InvokeMethod, Nothing, mobj, Nothing)
            System.GC.Collect()

            mobj = Nothing
            mt = Nothing


        Catch ex As Exception


        End Try


    End Sub

End Class
