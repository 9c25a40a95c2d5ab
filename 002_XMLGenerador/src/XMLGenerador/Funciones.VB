Imports System.ComponentModel.Composition.Hosting
Imports System.ComponentModel.Composition
Imports System.Xml, System.IO, System.Reflection, System.Runtime.Serialization.Formatters.Binary
Imports System.Data.OleDb, System.Data.SqlClient, SelectPdf
Imports System.Security.Cryptography, System.Text, BarcodeLib.Barcode
Imports ZenPrintLibrary
Imports System.Drawing.Printing

Namespace XMLGenerador

Partial Module Funciones

    Public Enum EstadoCFDi As ULong
        CFDi32SinError = 32800 '1000000000100000
    End Enum

    Public Enum EstadoDocumento As ULong
        Devuelta = 1000000000000000
        Duplicado = 100000000
        Traslado = 10
    End Enum

    Function ReadTxtFile(ByVal file As FileStream) As String
        Dim line As String
        Dim archivo As StreamReader

        archivo = New StreamReader(file)
        line = archivo.ReadLine()
        Return line
    End Function

    Function WriteTxtFile(ByVal file As FileStream, ByVal dt As DateTime) As Boolean
        Dim archivo As StreamWriter

        archivo = New StreamWriter(file)
        archivo.WriteLine(dt.ToLongTimeString)
        archivo.Close()

    End Function

End Module
End Namespace
