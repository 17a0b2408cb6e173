Imports Xunit

' CXmlCommand's rules, which every callback command and reply goes through.
Public Class XmlCommandTests
    ''' <summary>
    ''' One command with a name, two parameters and a text element holding markup, shared by the
    ''' first three tests.
    ''' </summary>
    Private Const Sample As String = "<cmd name=""Test""><params a=""1"" b=""two"" /><text><form name=""f"" /></text></cmd>"

    <Fact>
    Public Sub DeserializeReadsNameParamsAndTextAndSerializesBack()
        Dim command As New CXmlCommand
        command.Deserialize(Sample)
        Assert.Equal("Test", command.Name)
        Assert.Equal("1", command.GetParamValue("a"))
        ' Parameters can also be read by position, counting from 1, so 2 gives b.
        Assert.Equal("two", command.GetParamValue(2))
        ' Text is the inner XML of the text element, returned as markup.
        Assert.Equal("<form name=""f"" />", command.Text)
        ' Serialize writes back the same layout it read, attribute order included.
        Assert.Equal("<cmd name=""Test""><params a=""1"" b=""two"" /><text><form name=""f"" /></text></cmd>", command.Serialize())
    End Sub

    <Fact>
    Public Sub AddParamValueReplacesInPlaceAndAddsNewOnesLast()
        Dim command As New CXmlCommand
        command.Deserialize(Sample)
        command.AddParamValue("a", "9")
        command.AddParamValue("RetValue", "0")
        ' a keeps its first place with the new value; RetValue, being new, goes after b.
        Assert.Equal("<cmd name=""Test""><params a=""9"" b=""two"" RetValue=""0"" /><text><form name=""f"" /></text></cmd>", command.Serialize())
    End Sub

    <Fact>
    Public Sub AMissingParamGivesAnEmptyString()
        Dim command As New CXmlCommand
        command.Deserialize(Sample)
        Assert.Equal("", command.GetParamValue("missing"))
    End Sub

    <Fact>
    Public Sub ValuesWithMarkupCharactersGoThroughBuildAndSerialize()
        ' The value holds a backslash path with &, <, > and double quotes, all of which have to
        ' survive escaping in both directions.
        Dim value = "C:\R&D\""<x>"".txt"
        Dim built = New CXmlCommand().Build("Test", "Path", value)
        Assert.Equal(value, built.GetParamValue("Path"))
        Dim command As New CXmlCommand
        command.Deserialize(built.Serialize())
        Assert.Equal("Test", command.Name)
        Assert.Equal(value, command.GetParamValue("Path"))
    End Sub

    <Fact>
    Public Sub MalformedTextIsAnError()
        ' The bare & inside the attribute makes the text malformed XML, so Deserialize throws.
        Assert.ThrowsAny(Of Exception)(Function() New CXmlCommand().Deserialize("<cmd name=""Test""><params a=""x & y"" /></cmd>"))
    End Sub
End Class
