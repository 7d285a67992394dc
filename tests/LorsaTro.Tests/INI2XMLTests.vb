Public Class INI2XMLTests
    <Fact>
    Public Sub GetTokenReturnsPieceByIndex()
        Assert.Equal("a", INI2XML.GetToken("a=b", "=", 0))
        Assert.Equal("b", INI2XML.GetToken("a=b", "=", 1))
    End Sub

    <Fact>
    Public Sub GetTokenPastLastPieceOrWithoutDelimiter()
        Assert.Equal("", INI2XML.GetToken("a=b", "=", 2))
        Assert.Equal("abc", INI2XML.GetToken("abc", "=", 0))
    End Sub
End Class
