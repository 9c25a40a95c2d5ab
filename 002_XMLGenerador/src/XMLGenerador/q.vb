' Reads the certificate paths from tbaSistema, checks the key pair with Chilkat, and writes the
' certificate's subject field, validity dates and serial text back to tbaSistema. Also emails
' sale, payment or consignment documents with their PDF and XML files, using SMTP settings from
' tbaSis. Connection strings come from Cnx.cfg in the folder above the application, or from a
' registry value, and PuntoVenta can rewrite that stored text so later CadenaConexion calls
' change. Also zips and unzips backup files. Most failures show a message box, and several paths
' call End, which ends the whole application instead of returning.
Namespace XMLGenerador
Module q

    ''' <summary>
    ''' Runs as a fixed sequence. It loads the first tbaSistema row, lets acu end the application
    ''' unless the certificate usage check passes, and lets act end it unless the private key
    ''' matches. It then parses the certificate file itself and stores the derived values with an
    ''' UPDATE. Later steps read the values set by earlier ones.
    ''' </summary>
    Public Function MostrarCertificado() As Long
        ' Parametros de salida del certificado
        Dim certificado As String
        Dim archivoCertificado As String
        Dim fechainicio As DateTime
        Dim fechafin As DateTime

        ' Carga de los datos del certificado
        Dim cnxlocal As String
        ' The same connection serves the Fill below and the UPDATE at the end. Fill opens and
        ' closes it on its own, so it is closed again when the Using block reuses it.
        Dim cl As SqlClient.SqlConnection = Nothing
        Dim queryString As String
        Dim da As SqlClient.SqlDataAdapter
        Dim dtDatos As New DataTable
        Dim query As String
        Try

            cnxlocal = CadenaConexion(False)
            cl = New SqlClient.SqlConnection(cnxlocal)
            queryString = "Select Top 1 Certificado,CertificadoLlavePrivada,CertificadoPassword From tbaSistema"
            da = New SqlClient.SqlDataAdapter(queryString, cl)
            ' If Fill fails, the message is shown and dtDatos stays empty. The row read below then
            ' fails and exits the function.
            da.Fill(dtDatos) 'Aquí se llena el DataTable con la respuesta del servidor

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try
        Dim str As String = ""

        ' Verificar si el certificado es FIEL
        Try
            ' This only checks that a tbaSistema row exists. Without one the function exits. MostrarCertificado
            ' never assigns its result, so it always returns 0.
            archivoCertificado = dtDatos.Rows(0).Item("Certificado")
        Catch ex As Exception
            MsgBox("No se Puede Encontrar el Certificado", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "XMLGen")
            Exit Function
        End Try
        ' The Certificado column holds a file path. acu returns True only for one usage value, and
        ' any other value stops the application through End.
        If acu(dtDatos.Rows(0).Item("Certificado")) = False Then
            MsgBox("Ha seleccionado una FIEL y esto es inválido", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.Information, "Cancelado...")
            End
        End If

        ' verificar si el certificado valido
        Try
            ' act receives the certificate path, the private key path and the password. It returns
            ' False only when the key cannot be imported, and that case ends here. A key that does
            ' not match the certificate ends the application inside act.
            If act(dtDatos.Rows(0).Item("Certificado"), dtDatos.Rows(0).Item("CertificadoLlavePrivada"), dtDatos.Rows(0).Item("CertificadoPassword")) = False Then
                End
            End If
        Catch ex As Exception
            MsgBox("Ocurrio un problema en el certificado ")
            End
        End Try

        ' Extraer datos del certificado
        Try
            ' If this or a later step throws, the UPDATE below still runs with whatever values
            ' were reached: default DateTime values for dates not yet read, and "" through If()
            ' for a name still Nothing.
            Dim newCertificado As New System.Security.Cryptography.X509Certificates.X509Certificate2(archivoCertificado)
            Dim i As Integer
            Dim Arr() As String

            certificado = newCertificado.Subject
            fechainicio = newCertificado.NotBefore
            fechafin = newCertificado.NotAfter
            ' SerialNumber is a hex string, and each pair of digits becomes one character. For
            ' example "3330" splits into "33" and "30", giving Chr(51) & Chr(48) = "30".
            str = ""

            ' Cadena leida del certificado, esta es Hexadecimal
            For i = 1 To Len(newCertificado.SerialNumber) Step 2
                str = str & Chr(Convert.ToInt64(Mid(newCertificado.SerialNumber, i, 2), 16))
            Next
            ' Splitting the subject on "=" puts the value of the sixth attribute at index 5,
            ' followed by ", next key". For "A=1, B=2, C=3, D=4, E=5, F=6", Arr(5) is "6", and
            ' cutting at the comma leaves "6". With fewer than six pieces the loop never reaches
            ' index 5, and certificado keeps the whole subject.
            Arr = Split(certificado, "=")
            For i = 0 To UBound(Arr)

                If i = 5 Then
                    certificado = Arr(i)
                    certificado = Split(certificado, ",")(0)
                    Dim Encriptacion As Encriptacion = New Encriptacion()
                    certificado = Encriptacion.oh(certificado)
                End If
            Next

        Catch ex As Exception

            MsgBox("Error al leer datos certificado " & ex.Message)

        End Try


        ' The statement has no WHERE clause, so it updates every row of tbaSistema. The dates are
        ' sent as "yyyyMMdd HH:mm:ss" text, and SQL Server converts them to the column type.
        query = "UPDATE tbaSistema SET CertificadoVigenciaInicio = @Inicio, CertificadoVigenciaFin = @Fin, CertificadoNombre = @Nombre, CertificadoSerie = @Serie"
        Try
            ' Using disposes cl when the block ends, so this connection object cannot be opened
            ' again afterwards.
            Using cl

                Dim cmd As New SqlClient.SqlCommand(query, cl)
                cmd.Parameters.AddWithValue("@Inicio", Format(fechainicio, "yyyyMMdd HH:mm:ss"))
                cmd.Parameters.AddWithValue("@Fin", Format(fechafin, "yyyyMMdd HH:mm:ss"))
                cmd.Parameters.AddWithValue("@Nombre", If(certificado, ""))
                cmd.Parameters.AddWithValue("@Serie", If(str, ""))
                cl.Open()
                cmd.ExecuteNonQuery()
                cl.Close()

            End Using
        Catch ex As Exception
            cl.Close()
            MsgBox("Error al Actualizar Datos del Certificado", MsgBoxStyle.OkOnly + 16, "XMLGen")
        End Try
    End Function
    ''' <summary>
    ''' IDDoc means a different key for each Tipo: IDVenta for EnvioCorreo, IDCobranza for
    ''' EnvioCorreoPagoCliente and IDAlmacen for Taecel. All three queries return the same column
    ''' names, so the code after them is shared. No return value is ever assigned, so the result is
    ''' 0.
    ''' </summary>
    Public Function EnvioCorreo(ByVal IDDoc As Long, ByVal IDSis As Long, Optional ByVal Tipo As TipoEnvio = TipoEnvio.EnvioCorreo) As Long
        'ENVIAR DOCUMENTO POR CORREO
        Dim cnx As String = CadenaConexion(False)
        Dim query As String = ""
        Dim cn As New SqlClient.SqlConnection(cnx)
        Dim da As SqlClient.SqlDataAdapter
        Dim dtSmtp As New DataTable
        Dim dtDoc As New DataTable
        Dim dtEmpresa As New DataTable
        Dim cuenta As String = ""
        Dim servidor As String = ""
        Dim password As String = ""
        Dim ssl As Integer
        Dim nombre As String = ""
        Dim email As String = ""
        Dim noDoc As String = ""
        Dim noDocFila As String = ""
        Dim mes As String = ""
        Dim serie As String = ""
        Dim rutaFE As String
        Dim documentos As String = ""
        Dim tipoDoc As String = ""

        ' For any other Tipo, query stays "", Fill throws and its message is shown, and then the
        ' empty table triggers the message below.
        If Tipo = TipoEnvio.EnvioCorreo Then
            query = "Select tbaCliente.Nombre As Nombre, tbacliente.EMail As Email, TbaVenta.Serie, TbaVenta.NoDoc, tbaVenta.Fecha, tbaVenta.Cancelado ,TbaVenta.TipoDoc From tbaVenta Left Join tbaCliente On tbaVenta.IDCliente=tbaCliente.IDCliente Where tbaVenta.IDVenta=@ID"
        ElseIf Tipo = TipoEnvio.EnvioCorreoPagoCliente Then
            ' The self-join on Folio returns one row for every payment that shares the given
            ' payment's folio, each with its own sale. These rows feed the documentos list. eMail2
            ' is used when present, and EMail when it is NULL.
            query = "SELECT  TbaCliente.Nombre, ISNULL(CAST(TbaCliente.eMail2 AS varchar(200)), TbaCliente.EMail) AS Email, TbaVenta.Serie, TbaVenta.NoDoc, C2.FechaCobro AS Fecha, TbaVenta.Cancelado, TbaVenta.TipoDoc FROM TbaCobranza INNER JOIN  TbaCobranza AS C2 ON C2.Folio = TbaCobranza.Folio LEFT JOIN  TbaVenta ON TbaVenta.IDVenta = C2.IDVenta LEFT JOIN TbaCliente ON TbaVenta.IDCliente = TbaCliente.IDCliente WHERE TbaCobranza.IDCobranza = @ID"
        ElseIf Tipo = TipoEnvio.Taecel Then
            ' This query fixes Serie and NoDoc to "", Cancelado to 0 and TipoDoc to "Cod", so the
            ' "Cod" branches below apply. Only this query returns Observaciones.
            query = "SELECT a.Observaciones,c.Email,c.Nombre,'' AS Serie,'' AS NoDoc,GETDATE() AS Fecha,0 AS Cancelado, 'Cod' AS TipoDoc FROM TbaAlmacen a INNER JOIN TbaCliente c ON c.Codigo=a.Codigo WHERE a.IDAlmacen=@ID"
        End If
        da = New SqlClient.SqlDataAdapter(query, cn)
        da.SelectCommand.Parameters.AddWithValue("@ID", IDDoc)
        Dim rfc As String
        Dim mensaje As System.Net.Mail.MailMessage
        Dim prefijo, tipoNombre, complemento As String
        Dim smtp As System.Net.Mail.SmtpClient
        Try
            da.Fill(dtDoc)
        Catch ex As Exception
            MsgBox("No se pueden obtener datos " & vbCrLf & ex.Message)
        End Try
        If dtDoc.Rows.Count < 1 Then
            MsgBox("No se puede leer datos del correo" & vbCrLf & Err.Number & ": " & Err.Description, MsgBoxStyle.Exclamation, "Cancelado...")
        Else
            Dim i As Integer
            ' Datos del documento y del cliente
            Try
                ' A DBNull in any of these fields but Serie, such as a customer with no email
                ' through the left join, throws. The application then ends.
                nombre = dtDoc.Rows(0).Item("Nombre")
                email = dtDoc.Rows(0).Item("Email")
                noDoc = dtDoc.Rows(0).Item("NoDoc")
                tipoDoc = dtDoc.Rows(0).Item("TipoDoc")
                ' mes, as "yyyy-MM", names the month folder under RutaFE where the PDF and XML
                ' files are looked up.
                mes = Format(dtDoc.Rows(0).Item("Fecha"), "yyyy-MM")
                serie = dtDoc.Rows(0).Item("Serie").ToString
                ' Each row adds "serie-NoDoc, " using its own Serie. Rows without a Serie
                ' add only their own NoDoc. For example Serie "A" with NoDoc 10 and 11 gives
                ' "A-10, A-11, ", and the trailing ", " remains.
                For i = 0 To dtDoc.Rows.Count - 1
                    If Not IsDBNull(dtDoc.Rows(i).Item("Serie")) And dtDoc.Rows(i).Item("Serie").ToString <> "" Then
                        noDocFila = dtDoc.Rows(i).Item("NoDoc")
                        documentos = documentos & dtDoc.Rows(i).Item("Serie").ToString & "-" & noDocFila & ", "
                    Else
                        documentos = documentos & dtDoc.Rows(i).Item("NoDoc").ToString & ", "
                    End If
                Next
            Catch ex As Exception
                MsgBox("No se ha capturado el correo del cliente: " & ex.Message)
                End
            End Try

            ' Datos de la cuenta de correo y de la empresa
            query = "Select Top 1 ServidorSMTP, ServidorSMTPPuerto, ServidorSMTPCuenta, ServidorSMTPPassword, ServidorSMTPSSL From tbaSis where IDSis=@IDSis"
            da = New SqlClient.SqlDataAdapter(query, cn)
            da.SelectCommand.Parameters.AddWithValue("@IDSis", IDSis)
            ' Unlike the reads around it, this Fill and the RFC read below are outside any Try, so
            ' their failures reach the caller.
            da.Fill(dtSmtp)
            query = "Select Top 1 RFC, RutaFE, Empresa From tbaSistema"
            da = New SqlClient.SqlDataAdapter(query, cn)
            da.Fill(dtEmpresa)
            rfc = dtEmpresa.Rows(0).Item("RFC")
            Try
                rutaFE = dtEmpresa.Rows(0).Item("RutaFE")
            Catch ex As Exception
                rutaFE = ""
                MsgBox("No tienes capturada la ruta de las facturas" & vbCrLf & ex.Message)
            End Try
            ssl = 0
            Try
                servidor = dtSmtp.Rows(0).Item("ServidorSMTP")
                cuenta = dtSmtp.Rows(0).Item("ServidorSMTPCuenta")
                password = dtSmtp.Rows(0).Item("ServidorSMTPPassword")
                ' ssl holds the stored integer, and any nonzero value later turns on EnableSsl
                ' through CBool.
                ssl = dtSmtp.Rows(0).Item("ServidorSMTPSSL")
            Catch ex As Exception
                MsgBox("No esta configurada la cuenta de envio de Email: " & vbCrLf & "    Verificar ServidorSMTP, ServidorSMTPCuenta y ServidorSMTPPassword", MsgBoxStyle.Exclamation, "Cancelado")
                End
            End Try
            If servidor = "" Or cuenta = "" Or password = "" Then
                MsgBox("No esta configurada la cuenta de envio de Email: " & vbCrLf & "    Verificar ServidorSMTP, ServidorSMTPCuenta y ServidorSMTPPassword", MsgBoxStyle.Exclamation, "Cancelado")
                End
            End If

            ' Armar el mensaje
            mensaje = New System.Net.Mail.MailMessage
            ' MailAddress and To.Add throw on a malformed account or customer address, and nothing
            ' here catches that.
            mensaje.From = New System.Net.Mail.MailAddress(cuenta)
            mensaje.To.Add(email)
            prefijo = ""
            tipoNombre = ""
            complemento = ""
            Select Case tipoDoc
                Case "F"
                    prefijo = ""
                    tipoNombre = "Factura"
                    complemento = " y XML para su disposición"
                Case "I"
                    prefijo = ""
                    tipoNombre = "Factura"
                    complemento = " y XML para su disposición"
                Case "D"
                    prefijo = ""
                    tipoNombre = "Nota de credito"
                    complemento = " y XML para su disposición"
                Case "R"
                    prefijo = tipoDoc
                    tipoNombre = "Remision"
                Case "A"
                    prefijo = tipoDoc
                    tipoNombre = "Apartado"
                Case "C"
                    prefijo = tipoDoc
                    tipoNombre = "Cotizacion"
                Case "P"
                    prefijo = tipoDoc
                    tipoNombre = "Pedido"
                Case "Cod"
                    prefijo = tipoDoc
                    tipoNombre = "Codigo de consignación"
                Case Else
                    prefijo = tipoDoc
                    tipoNombre = "Documento"
            End Select
            ' In payment mode the sale's TipoDoc is still used for the XML check, but the name and
            ' prefix are forced to the payment receipt.
            If Tipo = TipoEnvio.EnvioCorreoPagoCliente Then
                prefijo = "P"
                tipoNombre = "Complemento de Pago"
            End If
            ' -1 selects the cancellation notice. Attachments are added only when Cancelado is 0,
            ' so a cancelled document, or any value other than 0 or -1, is sent with text only.
            If dtDoc.Rows(0).Item("Cancelado") = -1 Then
                mensaje.Subject = "Aviso de cancelacion de " & tipoNombre & "  " & documentos & " emitida por " & rfc
                mensaje.Body = "At'n: " & nombre & vbCrLf & vbCrLf & "Hacemos envío de este correo para informale que su " & tipoNombre & " no. " & documentos & " ha sido cancelada" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "Cordialmente, " & vbCrLf & vbCrLf & dtEmpresa.Rows(0).Item("Empresa") & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "Mensaje enviado desde VISUAL CAJA 3D x2 ( www.vendor-site.example )"
            ElseIf tipoDoc <> "Cod" Then
                mensaje.Subject = tipoNombre & "  " & documentos & " emitida por " & rfc
                mensaje.Body = "At'n: " & nombre & vbCrLf & vbCrLf & "Hacemos envío de la versión imprimible de su " & tipoNombre & " no. " & documentos & " en formato PDF" & complemento & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "Cordialmente, " & vbCrLf & vbCrLf & dtEmpresa.Rows(0).Item("Empresa") & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "Mensaje enviado desde VISUAL CAJA 3D x2 ( www.vendor-site.example )"
            Else
                mensaje.Subject = tipoNombre & "  " & documentos & " emitido por " & rfc
                ' Observaciones is placed into the QR image request URL as it is. The customer
                ' receives the link, not an attached image.
                mensaje.Body = "At'n: " & nombre & vbCrLf & vbCrLf & "Hacemos envío del " & tipoNombre & " para incluirlo en su empresa y poder registrar la visita de consignación por nuestra parte. https://barcode.tec-it.com/barcode.ashx?data=" & dtDoc.Rows(0).Item("Observaciones") & "&code=QRCode&multiplebarcodes=false&translate-esc=false&unit=Fit&dpi=96&imagetype=Gif&rotation=0&color=%23000000&bgcolor=%23ffffff&qunit=Mm&quiet=0&eclevel=L Favor de imprimirla y ubicarla en el exterior de su empresa. " & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "Cordialmente, " & vbCrLf & vbCrLf & dtEmpresa.Rows(0).Item("Empresa") & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "Mensaje enviado desde VISUAL CAJA 3D x2 ( www.vendor-site.example )"
            End If
            mensaje.IsBodyHtml = False
            mensaje.Priority = System.Net.Mail.MailPriority.Normal

            ' Adjuntar PDF y XML
            If dtDoc.Rows(0).Item("Cancelado") = 0 And tipoDoc <> "Cod" Then
                Dim archivo As String
                If prefijo = "" Or Tipo = TipoEnvio.EnvioCorreoPagoCliente Then
                    archivo = rutaFE & mes & "\" & rfc
                ElseIf tipoDoc <> "F" And tipoDoc <> "I" Then
                    archivo = rutaFE & mes & "\" & tipoDoc & "-" & rfc
                Else
                    archivo = rutaFE & mes & "\" & prefijo & "-" & rfc
                End If
                ' An empty serie drops its segment, giving rfc-NoDoc.
                If IsDBNull(serie) Or serie = "" Then
                    archivo = archivo & "-" & noDoc
                Else
                    archivo = archivo & "-" & serie & "-" & noDoc
                End If
                If Tipo = TipoEnvio.EnvioCorreoPagoCliente Then
                    archivo = archivo & "-P-" & IDDoc
                End If
                If System.IO.File.Exists(archivo & ".pdf") Then
                    mensaje.Attachments.Add(New System.Net.Mail.Attachment(archivo & ".pdf"))
                Else
                    MsgBox("No se encuentra archivo: " & vbCrLf & archivo & ".pdf", MsgBoxStyle.Exclamation, "No se puede adjuntar PDF")
                End If
                ' Only types F, I, D and G look for an XML file. A missing PDF or XML only shows a
                ' warning, and the email is still sent without it.
                If tipoDoc = "F" Or tipoDoc = "I" Or tipoDoc = "D" Or tipoDoc = "D" Or tipoDoc = "G" Then
                    If System.IO.File.Exists(archivo & ".xml") Then
                        mensaje.Attachments.Add(New System.Net.Mail.Attachment(archivo & ".xml"))
                    Else
                        MsgBox("No se encuentra archivo: " & vbCrLf & archivo & ".xml", MsgBoxStyle.Exclamation, "No se puede adjuntar archivo XML")
                    End If
                End If
            End If

            ' Enviar
            smtp = New System.Net.Mail.SmtpClient
            smtp.Host = servidor
            smtp.UseDefaultCredentials = False
            smtp.Credentials = New System.Net.NetworkCredential(cuenta, password)
            smtp.Port = dtSmtp.Rows(0).Item("ServidorSMTPPuerto")
            smtp.EnableSsl = CBool(ssl)
            Try
                smtp.Send(mensaje)
                MsgBox("Mensaje enviado satisfactoriamente!!", MsgBoxStyle.Information, "VISUAL CAJA 3D x2")
            Catch ex As Exception
                MsgBox("Error al enviar correo: " & vbCrLf & ex.Message & vbCrLf, MsgBoxStyle.Critical, "Cancelado...")
            Finally
                ' Disposing the message also releases the attachments' open file handles. This
                ' runs whether the send worked or failed.
                smtp.Dispose()
                mensaje.Dispose()
            End Try
        End If
    End Function
    ''' <summary>
    ''' Builds an SqlClient string from the stored text, or an OLE DB one when c is True. Every
    ''' database call in this module starts here.
    ''' </summary>
    Public Function CadenaConexion(Optional c As Boolean = False) As String
        'OBTENER CADENA DE CONEXION CLIENTE
        Dim Encriptacion As Encriptacion
        Dim Cadena As String
        Encriptacion = New Encriptacion
        Dim Ruta As String = My.Application.Info.DirectoryPath.ToString
        ' DirectoryPath has no trailing "\", so cutting at the last "\" gives the parent folder
        ' with a trailing separator. "C:\App\bin" becomes "C:\App\".
        Ruta = Mid(Ruta, 1, InStrRev(Ruta, "\"))
        Try
            Dim objReader As New System.IO.StreamReader(Ruta & "Cnx.cfg", System.Text.Encoding.Default)
            Cadena = objReader.ReadLine
            objReader.Close()
        Catch ex As Exception
            ' This path runs on any failure to read Cnx.cfg. If the registry value is also absent,
            ' Cadena is Nothing when it reaches oi.
            Cadena = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\VISUAL CAJA 3D\Parametros", "Cnx", Nothing)
        End Try
        ' Only pieces 1 to 4 are kept, each followed by ";". "p0;p1;p2;p3;p4;p5" becomes
        ' "p1;p2;p3;p4;".
        Dim cn() As String = Split(Encriptacion.oi(Cadena), ";")
        Cadena = ""
        For n = 0 To UBound(cn)
            If n > 0 And n < 5 Then
                Cadena = Cadena & cn(n) & ";"
            End If
        Next
        ' With c True, the SQLOLEDB provider is put in front so the string suits OLE DB instead of
        ' SqlClient.
        If c = True Then
            Cadena = "Provider=SQLOLEDB;" & Cadena
        End If
        Return Cadena
    End Function
    ''' <summary>
    ''' Returns True only after a successful TCP connect. A refused connection returns False
    ''' quietly. Any other socket error, including a timeout, first shows its message and then also
    ''' returns False.
    ''' </summary>
    Private Function PuertoAbierto(ByVal sHostname As String, ByVal iPort As Integer) As Boolean
        Dim bRetorno As Boolean = False
        Dim hostadd As System.Net.IPAddress
        Dim socket As System.Net.Sockets.Socket = Nothing
        Dim excepcion As System.Net.Sockets.SocketException

        ' Only the first resolved address is tried. The socket uses that address's family.
        ' DNS errors are outside the Try and reach the caller.
        hostadd = System.Net.Dns.GetHostAddresses(sHostname)(0)
        Try
            socket = New System.Net.Sockets.Socket(hostadd.AddressFamily, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            socket.Connect(hostadd, iPort)
            If socket.Connected = True Then bRetorno = True
            socket.Close()
        Catch excepcion
            ' Conexión rechazada porque el puerto especificado no esta abierto en el servidor
            If excepcion.ErrorCode = 10061 Then
                bRetorno = False
                ' En cualquier otro caso, se notifica el error genérico
            Else
                MessageBox.Show(excepcion.Message)
            End If
        Finally
            If socket IsNot Nothing Then socket.Close()
        End Try
        Return bRetorno
    End Function
    Public Function PuntoVenta(Optional ByVal c As Boolean = False, Optional ByVal e As String = "") As String
        Dim Cadena As String = ""
        ' The port is passed as the string "1433" and converted implicitly to Integer. An empty e
        ' is resolved as a host name as well.
        If PuertoAbierto(e, "1433") Then
            Dim Encriptacion As Encriptacion
            Encriptacion = New Encriptacion
            Dim Ruta As String = My.Application.Info.DirectoryPath.ToString
            Ruta = Mid(Ruta, 1, InStrRev(Ruta, "\"))
            Try
                Dim objReader As New System.IO.StreamReader(Ruta & "Cnx.cfg", System.Text.Encoding.Default)
                Cadena = objReader.ReadLine
                objReader.Close()
            Catch ex As Exception
                Cadena = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\VISUAL CAJA 3D\Parametros", "Cnx", Nothing)
            End Try
            ' Replacing cn(1) needs the decoded text to have at least two pieces. Fewer throws
            ' here, with no handler.
            Dim cn() As String = Split(Encriptacion.oi(Cadena), ";")
            ' This overwrites piece 1, the same piece CadenaConexion keeps first, so later CadenaConexion calls connect
            ' to instance SQL2008 on host e at port 1433.
            cn(1) = "Data Source=" & e & "\SQL2008,1433"
            Cadena = ""
            ' Unlike CadenaConexion, every piece is kept here, piece 0 included, each followed by ";". The
            ' rebuilt full text is what this function returns. It returns "" when the port check
            ' fails.
            For n = 0 To UBound(cn)
                Cadena = Cadena & cn(n) & ";"
            Next
            ' The registry is always rewritten. Cnx.cfg is rewritten only if it already exists, so
            ' a setup that relies on the registry alone stays that way.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\VISUAL CAJA 3D\Parametros", "Cnx", Encriptacion.oh(Cadena))
            Dim aa As String = Ruta & "Cnx.cfg"
            If System.IO.File.Exists(aa) Then
                Dim objWriter As New System.IO.StreamWriter(aa, False, System.Text.Encoding.Default)
                objWriter.Write(Encriptacion.oh(Cadena))
                objWriter.Close()
            End If
        End If
        Return Cadena
    End Function
    ''' <summary>
    ''' Starts addpath.exe from the startup folder and does not wait for it to finish. The result is
    ''' never assigned, so it is 0.
    ''' </summary>
    Public Function addCert() As Long
        Dim Ruta As String = New System.IO.DirectoryInfo(Application.StartupPath & "\").FullName
        Try
            ' The doubled quotes wrap both paths in quotes, so folders with spaces reach the
            ' program as single arguments.
            Shell("""" & Ruta & "addpath.exe"" /Path """ & Ruta & "\"" /LangEN /s", AppWinStyle.MinimizedFocus)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' n is the certificate file, n1 the encrypted PKCS#8 key file and n2 its password. It returns
    ''' False only when the RSA import of the key fails. A missing DLL, an unlock failure or a
    ''' modulus mismatch ends the application instead.
    ''' </summary>
    Public Function act(ByVal n As String, ByVal n1 As String, ByVal n2 As String) As Boolean
        Dim objPrvKey As Object   ''ant chilkat.privatekey
        Dim sBase64 As String = Nothing
        ' Crear un objeto RSA
        Dim objRsa As Chilkat.Rsa
        objRsa = New Chilkat.Rsa
        Dim objChilkatCer As Object ''ant chilkat.cert
        Dim Ens As System.Reflection.Assembly = Nothing
        ' Cargar Certificado
        Dim dll As String = My.Application.Info.DirectoryPath & "\ChilkatDotNet2016.dll"
        ' The PrivateKey, Cert and PublicKey objects come from the DLL next to the executable
        ' through reflection and late binding, while Rsa uses the referenced type directly.
        If IO.File.Exists(dll) = True Then
            Ens = System.Reflection.Assembly.LoadFrom(dll)
            objPrvKey = Ens.CreateInstance("Chilkat.PrivateKey")
            objChilkatCer = Ens.CreateInstance("Chilkat.Cert")
        Else
            MsgBox("No se encontro el archivo ChilkatDotNet2016.dll")
            End
        End If
        Dim sCertificado As String = n
        Dim sKey As String = n1
        Dim sPassword As String = n2
        Dim objPubKey As Object ''ant chilkat.PublicKey
        Dim objPubKey64 As String
        Dim objXMLpubKey As String
        ' Each load step only shows a message on failure and carries on. Later steps then work on
        ' an object that was never loaded, and their own errors decide the outcome.
        Try
            objChilkatCer.LoadFromFile(sCertificado)
        Catch ex As Exception
            MsgBox("Error al cargar crtificado " & sCertificado)
        End Try

        Try
            objPrvKey.LoadPkcs8EncryptedFile(sKey, sPassword)
        Catch ex As Exception
            MsgBox("Error al cargar llave privada " & sKey)
        End Try

        Try
            sBase64 = objPrvKey.GetXml()
        Catch ex As Exception
            MsgBox("Error al obtener xml del certificado ")
        End Try

        ' This empty instance remains only if ExportPublicKey throws. Otherwise the exported key
        ' replaces it.
        objPubKey = Ens.CreateInstance("Chilkat.PublicKey")
        Try
            objPubKey = objChilkatCer.ExportPublicKey
        Catch ex As Exception
            MsgBox("Error al obtener llave publica ")
        End Try

        objPubKey64 = objPubKey.GetOpenSslPem
        objXMLpubKey = objPubKey.GetXml

        If objRsa.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE") = False Then
            MsgBox(objRsa.LastErrorText)
            End
        End If

        ' sBase64 is still Nothing here if GetXml failed above, and in that case the import fails
        ' and returns False.
        If Not objRsa.ImportPrivateKey(sBase64) Then
            MsgBox("Contraseña de certificado incorrecta" & vbLf & objRsa.LastErrorText)
            Return False
        End If

        Dim mLlavePrivada As New System.IO.StringReader(sBase64)
        Dim mCert As New System.IO.StringReader(objXMLpubKey)
        'DataSet
        Dim dsKey As New Data.DataSet
        Dim dsCer As New Data.DataSet

        'load della string into Dataset
        dsKey.ReadXml(mLlavePrivada)
        dsCer.ReadXml(mCert)

        ' Both XML key texts are read into DataSets so that each Modulus element appears as a
        ' column of the first row. Equal moduli mean the private key belongs to this certificate.
        If (Not (dsKey.Tables(0).Rows(0).Item("Modulus") = dsCer.Tables(0).Rows(0).Item("Modulus"))) Then
            MsgBox("La llave privada no corresponde a este certificado")
            End
        End If
        Return True

    End Function
    ''' <summary>
    ''' Returns True only when the loaded certificate's IntendedKeyUsage equals 192. A load failure
    ''' is thrown with Chilkat's error text, shown, and returns False. Finally always disposes the
    ''' object.
    ''' </summary>
    Public Function acu(ByVal n As String) As Boolean
        Dim cert As New Chilkat.Cert
        Try : If Not cert.LoadFromFile(n) Then Throw New Exception(cert.LastErrorText)
            If cert.IntendedKeyUsage = 192 Then Return True Else Return False
        Catch ex As Exception : MsgBox(ex.Message) : Return False
        Finally : If Not (cert Is Nothing) Then cert.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Creates a zip next to n with the same base name. The file is stored under the "respaldo"
    ''' folder inside the archive: "D:\x\db.bak" becomes "D:\x\db.zip" holding "respaldo/db.bak".
    ''' Returns False after showing any error.
    ''' </summary>
    Public Function acv(ByVal n As String) As Boolean
        Try
            Using zip2 As New Ionic.Zip.ZipFile()

                zip2.AddFile(n, "respaldo")

                ' An existing zip with that name is overwritten when saved.
                zip2.Save(System.IO.Path.ChangeExtension(n, "zip"))

            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
            Return (False)
        End Try
        Return (True)
    End Function
    ''' <summary>
    ''' Reverses acv. It expects the archive to hold "respaldo\&lt;zip base name&gt;.bak" and to
    ''' hold nothing else in that folder.
    ''' </summary>
    Public Function acw(ByVal n As String) As Boolean

        Dim dir As String = System.IO.Path.GetDirectoryName(n)
        Try
            Using zip2 As New Ionic.Zip.ZipFile(n)
                ' Extraction goes into n's own folder, which creates the respaldo subfolder and
                ' silently overwrites any files there.
                zip2.ExtractAll(dir, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
            End Using

            If System.IO.File.Exists(dir & "\" & System.IO.Path.GetFileNameWithoutExtension(n) & ".bak") Then
                System.IO.File.Delete(dir & "\" & System.IO.Path.GetFileNameWithoutExtension(n) & ".bak")
            End If
            ' An existing .bak of the same name is deleted first because File.Move fails when the
            ' target exists. "D:\x\respaldo\db.bak" moves to "D:\x\db.bak".
            System.IO.File.Move(dir & "\respaldo\" & System.IO.Path.GetFileNameWithoutExtension(n) & ".bak", dir & "\" & System.IO.Path.GetFileNameWithoutExtension(n) & ".bak")
            ' Directory.Delete without the recursive flag needs respaldo to be empty. Extra
            ' entries in the archive therefore make this throw after the .bak has already been
            ' moved, and the zip is then kept.
            System.IO.Directory.Delete(dir & "\respaldo\")
            System.IO.File.Delete(dir & "\" & System.IO.Path.GetFileName(n))
        Catch ex As Exception
            MsgBox(ex.Message)
            Return (False)
        End Try
        Return (True)
    End Function
    Public Enum r
        acy = 1
        acz = 2
        ada = 3
    End Enum


End Module
End Namespace
