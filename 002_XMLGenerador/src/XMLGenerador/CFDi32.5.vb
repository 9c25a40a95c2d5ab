' Helpers for the CFDi32 class that normalize spaces in the cs DataSet, save an XML string to
' disk, validate and recover an XOR-encoded string, and read a file stream into bytes. Only eg
' depends on another method, using eh's check digit.
Imports System.Xml
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports ServicioSAT.Factura
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports SW.TimbreFiscal

Namespace XMLGenerador
Partial Public Class CFDi32


    ''' <summary>
    ''' Trims each cell and collapses runs of spaces to one. Tables with a Descripcion2 column are
    ''' skipped, and a failing cell is ignored.
    ''' </summary>
    Public Sub ee()
        Try


            For t = 0 To cs.Tables.Count - 1

                For r = 0 To cs.Tables(t).Rows.Count - 1
                    For iK1 = 0 To cs.Tables(t).Columns.Count - 1

                        Try

                            If cs.Tables(t).Columns.Contains("Descripcion2") Then Continue For

                            cs.Tables(t).Rows(r)(iK1) = Trim(cs.Tables(t).Rows(r)(iK1))

                            While cs.Tables(t).Rows(r)(iK1).ToString.Contains("  ") = True
                                cs.Tables(t).Rows(r)(iK1) = cs.Tables(t).Rows(r)(iK1).ToString.Replace("  ", " ")
                            End While

                        Catch : End Try

                    Next
                Next
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the parser message on malformed XML; other exceptions, such as write failures,
    ''' propagate.
    ''' </summary>
    Private Function ef(ByVal OString As String, ByVal iPath As String) As String
        Dim oXmlDoc As New XmlDocument

        Try

            oXmlDoc.LoadXml(OString)
            oXmlDoc.Save(iPath)

        Catch ex As XmlException
            Console.WriteLine(ex.Message)
            Return ex.Message
        End Try

        ' This is returned only when the XML was parsed and saved.
        Return "Se guardo"
    End Function


    Private Function eg(ByVal iStr As String) As String
        On Error Resume Next
        Dim iLinea As Long
        Dim iValString As String
        iLinea = Len(iStr)
        ' The first character is skipped; the rest are each XORed with 137.
        For [iN] = 2 To iLinea
            iValString = iValString & Chr((Asc(Mid(iStr, CInt([iN]), 1)) Xor 137))
        Next [iN]
        ' Valid only if the last decoded character matches eh's check digit for the rest, which is
        ' then returned without it.
        If iValString = eh(Left(iValString, Len(iValString) - 1)) Then
            eg = Left(iValString, Len(iValString) - 1)
        Else
            eg = ""
        End If
    End Function

    Private Function eh(ByVal lsKey As String) As String
        Dim ikey As Long
        Dim ifin As Long
        Dim mKey As String
        Dim ConVal As Long
        ConVal = 0
        ifin = Len(lsKey)
        For ikey = 1 To ifin
            ' For AB: 65+1 then 66+0, total 132, so eh returns AB1.
            ConVal = ConVal + Asc(Mid(lsKey, CInt(ikey), 1)) + Len(lsKey) - ikey
        Next ikey
        mKey = lsKey & Left(Trim(Str(ConVal)), 1)
        Return mKey
    End Function
    Private Function ei(ByVal archivo As System.IO.FileStream) As Byte()
        Try


            ' Get the file's length.
            Dim length As Integer = CInt(archivo.Length)

            ' Create an array to hold the bytes.
            Dim bytes() As Byte = New Byte(length - 1) {}

            Dim read As Integer

            ' Loop until the whole file is read into the array.
            Dim offset As Integer = 0
            Do
                ' Read may return fewer bytes than asked, so offset advances until the array is
                ' full or the stream ends.
                read = archivo.Read(bytes, offset, length - offset)
                ' If we reached the end of the file, stop reading.
                If read <= 0 Then
                    Exit Do
                End If

                ' Continue.
                offset += read
            Loop

            ' Return the array.
            Return bytes

        Finally
            ' The caller's stream is closed here even when reading fails.
            archivo.Close()
        End Try
    End Function

End Class
End Namespace
