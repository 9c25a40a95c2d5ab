' Issues and cancels CFDI 3.2 invoices through a PAC web service, working from the shared fields
' (ds, dsComplemento, conn, venta and the rest), which must be filled before these methods run.
' cfdi32 picks the output path, calls ob, serializes comprobante32 to XML and has the service
' stamp it. It then saves and reloads the stamped file, copies the TimbreFiscalDigital attributes
' into tfd1 and writes them to tbaVentaFE, before handing off to QRCode and PdfFactura and
' deleting a matching .jpg. cancelarCFDI32Pac sends the certificate, key and UUID to the same
' service and marks the sale row by the reply. Most failures show a MsgBox and stop the whole
' process with End.
Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlTypes

Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Math
Imports System.Convert
Imports System.Net
Imports System.Net.Mail
Imports Reports.XMLGeneratorOptions
Imports System.ServiceModel

Namespace XMLGenerador
Partial Public Class CFDi32OleDB

    ''' <summary>
    ''' Shared by both PAC flows; it must already be open when they reach ExecuteNonQuery, and each
    ''' Using block over it disposes it when the block ends.
    ''' </summary>
    Dim conn As System.Data.OleDb.OleDbConnection

    ''' <summary>
    ''' Source of the "Venta" and "Emisor"/"emisor" tables read here; only row 0 of each is ever
    ''' used.
    ''' </summary>
    Dim ds As DataSet
    ''' <summary>
    ''' Only its "Cancelacion" table is read, for the UUID to cancel.
    ''' </summary>
    Dim dsComplemento As DataSet
    Dim comprobante32 As cfdv32.Comprobante
    ''' <summary>
    ''' Filled from the stamped XML in cfdi32 and then reused for the cadena, QR, database update
    ''' and PDF.
    ''' </summary>
    Dim tfd1 As TimbreFiscalDigital
    ''' <summary>
    ''' IDVenta of the row updated in tbaVentaFE; it is concatenated straight into the SQL text.
    ''' </summary>
    Dim venta As Long
    ''' <summary>
    ''' Checked only after the stamp is stored; a non-empty value skips the PDF and jpg steps.
    ''' </summary>
    Dim camposfaltantes As String
    Dim cadenatimbre As String
    ''' <summary>
    ''' Used as a plain prefix with no separator added, so it must end in a path separator or the
    ''' file name is joined onto the last folder name.
    ''' </summary>
    Private ReadOnly rutaFE As String
    ''' <summary>
    ''' Checked right after ob runs; any text in it ends the program before serializing.
    ''' </summary>
    Dim camposfaltantesComprobante As String
    ''' <summary>
    ''' Both PAC credentials are reloaded from the Emisor row before each authentication.
    ''' </summary>
    Dim UsuarioPac As String
    Dim ContrasenaPac As String

#Region "Generar CFDi"
    ''' <summary>
    ''' Only condpago "0" leads to PDF generation; the stamped XML is written to ruta whatever its
    ''' value.
    ''' </summary>
    Public Sub cfdi32(ByVal condpago As String)
        Dim ruta As String = (New DirectoryInfo(Application.StartupPath + "\..\..")).FullName
        Dim rutasecundaria As String = ""
        Dim ds2 As New DataSet
        Dim sql2 As String

        Try
            Try
                    ' DataRow.ToString turns a DBNull serie into "", so a missing serie takes the
                    ' shorter name.
                    If ds.Tables("Venta").Rows(0).Item("Serie").ToString <> "" Then

                        ruta = rutaFE & ds.Tables("emisor").Rows(0).Item("rfc") & "-" & ds.Tables("Venta").Rows(0).Item("serie") & "-" & ds.Tables("Venta").Rows(0).Item("folio") & ".xml"
                        rutasecundaria = ruta

                        If File.Exists(ruta) Then
                            Do While File.Exists(rutasecundaria)
                                ' An existing file is kept by renaming it, e.g. with rutaFE, RFC
                                ' "AAA", serie "A", folio 5 the old "AAA-A-5.xml" becomes
                                ' "AAA-A-5(1).xml", or "AAA-A-5(1)(1).xml" when that name is taken
                                ' too, freeing ruta for the new file.
                                rutasecundaria = Left(rutasecundaria, rutasecundaria.Length - 4) & "(1).xml"
                            Loop
                            File.Move(ruta, rutasecundaria)
                        End If
                    Else
                        ruta = rutaFE & ds.Tables("emisor").Rows(0).Item("rfc") & "-" & ds.Tables("Venta").Rows(0).Item("folio") & ".xml"
                        rutasecundaria = ruta

                        If File.Exists(ruta) Then
                            Do While File.Exists(rutasecundaria)
                                rutasecundaria = Left(rutasecundaria, rutasecundaria.Length - 4) & "(1).xml"
                            Loop
                            File.Move(ruta, rutasecundaria)
                        End If
                    End If
            Catch
                ' Any failure building the name or moving the old file ends the process rather
                ' than risk writing over it.
                MsgBox("error al acceder rutaFE")
                End
            End Try

            Try

                'CREAS EL COMPROBANTE
                Call ob()
                If camposfaltantesComprobante <> "" Then
                    MsgBox("Error en los siguientes datos " & camposfaltantesComprobante)
                    End
                End If
            Catch ex As Exception
                MsgBox("Error en los datos " & camposfaltantesComprobante & vbNewLine & ex.Message)
                End
            End Try

            ''''''SERIALIZAR LA CLASE PARA VOLVERLA XML

            Dim s As XmlSerializer = New XmlSerializer(GetType(cfdv32.Comprobante))
            Dim writer As StringWriter = New StringWriter()
            Dim ns As New XmlSerializerNamespaces
            ' Gives the serialized root the cfdi: prefix, which the later lookup of
            ' "cfdi:Comprobante" by qualified name depends on.
            ns.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")

            s.Serialize(writer, comprobante32, ns)

            ' Because the writer is a StringWriter, the XML declaration in this text names utf-16
            ' as its encoding.
            Dim us As String = writer.ToString()

            writer.Close()

            ''''''''TIMBRAR EN PAC
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidarCertificadoSSL)
            Dim credencial As ICredentials = New CredentialCache

            Dim client = New Produccion.WSForcogsaService()
            Try
                UsuarioPac = ds.Tables("Emisor").Rows(0).Item("PACUsuario")
                ContrasenaPac = ds.Tables("Emisor").Rows(0).Item("PACPass")
            Catch ex As Exception
                MsgBox("Error al obtener usuario y contraseña de base de datos")
                End
            End Try
            Dim auth As Produccion.wsAutenticarResponse
            Dim re As Produccion.wsTimbradoResponse

            auth = client.Autenticar(UsuarioPac, ContrasenaPac)
            ' The token from Autenticar authorizes this call; the whole serialized comprobante is
            ' sent as text.
            re = client.Timbrar(us, auth.token)

            Console.Write(re.cfdi)
            If re.cfdi IsNot Nothing AndAlso re.cfdi.Trim.Length > 0 Then
                ' The stamped CFDI returned by the service is stored at ruta, which is reloaded
                ' just below to read the stamp back.
                guardar_cadena(re.cfdi, ruta)
            Else
                MsgBox(re.mensaje & "  Codigo de error: " & re.codigo)
                End
            End If

        Catch ex As Exception
            ' This catch does not End, so control reaches the load below; if nothing was saved at
            ' ruta the load fails and the process ends there.
            MsgBox("Error en timbrado")
        End Try
        Dim xmlDoc As New XmlDocument()

        Try
            Try
                xmlDoc.Load(ruta)
            Catch ex As XmlException
                ' A malformed file only shows the message here; the empty document then makes the
                ' stamp lookup below fail and end the process.
                MsgBox(ex.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try
        Try
            ' Each lookup takes the root Comprobante element, its last child node, and that node's
            ' first child named tfd:TimbreFiscalDigital; if that element is absent the indexer
            ' yields Nothing and the resulting exception ends the process.
            tfd1.UUID = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("UUID").ToString
            tfd1.FechaTimbrado = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("FechaTimbrado").ToString
            tfd1.noCertificadoSAT = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("noCertificadoSAT").ToString
            tfd1.selloCFD = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloCFD").ToString
            tfd1.selloSAT = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloSAT").ToString
            tfd1.version = xmlDoc("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("version").ToString

            ' Builds "||version|UUID|FechaTimbrado|selloCFD|noCertificadoSAT||" from the stamp, for
            ' example "||v|u|f|s|n||" with the five stamp values in that order.
            cadenatimbre = "||" & tfd1.version.ToString & "|" & tfd1.UUID.ToString & "|" & tfd1.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "|" & tfd1.selloCFD.ToString & "|" & tfd1.noCertificadoSAT.ToString & "||"
        Catch ex As Exception
            MsgBox("No se pudo obtener el timbre " & ex.Message)
            End
        End Try
        Try
            ' A stamp element with no UUID attribute gives "", which stops the process before
            ' anything is written to the database.
            If tfd1.UUID.ToString = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
        End Try
        '''CREAR CODIGO QR PARA IMPRIMIR PDF'''
        Try
            ' The QR text carries re as the issuer RFC, rr as the receiver RFC, tt as the total
            ' and id as the UUID; failures here are ignored so the database update still runs.
            Dim qrc As QRCode = New QRCode
            ' The total goes into the QR text with ten integer digits and six decimals, e.g.
            ' 1160.5 becomes "0000001160.500000".
            qrc.ImprimirPDF("?re=" & ds.Tables("Emisor").Rows(0).Item("RFC") & "&rr=" & ds.Tables("Venta").Rows(0).Item("RFC") & "&tt=" & Format(ds.Tables("Venta").Rows(0).Item("Total"), "0000000000.000000") & "&id=" & tfd1.UUID.ToString, ruta)

        Catch
        End Try

        ' OleDb binds ? placeholders by position, not by name, so the parameters below must be
        ' added in this same order; FechaTimbrado goes in inline as eight digits yyyyMMdd, and
        ' Cancelado and FechaCancelacion are reset for a fresh stamp.
        sql2 = "UPDATE tbaVentaFE SET CadenaOriginal =?, SelloDigital =?, UUID=?, selloCFD=?, noCertificadoSAT=?, selloSAT=?, FechaTimbrado='" & Format(tfd1.FechaTimbrado, "yyyyMMdd") & "', Cancelado=0, FechaCancelacion=NULL WHERE IDVenta = " & venta

        Try
            Using conn
                Try
                    Dim cmd2 As New OleDbCommand(sql2, conn)
                    ' CadenaOriginal receives the stamp string built above, and both SelloDigital
                    ' and selloCFD receive selloCFD.
                    cmd2.Parameters.AddWithValue("@CadenaOriginal", If(cadenatimbre, ""))
                    cmd2.Parameters.AddWithValue("@SelloDigital", tfd1.selloCFD.ToString)
                    cmd2.Parameters.AddWithValue("@UUID", tfd1.UUID.ToString)
                    cmd2.Parameters.AddWithValue("@selloCFD", tfd1.selloCFD.ToString)
                    cmd2.Parameters.AddWithValue("@noCertificadoSAT", tfd1.noCertificadoSAT.ToString)
                    cmd2.Parameters.AddWithValue("@selloSAT", tfd1.selloSAT.ToString)
                    cmd2.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    ' Rethrowing sends control to the outer catch, which closes conn and ends the
                    ' process.
                    Throw
                End Try
            End Using

            ' The stamp is already stored by now, so missing fields only stop the PDF and jpg
            ' steps, not the update.
            If camposfaltantes <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbNewLine & camposfaltantes, MsgBoxStyle.Information, "Factura NO válida")
                Exit Sub
            End If
        Catch ex As Exception
            conn.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        conn.Close()

        Try

            ' Every branch below makes the same GenerarPdf call, so CondPago does not change the
            ' output; any condpago other than "0" skips the PDF, and PDF errors are ignored.
            If condpago = "0" Then
                If IsDBNull(ds.Tables("Venta").Rows(0).Item("CondPago")) = False Then
                    If ds.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                        Call PdfFactura.GenerarPdf(ruta, cadenatimbre, ds, tfd1, True)
                    Else
                        Call PdfFactura.GenerarPdf(ruta, cadenatimbre, ds, tfd1, True)
                    End If
                Else
                    Call PdfFactura.GenerarPdf(ruta, cadenatimbre, ds, tfd1, True)
                End If
            End If

        Catch
        End Try

        Try
            ' Keeps everything up to and including the last dot and appends jpg, e.g.
            ' "AAA-A-5.xml" becomes "AAA-A-5.jpg", then deletes that file if present.
            ruta = Left(ruta, InStrRev(ruta, ".", , CompareMethod.Binary)) & "jpg"
            While File.Exists(ruta)
                File.Delete(ruta)
            End While
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Returns True only when the TLS handshake reported no policy errors.
    ''' </summary>
    Public Shared Function ValidarCertificadoSSL(ByVal sender As Object, ByVal aCertificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function


    ''' <summary>
    ''' Only removes CR+LF pairs; a lone CR or LF stays, e.g. "ab" &amp; vbNewLine &amp; "cd"
    ''' returns "abcd". No URL encoding is done, and the return type is implicit Object.
    ''' </summary>
    Public Function UrlEncode(tstr As String)
        tstr = tstr.Replace(vbNewLine, "")

        Return tstr
    End Function
#End Region

#Region "Cancelar CFDi"
    ''' <summary>
    ''' Cancels nothing; it only shows a message.
    ''' </summary>
    Public Sub cancelarCFDI32()

        MsgBox("ya no esta habilitada la comunicacion con este pac")

    End Sub

    Public Sub cancelarCFDI32Pac()

        Dim mensajeProceso As String = ""
        Dim cerCER As Byte()
        Dim cerKEY As Byte()
        ' New String(1) makes two slots; only index 0 gets the UUID, and the second stays Nothing.
        Dim Folio As String() = New String(1) {}
        Dim sql2 As String = ""
        Dim operacion As Boolean = False
        Dim FechaCancel As DateTime
        Dim FechaEvento As String

        Try

            ' Certificate and key are read from the file paths stored in the Emisor row; any read
            ' error, or a missing Cancelacion UUID, ends the process.
            cerCER = codificar_bytes(File.Open(ds.Tables("emisor").Rows(0).Item("Certificado"), FileMode.Open))

            cerKEY = codificar_bytes(File.Open(ds.Tables("emisor").Rows(0).Item("CertificadoLlavePrivada"), FileMode.Open))

            Folio(0) = dsComplemento.Tables("Cancelacion").Rows(0).Item("UUID")
        Catch ex As Exception
            MsgBox("Error al leer Certificados " + vbNewLine + ex.Message)
            End
        End Try

        ' Date.Today has a midnight time, so FechaEvento always ends in T00:00:00 once the space
        ' becomes the T separator.
        FechaCancel = Date.Today
        FechaEvento = FechaCancel.ToString("yyyy-MM-dd HH:mm:ss").Replace(" "c, "T"c)


        ''''''''''''''''''''''Cancelar en el pac''''''''''''''''''''''

        System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidarCertificadoSSL)
        Dim credencial As ICredentials = New CredentialCache
        Dim client = New Produccion.WSForcogsaService()

        Try
            UsuarioPac = ds.Tables("Emisor").Rows(0).Item("PACUsuario")
            ContrasenaPac = ds.Tables("Emisor").Rows(0).Item("PACPass")
        Catch ex As Exception
            MsgBox("Error al obtener usuario y contraseña de base de datos")
            End
        End Try
        Dim auth As Produccion.wsAutenticarResponse
        ' This call is outside any Try, so an authentication failure propagates to the caller
        ' instead of showing a MsgBox.
        auth = client.Autenticar(UsuarioPac, ContrasenaPac)
        Try
            Dim Respuestas As Produccion.wsCancelacionResponse = client.Cancelacion_1(ds.Tables("Emisor").Rows(0).Item("RFC"), FechaEvento, Folio, cerCER, cerKEY, ds.Tables("emisor").Rows(0).Item("CertificadoPassword"), auth.token)
            If Not Respuestas.folios Is Nothing Then
                Dim folioRespuesta As Produccion.folio
                folioRespuesta = Respuestas.folios(0)
                ' Status "201" or "202" counts as a successful cancellation; any other status
                ' keeps operacion False, and the row is reset below.
                If folioRespuesta.estatusUUID = "201" Or folioRespuesta.estatusUUID = "202" Then
                    operacion = True
                End If
                mensajeProceso = "uuid=" + folioRespuesta.uuid + ",estatus=" + folioRespuesta.estatusUUID + ",msg=" + folioRespuesta.mensaje
            Else
                ' With no folios in the reply, the row is marked not cancelled with
                ' FechaCancelacion '19000101' and the process ends after the message.
                mensajeProceso = Respuestas.mensaje + vbNewLine + Respuestas.codEstatus.ToString()
                Try
                    Using conn
                        Try
                            Dim cmd2 As New OleDbCommand("UPDATE tbaVentaFE SET Cancelado=0, FechaCancelacion='19000101' WHERE IDVenta = " & venta, conn)
                            cmd2.ExecuteNonQuery()

                        Catch exup As Exception
                            MsgBox(exup.Message.ToString)
                        End Try
                    End Using

                Catch exup As Exception

                    conn.Close()
                    End
                End Try
                MsgBox(mensajeProceso)
                End
            End If
            Dim rutadocalterno As String
            rutadocalterno = (New DirectoryInfo(Application.StartupPath + "\..\..")).FullName
            Try
                ' The acuse file name uses NoDoc, not folio as in cfdi32; any error saving it is
                ' ignored so the status update still runs.
                If ds.Tables("Venta").Rows(0).Item("Serie") = "" Then
                    rutadocalterno = rutaFE & ds.Tables("Emisor").Rows(0).Item("RFC") & ("-" + ds.Tables("Venta").Rows(0).Item("NoDoc")) & "-AcuseCancelacion.txt"
                Else
                    rutadocalterno = rutaFE & ds.Tables("Emisor").Rows(0).Item("RFC") & ("-" + ds.Tables("Venta").Rows(0).Item("Serie") + "-" + ds.Tables("Venta").Rows(0).Item("NoDoc")) & "-AcuseCancelacion.txt"
                End If

                guardar_cadena(Respuestas.acuse, rutadocalterno)
            Catch
            End Try

            MsgBox(mensajeProceso)
        Catch ex As Exception
            MsgBox("Error al Cancelar" + vbNewLine + ex.Message)
            End
        End Try
        If operacion Then
            ' Cancelado=-1 marks the row cancelled, and FechaCancelacion stores the same midnight
            ' event text sent to the service.
            sql2 = "UPDATE tbaVentaFE SET Cancelado=-1, FechaCancelacion='" & FechaEvento & "' WHERE IDVenta = " & venta
            Try
                Using conn
                    Try
                        Dim cmd2 As New OleDbCommand(sql2, conn)
                        cmd2.ExecuteNonQuery()
                    Catch ex2 As Exception
                        MsgBox(ex2.Message.ToString)
                    End Try
                End Using
            Catch ex3 As Exception
                conn.Close()
                MsgBox("Error al actualizar datos en VISUAL CAJA 3D", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
                End
            End Try
        Else
            Try
                Using conn
                    Try
                        ' Reached when the service did not confirm the cancellation; the row goes
                        ' back to not cancelled with the '19000101' placeholder date.
                        Dim cmd2 As New OleDbCommand("UPDATE tbaVentaFE SET Cancelado=0, FechaCancelacion='19000101' WHERE IDVenta = " & venta, conn)
                        cmd2.ExecuteNonQuery()
                    Catch ex2 As Exception
                        MsgBox(ex2.Message.ToString)
                    End Try
                End Using
            Catch ex3 As Exception
                conn.Close()
                End
            End Try
        End If

        conn.Close()
    End Sub



#End Region

    ''' <summary>
    ''' Reads the certificate file named in the Emisor row and returns its raw DER bytes as Base64
    ''' text, typed as Object; a read failure ends the process.
    ''' </summary>
    Public Function extraerCertificado() As Object

        Try
            Dim cert As X509Certificate = X509Certificate.CreateFromCertFile(ds.Tables("emisor").Rows(0).Item("Certificado"))
            Dim serie As String = (StrReverse(Encoding.ASCII.GetString(cert.GetSerialNumber())))

            Dim derString As String = Convert.ToBase64String(cert.GetRawCertData)
            extraerCertificado = derString

        Catch exError As Exception
            MsgBox("Error el leer certificado" & vbNewLine & exError.Message)
            End
        End Try

    End Function

    ''' <summary>
    ''' Despite its name, takes a file path, loads that XML and returns it re-serialized as a
    ''' string.
    ''' </summary>
    Private Function ConvertToXMLfromString(ByVal path As String) As String
        Dim dom As XmlDocument = New XmlDocument()

        Try
            dom.Load(path)

        Catch exp As XmlException
            ' An XmlException only goes to the console and writing goes on with whatever dom
            ' holds; other load errors, such as a missing file, reach the caller.
            Console.WriteLine(exp.Message)

        End Try

        Dim stringWriter As StringWriter = New StringWriter()
        Dim xmlTextWriter As XmlTextWriter = New XmlTextWriter(stringWriter)

        dom.WriteTo(xmlTextWriter)

        Return stringWriter.ToString()
    End Function

End Class
End Namespace
