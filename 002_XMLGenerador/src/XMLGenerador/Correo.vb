' Declares TipoEnvio, the kind of send EnvioCorreo receives. Module1 passes EnvioCorreo for sales,
' EnvioCorreoPagoCliente for payments and Taecel for BarcodeConsignacion.
Imports System.IO,System.Security.Cryptography,System.Text
Imports System.Data.OleDb,System.Data.SqlClient,System.Net.Mail
Imports System.Drawing.Imaging,BarcodeLib.Barcode
Imports System.Web.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Drawing.Printing
Imports System.IO.Compression
Imports Ionic.Zip

Namespace XMLGenerador
Partial Module Correo
    Public Enum TipoEnvio As ULong
        EnvioCorreo = 1
        EnvioCorreoPagoCliente = 2
        Taecel = 3
    End Enum

End Module
End Namespace
