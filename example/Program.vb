' Plays the part of a program that calls LorsaTro: converts an INI file into XML, finds the N and H
' dividers for a denominator and writes that denominator as bits and reads it back.
' Usage: LorsaTro.Example.exe file.ini file.xml denominator
Module Program
    Sub Main(ByVal args() As String)
        Dim denom As Double = Val(args(2))
        LorsaTro.INI2XML.Convert(args(0), args(1))
        Console.WriteLine(IO.File.ReadAllText(args(1)))

        Dim n As Integer, h As Integer
        Dim dco As New LorsaTro.clsDCOCalc()
        dco.FindDCODenom(denom, n, h)
        Console.WriteLine("N = " & n & ", H = " & h)

        Dim bitwise As New LorsaTro.clsBitwise()
        Dim bits(47) As Short
        Dim idx As Short = 0
        bitwise.SetInt16(bits, idx, CShort(denom))
        bitwise.SetSingle(bits, idx, CSng(denom))
        Console.WriteLine("bits: " & String.Join("", bits))
        idx = 0
        Console.WriteLine("Int16 " & bitwise.GetInt16(bits, idx) & ", Single " & bitwise.GetSingle(bits, idx))
    End Sub
End Module
