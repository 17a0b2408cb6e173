' Holds one command as a name, ordered named parameter values and an optional text fragment, and
' converts it to and from a small XML string. The string has a cmd element with a name attribute,
' a params element whose attributes are the parameters, and an optional text element. Build
' assembles that string and passes it to Deserialize, so parsing fills all state. Serialize writes
' the same layout back. Option Compare Text makes string comparisons ignore case.
Option Compare Text

Imports System.Xml
Imports System.Web
Imports System.Windows.Forms

'''********************************************************************************
'''* CXmlCommand - command definition
'''********************************************************************************
'''* COMMENTS:
'''* Class used by any action to be executed from the MRU list
'''* or as a way to store an action to be completed.
'''*
'''********************************************************************************
'''*     New class to simplify serialize action
'''********************************************************************************
Friend Class CXmlCommand

    Const mcstrModuleName As String = "CXmlCommand"

    ' The following variables are used to form the command to package as an XmlCommand
    Private mcolParamNames As Collection
    ''' <summary>
    ''' Item i of each collection belongs to the same parameter, and both are keyed by its name, so
    ''' lookups work by position or by name.
    ''' </summary>
    Private mcolParamValues As Collection
    Private mstrText As String

    ''' <summary>
    ''' Stays Nothing until Build or Deserialize sets it; Serialize then writes an empty name.
    ''' </summary>
    Private mstrCommandName As String

    Private Sub Class_Initialize()
        mcolParamNames = New Collection
        mcolParamValues = New Collection
        mstrText = ""
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mstrCommandName
        End Get
    End Property

    Public Property Text() As String
        Get
            Return mstrText
        End Get
        Set(ByVal Value As String)
            mstrText = Value
        End Set
    End Property

    Public Function GetParamName(ByVal vlngIdx As Integer) As String
        Return mcolParamNames(vlngIdx)
    End Function

    ''' <summary>
    ''' The untyped argument lets the Collection indexer look up either a 1-based position or a name
    ''' key. If the name or position is not present, the error is reported through
    ''' thisErrorHandle.ErrorHandle and an empty string is returned.
    ''' </summary>
    Public Function GetParamValue(ByVal vlngIdxOrName) As String

        On Error GoTo L1

        If IsNumeric(vlngIdxOrName) Then
            GetParamValue = mcolParamValues(vlngIdxOrName)
        Else
            GetParamValue = mcolParamValues(vlngIdxOrName)
        End If

L0:
        Exit Function

L1:
        GetParamValue = ""
        thisErrorHandle.ErrorHandle(Err, Erl, "", "GetParamValue", mcstrModuleName)
        Resume L0

    End Function

    ''' <summary>
    ''' avar must alternate name then value, for example Build("open", "file", "a.txt") gives a cmd
    ''' named open with params holding file="a.txt". Text must be set beforehand to be included. It
    ''' is inserted unescaped, so it must be well-formed XML.
    ''' </summary>
    Public Function Build(ByVal vstrCommandName As String, ByVal ParamArray avar() As Object) As CXmlCommand

        Dim i As Integer
        Dim strCommand As String

        mstrCommandName = vstrCommandName

        strCommand = "<cmd name=""" & vstrCommandName & """><params "

        ' An empty ParamArray has UBound -1 and yields an empty params element.
        If Not UBound(avar) = -1 Then
            For i = LBound(avar) To UBound(avar) Step 2
                strCommand = strCommand & avar(i) & "=""" & ReplaceSpecialChars(CStr(avar(i + 1))) & """ "
            Next i
        End If

        strCommand = strCommand & "/>"

        If Len(mstrText) > 0 Then
            strCommand = strCommand & "<text>" & mstrText & "</text>"
        End If

        strCommand = strCommand & "</cmd>"

        Call Deserialize(strCommand)

        Return Me

    End Function

    ''' <summary>
    ''' The loop relies on both collections holding matching items at the same 1-based positions.
    ''' </summary>
    Public Function Serialize() As String

        Dim i As Integer
        Dim strCommand As String

        strCommand = "<cmd name=""" & mstrCommandName & """><params "

        For i = 1 To mcolParamNames.Count
            strCommand = strCommand & mcolParamNames(i) & "=""" & ReplaceSpecialChars(CStr(mcolParamValues(i))) & """ "
        Next

        strCommand = strCommand & "/>"

        If Len(mstrText) > 0 Then
            strCommand = strCommand & "<text>" & mstrText & "</text>"
        End If

        strCommand = strCommand & "</cmd>"

        Return strCommand

    End Function

    Public Function Deserialize(ByVal vstrCommandText As String) As CXmlCommand

        Dim objDOM As Object
        Dim bolRet As Boolean
        Dim iAttribute As Integer
        Dim strParamName As String
        Dim objNode As Object

        objDOM = CreateObject("MSXML2.DOMDocument")

        bolRet = objDOM.LoadXML(vstrCommandText)
        ' Text that is not well formed is an error, not a command without name or parameters.
        If Not bolRet Then Err.Raise(vbObjectError + 1, mcstrModuleName & ".Deserialize", "Malformed command [" & vstrCommandText & "]: " & objDOM.ParseError.reason)

        ' The first child of the document is taken as the cmd element.
        objNode = objDOM.childNodes(0)

        If Not objNode Is Nothing Then
            mstrCommandName = objNode.getAttribute("name")

        End If


        ' Each params attribute becomes a parameter in document order, keyed by its name. Entries
        ' are appended to what the collections already hold, and Collection.Add raises an error on
        ' a name already present.
        objNode = objDOM.selectSingleNode("//cmd/params")

        If Not objNode Is Nothing Then
            If objNode.Attributes.Length > 0 Then
                For iAttribute = 0 To objNode.Attributes.Length - 1
                    strParamName = objNode.Attributes(iAttribute).nodeName
                    mcolParamNames.Add(strParamName, strParamName)
                    mcolParamValues.Add(objNode.Attributes(iAttribute).nodeValue, strParamName)

                Next
            End If

        End If

        objNode = objDOM.selectSingleNode("//cmd/text")

        If Not objNode Is Nothing Then
            ' Keeps only the first child's raw markup; an empty text element has no first child,
            ' which Serialize never writes.
            mstrText = objNode.firstChild.xml
        End If

        Return Me

    End Function

    Public Function ParamDefined(ByVal vstrParamName As String) As Boolean

        On Error Resume Next

        ' A missing key raises, and Resume Next skips the Return, so False comes back.
        Return mcolParamNames(vstrParamName) = vstrParamName

    End Function

    Public Sub AddParamValue(ByVal vstrParamName As String, ByVal vvarParamValue As Object)

        Dim iParam As Integer

        If Me.ParamDefined(vstrParamName) Then

            For iParam = 1 To mcolParamNames.Count

                If mcolParamNames(iParam) = vstrParamName Then

                    mcolParamNames.Add(vstrParamName, before:=iParam)
                    mcolParamNames.Remove(iParam)

                    ' Removing first frees the key for re-adding at the same position. Add with
                    ' before needs an existing index, so replacing position 3 of 3 leaves Count 2
                    ' and appends instead.
                    mcolParamValues.Remove(iParam)
                    If iParam > mcolParamValues.Count Then
                        mcolParamValues.Add(vvarParamValue, vstrParamName)
                    Else
                        mcolParamValues.Add(vvarParamValue, vstrParamName, before:=iParam)
                    End If

                    Exit For

                End If

            Next

        Else
            mcolParamNames.Add(vstrParamName, vstrParamName)
            mcolParamValues.Add(vvarParamValue, vstrParamName)

        End If


    End Sub


End Class
