' Stamps a sale as an electronic invoice through a web service, stores the stamp data, and can
' later cancel or check that stamp. GeneraXML serializes cfd with the cfdi and xsi prefixes,
' authenticates with the credentials in the Emisor row and sends the XML for stamping. It then
' reloads the saved file to read the TimbreFiscalDigital attributes, builds a QR image, inserts a
' tbaVentaFE row and may produce a PDF. Cancela sends the stored UUID with certificate and key
' bytes and marks tbaVentaFE from the reply. The methods read row 0 of tables in the shared
' DataSets, database steps need CNN open, and many failures show a message and stop the
' application with End.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data.SqlClient
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data
Imports XMLGenerador.wsFac

Namespace XMLGenerador
Partial Public Class CFDi32
    ''' <summary>
    ''' Shared connection for the tbaVentaFE insert and updates; it must already be open, because
    ''' ExecuteNonQuery is called on it without opening it.
    ''' </summary>
    Dim CNN As SqlConnection
    ''' <summary>
    ''' Datos supplies the Venta and Emisor tables, and datosFE the FE table that holds the stored
    ''' UUID; every read uses row 0.
    ''' </summary>
    Dim Datos, datosFE As DataSet
    ''' <summary>
    ''' Serialized as it stands by GeneraXML, so it must be fully built before the XML is produced.
    ''' </summary>
    Dim cfd As XMLGenerador.cfdv32E.Comprobante 'tipo comprobante del addenda
    Dim idVenta As Long
    ''' <summary>
    ''' Checked only after the tbaVentaFE insert; when it is non-empty, GeneraXML stops before the
    ''' PDF and jpg steps.
    ''' </summary>
    Dim Faltantes As String
    ''' <summary>
    ''' Built from the stamp attributes in GeneraXML and passed to both the database insert and the
    ''' PDF.
    ''' </summary>
    Dim cadenaorigina As String
    ''' <summary>
    ''' Joined directly to the file name with no separator, so it needs a trailing path separator.
    ''' </summary>
    ReadOnly RutaFE As String
    ''' <summary>
    ''' Checked right after ej runs; any text here ends the application before anything is stamped.
    ''' </summary>
    Dim datosFaltantes As String
    Dim PACUsuario As String
    Dim PACPass As String
    ''' <summary>
    ''' Renglones only decides whether a PDF is produced; a PDF is made only when it equals "0".
    ''' </summary>
    Public Sub GeneraXML(ByVal Renglones As String)
        ' Overwritten in both branches below, and a failure there ends the program, so this
        ' starting value never reaches a later step.
        Dim NombreXML As String = New System.IO.DirectoryInfo(System.Windows.Forms.Application.StartupPath & "\..\..").FullName
        Dim NombreXMLbase As String = ""
        Dim Configs As New DataSet
        Try
            'verificar si movió el XML talvez porque lo revisó en una sesion anterior
            Try
                    ' A non-empty Serie adds a segment to the name: "RFC-Serie-NoDoc.xml" instead
                    ' of "RFC-NoDoc.xml".
                    If Datos.Tables("Venta").Rows(0)("Serie").ToString <> "" Then
                        'verificar si ya el archivo fue movido que no cree otro
                        NombreXML = RutaFE & Datos.Tables("emisor").Rows(0)("rfc") & "-" & Datos.Tables("Venta").Rows(0)("serie") & "-" & Datos.Tables("Venta").Rows(0)("NoDoc") & ".xml"
                        NombreXMLbase = NombreXML
                        ' An existing file at the target name is renamed aside so the new stamped
                        ' XML can take the plain name.
                        If File.Exists(NombreXML) Then
                            While File.Exists(NombreXMLbase)
                                ' Drops ".xml" and appends "(1).xml" until the name is free, so
                                ' "R-A-15.xml" becomes "R-A-15(1).xml", then "R-A-15(1)(1).xml" if
                                ' that one also exists.
                                NombreXMLbase = Left(NombreXMLbase, NombreXMLbase.Length - 4) & "(1).xml"
                            End While
                            File.Move(NombreXML, NombreXMLbase)
                        End If
                    Else
                        NombreXML = RutaFE & Datos.Tables("emisor").Rows(0)("rfc") & "-" & Datos.Tables("Venta").Rows(0)("NoDoc") & ".xml"
                        NombreXMLbase = NombreXML
                        If File.Exists(NombreXML) Then
                            While File.Exists(NombreXMLbase)
                                NombreXMLbase = Left(NombreXMLbase, NombreXMLbase.Length - 4) & "(1).xml"
                            End While
                            File.Move(NombreXML, NombreXMLbase)
                        End If
                    End If
            Catch
                MsgBox("error al acceder rutaFE")
                End
            End Try

            Dim sw As StringWriter
            Dim ns As XmlSerializerNamespaces
            Try
                ' Runs before serialization; any exception or any text left in datosFaltantes ends
                ' the program.
                Call ej()
                If Me.datosFaltantes <> "" Then
                    MsgBox("Error en los siguientes datos " & Me.datosFaltantes)
                    End
                End If
            Catch ex As Exception
                MsgBox("Error en los datos " & Me.datosFaltantes & vbCrLf & ex.Message)
                End
            End Try
            '---------Genera el documento XML
            Dim xsSubmit As New XmlSerializer(GetType(cfdv32E.Comprobante))
            sw = New StringWriter()
            ns = New XmlSerializerNamespaces()
            ' Binds the cfdi prefix to the SAT CFD version 3 namespace, so the root serializes as
            ' cfdi:Comprobante, which the XML read below expects.
            ns.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
            xsSubmit.Serialize(sw, cfd, ns)
            Dim xml As String = sw.ToString()
            sw.Close()
            '--------Ajuste al WebService
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf dw
            Dim cred As New System.Net.CredentialCache
            'consumir el ws
            Dim Timbrar As New Produccion.WSForcogsaService

            '---------Lee datos de configuración
            Try
                PACUsuario = Datos.Tables("Emisor").Rows(0)("PACUsuario")
                PACPass = Datos.Tables("Emisor").Rows(0)("PACPass")
            Catch ex As Exception
                MsgBox("Error al obtener usuario y contraseña de base de datos")
                End
            End Try

            ' The token from Autenticar must be obtained before the stamping call, which needs it.
            Dim auth As Produccion.wsAutenticarResponse = Timbrar.Autenticar(PACUsuario, PACPass)
            '--------Fin autenticacion
            '--------Timbrado
            Dim lol As Produccion.wsTimbradoResponse = Timbrar.Timbrar(xml, auth.token)
            Console.Write(lol.cfdi)
            '-------Fin timbrado
            If Not lol.cfdi Is Nothing AndAlso lol.cfdi.Trim().Length > 0 Then
                ef(lol.cfdi, NombreXML)
            Else
                MsgBox(lol.mensaje + "  Codigo de error: " + CStr(lol.codigo))
                End
            End If
        Catch ex As Exception
            MsgBox("Error en timbrado")
        End Try
        '------
        '---Leer xml para obtener datos de timbre
        Dim docxml As New XmlDocument()

        ' An XmlException only shows its message and leaves docxml empty; the attribute reads
        ' below then throw and end the program.
        Try
            docxml.Load(NombreXML)
        Catch xmlex As XmlException
            MsgBox(xmlex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try

        Try
            ' The stamp is looked for under the last child node of cfdi:Comprobante, so it must
            ' sit in the last child of the root.
            TimbreFiscal.UUID = docxml("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("UUID").ToString
            TimbreFiscal.FechaTimbrado = CDate(docxml("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("FechaTimbrado").ToString)
            TimbreFiscal.noCertificadoSAT = docxml("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("noCertificadoSAT").ToString
            TimbreFiscal.selloCFD = docxml("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloCFD").ToString
            TimbreFiscal.selloSAT = docxml("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloSAT").ToString
            TimbreFiscal.version = docxml("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("version").ToString
            ' Stamp chain in the form "||version|UUID|FechaTimbrado|selloCFD|noCertificadoSAT||",
            ' with the date as "yyyy-MM-ddTHH:mm:ss".
            cadenaorigina = "||" & TimbreFiscal.version.ToString & "|" & TimbreFiscal.UUID.ToString & "|" & TimbreFiscal.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "|" & TimbreFiscal.selloCFD.ToString & "|" & TimbreFiscal.noCertificadoSAT.ToString & "||"

        Catch ex As Exception
            MsgBox("No se pudo obtener el timbre " & ex.Message)
            End
        End Try

        '--------Compruebo si se creo la factura electronica
        Try
            ' An empty UUID ends the program; an exception here only shows the message and
            ' execution goes on.
            If TimbreFiscal.UUID.ToString = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
        End Try
        '-------Genero QR para validar la fact electronica----
        Try
            Dim fe As New QRCode
            ' Query string with re, rr, tt and id. tt has ten integer digits and six decimals, so
            ' a total of 1160 becomes "0000001160.000000".
            fe.GeneraQR("?re=" & eo(CStr(Datos.Tables("Emisor").Rows(0)("RFC"))) & "&rr=" & eo(CStr(Datos.Tables("Venta").Rows(0)("RFC"))) & "&tt=" & Format(Datos.Tables("Venta").Rows(0)("Total"), "0000000000.000000") & "&id=" & TimbreFiscal.UUID.ToString, NombreXML)
        Catch
        End Try
        '--------
        '----actualizo CadenaOriginal y SelloDigital es los detalles 
        ' Actualiza datos en base de datos
        Dim strSQL As String = "insert into tbaVentaFE (CadenaOriginal,SelloDigital,UUID,selloCFD,noCertificadoSAT,selloSAT,FechaTimbrado,Cancelado,FechaCancelacion,IDVenta,Version,Serie,Folio) values(@CadenaOriginal, @SelloDigital, @UUID, @selloCFD, @noCertificadoSAT, @selloSAT, @FechaTimbrado, 0, NULL, @IDVenta, '3.2', @Serie, @Folio)"
        Try
            ' Using disposes CNN when the block ends; the later Close calls act on that same
            ' object.
            Using CNN
                Try
                    Dim cmd As New SqlCommand(strSQL, CNN)
                    cmd.Parameters.AddWithValue("@CadenaOriginal", If(cadenaorigina, ""))
                    ' SelloDigital and selloCFD both receive the CFD seal taken from the stamp.
                    cmd.Parameters.AddWithValue("@SelloDigital", TimbreFiscal.selloCFD.ToString)
                    cmd.Parameters.AddWithValue("@UUID", TimbreFiscal.UUID.ToString)
                    cmd.Parameters.AddWithValue("@selloCFD", TimbreFiscal.selloCFD.ToString)
                    cmd.Parameters.AddWithValue("@noCertificadoSAT", TimbreFiscal.noCertificadoSAT.ToString)
                    cmd.Parameters.AddWithValue("@selloSAT", TimbreFiscal.selloSAT.ToString)
                    ' The stamp time is sent as text in the form yyyyMMdd HH:mm:ss rather than as
                    ' a DateTime value.
                    cmd.Parameters.AddWithValue("@FechaTimbrado", Format(TimbreFiscal.FechaTimbrado, "yyyyMMdd HH:mm:ss"))
                    cmd.Parameters.AddWithValue("@IDVenta", idVenta)
                    cmd.Parameters.AddWithValue("@Serie", Datos.Tables("Venta").Rows(0)("Serie").ToString)
                    cmd.Parameters.AddWithValue("@Folio", Datos.Tables("Venta").Rows(0)("Nodoc").ToString)
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    ' Rethrowing sends the error to the outer catch, which closes CNN and ends the
                    ' program.
                    Throw
                End Try
            End Using
            If Faltantes <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbCrLf & Faltantes, vbInformation, "Factura NO válida")
                Exit Sub
            End If
        Catch ex As Exception
            CNN.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", vbCritical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        CNN.Close()
        'obtiene el pdf
        Try
            ' Each CondPago branch calls GenerarPdf with the same arguments, so only Renglones
            ' affects whether a PDF is made.
            If Renglones = "0" Then
                If Not IsDBNull(Datos.Tables("Venta").Rows(0)("CondPago")) Then
                    If Datos.Tables("Venta").Rows(0)("CondPago") = "D" Then
                        PdfFactura.GenerarPdf(NombreXML, cadenaorigina, Datos, TimbreFiscal, True)
                    Else
                        PdfFactura.GenerarPdf(NombreXML, cadenaorigina, Datos, TimbreFiscal, True)
                    End If
                Else
                    PdfFactura.GenerarPdf(NombreXML, cadenaorigina, Datos, TimbreFiscal, True)
                End If
            End If
        Catch
        End Try
        Try
            'borro el jpg si se creó
            NombreXML = Left(NombreXML, InStrRev(NombreXML, ".", , CompareMethod.Binary)) & "jpg"
            Do While File.Exists(NombreXML)
                File.Delete(NombreXML)
            Loop
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when sslPolicyErrors is None, so the default certificate check decides
    ''' each connection.
    ''' </summary>
    Public Shared Function dw(ByVal sender As Object, ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
    ''' <summary>
    ''' Returns the input with CRLF pairs removed, typed as Object; a Nothing input throws on
    ''' Replace.
    ''' </summary>
    Public Function DeSerialize(ByVal cadena As String) As Object
        cadena = cadena.Replace(vbCrLf, "")
        Return cadena
    End Function
    Public Sub Timbra()
        MsgBox("ya no esta habilitada la comunicacion con este pac")
    End Sub
    Public Sub Cancela()
        Dim respuesta As String = ""
        Dim pfx As Byte()
        Dim key As Byte()
        ' UUIDs(1) has two slots; only index 0 is filled, and index 1 stays Nothing when the array
        ' is sent.
        Dim UUIDs(1) As String
        Dim test As String = ""
        Dim estatus As Boolean = False
        Try
            ' Certificado and CertificadoLlavePrivada hold file paths; ei receives each opened
            ' stream, and any failure here ends the program.
            pfx = ei(System.IO.File.Open(Datos.Tables("emisor").Rows(0)("Certificado"), FileMode.Open))
            key = ei(System.IO.File.Open(Datos.Tables("emisor").Rows(0)("CertificadoLlavePrivada"), FileMode.Open))
            UUIDs(0) = datosFE.Tables("FE").Rows(0)("UUID")
        Catch ex As Exception
            MsgBox("Error al leer Certificados " & vbCrLf & ex.Message)
            End
        End Try
        ' Today has a midnight time, so fecha becomes "yyyy-MM-ddT00:00:00" and fechabd becomes
        ' "yyyyMMdd 00:00:00".
        Dim today As DateTime = System.DateTime.Today
        Dim fecha As String = today.ToString("yyyy-MM-dd HH:mm:ss").Replace(" "c, "T"c)
        Dim fechabd As String = today.ToString("yyyyMMdd HH:mm:ss")
        Dim cred As New System.Net.CredentialCache
        'consumir el wsf
        Dim Timbrar As New Produccion.WSForcogsaService
        Try
            PACUsuario = Datos.Tables("Emisor").Rows(0)("PACUsuario")
            PACPass = Datos.Tables("Emisor").Rows(0)("PACPass")
        Catch ex As Exception
            MsgBox("Error al obtener usuario y contraseña de base de datos")
            End
        End Try
        Dim auth As Produccion.wsAutenticarResponse = Timbrar.Autenticar(PACUsuario, PACPass)
        Dim rfcmoral As String = ""
        Dim passc As String = ""
        ' Records the step being run, so the error message at the end of this Try names it.
        Dim ini As String = ""
        Try
            ini = "certpass"
            passc = Datos.Tables("emisor").Rows(0)("CertificadoPassword")
            ini = "rfc"
            rfcmoral = Datos.Tables("Emisor").Rows(0)("RFC")
            ini = "resp"
            Dim respuest As Produccion.wsCancelacionResponse = Timbrar.Cancelacion_1(rfcmoral, fecha, UUIDs, pfx, key, passc, auth.token)
            ' With no folios, the row is reset, the message is shown and the program ends. With an
            ' empty folios array this block is skipped, so estatus stays False.
            If respuest.folios Is Nothing OrElse respuest.folios.Length > 0 Then
                If Not respuest.folios Is Nothing Then
                    Dim fol As Produccion.folio = respuest.folios(0)
                    ' Only status codes "201" and "202" on the first folio count as a
                    ' cancellation; the reply text is shown either way.
                    If (fol.estatusUUID = "201") Or (fol.estatusUUID = "202") Then
                        estatus = True
                    End If
                    respuesta = "uuid=" & fol.uuid & ",estatus=" & fol.estatusUUID & ",msg=" & fol.mensaje
                Else
                    respuesta = respuest.mensaje & vbCrLf & respuest.codEstatus.ToString
                    '************* Actualiza datos en base de datos la no cancelacion***********
                    Try
                        Using CNN
                            Try
                                ' Cancelado=0 with the date '19000101' marks the sale as not
                                ' cancelled.
                                Dim cmd As New SqlCommand("UPDATE tbaVentaFE SET Cancelado=0, FechaCancelacion='19000101' WHERE IDVenta = @IDVenta and UUID=@UUID", CNN)
                                cmd.Parameters.AddWithValue("@IDVenta", idVenta)
                                cmd.Parameters.AddWithValue("@UUID", UUIDs(0).ToString)
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(ex.Message.ToString)
                            End Try
                        End Using
                    Catch ex As Exception
                        CNN.Close()
                        End
                    End Try
                    MsgBox(respuesta & vbCrLf & "1")
                    End
                End If
            End If

            Dim RutaAcuse As String = New System.IO.DirectoryInfo(System.Windows.Forms.Application.StartupPath & "\..\..").FullName
            Try
                ' The acknowledgement goes to "RFC-NoDoc-AcuseCancelacion.txt", or to
                ' "RFC-Serie-NoDoc-AcuseCancelacion.txt" when Serie is set; a failure while saving
                ' it is ignored.
                If Datos.Tables("Venta").Rows(0)("Serie") = "" Then
                    RutaAcuse = RutaFE & Datos.Tables("Emisor").Rows(0)("RFC") & "-" + Datos.Tables("Venta").Rows(0)("NoDoc") & "-" & "AcuseCancelacion.txt"
                Else
                    RutaAcuse = RutaFE & Datos.Tables("Emisor").Rows(0)("RFC") & "-" + Datos.Tables("Venta").Rows(0)("Serie") + "-" + Datos.Tables("Venta").Rows(0)("NoDoc") & "-" & "AcuseCancelacion.txt"
                End If
                ef(respuest.acuse, RutaAcuse)
            Catch
            End Try

            MsgBox(respuesta)
        Catch ex As Exception
            MsgBox("Error al Cancelar" & vbCrLf & ex.Message & vbCrLf & ini)
            End
        End Try
        '----------Proceso de actualizacion del estatus
        If estatus Then
            'actualizar en tabla tbaVentaFE
            Dim strSQL As String = "UPDATE tbaVentaFE SET Cancelado=-1, FechaCancelacion=@FechaCancelacion WHERE IDVenta = @IDVenta and UUID=@UUID"
            Try
                Using CNN
                    Try
                        Dim cmd As New SqlCommand(strSQL, CNN)
                        cmd.Parameters.AddWithValue("@FechaCancelacion", fechabd)
                        cmd.Parameters.AddWithValue("@IDVenta", idVenta)
                        cmd.Parameters.AddWithValue("@UUID", UUIDs(0).ToString)
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        MsgBox(ex.Message.ToString)
                    End Try
                End Using
            Catch ex As Exception
                CNN.Close()
                MsgBox("Error al actualizar datos en VISUAL CAJA 3D", vbCritical, "VISUAL CAJA 3D - XMLGen")
                End
            End Try
        Else
            Try
                Using CNN
                    Try
                        Dim cmd As New SqlCommand("UPDATE tbaVentaFE SET Cancelado=0, FechaCancelacion='19000101' WHERE IDVenta = @IDVenta and UUID=@UUID", CNN)
                        cmd.Parameters.AddWithValue("@IDVenta", idVenta)
                        cmd.Parameters.AddWithValue("@UUID", UUIDs(0).ToString)
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        MsgBox(ex.Message.ToString)
                    End Try
                End Using
            Catch ex As Exception
                CNN.Close()
                End
            End Try
        End If
        CNN.Close()
    End Sub
    ''' <summary>
    ''' Always returns the boxed value 0.
    ''' </summary>
    Public Function Consulta() As Object
        Dim valor As Object = 0
        Return valor
    End Function
    Public Sub VerificarTimbrado()
        Try
            ' Builds the same re/rr/tt/id query used for the QR image, but takes the UUID from
            ' datosFE, and shows the Estado that the SAT CFDI query service returns.
            Dim reemplazos As String = "?re=" & eo(CStr(Datos.Tables("Emisor").Rows(0)("RFC"))) & "&rr=" & eo(CStr(Datos.Tables("Venta").Rows(0)("RFC"))) & "&tt=" & Format(Datos.Tables("Venta").Rows(0)("Total"), "0000000000.000000") & "&id=" & datosFE.Tables("fe").Rows(0)("UUID")
            Dim validacion As New XMLGenerador.ConsultaCFDI.ConsultaCFDIServiceClient
            Dim aa As New SAT.Services.ConsultaCFDIService.Acuse
            aa = validacion.Consulta(reemplazos)
            MsgBox(aa.Estado)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A malformed file is only reported to the console, so the text of the empty document is
    ''' returned.
    ''' </summary>
    Private Function DeSerialize2(ByVal xmlfile As String) As String
        'Instantiate XmlDocument and load XML from file.
        Dim doc As New XmlDocument()
        Try
            doc.Load(xmlfile)
        Catch xmlex As XmlException
            System.Console.WriteLine(xmlex.Message)
        End Try
        Dim sw As StringWriter = New StringWriter()
        Dim xw As XmlTextWriter = New XmlTextWriter(sw)
        doc.WriteTo(xw)
        Return sw.ToString()
    End Function
    ''' <summary>
    ''' Returns the whole text of conexion.txt in the startup folder; a missing or unreadable file
    ''' ends the program.
    ''' </summary>
    Private Function ObtenConexion() As String
        Dim Conex As String = Nothing
        Dim AppPath As String = New System.IO.DirectoryInfo(System.Windows.Forms.Application.StartupPath).FullName
        Try
            Dim ArchConex As String = AppPath & "\conexion.txt"
            With My.Computer.FileSystem
                If (.FileExists(ArchConex)) Then
                    Conex = .ReadAllText(ArchConex)
                Else
                    MsgBox("No existe archivo de conexion", vbCritical)
                    End
                End If
            End With
        Catch ex As Exception
            MsgBox("No existe archivo de conexion", vbCritical)
            End
        End Try
        Return Conex
    End Function
End Class
End Namespace
