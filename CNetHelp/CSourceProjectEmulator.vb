' Adapts a Visual Studio automation Project to ISourceProject, so the program reads a project's
' folder, file name, name, items and type through one interface. Each member checks the wrapped
' project first and returns an empty string, or Nothing for the items, when there is none.
' ProjectType decides the path: ASP.NET projects take their folder from the FullPath property and
' their name from getASP8ProjectName, while others use the Project's own FullName, FileName and
' Name. Option Compare Text makes the string tests here case-insensitive.
Option Compare Text

Imports EnvDTE
Imports System.Runtime.InteropServices

Public Class CSourceProjectEmulator
    Implements ISourceProject

    Private m_project As Project = Nothing

    ''' <summary>
    ''' With no project every member returns its empty result and Save does nothing.
    ''' </summary>
    Public Sub New()

    End Sub


    Public Sub New(ByRef project As Project)
        m_project = project
    End Sub

    Public ReadOnly Property Folder As String Implements ISourceProject.Folder
        Get
            Dim f As String
            If (m_project Is Nothing) Then
                f = ""
            Else
                If Me.ProjectType <> "ASP.NET" Then
                    f = Utils.GetPath(m_project.FullName)
                Else
                    Dim l As String = Nothing
                    ' The folder is given a trailing backslash, so "C:\Web" becomes "C:\Web\".
                    l = CStr(m_project.Properties.Item("FullPath").Value)
                    If Not l Like "*\" Then
                        l = l & "\"
                    End If
                    f = l
                End If
            End If
            Return f
        End Get
    End Property

    Private Function getASP8ProjectName() As String
        Return AddedAfterConversionToFixCompileErrors.getVS8ASPNetProjectName(m_project.FullName)
    End Function

    Public ReadOnly Property FileName As String Implements ISourceProject.FileName
        Get
            Dim f As String
            If (m_project Is Nothing) Then
                f = ""
            Else
                If Me.ProjectType <> "ASP.NET" Then
                    f = m_project.FileName
                Else
                    Dim sPrjName As String
                    sPrjName = Me.getASP8ProjectName
                    ' The file name is built, not read: the folder passed through
                    ' Utils.rDirNameFix, then the getASP8ProjectName result and ".asp8".
                    f = Utils.rDirNameFix(Me.Folder) + sPrjName + ".asp8"
                End If
            End If
            Return f
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ISourceProject.Name
        Get
            ' Any error, including one from getASP8ProjectName, jumps to L3, which keeps the error
            ' number and text in locals and resumes at L2 to return an empty string.
            On Error GoTo L3
            If m_project IsNot Nothing Then
                If ProjectType <> "ASP.NET" Then
                    Return m_project.Name
                Else
                    Return getASP8ProjectName()
                End If
            Else
                Return ""
            End If
L2:
            Return ""
L3:
            Dim errNo As Long = Err.Number
            Dim errDesc As String = Err.Description
            Resume L2
            Resume
        End Get
    End Property


    Public ReadOnly Property ProjectItemsCustomCollection As Collection Implements ISourceProject.ProjectItemsCustomCollection
        Get
            If (m_project IsNot Nothing) Then
                ' Each read builds a new Collection of the project's top-level items, added
                ' without keys.
                Dim items As New Collection
                For Each oItem In m_project.ProjectItems
                    items.Add(oItem, Nothing, Nothing, Nothing)
                Next
                Return items
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Sub Save(Optional ByVal FileName As String = "") Implements ISourceProject.Save
        If (m_project IsNot Nothing) Then
            m_project.Save(FileName)
        End If
    End Sub

    Public ReadOnly Property UniqueName As String Implements ISourceProject.UniqueName
        Get
            If (m_project Is Nothing) Then
                Return ""
            Else
                Return m_project.UniqueName
            End If
        End Get
    End Property


    ''' <summary>
    ''' Any exception while reading AspnetVersion is caught and gives an empty string, and only a
    ''' non-empty result marks the project as ASP.NET.
    ''' </summary>
    Private Function getAspNetVersion(ByRef rprj As EnvDTE.Project) As String
        Dim sVerNo As String = ""
        Try
            'In case of Web Site project this property does not exist
            sVerNo = CStr(rprj.Properties.Item("AspnetVersion").Value)
        Catch ex As Exception
            sVerNo = ""
        End Try
        Return sVerNo
    End Function

    ''' <summary>
    ''' Private, so reached only through ISourceProject, and recomputed on every read. Without an
    ''' ASP.NET version the Kind GUID is matched; an unknown Kind "{ABC}" gives "?-{ABC}-?", and
    ''' with no project reading Kind throws, giving an empty string.
    ''' </summary>
    Private ReadOnly Property ProjectType As String Implements ISourceProject.ProjectType
        Get
            'Resolve project type
            Dim strType As String
            Dim prj As Project = m_project

            Try
                Dim pt As String = getAspNetVersion(prj)
                If pt.Length > 0 Then
                    strType = "ASP.NET"
                Else
                    Dim kind As String = prj.Kind
                    Select Case kind.ToUpper()
                        Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
                            strType = "VB.NET"
                        Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
                            strType = "C#"
                        Case "{E6FDF86B-F3D1-11D4-8576-0002A516ECE8}"
                            strType = "J#"
                        Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                            strType = "C++"
                        Case "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                            strType = "ASP.NET"
                        Case Else
                            strType = "?-" & kind & "-?"
                    End Select
                End If

            Catch ex As Exception
                strType = ""
            End Try

            Return strType
        End Get
    End Property
End Class
