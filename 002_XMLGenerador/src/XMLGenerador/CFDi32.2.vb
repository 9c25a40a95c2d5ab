' Facturar turns the prepared voucher into a stamped invoice and runs the steps in a fixed order.
' It picks the XML file name from the Emisor and Venta rows and moves any existing file aside. It
' then serializes cu, authenticates against the stamping web service and sends the XML with the
' returned token. It reloads the stamped file, checks its serie and folio, and reads the timbre
' fields into cv. After that it builds the df string, the QR text and a tbaVentaFE row, and may
' make a PDF. Most failures show a message box and then terminate the whole process with End.
Option Explicit On
Imports XMLGenerador.cfdv32E
Imports XMLGenerador.wsFac
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net

Namespace XMLGenerador
Partial Public Class CFDi32


    Public Sub Facturar(ByVal c As String)
        Dim rutaXml As String = System.Windows.Forms.Application.StartupPath & "\..\.."
        rutaXml = New System.IO.DirectoryInfo(rutaXml).FullName
        Dim rutaRespaldo As String = ""

        Dim datos As New DataSet

        Try

            Try

                    ' An empty Serie takes the branch without the series segment, so names are
                    ' rfc-serie-Nodoc.xml or rfc-Nodoc.xml, both prefixed by dh.
                    If cs.Tables("Venta").Rows(0)("Serie").ToString <> "" Then
                        rutaXml = dh & cs.Tables("emisor").Rows(0)("rfc") & "-" + cs.Tables("Venta").Rows(0)("serie") + "-" + cs.Tables("Venta").Rows(0)("Nodoc") & ".xml"
                        rutaRespaldo = rutaXml

                        If System.IO.File.Exists(rutaXml) Then

                            ' "(1)" is appended before ".xml" until the name is free, so X.xml
                            ' becomes X(1).xml, then X(1)(1).xml. The old file is moved there,
                            ' leaving rutaXml free for the new stamped file.
                            Do Until System.IO.File.Exists(rutaRespaldo) = False
                                rutaRespaldo = Left(rutaRespaldo, rutaRespaldo.Length - 4) & "(1).xml"
                            Loop

                            System.IO.File.Move(rutaXml, rutaRespaldo)
                        End If
                    Else
                        rutaXml = dh & cs.Tables("emisor").Rows(0)("rfc") & "-" + cs.Tables("Venta").Rows(0)("Nodoc") & ".xml"
                        rutaRespaldo = rutaXml
                        If System.IO.File.Exists(rutaXml) Then

                            Do Until System.IO.File.Exists(rutaRespaldo) = False
                                rutaRespaldo = Left(rutaRespaldo, rutaRespaldo.Length - 4) & "(1).xml"
                            Loop

                            System.IO.File.Move(rutaXml, rutaRespaldo)
                        End If
                    End If

            Catch
                ' Any failure building the path, including a missing table, row or column,
                ' terminates the process here.
                MsgBox("error al acceder rutaFE")
                End
            End Try


            Dim xmlTexto As String
            Dim escritor As StringWriter
            Dim espacios As XmlSerializerNamespaces

            Try
                ' ej runs before serialization. A non-empty dl afterwards, or any exception, stops
                ' the program before anything is sent.
                ej()
                If dl <> "" Then
                    MsgBox("Error en los siguientes datos " & dl)
                    End
                End If
            Catch ex As Exception
                MsgBox("Error en los datos " & dl & vbNewLine & ex.Message)
                End
            End Try

            Dim serializador As XmlSerializer = New XmlSerializer(GetType(cfdv32E.Comprobante))
            escritor = New StringWriter()
            espacios = New XmlSerializerNamespaces()
            ' The cfdi and xsi prefixes are registered so the serialized root is written as
            ' cfdi:Comprobante. The checks further down look up elements by that prefixed name.
            espacios.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            espacios.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
            serializador.Serialize(escritor, cu, espacios)
            xmlTexto = escritor.ToString()
            escritor.Close()

            ' A StringWriter makes the serializer declare utf-16 in the XML header. The replace
            ' changes that declaration to utf-8 before the text is sent.
            xmlTexto = Replace(xmlTexto, "utf-16", "utf-8")

            Dim autenticacion As XMLGenerador.Produccion.wsAutenticarResponse
            Dim timbrado As XMLGenerador.Produccion.wsTimbradoResponse

            ' ServicePointManager is process-wide, so dw decides certificate acceptance for every
            ' HTTPS call made after this point, not only the stamping calls.
            ServicePointManager.ServerCertificateValidationCallback = AddressOf dw

            Dim credenciales As New CredentialCache

            Dim servicio As New XMLGenerador.Produccion.WSForcogsaService

            Try
                ' dq and dr must be set before Autenticar, which receives them as its arguments.
                dq = cs.Tables("Emisor").Rows(0)("PACUsuario")
                dr = cs.Tables("Emisor").Rows(0)("PACPass")
            Catch ex As Exception
                MsgBox("Error al obtener usuario y contraseña de Formas digitales en la base de datos ")
                End
            End Try


            ' Timbrar needs the token from Autenticar, so the two calls must stay in this order. A
            ' thrown exception in either call goes to the outer catch and ends the program.
            autenticacion = servicio.Autenticar(dq, dr)
            timbrado = servicio.Timbrar(xmlTexto, autenticacion.token)


            ' Stamping counts as successful only when cfdi has non-blank text. rutaXml is then
            ' handed to ef with the stamped text, and the same path is loaded further down.
            If Not timbrado.cfdi Is Nothing AndAlso timbrado.cfdi.Trim.Length > 0 Then
                ef(timbrado.cfdi, rutaXml)
            Else
                MsgBox(timbrado.mensaje & "  Codigo de error: " & timbrado.codigo)
                ' The error files are named rfc-NoDoc without the series, unlike the success path.
                ' The .txt file holds the current df and the .xml file holds the unstamped text.
                Using sw As StreamWriter = File.CreateText(dh & cs.Tables("emisor").Rows(0)("rfc") & "-" + cs.Tables("Venta").Rows(0)("NoDoc") & "-Error.txt")
                    sw.WriteLine("cadena original")
                    sw.WriteLine(df)
                    sw.Close()
                End Using
                ef(xmlTexto, dh & cs.Tables("emisor").Rows(0)("rfc") & "-" + cs.Tables("Venta").Rows(0)("NoDoc") & "-Error.xml")
                End
            End If

        Catch ex As Exception
            MsgBox("Error en timbrado " & ex.Message)
            End
        End Try

        Dim xmlComprobante As XmlDocument = New XmlDocument
        Try
            Try
                ' An XmlException only shows a message and leaves the document empty. The lookups
                ' below then fail and end the program through their catch.
                xmlComprobante.Load(rutaXml)
            Catch ex As XmlException
                MsgBox(ex.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try

        Try

            Dim folio As String = ""
            ' GetAttribute returns an empty string for a missing attribute, so a file without
            ' serie still passes when the Venta serie is empty.
            Dim serie As String = CType(xmlComprobante.Item("cfdi:Comprobante"), XmlElement).GetAttribute("serie").ToString
            folio = CType(xmlComprobante.Item("cfdi:Comprobante"), XmlElement).GetAttribute("folio").ToString

            If serie = cs.Tables("Venta").Rows(0).Item("serie").ToString Then
                If folio <> cs.Tables("Venta").Rows(0).Item("Nodoc").ToString Then
                    MsgBox("Hubo un error en la facturacion intenta nuevamente en unos momentos" & vbNewLine & _
                       "Si continua el error comuniquese con su distribuidor" & vbNewLine & " Error obtener folio xml")
                    End
                End If
            Else
                MsgBox("Hubo un error en la facturacion intenta nuevamente en unos momentos" & vbNewLine & _
                       "Si continua el error comuniquese con su distribuidor" & vbNewLine & " Error obtener serie xml")
                End
            End If

        Catch ex As Exception
            MsgBox("Hubo un error en la facturacion intenta nuevamente en unos momentos" & vbNewLine & _
                   "Si continua el error comuniquese con su distribuidor " & vbNewLine & ex.Message)
            End
        End Try

        Try

            ' The timbre is looked for only inside the last child of cfdi:Comprobante. If it is
            ' not there, the cast yields Nothing and the catch ends the program.
            cv.UUID = CType(xmlComprobante.Item("cfdi:Comprobante").LastChild.Item("tfd:TimbreFiscalDigital"), XmlElement).GetAttribute("UUID").ToString
            cv.FechaTimbrado = CType(xmlComprobante.Item("cfdi:Comprobante").LastChild.Item("tfd:TimbreFiscalDigital"), XmlElement).GetAttribute("FechaTimbrado").ToString
            cv.noCertificadoSAT = CType(xmlComprobante.Item("cfdi:Comprobante").LastChild.Item("tfd:TimbreFiscalDigital"), XmlElement).GetAttribute("noCertificadoSAT").ToString
            cv.selloCFD = CType(xmlComprobante.Item("cfdi:Comprobante").LastChild.Item("tfd:TimbreFiscalDigital"), XmlElement).GetAttribute("selloCFD").ToString
            cv.selloSAT = CType(xmlComprobante.Item("cfdi:Comprobante").LastChild.Item("tfd:TimbreFiscalDigital"), XmlElement).GetAttribute("selloSAT").ToString
            cv.version = CType(xmlComprobante.Item("cfdi:Comprobante").LastChild.Item("tfd:TimbreFiscalDigital"), XmlElement).GetAttribute("version").ToString

            ' df has the form ||version|UUID|FechaTimbrado|selloCFD|noCertificadoSAT||, with the
            ' date written as yyyy-MM-ddTHH:mm:ss in the invariant culture.
            df = "||" _
                & cv.version.ToString & "|" _
                & cv.UUID.ToString & "|" _
                & cv.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "|" _
                & cv.selloCFD.ToString & "|" _
                & cv.noCertificadoSAT.ToString & "||"

        Catch ex As Exception
            MsgBox("No se pudo obtener el timbre " & ex.Message)
            End
        End Try

        Try
            If cv.UUID.ToString = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
        End Try

        Try
            Dim codigoQR As QRCode = New QRCode()
            ' The total uses ten integer and six decimal digits, so 1160.5 becomes
            ' 0000001160.500000. Any failure in QR generation is ignored.
            codigoQR.akd("?re=" & eo(cs.Tables("Emisor").Rows(0)("RFC")) _
                    & "&rr=" & eo(cs.Tables("Venta").Rows(0)("RFC")) _
                    & "&tt=" & Format(cs.Tables("Venta").Rows(0)("Total"), "0000000000.000000") _
                    & "&id=" & cv.UUID.ToString, rutaXml)
        Catch

        End Try

        ' Cancelado is fixed at 0, FechaCancelacion at NULL and Version at '3.2'. Both
        ' SelloDigital and selloCFD are filled from cv.selloCFD.
        Dim consulta As String = "insert into tbaVentaFE " & _
                           "(CadenaOriginal,SelloDigital,UUID,selloCFD,noCertificadoSAT,selloSAT,FechaTimbrado,Cancelado,FechaCancelacion,IDVenta,Version,Serie,Folio) " & _
                           "values(@CadenaOriginal, @SelloDigital, @UUID, @selloCFD, @noCertificadoSAT, @selloSAT, @FechaTimbrado, 0, NULL, @IDVenta, '3.2', @Serie, @Folio)"

        Try

            Using co
                Try
                    Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(consulta, co)
                    comando.Parameters.AddWithValue("@CadenaOriginal", If(df, ""))
                    comando.Parameters.AddWithValue("@SelloDigital", cv.selloCFD.ToString)
                    comando.Parameters.AddWithValue("@UUID", cv.UUID.ToString)
                    comando.Parameters.AddWithValue("@selloCFD", cv.selloCFD.ToString)
                    comando.Parameters.AddWithValue("@noCertificadoSAT", cv.noCertificadoSAT.ToString)
                    comando.Parameters.AddWithValue("@selloSAT", cv.selloSAT.ToString)
                    ' FechaTimbrado is passed as text in yyyyMMdd HH:mm:ss form rather than as a
                    ' date parameter.
                    comando.Parameters.AddWithValue("@FechaTimbrado", Format(cv.FechaTimbrado, "yyyyMMdd HH:mm:ss"))
                    comando.Parameters.AddWithValue("@IDVenta", cy)
                    comando.Parameters.AddWithValue("@Serie", cs.Tables("Venta").Rows(0)("Serie").ToString)
                    comando.Parameters.AddWithValue("@Folio", cs.Tables("Venta").Rows(0)("Nodoc").ToString)
                    comando.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    ' Rethrowing sends the failure to the outer catch, which closes co and
                    ' terminates the program.
                    Throw
                End Try
            End Using

            ' dd is checked only after the row is inserted. A non-empty dd therefore leaves the
            ' stored record in place but skips the PDF and the .jpg cleanup.
            If dd <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbNewLine & dd, vbInformation, "Factura NO válida")
                Exit Sub
            End If

        Catch ex As Exception
            co.Close()

            MsgBox("Error al Actualizar la Cadena y Sello Original", vbCritical + vbOKOnly, "VISUAL CAJA 3D - XMLGen")
            End
        End Try

        co.Close()

        Try

            If c = "0" Then
                ' A PDF is produced only when c is "0", and its errors are swallowed.
                PdfFactura.GenerarPdf(rutaXml, df, cs, cv, False)
            End If

        Catch
        End Try

        Try
            ' InStrRev finds the last dot, so X.xml becomes X.jpg. That file is then deleted, and
            ' the loop repeats while the file still exists.
            rutaXml = Left(rutaXml, InStrRev(rutaXml, ".")) & "jpg"

            Do While System.IO.File.Exists(rutaXml)
                System.IO.File.Delete(rutaXml)
            Loop
        Catch
        End Try

    End Sub


End Class
End Namespace
