Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace XMLGenerador
''' <summary>
''' Writes the QR code (CBB) of a stamped CFDI. The text is encoded with QRCoder and saved as a JPEG
''' beside the XML, whose extension is replaced by "jpg" ("R-A-5.xml" gives "R-A-5.jpg"); the PDF
''' printers read the image from there. Every caller's method name leads to GeneraQR.
''' </summary>
Public Class QRCode
    Public Sub GeneraQR(ByVal texto As String, ByVal rutaXml As String)
        Dim rutaJpg As String = If(InStrRev(rutaXml, ".") > 0, Left(rutaXml, InStrRev(rutaXml, ".")), rutaXml & ".") & "jpg"
        Using generador As New Global.QRCoder.QRCodeGenerator, datos = generador.CreateQrCode(texto, Global.QRCoder.QRCodeGenerator.ECCLevel.M),
              codigo As New Global.QRCoder.QRCode(datos), imagen As Bitmap = codigo.GetGraphic(4), archivo As New FileStream(rutaJpg, FileMode.Create)
            imagen.Save(archivo, ImageFormat.Jpeg)
        End Using
    End Sub

    Public Sub akd(ByVal texto As String, ByVal rutaXml As String)
        GeneraQR(texto, rutaXml)
    End Sub

    Public Sub Save(ByVal texto As String, ByVal rutaXml As String)
        GeneraQR(texto, rutaXml)
    End Sub

    Public Sub ImprimirPDF(ByVal texto As String, ByVal rutaXml As String)
        GeneraQR(texto, rutaXml)
    End Sub
End Class
End Namespace
