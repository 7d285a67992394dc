''' <summary>
''' Tests that clsBitwise stores values one bit per Short element, advancing a shared index as it
''' goes. An Int16 takes 16 elements and a Single takes 32, so resetting the index to 0 reads both
''' values back in turn.
''' </summary>
Public Class clsBitwiseTests
    <Fact>
    Public Sub SetThenGetReadsBothValuesBackInTurn()
        Dim bitwise As New clsBitwise()
        Dim bits(47) As Short
        Dim idx As Short = 0
        bitwise.SetInt16(bits, idx, -12345)
        Assert.Equal(16S, idx)
        bitwise.SetSingle(bits, idx, -2.5F)
        Assert.Equal(48S, idx)
        idx = 0
        Assert.Equal(-12345S, bitwise.GetInt16(bits, idx))
        Assert.Equal(16S, idx)
        Assert.Equal(-2.5F, bitwise.GetSingle(bits, idx))
        Assert.Equal(48S, idx)
    End Sub

    <Fact>
    Public Sub SetInt16WritesMostSignificantBitFirst()
        Dim bitwise As New clsBitwise()
        Dim bits(19) As Short
        ' Writing 1 at index 2 fills elements 2 to 17, and its only set bit lands in the last of
        ' them, element 17.
        bitwise.SetInt16(bits, 2S, 1S)
        For i As Integer = 0 To 19
            Assert.Equal(If(i = 17, 1S, 0S), bits(i))
        Next
    End Sub
End Class
