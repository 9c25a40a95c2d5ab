' Builds the final stamped CFDI 3.2 invoice XML for a sale and then its QR code text.
' ObtenerCadenaOriginalSAT first picks the output path from the sale and emitter rows in
' dsConfiguracion, moving any file already at that path aside. It then requires
' GenerarComplementoInfo to leave MensajeErrorComplemento empty. Next it attaches the stamp read
' from dsTimbres as the invoice complement, serializes oComprobante with SAT namespace prefixes
' and passes the text and path to EscribirDataImprimirFactura. Failures in these steps show a
' message and end the application, while QR failures are ignored.
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net.Mail
Imports XMLGenerador.cfdv32R
Imports System.ServiceModel
Imports XMLGenerador.TimbradoCFDiv32R
Imports QRCodeDemo
Imports System.Security.Cryptography
Imports XMLGenerador.cfdv32E
Imports XMLGenerador.SATCFDService
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Namespace XMLGenerador
Partial Public Class CFDi32
    ''' <summary>
    ''' Holds the sale data: row 0 of tables "Venta" and "emisor" supplies Serie, NoDoc, RFC and
    ''' Total, so it must be loaded before ObtenerCadenaOriginalSAT runs.
    ''' </summary>
    Private dsConfiguracion As DataSet
    ''' <summary>
    ''' Row 0 of table "fe" supplies the stamp fields; FechaTimbrado must be text that CDate can
    ''' parse, or the stamp block throws.
    ''' </summary>
    Private dsTimbres As DataSet
    Private oComprobante As cfdv32E.Comprobante
    Private tfdCFDI As TimbreFiscalDigital
    ''' <summary>
    ''' Joined directly to the file name with no separator added, so it should end with a path
    ''' separator for files to land inside that folder.
    ''' </summary>
    Private ReadOnly dirComprobantes As String
    ''' <summary>
    ''' A non-empty value after the complement step makes ObtenerCadenaOriginalSAT stop the
    ''' application.
    ''' </summary>
    Private MensajeErrorComplemento As String

    ' Sub para reemplazar los caracteres de tipo string
    Private Function ReplaceEspecialCharacters(ByVal c As String) As String
        ' Only indexes 0 to 2 of both arrays are filled and used, and each pair maps one character
        ' to its XML entity.
        Dim Buscara() As String
        Dim Reemplazoa() As String
        ReDim Buscara(3)
        ReDim Reemplazoa(3)
        Buscara(0) = "<" 'Esto será buscado para ser reemplazado
        Buscara(1) = ">"
        Buscara(2) = "'" 'comilla simple
        Reemplazoa(0) = "&lt;"
        Reemplazoa(1) = "&gt;"
        Reemplazoa(2) = "&apos;"

        Dim x As Integer
        For x = 0 To 2
            c = c.Replace(Buscara(x), Reemplazoa(x))
        Next

        'Quita dos espacios seguidos que no acepta el buzón fiscal
        While (c.Contains("  "))
            c = c.Replace("  ", " ")
        End While

        Return c
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: the path is chosen, the complement is checked, the stamp is
    ''' attached before serializing, and the QR text is built last against the same path.
    ''' </summary>
    Public Sub ObtenerCadenaOriginalSAT()

        ' This folder two levels above the startup path is the initial value of
        ' RutaCertificado.
        Dim RutaCertificado As String = New IO.DirectoryInfo(Application.StartupPath + "\..\..").FullName
        Dim RutaFacturaE As String = ""

        Dim dtconf As New DataSet

        Try
            Try
                'RUTA FE
                    If Not IsDBNull(dsConfiguracion.Tables("Venta").Rows(0).Item("Serie")) AndAlso dsConfiguracion.Tables("Venta").Rows(0).Item("Serie") <> "" Then
                        RutaCertificado = dirComprobantes & dsConfiguracion.Tables("emisor").Rows(0).Item("rfc") & "-" + dsConfiguracion.Tables("Venta").Rows(0).Item("serie") + "-" + dsConfiguracion.Tables("Venta").Rows(0).Item("NoDoc") & ".xml"
                        RutaFacturaE = RutaCertificado
                        If IO.File.Exists(RutaCertificado) Then
                            ' Adds "(1)" before the extension until the name is free, so X.xml
                            ' moves to X(1).xml, or to X(1)(1).xml if that exists too, keeping the
                            ' old file and freeing the path for the new one.
                            Do While IO.File.Exists(RutaFacturaE)
                                RutaFacturaE = Strings.Left(RutaFacturaE, RutaFacturaE.Length - 4) + "(1).xml"
                            Loop
                            File.Move(RutaCertificado, RutaFacturaE)
                        End If

                    Else
                        RutaCertificado = dirComprobantes & dsConfiguracion.Tables("emisor").Rows(0).Item("rfc") & "-" + dsConfiguracion.Tables("Venta").Rows(0).Item("NoDoc") & ".xml"
                        RutaFacturaE = RutaCertificado
                        If IO.File.Exists(RutaCertificado) Then
                            Do While IO.File.Exists(RutaFacturaE)
                                RutaFacturaE = Strings.Left(RutaFacturaE, RutaFacturaE.Length - 4) + "(1).xml"
                            Loop
                            File.Move(RutaCertificado, RutaFacturaE)
                        End If

                    End If
            Catch
                ' End stops the whole application, not just this method.
                MsgBox("error al acceder rutaFE")
                End
            End Try

            'Complemento
            Try
                GenerarComplementoInfo()
                If MensajeErrorComplemento <> "" Then
                    MsgBox("Error en los siguientes datos " & MensajeErrorComplemento)
                    End
                End If

            Catch ex As Exception
                MsgBox("Error en los datos " & MensajeErrorComplemento + vbNewLine + ex.Message)
                End
            End Try

            'Fin Complemento 

            Try
                ' Any failure in this block is passed on, so the invoice is not serialized and
                ' saved without the stamp element.
                oComprobante.Complemento = New XMLGenerador.cfdv32E.ComprobanteComplemento

                Dim serializerTFD As New XmlSerializer(GetType(TimbreFiscalDigital))
                Dim sb As StringBuilder = New StringBuilder()
                Dim tfdi As TimbreFiscalDigital = New TimbreFiscalDigital

                tfdi.UUID = dsTimbres.Tables("fe").Rows(0)("uuid").ToString
                tfdi.FechaTimbrado = CDate(dsTimbres.Tables("fe").Rows(0)("FechaTimbrado").ToString)
                tfdi.noCertificadoSAT = dsTimbres.Tables("fe").Rows(0)("nocertificadosat").ToString
                tfdi.selloCFD = dsTimbres.Tables("fe").Rows(0)("sellocfd").ToString
                tfdi.selloSAT = dsTimbres.Tables("fe").Rows(0)("sellosat").ToString

                Dim NameTFD As XmlSerializerNamespaces = New XmlSerializerNamespaces()
                NameTFD.Add("tfd", "http://www.sat.gob.mx/TimbreFiscalDigital")
                Dim xmlDoc As XmlDocument
                Dim elementos As XmlElement()
                ' Serializing to a string and reparsing it yields an XmlElement that the
                ' complement's Any array can hold.
                Using writer As StringWriter = New StringWriter(sb)
                    serializerTFD.Serialize(writer, tfdi, NameTFD)
                    writer.Close()
                End Using
                xmlDoc = New XmlDocument()
                xmlDoc.LoadXml(sb.ToString())
                ' XmlElement(1) creates a two-slot array, and only the first slot is set.
                elementos = New XmlElement(1) {}
                elementos(0) = xmlDoc.DocumentElement

                oComprobante.Complemento.Any = elementos
            Catch ex As Exception
                Throw

            End Try


            Dim serializer As New XmlSerializer(GetType(cfdv32E.Comprobante))

            Dim sw As New StringWriter
            Dim Name As XmlSerializerNamespaces = New XmlSerializerNamespaces()

            Name.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            Name.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")

            serializer.Serialize(sw, oComprobante, Name)

            Dim ss As String = sw.ToString

            sw.Close()
            ' A StringWriter holds UTF-16 text, so the serializer declares encoding="utf-16"; this
            ' relabels it utf-8, and any other "utf-16" text in the document is also replaced.
            Dim newString As String = Replace(ss, "utf-16", "utf-8")
            ' Gives the stamp's schemaLocation attribute the xsi prefix when the serializer writes
            ' it without one.
            newString = Replace(newString, "schemaLocation=""http://www.sat.gob.mx/TimbreFiscalDigital http://www.sat.gob.mx/TimbreFiscalDigital/TimbreFiscalDigital.xsd""", "xsi:schemaLocation=""http://www.sat.gob.mx/TimbreFiscalDigital http://www.sat.gob.mx/TimbreFiscalDigital/TimbreFiscalDigital.xsd""")

            EscribirDataImprimirFactura(newString, RutaCertificado)
        Catch ex As Exception
            MsgBox("Error en timbrado " & ex.Message)
            End
        End Try

        Try
            Dim qr As New QRCodeDemo.QRCode
            ' Builds a query string from issuer RFC, receiver RFC, total with six decimals (1160.5
            ' gives 1160.500000) and tfdCFDI.UUID. It reads the field tfdCFDI rather than the
            ' local tfdi, so that field must already be set. Errors here are swallowed, and the
            ' saved XML stays.
            qr.CodeText("?re=" & ReplaceEspecialCharacters(dsConfiguracion.Tables("Emisor").Rows(0).Item("RFC")) & "&rr=" & ReplaceEspecialCharacters(dsConfiguracion.Tables("Venta").Rows(0).Item("RFC")) & "&tt=" & Format(dsConfiguracion.Tables("Venta").Rows(0).Item("Total"), "#0.000000") & "&id=" & tfdCFDI.UUID.ToString, RutaCertificado)
        Catch
        End Try

    End Sub


End Class
End Namespace
