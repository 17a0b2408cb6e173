Imports Xunit

' Job 15: HTML character references, named to numeric and back.
Public Class SpecialCharsTests
    ''' <summary>
    ''' GetNumCode takes a named reference and GetCharCode a numeric one, each written with its
    ''' ampersand and semicolon.
    ''' </summary>
    Private ReadOnly chars As New CSpecialChars

    <Fact>
    Public Sub NamedCodeToNumericAndBack()
        Assert.Equal("&#233;", chars.GetNumCode("&eacute;"))
        Assert.Equal("&eacute;", chars.GetCharCode("&#233;"))
    End Sub

    <Fact>
    Public Sub CaseTwinsKeepTheirOwnCodes()
        ' Names are matched case-sensitively, so the lower-case and upper-case twins map to
        ' different numbers.
        Assert.Equal("&#224;", chars.GetNumCode("&agrave;"))
        Assert.Equal("&#192;", chars.GetNumCode("&Agrave;"))
        Assert.Equal("&agrave;", chars.GetCharCode("&#224;"))
        Assert.Equal("&Agrave;", chars.GetCharCode("&#192;"))
    End Sub

    <Fact>
    Public Sub UnknownCodesGiveNothing()
        ' An unknown reference gives Nothing, not an empty string or the input.
        Assert.Null(chars.GetNumCode("&nosuchname;"))
        Assert.Null(chars.GetCharCode("&#99999;"))
    End Sub
End Class
