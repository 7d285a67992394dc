Imports System.Xml
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)> _
<ComVisible(True)> _
Public Class INI2XML
#Region "Declarations"
    ' Windows API Calls:
    Private Const INITIAL_BUFFER_SIZE As Integer = 1024
    ''' <summary>
    ''' The A aliases marshal strings as ANSI, so names and values pass through the system code
    ''' page.
    ''' </summary>
    Private Declare Function GetPrivateProfileSectionNames Lib "kernel32" _
        Alias "GetPrivateProfileSectionNamesA" _
            (ByVal lpReturnedString As String, ByVal nSize As Integer, _
                 ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" _
        Alias "GetPrivateProfileSectionA" _
            (ByVal lpAppName As String, ByVal lpReturnedString As String, _
                 ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End Region
    ' Entry Point
    Public Shared Function Convert(ByVal strINIFileName As String, _
                                   ByVal strXMLFileName As String) As Boolean
        Dim intSectionNamesChars As Integer = 0
        Dim strSectionNamesList As String = ""
        Dim intSectionChars As Integer
        Dim intSectionNameIndex As Integer
        Dim strSectionName As String
        Dim strItemList As String
        Dim intBufferSize As Integer
        Dim intCurrentItemIndex As Integer
        Dim strKeyName As String
        Dim strItem As String
        Dim strValue As String
        Dim objWriter As XmlWriter = Nothing
        Dim objTagSettings As New XmlWriterSettings
        With objTagSettings
            .Indent = True
        End With
        ' There is no Catch: the function either returns True or throws, and the writer is closed
        ' in Finally either way.
        Convert = False
        Try
            ' Determine the size required to retrieve all of the section names
            ' within the INI file.
            intBufferSize = INITIAL_BUFFER_SIZE
            Do
                ' Space pads the buffer; the API fills it with null-separated names followed by an
                ' empty name.
                strSectionNamesList = Space(intBufferSize)
                intSectionNamesChars = GetPrivateProfileSectionNames(strSectionNamesList, _
                                                                     intBufferSize, _
                                                                     strINIFileName)
                ' The API returns nSize - 2 when the names did not fit, so the buffer doubles and
                ' the call repeats.
                If intSectionNamesChars <> 0 And _
                  intSectionNamesChars = intBufferSize - 2 Then intBufferSize *= 2 Else Exit Do
            Loop
            ' Open output file.
            objWriter = XmlWriter.Create(strXMLFileName, objTagSettings)
            ' Define Root Node.
            objWriter.WriteStartDocument()
            objWriter.WriteStartElement("Configuration")
            ' Get info for the next section Name.
            intSectionNameIndex = 0
            ' Each GetToken call rescans the list from its start to reach the given index.
            strSectionName = GetToken(strSectionNamesList, vbNullChar, intSectionNameIndex)
            ' The empty token from the terminating double null ends the loop.
            Do Until strSectionName = ""
                ' Define new section node.
                objWriter.WriteStartElement("Section")
                objWriter.WriteAttributeString("Name", strSectionName)
                ' Doubled before first use, so the first try is 1024 characters.
                intBufferSize = 512
                Do
                    intBufferSize *= 2
                    strItemList = Space(intBufferSize)
                    ' Get the list of keys and values for the current section.
                    intSectionChars = GetPrivateProfileSection(strSectionName, _
                                                               strItemList, intBufferSize, _
                                                               strINIFileName)
                    ' Same nSize - 2 truncation signal as for section names; 0 means the section
                    ' returned nothing.
                    If intSectionChars = 0 Or intSectionChars < intBufferSize - 2 Then Exit Do
                Loop
                ' Get the current key/value pair line.
                intCurrentItemIndex = 0
                strItem = GetToken(strItemList, vbNullChar, intCurrentItemIndex)
                Do Until strItem = ""
                    ' Now parse it into its Key name and its Value.
                    strKeyName = GetToken(strItem, "=", 0)
                    ' The key is the text before the first "="; the value is everything after it,
                    ' so values may themselves contain "=". A line with no "=" gives an empty value.
                    strValue = Mid(strItem, Len(strKeyName) + 2)
                    ' Write out the key/value pair:
                    objWriter.WriteStartElement("Setting")
                    objWriter.WriteAttributeString("Name", strKeyName)
                    objWriter.WriteAttributeString("Value", strValue)
                    objWriter.WriteEndElement()
                    ' Move to the next key/value (or section name).
                    intCurrentItemIndex = intCurrentItemIndex + 1
                    strItem = GetToken(strItemList, vbNullChar, intCurrentItemIndex)
                Loop
                objWriter.WriteEndElement()
                ' Move to the next section name
                intSectionNameIndex = intSectionNameIndex + 1
                strSectionName = GetToken(strSectionNamesList, vbNullChar, intSectionNameIndex)
            Loop
            ' Write out the end of root node:
            objWriter.WriteEndElement()
            ' End XML file.
            objWriter.WriteEndDocument()
            Convert = True
        Finally
            If Not objWriter Is Nothing Then
                objWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the zero-based intIndex-th piece of strText split on strDelimiter, or an empty
    ''' string past the last piece. Text with no delimiter is returned whole as piece 0. Example:
    ''' ("a=b", "=", 1) gives "b", index 2 gives "".
    ''' </summary>
    Public Shared Function GetToken(ByVal strText As String, _
                                    ByVal strDelimiter As String, _
                                    ByVal intIndex As Integer) As String
        Dim i As Integer = 0
        Dim intCurPosition As Integer
        Dim intNextPosition As Integer
        Dim intTokenLength As Integer
        Dim intStartToken As Integer = 0
        Dim intDelimiterLength As Integer
        intCurPosition = 1 - Len(strDelimiter)
        intNextPosition = intCurPosition
        intTokenLength = 0
        intDelimiterLength = Len(strDelimiter)
        For i = 0 To intIndex
            ' InStr is 1-based; the first search begins at position 1, each later one just past
            ' the last delimiter found.
            intNextPosition = InStr(intNextPosition + intDelimiterLength, strText, strDelimiter)
            If intNextPosition > 0 Then
                intStartToken = intCurPosition
                intCurPosition = intNextPosition
                intStartToken = intStartToken + intDelimiterLength
                intTokenLength = intNextPosition - intStartToken
            Else
                intStartToken = intCurPosition
                If intCurPosition > 0 Then
                    ' The last piece has no trailing delimiter, so it runs to the end of strText.
                    intTokenLength = Len(strText) - intCurPosition
                Else
                    intTokenLength = Len(strText)
                End If
                intStartToken = intStartToken + intDelimiterLength
                Exit For
            End If
        Next i
        ' After a full loop i is intIndex + 1; an early exit below intIndex means there are too
        ' few pieces.
        If i >= intIndex Then
            GetToken = Mid$(strText, intStartToken, intTokenLength)
        Else
            GetToken = ""
        End If
    End Function
End Class
