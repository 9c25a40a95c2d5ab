' Stand-in for the Report.NET PDF library (namespace Root.Reports): the PDF writer behind Report.Save.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Root.Reports

    Public Class PdfFormatter
        Private Const PageWidthPt As Double = 595.28, PageHeightPt As Double = 841.89   ' A4

        ' Character widths (1/1000 em) of Helvetica for WinAnsi codes 32 to 255, from the font's AFM metrics.
        Private Shared ReadOnly HelveticaWidths As Integer() = (
            "278,278,355,556,556,889,667,191,333,333,389,584,278,333,278,278,556,556,556,556,556,556,556,556,556,556," &
            "278,278,584,584,584,556,1015,667,667,722,722,667,611,778,722,278,500,667,556,833,722,778,667,778,722,667," &
            "611,722,667,944,667,667,611,278,278,278,469,556,333,556,556,500,556,556,278,556,556,222,222,500,222,833," &
            "556,556,556,556,333,500,278,556,500,722,500,500,500,334,260,334,584,350,556,350,222,556,333,1000,556,556," &
            "333,1000,667,333,1000,350,611,350,350,222,222,333,333,350,556,1000,333,1000,500,333,944,350,500,667," &
            "278,333,556,556,556,556,260,556,333,737,370,556,584,333,737,333,400,584,333,333,333,556,537,278,333,333," &
            "365,556,834,834,834,611,667,667,667,667,667,667,1000,722,667,667,667,667,278,278,278,278,722,722,778,778," &
            "778,778,778,584,778,722,722,722,722,667,667,611,556,556,556,556,556,556,889,500,556,556,556,556,278,278," &
            "278,278,556,556,556,556,556,556,556,584,611,556,556,556,556,500,556,500").Split(","c).Select(Function(s) CInt(s)).ToArray()

        Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252, EncoderFallback.ReplacementFallback, DecoderFallback.ReplacementFallback)

        Friend Shared Function Pt(ByVal mm As Double) As Double
            Return mm * 72 / 25.4
        End Function

        Friend Shared Function WinAnsi(ByVal text As String) As Byte()
            Dim b = Ansi.GetBytes(If(text, ""))
            For i = 0 To b.Length - 1
                If b(i) < 32 Then b(i) = 32
            Next
            Return b
        End Function

        ''' <summary>Width of the text in 1/1000 em.</summary>
        Friend Shared Function TextWidth(ByVal font As FontDef.StandardFont, ByVal text As Byte()) As Double
            ' Only Courier gets its own widths and font resource (F2). Every other font is
            ' measured with Helvetica metrics and drawn as Helvetica (F1), so Report.NET's other
            ' standard fonts, such as Times Roman, come out as Helvetica here.
            If font = FontDef.StandardFont.Courier Then Return 600.0 * text.Length
            Return text.Sum(Function(c) HelveticaWidths(c - 32))
        End Function

        ''' <summary>Reads width, height and colour components from a JPEG's frame header; False if the bytes are no JPEG.</summary>
        Friend Shared Function ReadJpegSize(ByVal b As Byte(), ByRef width As Integer, ByRef height As Integer, ByRef components As Integer) As Boolean
            If b.Length < 4 OrElse b(0) <> &HFF OrElse b(1) <> &HD8 Then Return False
            Dim i = 2
            While i + 9 < b.Length
                If b(i) <> &HFF Then Return False
                Dim marker = b(i + 1)
                If marker = &HFF Then i += 1 : Continue While
                If marker >= &HC0 AndAlso marker <= &HCF AndAlso marker <> &HC4 AndAlso marker <> &HC8 AndAlso marker <> &HCC Then
                    height = b(i + 5) * 256 + b(i + 6)
                    width = b(i + 7) * 256 + b(i + 8)
                    components = b(i + 9)
                    Return True
                End If
                i += 2 + b(i + 2) * 256 + b(i + 3)
            End While
            Return False
        End Function

        ''' <summary>Collects one page's content stream and the images it draws.</summary>
        Friend Class PageWriter
            Friend ReadOnly Content As New StringBuilder
            Friend ReadOnly Images As New List(Of RepImageMM)

            Private Shared Function N(ByVal v As Double) As String
                Return Math.Round(v, 3).ToString("0.###", CultureInfo.InvariantCulture)
            End Function

            Private Shared Function Rgb(ByVal c As Color) As String
                Return N(c.R / 255) & " " & N(c.G / 255) & " " & N(c.B / 255)
            End Function

            Friend Sub Text(ByVal font As FontDef.StandardFont, ByVal sizeMM As Double, ByVal color As Color, ByVal x As Double, ByVal y As Double, ByVal bytes As Byte())
                Content.Append("BT /").Append(If(font = FontDef.StandardFont.Courier, "F2", "F1")).Append(" ").Append(N(Pt(sizeMM))).Append(" Tf ")
                Content.Append(Rgb(color)).Append(" rg ").Append(N(x)).Append(" ").Append(N(y)).Append(" Td (")
                For Each c In bytes
                    If c = 40 OrElse c = 41 OrElse c = 92 Then
                        Content.Append("\"c).Append(ChrW(c))
                    ElseIf c > 126 Then
                        Content.Append("\").Append(Convert.ToString(c, 8))
                    Else
                        Content.Append(ChrW(c))
                    End If
                Next
                Content.Append(") Tj ET").AppendLine()
            End Sub

            Friend Sub Rect(ByVal pen As PenProp, ByVal brush As BrushProp, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
                Content.Append("q ")
                If brush IsNot Nothing Then Content.Append(Rgb(brush.Color)).Append(" rg ")
                If pen IsNot Nothing Then Content.Append(Rgb(pen.Color)).Append(" RG ").Append(N(pen.Width)).Append(" w ")
                Content.Append(N(x)).Append(" ").Append(N(y)).Append(" ").Append(N(w)).Append(" ").Append(N(h)).Append(" re ")
                Content.Append(If(pen Is Nothing, "f", If(brush Is Nothing, "S", "B"))).Append(" Q").AppendLine()
            End Sub

            Friend Sub Line(ByVal pen As PenProp, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
                Content.Append("q ").Append(Rgb(pen.Color)).Append(" RG ").Append(N(pen.Width)).Append(" w ")
                Content.Append(N(x1)).Append(" ").Append(N(y1)).Append(" m ").Append(N(x2)).Append(" ").Append(N(y2)).Append(" l S Q").AppendLine()
            End Sub

            Friend Sub Image(ByVal img As RepImageMM, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
                Images.Add(img)
                Content.Append("q ").Append(N(w)).Append(" 0 0 ").Append(N(h)).Append(" ").Append(N(x)).Append(" ").Append(N(y))
                Content.Append(" cm /Im").Append(Images.Count).Append(" Do Q").AppendLine()
            End Sub
        End Class

        ''' <summary>Writes the report as PDF: catalog (1), page tree (2), fonts (3, 4), then each page with its content and images.</summary>
        Friend Sub Write(ByVal report As Report, ByVal output As Stream)
            Dim objects As New List(Of Byte())
            Dim ascii = Encoding.ASCII
            Dim kids As New StringBuilder
            objects.Add(Nothing) : objects.Add(Nothing)
            objects.Add(ascii.GetBytes("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"))
            objects.Add(ascii.GetBytes("<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>"))
            For Each page In report.Pages
                Dim pw As New PageWriter
                For Each item In page.Items
                    item.Item3.Write(pw, Pt(item.Item1), PageHeightPt - Pt(item.Item2))
                Next
                Dim pageNo = objects.Count + 1
                Dim xobjects As New StringBuilder
                For i = 0 To pw.Images.Count - 1
                    xobjects.Append(" /Im").Append(i + 1).Append(" ").Append(pageNo + 2 + i).Append(" 0 R")
                Next
                kids.Append(pageNo).Append(" 0 R ")
                objects.Add(ascii.GetBytes("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & PageWidthPt.ToString(CultureInfo.InvariantCulture) & " " &
                    PageHeightPt.ToString(CultureInfo.InvariantCulture) & "] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> /XObject <<" &
                    xobjects.ToString() & " >> >> /Contents " & (pageNo + 1) & " 0 R >>"))
                objects.Add(StreamObject("", ascii.GetBytes(pw.Content.ToString())))
                For Each img In pw.Images
                    ' Images are only ever embedded as JPEG through DCTDecode. A four-component
                    ' JPEG gets an inverted Decode array.
                    Dim space = If(img.Components = 1, "/DeviceGray", If(img.Components = 4, "/DeviceCMYK /Decode [1 0 1 0 1 0 1 0]", "/DeviceRGB"))
                    objects.Add(StreamObject("/Type /XObject /Subtype /Image /Width " & img.PixelWidth & " /Height " & img.PixelHeight &
                        " /ColorSpace " & space & " /BitsPerComponent 8 /Filter /DCTDecode ", img.Jpeg))
                Next
            Next
            objects(0) = ascii.GetBytes("<< /Type /Catalog /Pages 2 0 R >>")
            objects(1) = ascii.GetBytes("<< /Type /Pages /Kids [" & kids.ToString() & "] /Count " & report.Pages.Count & " >>")

            Dim offsets As New List(Of Long)
            Dim start = output.Position
            Dim put = Sub(s As String)
                          Dim b = ascii.GetBytes(s)
                          output.Write(b, 0, b.Length)
                      End Sub
            put("%PDF-1.4" & vbLf)
            output.Write({37, 226, 227, 207, 211, 10}, 0, 6)
            For i = 0 To objects.Count - 1
                offsets.Add(output.Position - start)
                put((i + 1) & " 0 obj" & vbLf)
                output.Write(objects(i), 0, objects(i).Length)
                put(vbLf & "endobj" & vbLf)
            Next
            Dim xref = output.Position - start
            put("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                put(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            put("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        End Sub

        Private Shared Function StreamObject(ByVal dict As String, ByVal data As Byte()) As Byte()
            Dim ms As New MemoryStream
            Dim head = Encoding.ASCII.GetBytes("<< " & dict & "/Length " & data.Length & " >>" & vbLf & "stream" & vbLf)
            ms.Write(head, 0, head.Length)
            ms.Write(data, 0, data.Length)
            Dim tail = Encoding.ASCII.GetBytes(vbLf & "endstream")
            ms.Write(tail, 0, tail.Length)
            Return ms.ToArray()
        End Function
    End Class

End Namespace
