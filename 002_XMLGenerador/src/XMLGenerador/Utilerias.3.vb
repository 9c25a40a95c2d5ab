' Utilerias keeps a cipher key field and CreaLog, which appends a DEBUG line to a named file in
' the program folder.
Imports System.IO
Imports System.Security.Cryptography

Namespace XMLGenerador
Partial Class Utilerias
    Private cadenaKey As String = "<ENCRYPTION_KEY>"        'Llave de encriptación

    Public Sub CreaLog(dtpFecha As DateTime, strArchivo As String, strDatos As String)
        Const ioMode As Long = 8

        Dim strLine As String
        Dim strRuta As String = My.Application.Info.DirectoryPath

        ' One leading CR or LF is dropped, and an empty strDatos throws here.
        If strDatos.ElementAt(0) = Chr(13) Or strDatos.ElementAt(0) = Chr(10) Then
            strDatos = strDatos.Substring(1, strDatos.Length - 1)
        End If

        strLine = dtpFecha + " " + strDatos
        strRuta = strRuta + "\" + strArchivo
        If File.Exists(strRuta) = False Then
            Dim sw As New StreamWriter(strRuta)
            sw.Close()
        End If
        ' Mode 8 is OpenMode.Append, so each call adds one line.
        FileSystem.FileOpen(1, strRuta, ioMode)

        FileSystem.PrintLine(1, "DEBUG(""" & strDatos & """)")
        FileSystem.FileClose(1)
    End Sub
End Class
End Namespace
