''' <summary>
''' Tests the N and H search, which returns its results through ByRef arguments.
''' OptimizedFindDCODenum searches only the byte lists given to InitializeDCOCalc, so it must be
''' called after that method. It picks the smallest N × H product not below the rounded denominator.
''' </summary>
Public Class clsDCOCalcTests
    <Fact>
    Public Sub FindDCODenomFindsNAndHForDenominator()
        Dim n As Integer, h As Integer
        ' 20 × 5 = 100, which matches the denominator exactly.
        Call New clsDCOCalc().FindDCODenom(100, n, h)
        Assert.Equal(20, n)
        Assert.Equal(5, h)
    End Sub

    <Fact>
    Public Sub OptimizedFindBeforeInitializeThrows()
        Dim n As Integer, h As Integer
        ' The test checks this exact message text, so rewording it breaks the test.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() Call New clsDCOCalc().OptimizedFindDCODenum(10, n, h))
        Assert.Equal("call Initialize DCO First", ex.Message)
    End Sub

    <Fact>
    Public Sub OptimizedFindTakesSmallestProductNotBelowDenominator()
        Dim n As Integer, h As Integer
        Dim dco As New clsDCOCalc()
        dco.InitializeDCOCalc(New Byte() {4, 6}, New Byte() {4, 6})
        ' 4 x 6 and 6 x 4 both give 24: the larger H comes first.
        dco.OptimizedFindDCODenum(24, n, h)
        Assert.Equal(4, n)
        Assert.Equal(6, h)
        ' 37 is above the largest product, 6 × 6 = 36, so no pair fits and both outputs are set to
        ' 0.
        dco.OptimizedFindDCODenum(37, n, h)
        Assert.Equal(0, n)
        Assert.Equal(0, h)
    End Sub

    <Fact>
    Public Sub OptimizedFindRoundsHalvesAwayFromZero()
        Dim n As Integer, h As Integer
        Dim dco As New clsDCOCalc()
        ' Products 90, 99 (N = 11, H = 9), 100 (N = 10, H = 10) and 110 (N = 11, H = 10).
        dco.InitializeDCOCalc(New Byte() {9, 10}, New Byte() {10, 11})
        ' 99.5 rounds to 100, so 99 (11 × 9) is too small and 10 × 10 is the smallest product that
        ' fits.
        dco.OptimizedFindDCODenum(99.5, n, h)
        Assert.Equal(10, n)
        Assert.Equal(10, h)
        ' 100.5 becomes 101, not the even 100.
        dco.OptimizedFindDCODenum(100.5, n, h)
        Assert.Equal(11, n)
        Assert.Equal(10, h)
    End Sub
End Class
