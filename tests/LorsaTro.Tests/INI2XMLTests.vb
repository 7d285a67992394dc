''' <summary>
''' Tests the INI-to-XML conversion and its GetToken splitter. ConvertText writes INI text to a
''' temporary file, runs INI2XML.Convert, and loads the XML it wrote. The XML has a Configuration
''' root holding Section elements, and each Section holds Setting elements with Name and Value
''' attributes. The tests check comment and blank-line handling, empty sections, values containing
''' "=", keys without a value, and lists long enough to pass 1024 characters.
''' </summary>
Public Class INI2XMLTests
    ''' <summary>Converts the INI text through a file and returns the root of the XML written.</summary>
    Private Shared Function ConvertText(ByVal strINI As String) As XElement
        ' GetTempFileName creates the INI file on disk, and appending ".xml" gives the output a
        ' matching name so the Finally block can find and delete both.
        Dim strINIFileName As String = IO.Path.GetTempFileName()
        Dim strXMLFileName As String = strINIFileName & ".xml"
        Try
            IO.File.WriteAllText(strINIFileName, strINI)
            Assert.True(INI2XML.Convert(strINIFileName, strXMLFileName))
            Return XDocument.Load(strXMLFileName).Root
        Finally
            ' The files are deleted even when Convert fails or the XML cannot be loaded, so failed
            ' runs leave no temporary files behind.
            IO.File.Delete(strINIFileName)
            IO.File.Delete(strXMLFileName)
        End Try
    End Function

    <Fact>
    Public Sub ConvertWritesSectionsAndSettings()
        ' The "; comment" line and the blank line yield nothing, and the spaces around "=" are
        ' trimmed, so "Width = 800" becomes Name "Width" and Value "800".
        Dim root As XElement = ConvertText("; comment" & vbLf & "[Display]" & vbLf & "Width = 800" & vbLf & vbLf &
                                           "[Empty]" & vbLf & "[Connection]" & vbLf & "Query=a=b" & vbLf & "Flag" & vbLf)
        Assert.Equal("Configuration", root.Name.LocalName)
        Dim sections = root.Elements("Section").ToList()
        Assert.Equal({"Display", "Empty", "Connection"}, sections.Select(Function(s) s.@Name))
        Assert.Equal({"Width=800"}, sections(0).Elements("Setting").Select(Function(s) s.@Name & "=" & s.@Value))
        Assert.Empty(sections(1).Elements())
        ' Only the first "=" splits a setting, so "a=b" stays whole as the value; "Flag" has no
        ' "=" and gets an empty Value.
        Assert.Equal({"Query=a=b", "Flag="}, sections(2).Elements("Setting").Select(Function(s) s.@Name & "=" & s.@Value))
    End Sub

    <Fact>
    Public Sub ConvertDoublesBuffersForLongLists()
        Dim ini As New Text.StringBuilder()
        ' 100 section names of 16 characters and 100 settings of 16 characters each pass 1024.
        For i As Integer = 0 To 99
            ini.AppendLine("[Section_" & i.ToString("000") & "_name]")
            ' Only the first section receives the 100 settings; the other 99 sections stay empty.
            If i = 0 Then
                For k As Integer = 0 To 99
                    ini.AppendLine("Key" & k.ToString("000") & "=Value" & k.ToString("000"))
                Next
            End If
        Next
        Dim sections = ConvertText(ini.ToString()).Elements("Section").ToList()
        Assert.Equal(100, sections.Count)
        ' Checking the last section and the last setting shows that entries past the
        ' 1024-character mark were kept whole.
        Assert.Equal("Section_099_name", sections(99).@Name)
        Dim settings = sections(0).Elements("Setting").ToList()
        Assert.Equal(100, settings.Count)
        Assert.Equal("Key099", settings(99).@Name)
        Assert.Equal("Value099", settings(99).@Value)
    End Sub

    <Fact>
    Public Sub GetTokenReturnsPieceByIndex()
        Assert.Equal("a", INI2XML.GetToken("a=b", "=", 0))
        Assert.Equal("b", INI2XML.GetToken("a=b", "=", 1))
        ' The delimiter can be several characters long: vbCrLf splits "ab" from "c".
        Assert.Equal("ab", INI2XML.GetToken("ab" & vbCrLf & "c", vbCrLf, 0))
        Assert.Equal("c", INI2XML.GetToken("ab" & vbCrLf & "c", vbCrLf, 1))
    End Sub

    <Fact>
    Public Sub GetTokenPastLastPieceOrWithoutDelimiter()
        ' Index 2 is past the last piece of "a=b" and yields an empty string; text without the
        ' delimiter comes back whole at index 0.
        Assert.Equal("", INI2XML.GetToken("a=b", "=", 2))
        Assert.Equal("abc", INI2XML.GetToken("abc", "=", 0))
    End Sub
End Class
