' Decides which Windows Forms and web control type names are skipped, and turns an object's full
' type name into a short class name. With Option Compare Text, the Select Case and Like matches
' ignore case. The IndexOf prefix checks still compare case-sensitively.
Option Compare Text
Option Strict Off
Option Explicit On

Friend Module modHelpCommonVSNet
    ''' <summary>
    ''' Only the exact names listed match. Any other name, including one with a namespace prefix,
    ''' returns False.
    ''' </summary>
    Public Function IsIgnoredControlType(ByVal vstrCtlTypeName As String) As Boolean
        Dim bRet As Boolean
        Select Case vstrCtlTypeName
            Case "Data", "HScrollBar", "Timer", "VScrollBar", "ImageList", "DataGrid", "Splitter", "ToolBar", "StatusBar", "MenuStrip"
                bRet = True
        End Select
        Return bRet
    End Function
    Public Function IsIgnoredWebControlType(ByVal vstrCtlTypeName As String) As Boolean
        ' Suffix patterns fold whole families into one name, so "SqlDataSource" becomes
        ' "DataSource" and "RequiredFieldValidator" becomes "Validator". The first matching
        ' pattern wins.
        If vstrCtlTypeName Like "*DataSource" Then
            vstrCtlTypeName = "DataSource"
        ElseIf vstrCtlTypeName Like "*Validator" Then
            vstrCtlTypeName = "Validator"
        ElseIf vstrCtlTypeName Like "*Extender" Then
            vstrCtlTypeName = "Extender"
        ElseIf vstrCtlTypeName Like "*DynamicDataManager" Then
            vstrCtlTypeName = "DynamicDataManager"
        ElseIf vstrCtlTypeName Like "*DynamicControl" Then
            vstrCtlTypeName = "DynamicControl"
        End If
        Select Case vstrCtlTypeName
            Case "DataSource", "Extender", "Validator", "DynamicDataManager", "DynamicControl", _
                "Label", "BulletedList", "HiddenField", "Substitution", "Localize", _
                "WebParts.WebPartManager", "WebParts.ProxyWebPartManager", "WebParts.WebPartZone", "WebParts.CatalogZone", "WebParts.EditorZone", "WebParts.ConnectionsZone", _
                "System.Web.UI.ScriptManager", "System.Web.UI.ScriptManagerProxy", "System.Web.UI.Timer", "System.Web.UI.UpdatePanel", "System.Web.UI.UpdateProgress", _
                "AjaxControlToolkit.NoBot", "AjaxControlToolkit.ToolkitScriptManager"
                Return True
        End Select
        Return False
    End Function
    Public Function ClassName(ByRef robj As Object) As String
        Dim strName As String = ""
        Try
            ' ToString gives the namespace-qualified name, for example
            ' "System.Windows.Forms.TextBox".
            strName = robj.GetType.ToString
            If TypeOf robj Is clsWinFormControl Then
                strName = CType(robj, clsWinFormControl).GetType.ToString
                If strName = "CControl" Then
                    ' When the name is "CControl", the late-bound TypeName of the wrapped control
                    ' replaces it.
                    strName = robj.Control.TypeName
                End If
            End If


            ' Only one known namespace prefix is stripped, so "System.Windows.Forms.TextBox"
            ' becomes "TextBox". Names in other namespaces keep their full form.
            If strName.IndexOf("System.Windows.Forms.") = 0 Then
                strName = strName.Substring("System.Windows.Forms.".Length)
            ElseIf strName.IndexOf("System.Web.UI.WebControls.") = 0 Then
                strName = strName.Substring("System.Web.UI.WebControls.".Length)
            ElseIf strName.IndexOf("System.Web.UI.HtmlControls.") = 0 Then
                strName = strName.Substring("System.Web.UI.HtmlControls.".Length)
            End If

        Catch ex As Exception
        End Try

        ' Exceptions are swallowed. A Nothing argument makes GetType throw, so the result is an
        ' empty string.
        Return strName
    End Function
End Module
