' Generates, stamps and records the electronic invoice for the sale held in the ml dataset.
' generarxml backs up any earlier XML at the target path, runs the checks in ob, serializes mn and
' sends it to the stamping web service with the emitter's credentials, then saves the returned
' document. It reads the stamp attributes back from that file into mo, builds the stamp string in
' mx, and writes them to tbaVentaFE over connection mh for sale mq, optionally followed by a PDF.
' Most failures show a message box and call End, which ends the whole application instead of
' returning.
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Net
Imports XMLGenerador.Produccion


Namespace XMLGenerador
Partial Public Class CFDi32OleDB

    Public Sub generarxml(c As String)
        Dim rutaXml = New IO.DirectoryInfo(Application.StartupPath & "\..\..").FullName
        Dim rutaRespaldo = ""
        ng = True
        Dim xmlDoc As XmlDocument

        Dim consulta As String


        Try
            Try
                    ' A null or empty Serie falls to the name without a serie segment,
                    ' RFC-folio.xml.
                    If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Serie")) AndAlso ml.Tables("Venta").Rows(0).Item("Serie") <> "" Then
                        rutaXml = mz & ml.Tables("emisor").Rows(0).Item("rfc") & "-" + ml.Tables("Venta").Rows(0).Item("serie") + "-" + ml.Tables("Venta").Rows(0).Item("folio") & ".xml"
                        rutaRespaldo = rutaXml
                        If IO.File.Exists(rutaXml) Then
                            ' Each pass inserts another "(1)" before the extension until the name
                            ' is free, so X.xml becomes X(1).xml, then X(1)(1).xml. The old file
                            ' is then moved there so the new stamp can take the original name.
                            Do While IO.File.Exists(rutaRespaldo) : rutaRespaldo = Left(rutaRespaldo, rutaRespaldo.Length - 4) & "(" & "1" & ")" & ".xml" : Loop
                            IO.File.Move(rutaXml, rutaRespaldo)
                        End If
                    Else
                        rutaXml = mz & ml.Tables("emisor").Rows(0).Item("rfc") & "-" + ml.Tables("Venta").Rows(0).Item("folio") & ".xml"
                        rutaRespaldo = rutaXml
                        If IO.File.Exists(rutaXml) Then
                            Do While IO.File.Exists(rutaRespaldo) : rutaRespaldo = Left(rutaRespaldo, rutaRespaldo.Length - 4) & "(" & "1" & ")" & ".xml" : Loop
                            IO.File.Move(rutaXml, rutaRespaldo)
                        End If
                    End If
            Catch
                MsgBox("error al acceder rutaFE")
                End
            End Try

            Dim xmlCfdi As String
            Dim escritor As StringWriter
            Dim ns As XmlSerializerNamespaces
            Dim servicio As WSForcogsaService
            Dim authResult As wsAutenticarResponse
            Dim stamped As wsTimbradoResponse

            Try
                ob()
                ' ob is expected to leave nd empty when the data is valid. Any text in nd stops
                ' the program before anything is sent to the service.
                If nd <> "" Then MsgBox("Error en los siguientes datos " & nd) : End
            Catch ex As Exception
                MsgBox("Error en los datos " & nd & vbNewLine & ex.Message) : End
            End Try

            Dim serializer = New XmlSerializer(GetType(cfdv32.Comprobante))
            escritor = New StringWriter
            ns = New XmlSerializerNamespaces

            ns.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
            serializer.Serialize(escritor, mn, ns)
            xmlCfdi = escritor.ToString()
            escritor.Close()
            ' StringWriter writes a UTF-16 declaration, so the text of the declaration is
            ' rewritten to utf-8 before sending.
            xmlCfdi = Replace(xmlCfdi, "utf-16", "utf-8")

            servicio = New WSForcogsaService

            Try
                nh = ml.Tables("Emisor").Rows(0).Item("PACUsuario")
                ni = ml.Tables("Emisor").Rows(0).Item("PACPass")
            Catch ex As Exception
                MsgBox("Error al obtener usuario y contraseña de base de datos") : End
            End Try

            authResult = servicio.Autenticar(nh, ni)
            ' The token from Autenticar is only used for this one Timbrar call.
            stamped = servicio.Timbrar(xmlCfdi, authResult.token)

            If stamped.cfdi IsNot Nothing AndAlso stamped.cfdi.Trim().Length > 0 Then
                guardar_cadena(stamped.cfdi, rutaXml)
            Else
                MsgBox(stamped.mensaje & "  Codigo de error: " & stamped.codigo)
                ' On rejection the unstamped XML is kept under RFC-folio-Error.xml. This name
                ' never includes the serie, even when the success path does.
                guardar_cadena(xmlCfdi, mz & ml.Tables("emisor").Rows(0).Item("rfc") & "-" + ml.Tables("Venta").Rows(0).Item("folio") & "-" & "Error.xml")
                End
            End If
        Catch ex As Exception
            MsgBox("Error en timbrado " & ex.Message) : End
        End Try


        xmlDoc = New XmlDocument() '/////////////////////////cargar XML del disco 
        Try
            Try
                ' An XmlException only shows its message and lets execution continue with an empty
                ' document. The attribute reads below then fail and end the program.
                xmlDoc.Load(rutaXml)
            Catch errorDetalleXml As XmlException
                MsgBox(errorDetalleXml.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message) : End

        End Try
        Try
            ' The indexer takes the first tfd:TimbreFiscalDigital element under the Comprobante's
            ' last child node. If it is missing, the result is Nothing and the exception is caught
            ' below.
            mo.UUID = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("UUID").ToString()
            mo.FechaTimbrado = CDate(xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("FechaTimbrado").ToString())
            mo.noCertificadoSAT = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("noCertificadoSAT").ToString()
            mo.selloCFD = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloCFD").ToString()
            mo.selloSAT = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloSAT").ToString()
            mo.version = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("version").ToString()
            ' Format: ||version|UUID|FechaTimbrado|selloCFD|noCertificadoSAT||. The date text is
            ' written as yyyy-MM-ddTHH:mm:ss regardless of the machine's culture.
            mx = "||" & mo.version.ToString & "|" & mo.UUID.ToString & "|" & mo.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "|" & mo.selloCFD.ToString & "|" & mo.noCertificadoSAT.ToString & "||"
        Catch ex As Exception
            MsgBox("No se pudo obtener el timbre " & ex.Message) : End
        End Try
        Try
            ' An empty UUID means the service returned no usable stamp, so nothing is written to
            ' the database.
            If mo.UUID.ToString = "" Then MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.") : End
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
        End Try

        Try
            Dim qr As New QRCode
            qr.akd(
                "?re=" & ml.Tables("Emisor").Rows(0).Item("RFC") &
                "&rr=" & ml.Tables("Venta").Rows(0).Item("RFC") &
                "&tt=" & Format(ml.Tables("Venta").Rows(0).Item("Total"), "0000000000.000000") &
                "&id=" & mo.UUID.ToString(), rutaXml)
        Catch
        End Try

        ' IDVenta is concatenated into the SQL text, while every other value goes through a ?
        ' placeholder.
        consulta = "UPDATE tbaVentaFE SET CadenaOriginal = ?," &
        " SelloDigital = ?," &
        " UUID = ?," &
        " selloCFD = ?," &
        " noCertificadoSAT = ?," &
        " selloSAT = ?," &
        " FechaTimbrado = ?," &
        " Cancelado=0," &
        " FechaCancelacion=NULL" &
        " WHERE IDVenta = " & mq

        Try
            Using mh
                Dim command As OleDbCommand
                Try
                    command = New OleDbCommand(consulta, mh)
                    ' OleDb binds placeholders by position and ignores these names. The
                    ' AddWithValue calls must stay in the same order as the ? marks in consulta.
                    command.Parameters.AddWithValue("@CadenaOriginal", mx)
                    command.Parameters.AddWithValue("@SelloDigital", mo.selloCFD.ToString())
                    command.Parameters.AddWithValue("@UUID", mo.UUID.ToString())
                    command.Parameters.AddWithValue("@selloCFD", mo.selloCFD.ToString())
                    command.Parameters.AddWithValue("@noCertificadoSAT", mo.noCertificadoSAT.ToString())
                    command.Parameters.AddWithValue("@selloSAT", mo.selloSAT.ToString())
                    ' The stamp date is sent as eight digits, year then month then day, not as a
                    ' date value.
                    command.Parameters.AddWithValue("@FechaTimbrado", Format(mo.FechaTimbrado, "yyyyMMdd"))
                    command.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    Throw
                End Try


            End Using

            ' This check runs after the update has already been committed. A non-empty mv skips
            ' the PDF and the image cleanup.
            If mv <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbNewLine & mv, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Factura NO válida")
                Exit Sub
            End If
        Catch ex As Exception
            mh.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", vbCritical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        mh.Close()
        Try
            ' Only c = "0" produces a PDF. Any other value just stamps and records the invoice.
            If c = "0" Then
                PdfFactura.GenerarPdf(rutaXml, mx, ml, mo, True)
            End If

        Catch
        End Try
        Try
            ' Swaps the extension after the last dot, so RFC-A-12.xml becomes RFC-A-12.jpg. The
            ' loop keeps deleting until no file with that name remains.
            rutaXml = Left(rutaXml, InStrRev(rutaXml, ".")) & "jpg"
            Do While File.Exists(rutaXml)
                File.Delete(rutaXml)
            Loop
        Catch
        End Try

    End Sub


End Class
End Namespace
