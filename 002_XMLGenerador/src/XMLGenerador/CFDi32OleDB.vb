' Builds, stamps and records an electronic invoice for a single sale. The constructor opens an
' OleDb connection, loads the sale, issuer, line items, taxes, payments and related-invoice rows
' into named tables of ml, and makes sure the monthly output folder exists. nk then serializes mn
' to XML, authenticates against the PAC web service and sends the XML for stamping. It saves the
' stamped file, reads the stamp attributes back into mo, writes them to tbaVentaFE and optionally
' produces the PDF. nk relies on the constructor having left mh open and ml filled, and it
' disposes mh, so each instance serves one stamping run.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.Net.Security


Namespace XMLGenerador
Partial Public Class CFDi32OleDB
    ''' <summary>
    ''' Opened in the constructor and kept open for every query there and for the update in nk,
    ''' whose Using block disposes it.
    ''' </summary>
    Private mh As OleDbConnection
    Private mi As String

    ''' <summary>
    ''' mj and mk are reused for every query; only CommandText changes between fills.
    ''' </summary>
    Private mj As OleDbDataAdapter
    Private mk As New OleDbCommand("")

    ''' <summary>
    ''' Holds every table read for the sale (Venta, Emisor, Conceptos and the optional ones); most
    ''' code reads Rows(0) of these tables, so a missing row raises an exception.
    ''' </summary>
    Private ml As DataSet
    Private mm As DataSet
    ''' <summary>
    ''' The Comprobante that nk serializes and sends for stamping.
    ''' </summary>
    Private mn As New cfdv32.Comprobante
    ''' <summary>
    ''' Receives the stamp attributes parsed from the stamped XML in nk.
    ''' </summary>
    Private mo As New TimbreFiscalDigital
    Private mp As Integer
    ''' <summary>
    ''' Sale id, used as the key in the tbaVentaFE update.
    ''' </summary>
    Private mq As Long
    Private mr As New wsFac.TimbreFiscalDigital
    Private ms As New XmlDocument
    Private mt As New XmlDocument
    Private mu As String = ""
    ''' <summary>
    ''' Checked after the database update in nk; a non-empty value shows it as missing data and
    ''' leaves nk before the PDF step.
    ''' </summary>
    Private mv As String = ""
    Private mw As New wsFac.TimbreFiscalDigital
    ''' <summary>
    ''' Stamp string assembled in nk from the stamp attributes, saved as CadenaOriginal and passed
    ''' to the PDF step.
    ''' </summary>
    Private mx As String = ""
    Private ReadOnly rutaInicio As String
    ''' <summary>
    ''' Output folder for this sale: RutaFE plus the sale's year-month and a backslash.
    ''' </summary>
    Private ReadOnly mz As String
    Private ReadOnly na As String
    Private ReadOnly nb As New System.Text.StringBuilder

    Private Const nc As String = "\..\..\..\.."

    ''' <summary>
    ''' nd is checked right after ob runs in nk; any non-empty text is shown as bad data and ends
    ''' the program.
    ''' </summary>
    Private nd As String = "", ne As String = ""
    Private nf As String = ""
    Private ng As Boolean = False
    ''' <summary>
    ''' nh and ni take the PAC user and password from the Emisor table just before authentication.
    ''' </summary>
    Private nh As String = ""
    Private ni As String = ""

    Public Sub New(ByVal IDVenta As Long, ByVal idPAC As Integer)
        Dim strInstruccion As String

        ' rutaInicio is the startup folder; na is the folder four levels above it.
        rutaInicio = (New System.IO.DirectoryInfo(Application.StartupPath)).FullName
        na = (New System.IO.DirectoryInfo(Application.StartupPath + "\..\..\..\..")).FullName

        Try
            mq = IDVenta
            Try
                mi = q.CadenaConexion(False)
                mh = New OleDb.OleDbConnection(mi)
                mh.Open()

                ' Data
                mj = New OleDb.OleDbDataAdapter
                ' Left joins keep the sale row even when the client or country is missing; IDVenta
                ' is concatenated as a number. Every later step expects exactly this one row at
                ' index 0.
                strInstruccion = "Select TbaVenta.Fecha, TbaVenta.ImpresionHora, TbaVenta.Serie, TbaVenta.NoDoc, TbaVenta.TipoDoc, TbaVenta.CondPago, TbaVenta.SubTotal,TbaVenta.DescImporte, TbaVenta.Total,TbaCliente.Nombre, TbaCliente.RFC, TbaCliente.Calle, TbaCliente.NoExt, TbaCliente.NoInt, TbaCliente.Referencia, TbaCliente.Colonia, TbaCliente.Poblacion, TbaCliente.Municipio, TbaCliente.Estado, TbaPais.Descripcion As Pais, TbaCliente.CP, TbaVenta.TIVA, tbaventa.formaPago, tbaventa.TipoDoc, tbaVentaFE.Folio,tbaVentaFE.CertificadoSerie, tbaVenta.Subtotal, tbaVenta.total, TbaVenta.TImpuesto2, TbaVenta.TImpuesto3, TbaVenta.TImpuesto4, TbaVenta.TImpuesto5, TbaVenta.TImpuesto6, TbaVenta.TImpuesto7, TbaVenta.TImpuesto8, TbaVenta.TImpuesto9, TbaVenta.TImpuesto10, TbaVenta.RetencionIVAPorc,  TbaVenta.RetencionIVAImp, TbaVenta.RetencionISRPorc, TbaVenta.RetencionISRImp, TbaVenta.ImporteConIVA,TbaVenta.RetencionOtrasImp, TbaVenta.ImporteSinIVA, TbaVenta.IDVenta2, PagoParcialidades, TbaVenta.Observaciones " & _
                "From TbaVenta Left Join TbaCliente ON TbaVenta.IDCliente=TbaCliente.IDCliente " & _
                "Left Join tbaVentaFE On tbaVenta.IDVenta = tbaVentaFE.IDVenta " & _
                "Left Join TbaPais ON TbaCliente.IDPais=TbaPais.IDPais Where TbaVenta.IDVenta=" & IDVenta

                mk = New OleDb.OleDbCommand(strInstruccion, mh)
                mk.CommandType = CommandType.Text
                mj.SelectCommand = mk
                ml = New DataSet
                ' All fills go into the same ml DataSet under distinct table names, so later code
                ' addresses them by name.
                mj.Fill(ml, "Venta")

                ' Only the first tbaSistema row is read; it supplies the issuer data, RutaFE and
                ' the PAC credentials.
                strInstruccion = "Select top 1 RFC, Empresa, Calle, NoInt, NoExt, Referencia, Colonia, CP, Municipio, Poblacion, Estado, Pais, IVAxDefecto, Certificado, CertificadoLlavePrivada, CertificadoPassword, RutaFE, eCalle, eNoInt, eNoExt, eReferencia, eColonia, eCP, eMunicipio, ePoblacion, eEstado, ePais, Imp2Nombre, Imp3Nombre, Imp4Nombre, Imp5Nombre, Imp6Nombre, Imp7Nombre,Imp8Nombre,Imp9Nombre, Imp10Nombre, Imp2Porc, Imp3Porc, Imp4Porc, Imp5Porc, Imp6Porc, Imp7Porc, Imp8Porc, Imp9Porc, Imp10Porc, CodigoUsuario, Sucursal, Retardo, regimenfiscal, PACUsuario, PACPass,NombreComercial,FormatoFactura From tbaSistema"
                mk.CommandText = strInstruccion
                mj.SelectCommand = mk
                mj.Fill(ml, "Emisor")

                ' The inner join drops detail lines whose product no longer exists; the unit join
                ' is left, so Unidad may be null.
                strInstruccion = "select tbaproducto.descripcion, TbaVentaDet.descripcion2, tbaventadet.cantidad, tbaventadet.precioU, tbaventadet.DescImp, tbaventadet.importe, tbaumed.descripcion As Unidad, tbaventadet.IVAImporte, tbaproducto.codigo from tbaventadet Inner join tbaproducto ON tbaventadet.idproducto=tbaproducto.idproducto Left Join tbaUMed On tbaproducto.idumed=tbaumed.idumed where tbaventadet.idventa=" & IDVenta
                mk.CommandText = strInstruccion
                mj.SelectCommand = mk
                mj.Fill(ml, "Conceptos")

                Try
                    ' Wrapped in an empty Try: if the tax tables or columns are absent,
                    ' Retenciones is simply not created and construction continues.
                    strInstruccion = "SELECT TbaVentaImp.IDVenta, TbaImpuesto.Descripcion, TbaImpuesto.SumaSN,  TbaImpuesto.Posicion, CASE WHEN TbaImpuesto.DatoMostrar='I' THEN TbaVentaImp.ImporteFederal ELSE TbaVentaImp.AcumuladoFederal END AS Federal, CASE WHEN TbaImpuesto.DatoMostrar='I'  THEN TbaVentaImp.ImporteEstatal ELSE TbaVentaImp.AcumuladoEstatal END AS Estatal, CASE WHEN TbaImpuesto.DatoMostrar='I'  THEN TbaVentaImp.ImporteTotal ELSE TbaVentaImp.AcumuladoTotal END AS Total FROM TbaVentaImp INNER JOIN TbaImpuesto ON TbaVentaImp.IDImpuesto = TbaImpuesto.IDImpuesto where IDVenta=" & IDVenta & " order by posicion"
                    mk.CommandText = strInstruccion
                    mj.SelectCommand = mk
                    mj.Fill(ml, "Retenciones")
                Catch
                End Try

                ' The UUID lookup goes into the separate DataSet mm under Cancelacion, not into
                ' ml.
                strInstruccion = "select UUID from TbaVentaFE where idventa=" & IDVenta

                mk.CommandText = strInstruccion
                mj.SelectCommand = mk
                mm = New DataSet
                mj.Fill(mm, "Cancelacion")
                ds = ml : f32 = mn : conn = mh

                Try
                    ' Importe is net of change given (Importe minus Cambio), and the payment
                    ' description gets the notes appended after a space when they are not null.
                    strInstruccion = "SELECT TbaVentaFPago.IDVenta, TbaFormaPago.Descripcion + CASE WHEN TbaVentaFPago.Notas IS NULL THEN '' ELSE ' ' + TbaVentaFPago.Notas END AS FormaPago, TbaVentaFPago.Importe - TbaVentaFPago.Cambio AS Importe, TbaFormaPago.IDFormaPago, TbaVentaFPago.IDVentaFPago, TbaVentaFPago.Notas, TbaMoneda.Descripcion AS Moneda, TbaMoneda.ImporteCobrar AS TipoCambio FROM TbaVentaFPago LEFT JOIN TbaFormaPago ON TbaVentaFPago.IDFormaPago = TbaFormaPago.IDFormaPago LEFT JOIN TbaMoneda ON TbaFormaPago.IDMoneda = TbaMoneda.IDMoneda Where TbaVentaFPago.IDVenta=" & IDVenta
                    mk.CommandText = strInstruccion
                    mj.SelectCommand = mk
                    mj.Fill(ml, "ventafpago")
                Catch
                End Try

                Try
                    ' Only for CondPago "D" with a non-zero IDVenta2: loads the referenced
                    ' original invoice (TipoDoc F or I) and counts every sale pointing to the same
                    ' IDVenta2; with three such sales, parcialidad is 3.
                    If Not IsDBNull(ml.Tables("Venta").Rows(0)("CondPago")) Then
                        If ml.Tables("Venta").Rows(0)("CondPago") = "D" Then
                            If Not IsDBNull(ml.Tables("Venta").Rows(0)("IDVenta2")) Then
                                If ml.Tables("Venta").Rows(0)("IDVenta2") <> 0 Then
                                    strInstruccion = "SELECT Fecha, NoDoc, Serie, Total,(select count(idventa) from tbaventa where idventa2=" & ml.Tables("Venta").Rows(0)("IDVenta2") & ")as parcialidad " &
                                    "FROM TbaVenta " &
                                    "Where IDVenta=" & ml.Tables("Venta").Rows(0)("IDVenta2") & " and (TipoDoc='F' or TipoDoc='I')"
                                    mk.CommandText = strInstruccion
                                    mj.SelectCommand = mk
                                    mj.Fill(ml, "FacturaOriginal")

                                End If
                            End If
                        End If
                    End If
                Catch
                End Try

            Catch e As Exception
                ' End terminates the whole application, so a failed connection or core query never
                ' returns a half-built object.
                MsgBox("Error al conectar a la base de datos" & vbCrLf & vbCrLf & e.Message, MsgBoxStyle.Critical)
                End
            End Try

        Catch
            MsgBox("Error al leer base de datos")
            End
        End Try


        Try
            ' Outside the main Try: shipping fields go into CartaPorte, and any failure is
            ' ignored.
            strInstruccion = "SELECT EnviarRFC, EnviarNombre, EnviarContacto, EnviarDom, EnviarPob, EnviarNotas, EnviarTel, EnviarCol FROM TbaVenta Where IDVenta=" & IDVenta
            mk.CommandText = strInstruccion
            mj.SelectCommand = mk
            mj.Fill(ml, "CartaPorte")
        Catch ex As Exception

        End Try

        ' RutaFE is concatenated directly, so it must end with a separator; a RutaFE of D:\FE\ and
        ' a sale in month 03 of year Y gives D:\FE\Y-03\. The Emisor and Venta rows must exist
        ' here.
        mz = ml.Tables("emisor").Rows(0).Item("RutaFE") & Format(ml.Tables("Venta").Rows(0)("Fecha"), "yyyy-MM") & "\"
        If Not System.IO.Directory.Exists(mz) Then
            Try
                System.IO.Directory.CreateDirectory(mz)
            Catch
                MessageBox.Show("No se pudo crear el directorio donde se van a almacenar el CFDI." & vbLf & mz, "Crear Directorio", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                End
            End Try
        End If

        Try
            ' Any exception from remove_spaces is swallowed, so construction still completes.
            remove_spaces()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Shows only a message that the PAC is no longer enabled; c is not used.
    ''' </summary>
    Public Sub nj(c As String)
        MsgBox("Este pac ya no esta habilitado")

    End Sub

    ''' <summary>
    ''' Runs the full stamping flow: names the output file, calls ob, serializes mn, authenticates
    ''' and stamps through the PAC service, reloads the stamped file, stores the stamp in
    ''' tbaVentaFE, and generates the PDF when c is "0". Most failures show a message and end the
    ''' application.
    ''' </summary>
    Public Sub nk(c As String)
        'Realiza la Generación del XML a través del PAC
        Dim d As String = (New System.IO.DirectoryInfo(Application.StartupPath + "\..\..")).FullName
        Dim e As String = ""
        Dim ds As New DataSet
        Try
            Try
                    ' With a serie the file is rfc-serie-folio.xml, otherwise rfc-folio.xml, both
                    ' inside mz.
                    If Not IsDBNull(ml.Tables("Venta").Rows(0)("Serie")) AndAlso ml.Tables("Venta").Rows(0)("Serie") <> "" Then
                        d = mz & ml.Tables("emisor").Rows(0)("rfc") & ("-" + ml.Tables("Venta").Rows(0)("serie") + "-" + ml.Tables("Venta").Rows(0)("folio")) & ".xml"
                        e = d
                        If System.IO.File.Exists(d) Then
                            ' An existing file is moved aside rather than overwritten: for
                            ' XYZ-A-15.xml, e becomes XYZ-A-15(1).xml, and if that also exists,
                            ' XYZ-A-15(1)(1).xml.
                            Do While System.IO.File.Exists(e)
                                e = Left(e, e.Length - 4) & "(1).xml"
                            Loop
                            System.IO.File.Move(d, e)
                        End If
                    Else
                        d = mz & ml.Tables("emisor").Rows(0)("rfc") & ("-" + ml.Tables("Venta").Rows(0)("folio")) & ".xml"
                        e = d
                        If System.IO.File.Exists(d) Then
                            Do While System.IO.File.Exists(e)
                                e = Left(e, e.Length - 4) & "(1).xml"
                            Loop
                            System.IO.File.Move(d, e)
                        End If
                    End If
            Catch
                MsgBox("error al acceder rutaFE")
                End
            End Try

            Try
                ' ob must run before serialization; any text it leaves in nd aborts the run.
                Call ob()
                If nd <> "" Then
                    MsgBox("Error en los siguientes datos " & nd)
                    End
                End If
            Catch ex As Exception
                MsgBox("Error en los datos " & nd & vbCrLf & ex.Message)
                End
            End Try

            ' Genera el archivo XML de la Factura
            Dim mySerializer As XmlSerializer
            Dim s As String

            ' Serializes mn with the cfdi and xsi prefixes bound to the namespaces the stamp step
            ' expects.
            mySerializer = New XmlSerializer(GetType(cfdv32.Comprobante))
            Dim myStringWriter As New System.IO.StringWriter()
            Dim names As New System.Xml.Serialization.XmlSerializerNamespaces()

            names.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            names.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")

            mySerializer.Serialize(myStringWriter, mn, names)

            s = myStringWriter.ToString
            myStringWriter.Close()
            ' StringWriter produces a utf-16 declaration; the label is changed to utf-8 in the
            ' string sent to the service.
            s = Replace(s, "utf-16", "utf-8")

            Dim myCredentialCache As New CredentialCache
            Dim svxPAC As New Produccion.WSForcogsaService

            Try
                nh = ml.Tables("Emisor").Rows(0)("PACUsuario")
                ni = ml.Tables("Emisor").Rows(0)("PACPass")
            Catch ex As Exception
                MsgBox("Error al obtener usuario y contraseña de Formas digitales en la base de datos ")
                End
            End Try


            ' The token from Autenticar must be passed to Timbrar along with the XML string s.
            Dim Respuesta As Produccion.wsAutenticarResponse = svxPAC.Autenticar(nh, ni)
            Dim TimbradoResp As Produccion.wsTimbradoResponse = svxPAC.Timbrar(s, Respuesta.token)


            ' Only a non-empty cfdi is saved to d. Otherwise the service message and code are
            ' shown, the text in mx goes to rfc-folio-Error.txt and the unstamped XML to
            ' rfc-folio-Error.xml (both without the serie), and the program ends.
            If TimbradoResp.cfdi IsNot Nothing AndAlso TimbradoResp.cfdi.Trim().Length > 0 Then

                Call guardar_cadena(TimbradoResp.cfdi, d)
            Else
                MsgBox(TimbradoResp.mensaje & "  Codigo de error: " & TimbradoResp.codigo)
                Using sw As System.IO.StreamWriter = System.IO.File.CreateText(mz & ml.Tables("emisor").Rows(0)("rfc") & ("-" + ml.Tables("Venta").Rows(0)("folio")) & "-Error.txt")
                    sw.WriteLine("cadena original")
                    sw.WriteLine(mx)
                    sw.Close()
                End Using

                Call guardar_cadena(s, mz & ml.Tables("emisor").Rows(0)("rfc") & ("-" + ml.Tables("Venta").Rows(0)("folio")) & "-Error.xml")
                End
            End If

        Catch ex As Exception

            MsgBox("Error en timbrado " & ex.Message)
            End
        End Try


        Dim xmlDoc3 As New XmlDocument

        Try
            ' An XmlException only shows a message; the next block then fails on the missing stamp
            ' and ends the program.
            xmlDoc3.Load(d)
        Catch ex As XmlException
            MsgBox(ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try


        Try
            ' The XmlNode indexer returns the first child element with that name, so the stamp is
            ' looked up inside the root's last child. If it is absent, the result is Nothing, the
            ' exception is caught below and the program ends.
            mo.UUID = xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("UUID").ToString
            mo.FechaTimbrado = CDate(xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("FechaTimbrado").ToString)
            mo.noCertificadoSAT = xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("noCertificadoSAT").ToString
            mo.selloCFD = xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloCFD").ToString
            mo.selloSAT = xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloSAT").ToString
            mo.version = xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("version").ToString
            ' Builds "||version|UUID|FechaTimbrado|selloCFD|noCertificadoSAT||". With version "1.0",
            ' seal "abc" and certificate "123" this gives "||1.0|<uuid>|<date>|abc|123||". The date
            ' part is the FechaTimbrado attribute text exactly as stamped.
            mx = "||" & mo.version.ToString & "|" & mo.UUID.ToString & "|" & xmlDoc3("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("FechaTimbrado").ToString & "|" & mo.selloCFD.ToString & "|" & mo.noCertificadoSAT.ToString & "||"
        Catch ex As Exception
            MsgBox("No se pudo obtener el timbre " & ex.Message)
            End
        End Try

        Try
            ' If UUID is empty the program ends; if reading it throws, the catch only shows the
            ' message and execution continues.
            If mo.UUID.ToString = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
        End Try

        Try
            Dim qr As New QRCode
            ' QR text is ?re=issuer&rr=receiver&tt=total&id=UUID, with the total at ten integer
            ' digits and six decimals: 1160.5 becomes "0000001160.500000". Any failure is ignored.
            qr.GeneraQR("?re=" & ml.Tables("Emisor").Rows(0)("RFC") & "&rr=" & ml.Tables("Venta").Rows(0)("RFC") & "&tt=" & Format(ml.Tables("Venta").Rows(0)("Total"), "0000000000.000000") & "&id=" & mo.UUID.ToString, d)
        Catch
        End Try

        Dim strInstruccion As String
        ' OleDb uses positional ? markers. The row is also marked not cancelled with a null
        ' cancellation date, so stamping a sale again clears any earlier cancellation.
        strInstruccion = "UPDATE tbaVentaFE " & _
        "SET CadenaOriginal =?, " & _
            "SelloDigital =?, " & _
            "UUID=?, " & _
            "selloCFD=?, " & _
            "noCertificadoSAT=?, " & _
            "selloSAT=?, " & _
            "FechaTimbrado=?, " & _
            "Cancelado=0, " & "FechaCancelacion=NULL WHERE IDVenta = " & mq

        Try
            ' Using disposes mh when the block ends, so the connection opened by the constructor
            ' cannot be reused after this point.
            Using mh
                Try
                    Dim Instruccion As New OleDbCommand(strInstruccion, mh)
                    ' Parameter names are ignored by OleDb; the order of these AddWithValue calls
                    ' must match the order of the ? markers. SelloDigital and selloCFD both
                    ' receive mo.selloCFD.
                    Instruccion.Parameters.AddWithValue("@CadenaOriginal", mx)
                    Instruccion.Parameters.AddWithValue("@SelloDigital", mo.selloCFD.ToString)
                    Instruccion.Parameters.AddWithValue("@UUID", mo.UUID.ToString)
                    Instruccion.Parameters.AddWithValue("@selloCFD", mo.selloCFD.ToString)
                    Instruccion.Parameters.AddWithValue("@noCertificadoSAT", mo.noCertificadoSAT.ToString)
                    Instruccion.Parameters.AddWithValue("@selloSAT", mo.selloSAT.ToString)
                    ' Stored as text, for example a stamp at 9:05:03 on day 7 of month 4 becomes
                    ' yyyy0407 09:05:03.
                    Instruccion.Parameters.AddWithValue("@FechaTimbrado", Format(mo.FechaTimbrado, "yyyyMMdd HH:mm:ss"))
                    Instruccion.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    Throw
                End Try


            End Using
            ' mv is checked only after the row has been updated, so an early exit still leaves the
            ' stamp stored.
            If mv <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbCrLf & mv, MsgBoxStyle.Information, "Factura NO válida")
                Exit Sub
            End If
        Catch ex As Exception
            ' Also reached through the rethrow above, in which case two messages are shown before
            ' the program ends.
            mh.Close()

            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try

        mh.Close()

        'Genera el formato de impresion
        Try
            ' The PDF is produced only when c is "0"; any PDF error is ignored.
            If c = "0" Then
                Call PdfFactura.GenerarPdf(d, mx, ml, mo, False)
            End If
        Catch
        End Try

        Try
            ' Keeps the path through the last dot and appends jpg, so D:\FE\XYZ-A-15.xml becomes
            ' D:\FE\XYZ-A-15.jpg, which is deleted if present.
            d = Left(d, InStrRev(d, ".")) & "jpg"
            Do While System.IO.File.Exists(d)
                System.IO.File.Delete(d)
            Loop
        Catch
        End Try
    End Sub

End Class
End Namespace
