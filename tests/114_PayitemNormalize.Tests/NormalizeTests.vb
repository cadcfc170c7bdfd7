Imports Xunit

Public Class NormalizeTests

    <Fact>
    Public Sub Normalize_PadsPartsAndKeepsLeadingLetter()
        ' A single part is left-padded with zeros to four digits, so "12" becomes "0012".
        Assert.Equal("0012", Global.PayitemNormalize.NormalizePayItem.Normalize("12"))
        ' A hyphen separates parts. Each later part fills three characters, right-aligned with
        ' spaces: "101-1" gives "0101" plus "  1", which is "0101  1".
        Assert.Equal("0101  1", Global.PayitemNormalize.NormalizePayItem.Normalize("101-1"))
        ' A leading letter is kept in front of the padded first part, so "E101  1" gives "E0101
        ' 1".
        Assert.Equal("E0101  1", Global.PayitemNormalize.NormalizePayItem.Normalize("E101  1"))
        Assert.Equal("0102 71 11", Global.PayitemNormalize.NormalizePayItem.Normalize("102-71-11"))
        ' The Core name the libraries call gives the same result.
        Assert.Equal("0101  1", Global.PayitemNormalizeCore.NormalizePayItem.Normalize("101 1"))
    End Sub

    <Theory>
    <InlineData("1-2-3-4")>
    <InlineData("ABC")>
    <InlineData("12345678901")>
    <InlineData("1234567-1234")>
    <InlineData("   ")>
    Public Sub Normalize_ReturnsInputUnchangedWhenItCannot(id As String)
        ' Each case here is returned as the same string that was passed in.
        Assert.Equal(id, Global.PayitemNormalize.NormalizePayItem.Normalize(id))
    End Sub

    <Fact>
    Public Sub Normalize_NothingGivesNothing()
        Assert.Null(Global.PayitemNormalize.NormalizePayItem.Normalize(Nothing))
    End Sub

End Class
