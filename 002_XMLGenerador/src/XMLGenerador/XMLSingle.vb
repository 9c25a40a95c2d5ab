' Reads an attribute value out of XML text line by line, without parsing the XML.
Imports System.Xml,System.Xml.Serialization,System.IO,System.Security.Cryptography,System.Text

Namespace XMLGenerador
Partial Module XMLSingle

    Public Function GetXmlNodeValue(ByVal xmlStr As String, ByVal XmlNode As String) As String
        GetXmlNodeValue = ""
        Dim ls As String() = xmlStr.Split(New Char() {vbLf(0)})
        Dim strLine As String
        Dim LastCr As String
        Dim strRes As String
        Dim i As Int32 = 0

        If xmlStr <> "" Then
            While (i <= ls.Length - 1)
                strLine = ls(i)
                LastCr = strLine.Replace(vbCr, "")
                ' The first line containing name= wins, and the name must not start the line. For
                ' <a Total="12.5"/> and Total, IndexOf gives the 0-based 3, so the 1-based Mid
                ' starts one character earlier, at the space. The next Mid skips past =", and the
                ' last keeps the text before the closing quote: 12.5. With no match the result is
                ' empty.
                If (LastCr.IndexOf(XmlNode & "=") > 0) Then
                    strRes = Mid(LastCr, LastCr.IndexOf(XmlNode), LastCr.Length)
                    strRes = Mid(strRes, strRes.IndexOf("=") + 3, strRes.Length)
                    strRes = Mid(strRes, 1, strRes.IndexOf(Chr(34)))
                    GetXmlNodeValue = strRes
                    Exit While
                Else
                    i = i + 1
                End If
            End While
        End If
    End Function


End Module
End Namespace
