' Packs and unpacks 16-bit integers and single-precision floats inside an array of Short values
' that each hold one bit, where a nonzero element counts as set. The Get and Set methods convert
' between the value and its BitConverter bytes, and the two private helpers map those bytes to
' bits. Each call reads or writes at idx and then moves idx past the field, so consecutive calls
' walk adjacent fields.
Imports System.Text
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)> _
<ComVisible(True)> _
Public Class clsBitwise
    Private Function BitToByteAr(ByRef bitar() As Short, ByVal offs As Short, ByVal numbits As Short) As Byte()
        Dim bytear(numbits \ 8 - 1) As Byte
        Dim bytesofs As Integer
        Dim bytebits As Byte = 1
        Dim i As Integer

        ' Starting one past the last byte, the first bit steps to the last byte with mask 128, so
        ' bits fill each byte from its high bit down, working from the last byte to the first;
        ' with little-endian BitConverter bytes this means the most significant bit comes first.
        bytesofs = UBound(bytear) + 1
        For i = offs To offs + numbits - 1
            If bytebits = 1 Then
                bytesofs -= 1
                bytebits = 128
            Else
                bytebits >>= 1
            End If
            bytear(bytesofs) = bytear(bytesofs) Or IIf(bitar(i), bytebits, 0)
        Next i
        Return bytear
    End Function
    Private Sub ByteArtoBits(ByVal bytear() As Byte, ByRef bitarRet() As Short, ByVal offs As Short)
        Dim bytesofs As Integer
        Dim bytebits As Byte = 1
        Dim i As Integer

        ' Bytes are read in the same reverse order, so SetInt16 with value 1 on a little-endian
        ' platform writes fifteen 0 bits and then a 1 from offs; bitarRet must already hold offs
        ' plus eight elements per byte.
        bytesofs = UBound(bytear) + 1
        For i = 0 To 8 * (UBound(bytear) + 1) - 1
            If bytebits = 1 Then
                bytesofs -= 1
                bytebits = 128
            Else
                bytebits >>= 1
            End If
            bitarRet(offs + i) = IIf((bytear(bytesofs) And bytebits) <> 0, 1, 0)
        Next i
    End Sub
    Public Function GetInt16(ByRef shrtAr() As Short, ByRef idx As Short) As Short
        Dim bar As Byte()
        bar = BitToByteAr(shrtAr, idx, 16)
        GetInt16 = System.BitConverter.ToInt16(bar, 0)
        idx += 16
    End Function
    Public Sub SetInt16(ByRef shrtAr() As Short, ByRef idx As Short, ByVal v As Short)
        Dim bar As Byte()
        bar = System.BitConverter.GetBytes(v)
        ByteArtoBits(bar, shrtAr, idx)
        idx += 16
    End Sub
    Public Function GetSingle(ByRef shrtAr() As Short, ByRef idx As Short) As Single
        Dim bar As Byte()
        bar = BitToByteAr(shrtAr, idx, 32)
        GetSingle = System.BitConverter.ToSingle(bar, 0)
        idx += 32
    End Function
    Public Sub SetSingle(ByRef shrtAr() As Short, ByRef idx As Short, ByVal v As Single)
        Dim bar As Byte()
        bar = System.BitConverter.GetBytes(v)
        ByteArtoBits(bar, shrtAr, idx)
        idx += 32
    End Sub
End Class
