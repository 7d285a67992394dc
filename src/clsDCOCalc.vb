''' <summary>
''' Chooses an N and H divider pair whose product is the smallest at or above a rounded target
''' denominator. InitializeDCOCalc puts every N-by-H combination into a list sorted by product.
''' OptimizedFindDCODenum needs that list filled first and returns the first entry reaching the
''' target, and FindDCODenom supplies fixed candidate sets and runs both steps.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class clsDCOCalc
    ''' <summary>
    ''' One N/H candidate; DivProduct is their product, computed only in New.
    ''' </summary>
    Private Class DCOHelper
        Private _NDiv As Integer
        Private _HDiv As Integer
        Private _DivProduct As Integer
        Public Property NDiv() As Integer
            Get
                Return _NDiv
            End Get
            Set(ByVal value As Integer)
                _NDiv = value
            End Set
        End Property
        Public Property HDiv() As Integer
            Get
                Return _HDiv
            End Get
            Set(ByVal value As Integer)
                _HDiv = value
            End Set
        End Property
        Public Property DivProduct() As Integer
            Get
                Return _DivProduct
            End Get
            Set(ByVal value As Integer)
                _DivProduct = value
            End Set
        End Property
        Public Sub New(ByVal NDiv As Integer, ByVal HDiv As Integer)
            Me.NDiv = NDiv
            Me.HDiv = HDiv
            Me.DivProduct = NDiv * HDiv
        End Sub
    End Class
    ''' <summary>
    ''' InitializeDCOCalc appends here without clearing, so each call adds another full set of
    ''' pairs.
    ''' </summary>
    Private DCOSList As New List(Of DCOHelper)
    Public Sub New()

    End Sub
    Public Sub InitializeDCOCalc(ByRef HSet() As Byte, ByRef NSet() As Byte)
        For N As Integer = 0 To UBound(NSet)
            For H As Integer = UBound(HSet) To 0 Step -1
                DCOSList.Add(New DCOHelper(NSet(N), HSet(H)))
            Next
        Next
        ' Ascending by product, and among equal products the larger HDiv comes first, so the
        ' search below prefers it.
        DCOSList.Sort(Function(o1 As DCOHelper, o2 As DCOHelper) IIf(o1.DivProduct = o2.DivProduct, o2.HDiv.CompareTo(o1.HDiv), o1.DivProduct.CompareTo(o2.DivProduct)))
    End Sub
    Public Sub OptimizedFindDCODenum(ByVal Denom As Double, ByRef N As Integer, ByRef H As Integer)
        If DCOSList.Count = 0 Then Throw New Exception("call Initialize DCO First")
        Dim p As Integer = Math.Round(Denom, 0, MidpointRounding.AwayFromZero)
        ' With FindDCODenom's sets, Denom 35.5 rounds away from zero to 36, which both N 4 with H
        ' 9 and N 6 with H 6 reach, and H 9 is returned; when no product reaches p, both outputs
        ' are 0.
        Dim hlp As DCOHelper = DCOSList.Find(Function(o1 As DCOHelper) o1.DivProduct >= p)
        If hlp IsNot Nothing Then
            N = hlp.NDiv
            H = hlp.HDiv
        Else
            N = 0
            H = 0
        End If
    End Sub
    Public Sub FindDCODenom(Denom As Double, ByRef N As Integer, ByRef h As Integer)
        Dim HSet() As Byte = {4, 5, 6, 7, 9, 11}
        ' N candidates are 1 followed by the even numbers 2 through 128, which fit in a Byte.
        Dim NSet(64) As Byte
        NSet(0) = 1
        For i As Integer = 1 To UBound(NSet)
            NSet(i) = 2 * i
        Next i
        InitializeDCOCalc(HSet, NSet)
        OptimizedFindDCODenum(Denom, N, h)
    End Sub


End Class
