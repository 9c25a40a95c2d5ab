' Builds a CFD version 2.2 electronic invoice XML for one sale and records its original chain and
' seal in the database. The constructor loads the sale, the issuer settings, the line items, the
' payment row and, for linked documents, the original invoice into one shared DataSet (Datos). It
' also fixes the monthly output folder. CrearXML and CrearXMLTimbrado then call LlenarComprobante,
' which maps Datos into the shared Comprobante object (oComprobante) and ends by calling
' GenerarSello; GenerarSello signs the pipe-delimited string from CadenaOriginal. Each Crear
' method then hands the file path, chain and data to external routines and writes the chain and
' seal back to tbaVentaFE. Because CadenaOriginal reads oComprobante, it is meaningful only after
' LlenarComprobante has run. Many failures show a message and end the whole process with End
' instead of raising to the caller.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.ServiceModel

Imports System.IO
Imports Chilkat
Imports XMLGenerador.cfdv22
Imports XMLGenerador
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Security.Cryptography
Imports System.Xml.Serialization


Namespace XMLGenerador
''' <summary>
''' One instance serves one sale: the constructor opens a connection and fills Datos, and whichever
''' Crear method runs afterwards closes that connection, so each instance supports a single Crear
''' call.
''' </summary>
Public Class CFD22

#Region "Declaraciones"
    ''' <summary>
    ''' Appended to Application.StartupPath to point two folders above the executable's folder;
    ''' RutaAplicacion and the default output path in both Crear methods are built this way.
    ''' </summary>
    Private Const RutaRelativaVB As String = "\..\.." 'VB.
    Private Const RutaRelativaCSharp As String = "..\..\..\.." 'CSharp
    Private ReadOnly RutaAplicacion As String
    ''' <summary>
    ''' Output folder for the XML files: the RutaFE setting followed by the sale's month as
    ''' four-digit year, hyphen and two-digit month, plus a trailing backslash. RutaFE therefore
    ''' needs its own trailing separator for the month folder to sit inside it.
    ''' </summary>
    Private ReadOnly RutaCFD As String
    ''' <summary>
    ''' Reader that CrearXMLTimbrado uses to load the XML back from disk; it is closed on both the
    ''' success and the failure path.
    ''' </summary>
    Friend LectorXML As StreamReader

    ''' <summary>
    ''' Object model that LlenarComprobante fills, CadenaOriginal reads, GenerarSello stamps with
    ''' the seal and XmlSerializer writes; CrearXMLTimbrado replaces it with the copy deserialized
    ''' from the file.
    ''' </summary>
    Dim oComprobante As New Comprobante

    ''' <summary>
    ''' Opened in the constructor and left open; the Using blocks in the Crear methods dispose of it
    ''' after the final UPDATE.
    ''' </summary>
    Private Conexion As SqlConnection
    Private CadenaConexion As String
    ''' <summary>
    ''' Adaptador and Comando are reused for every query; each query only swaps CommandText and
    ''' fills a new named table into Datos.
    ''' </summary>
    Private Adaptador As SqlDataAdapter
    Dim Comando As New SqlCommand("")
    ''' <summary>
    ''' Holds the tables Venta, Emisor, Conceptos, Sistema, ventafpago, FacturaOriginal, CartaPorte
    ''' and OtrosImpuestos, when their queries succeed. Lookups use mixed spellings such as "emisor"
    ''' and "VentaFPAgo"; DataTableCollection finds a name regardless of case when no two tables
    ''' differ only by case.
    ''' </summary>
    Dim Datos As DataSet

    Private Contador As Integer

    ''' <summary>
    ''' Kept so that the final UPDATE can target the tbaVentaFE row of this sale.
    ''' </summary>
    Dim IDVentaActual As Long
    ''' <summary>
    ''' When this is not empty, the Crear methods show it as an informational notice after a
    ''' successful database update.
    ''' </summary>
    Dim DatosFaltantes As String = ""
    ''' <summary>
    ''' Comma-separated list of required fields that LlenarComprobante found missing. CrearXML ends
    ''' the application when it is not empty, and both Crear methods include it in their error
    ''' messages.
    ''' </summary>
    Dim CamposConError As String = ""
    Dim Mensaje As String = ""

#End Region


    ''' <summary>
    ''' Loads every table that later steps need before any XML work starts. IDVenta is a Long, so
    ''' concatenating it into the SQL yields plain digits. Any failure in the main block shows a
    ''' message and ends the process.
    ''' </summary>
    Public Sub New(ByVal IDVenta As Long)

        Dim sSQL As String

        IDVentaActual = IDVenta

        Try
            CadenaConexion = q.CadenaConexion(False)
            Conexion = New SqlConnection(CadenaConexion)
            ' The connection opened here stays open for the Crear method that follows; nothing in
            ' the constructor closes it.
            Conexion.Open()

            Adaptador = New SqlDataAdapter


            ' Left joins keep the sale row even when the client, the tbaVentaFE row or the country
            ' is missing; those columns then arrive as DBNull, which LlenarComprobante checks.
            ' TipoDoc, Subtotal and Total are selected twice; the DataAdapter gives the repeated
            ' columns a numeric suffix, so Item("TipoDoc") and Item("Total") read the first copy.
            sSQL = "Select TbaVenta.Fecha, TbaVenta.ImpresionHora, TbaVenta.Serie, TbaVenta.NoDoc, TbaVenta.TipoDoc, TbaVenta.CondPago, TbaVenta.SubTotal,TbaVenta.DescImporte, TbaVenta.Total,TbaCliente.Nombre, TbaCliente.RFC, TbaCliente.Calle, TbaCliente.NoExt, TbaCliente.NoInt, TbaCliente.Referencia, TbaCliente.Colonia, TbaCliente.Poblacion, TbaCliente.Municipio, TbaCliente.Estado, TbaPais.Descripcion As Pais, TbaCliente.CP, TbaVenta.TIVA, tbaventa.formaPago, tbaventa.TipoDoc, tbaVentaFE.Folio, tbaVentaFE.NoAprobacion, tbaVentaFE.AnoAprobacion, tbaVentaFE.CertificadoSerie, tbaVenta.Subtotal, tbaVenta.total, TbaVenta.TImpuesto2, TbaVenta.TImpuesto3, TbaVenta.TImpuesto4, TbaVenta.TImpuesto5, TbaVenta.TImpuesto6, TbaVenta.TImpuesto7, TbaVenta.TImpuesto8, TbaVenta.TImpuesto9, TbaVenta.TImpuesto10, TbaVenta.RetencionIVAPorc,  TbaVenta.RetencionIVAImp, TbaVenta.RetencionISRPorc, TbaVenta.RetencionISRImp,TbaVenta.ImporteConIVA, TbaVenta.ImporteSinIVA, TbaVenta.IDVenta2, PagoParcialidades, TbaVenta.Observaciones From TbaVenta Left Join TbaCliente ON TbaVenta.IDCliente=TbaCliente.IDCliente Left Join tbaVentaFE On tbaVenta.IDVenta = tbaVentaFE.IDVenta Left Join TbaPais ON TbaCliente.IDPais=TbaPais.IDPais Where TbaVenta.IDVenta=" & IDVenta
            Comando = New SqlCommand(sSQL, Conexion)
            Comando.CommandType = CommandType.Text
            Adaptador.SelectCommand = Comando

            Datos = New DataSet
            ' A sale ID with no row leaves Venta empty, and later Rows(0) accesses throw.
            Adaptador.Fill(Datos, "Venta")

            ' Only the first settings row is used. It supplies issuer identity and fiscal address,
            ' certificate and key file paths with the key password, the output root RutaFE, the
            ' expedition address (e-prefixed columns), the default VAT rate, names and rates of
            ' taxes 2 to 10, and the fiscal regime.
            sSQL = "Select top 1 RFC, Empresa, Calle, NoInt, NoExt, Referencia, Colonia, CP, Municipio, Poblacion, Estado, Pais, IVAxDefecto, Certificado, CertificadoLlavePrivada, CertificadoPassword, RutaFE, eCalle, eNoInt, eNoExt, eReferencia, eColonia, eCP, eMunicipio, ePoblacion, eEstado, ePais, Imp2Nombre, Imp3Nombre, Imp4Nombre, Imp5Nombre, Imp6Nombre, Imp7Nombre,Imp8Nombre,Imp9Nombre, Imp10Nombre, Imp2Porc, Imp3Porc, Imp4Porc, Imp5Porc, Imp6Porc, Imp7Porc, Imp8Porc, Imp9Porc, Imp10Porc,regimenfiscal From tbaSistema"
            Comando.CommandText = sSQL
            Adaptador.SelectCommand = Comando
            Adaptador.Fill(Datos, "Emisor")

            ' The inner join drops detail rows whose product no longer exists. The left join on
            ' units lets Unidad be DBNull, and LlenarComprobante then substitutes "Pieza".
            sSQL = "select tbaproducto.descripcion, TbaVentaDet.descripcion2, tbaventadet.cantidad, tbaventadet.precioU, tbaventadet.DescImp, tbaventadet.importe, tbaumed.descripcion As Unidad, tbaventadet.IVAImporte, tbaproducto.codigo from tbaventadet Inner join tbaproducto ON tbaventadet.idproducto=tbaproducto.idproducto Left Join tbaUMed On tbaproducto.idumed=tbaumed.idumed where tbaventadet.idventa=" & IDVenta
            Comando.CommandText = sSQL
            Adaptador.SelectCommand = Comando
            Adaptador.Fill(Datos, "Conceptos")


            sSQL = "select tbaSistema.Imp2Nombre, tbaSistema.Imp3Nombre, tbaSistema.Imp4Nombre, tbaSistema.Imp5Nombre, tbaSistema.Imp6Nombre, tbaSistema.Imp7Nombre, tbaSistema.Imp8Nombre, tbaSistema.Imp9Nombre from tbaSistema"
            Comando.CommandText = sSQL
            Adaptador.SelectCommand = Comando
            Adaptador.Fill(Datos, "Sistema")

            Try
                ' Importe is the amount paid minus change. Moneda and TipoCambio come from the
                ' currency of the payment form. The empty Catch leaves the table out of Datos when
                ' the query fails, and LlenarComprobante then falls back to the defaults "1",
                ' "Peso" and "No identificado".
                sSQL = "SELECT TbaVentaFPago.IDVenta, TbaFormaPago.Descripcion + ' ' + ISNULL(TbaVentaFPago.Notas,'') AS FormaPago, TbaVentaFPago.Importe - TbaVentaFPago.Cambio AS Importe, TbaFormaPago.IDFormaPago, TbaVentaFPago.IDVentaFPago, TbaVentaFPago.Notas, TbaMoneda.Descripcion AS Moneda, TbaMoneda.ImporteCobrar AS TipoCambio FROM TbaVentaFPago LEFT JOIN TbaFormaPago ON TbaVentaFPago.IDFormaPago = TbaFormaPago.IDFormaPago LEFT JOIN TbaMoneda ON TbaFormaPago.IDMoneda = TbaMoneda.IDMoneda Where TbaVentaFPago.IDVenta=" & IDVenta
                Comando.CommandText = sSQL
                Adaptador.SelectCommand = Comando
                Adaptador.Fill(Datos, "ventafpago")
            Catch


            End Try

            Try
                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                    If Datos.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                        If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("IDVenta2")) Then
                            If Datos.Tables("Venta").Rows(0).Item("IDVenta2") <> 0 Then
                                sSQL = "SELECT Fecha, NoDoc, Serie, Total,(select count(idventa) from tbaventa where idventa2=" & Datos.Tables("Venta").Rows(0).Item("IDVenta2") & ")as parcialidad " & "FROM TbaVenta " & "Where IDVenta=" & Datos.Tables("Venta").Rows(0).Item("IDVenta2") & " and (TipoDoc='F' or TipoDoc='I')"
                                Comando.CommandText = sSQL
                                Adaptador.SelectCommand = Comando
                                Adaptador.Fill(Datos, "FacturaOriginal")
                            End If
                        End If
                    End If
                End If

            Catch


            End Try
        Catch ex As Exception
            ' After the message the application ends, because the path built below reads Datos.
            MsgBox("Error al conectar a la base de datos" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End
        End Try

        Try
            ' Loaded in its own Try so that a failure here, such as a missing column, leaves the
            ' rest of the construction running.
            sSQL = "SELECT EnviarRFC, EnviarNombre, EnviarContacto, EnviarDom, EnviarPob, EnviarNotas, EnviarTel, EnviarCol FROM TbaVenta Where IDVenta=" & IDVenta
            Comando.CommandText = sSQL
            Adaptador.SelectCommand = Comando
            Adaptador.Fill(Datos, "CartaPorte")

        Catch ex As Exception

        End Try

        Try
            ' Like CartaPorte, a failure of this query is swallowed and the table is simply absent
            ' from Datos.
            sSQL = "SELECT Imp2Nombre, Imp3Nombre, Imp4Nombre, Imp5Nombre, Impuesto6Nombre, Impuesto7Nombre, Impuesto8Nombre, Impuesto9Nombre, Impuesto10Nombre FROM TbaSistema "
            Comando.CommandText = sSQL
            Adaptador.SelectCommand = Comando
            Adaptador.Fill(Datos, "OtrosImpuestos")

        Catch ex As Exception

        End Try

        RutaAplicacion = Application.StartupPath & RutaRelativaVB
        ' Format with "yyyy-MM" keeps only the year and month of the sale date, so all invoices of
        ' the same month share one folder.
        RutaCFD = (Datos.Tables("emisor").Rows(0).Item("RutaFE") & Format(Datos.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM")) & "\"

        ' The folder is created on demand; if creation fails the user is told the path and the
        ' process exits, so no instance exists without a usable RutaCFD.
        If Not Directory.Exists(RutaCFD) Then
            Try
                Directory.CreateDirectory(RutaCFD)
            Catch
                MessageBox.Show("No se pudo crear el directorio donde se van a almacenar el CFDI." & vbLf & RutaCFD, "Crear Directorio", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ' The application ends here, so the caller never gets the instance.
                Application.Exit()
                End
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Order matters: choose the file name, fill and sign oComprobante, serialize it, optionally
    ''' hand off to external routines when sModo is "0", then store the chain and seal and close the
    ''' connection. Any missing required field ends the process before a file is written.
    ''' </summary>
    Public Sub CrearXML(ByVal sModo As String)
        'Crear XML

        Dim sArchivo As String = (New DirectoryInfo(Application.StartupPath() & RutaRelativaVB)).FullName
        Dim Escritor As StreamWriter
        Dim sSQL As String

        Try
            ' The file name is only replaced when Serie is not DBNull. With a serie it is
            ' RFC-serie-folio.xml, otherwise RFC-folio.xml; for example RFC X, serie A and folio
            ' 15 give X-A-15.xml. The folio here is the tbaVentaFE.Folio column, while the XML
            ' folio attribute comes from NoDoc.
            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Serie")) Then
                If Datos.Tables("Venta").Rows(0).Item("Serie") <> "" Then
                    sArchivo = RutaCFD & Datos.Tables("Emisor").Rows(0).Item("rfc") & ("-" + Datos.Tables("Venta").Rows(0).Item("serie") + "-" + Datos.Tables("Venta").Rows(0).Item("folio")) & ".xml"
                Else
                    sArchivo = RutaCFD & Datos.Tables("Emisor").Rows(0).Item("rfc") & ("-" + Datos.Tables("Venta").Rows(0).Item("folio")) & ".xml"
                End If
            End If

            ' Fills every section of oComprobante and, at its end, computes the seal through
            ' GenerarSello, so the serialized file below already carries the seal.
            LlenarComprobante()

            ' A non-empty list means at least one required value was DBNull or blank; the user
            ' sees the list and the process ends without writing anything.
            If (CamposConError <> "") Then
                MsgBox("Error en los siguientes datos " & CamposConError)
                End
            End If

        Catch ex As Exception
            MsgBox("Error en los siguientes datos " & CamposConError & " " & ex.Message)
            End
        End Try

        Dim Serializador As New Xml.Serialization.XmlSerializer(GetType(Comprobante))
        Escritor = New StreamWriter(sArchivo)
        ' The XML is written with whatever attributes oComprobante holds; properties left as
        ' Nothing are omitted by XmlSerializer.
        Serializador.Serialize(Escritor, oComprobante)
        Escritor.Close()

        Try
            ' With sModo "0", the path, a freshly built chain and the whole DataSet are passed to
            ' t.aee for CondPago "D", or to v.agu for any other or null CondPago. Any exception
            ' from these calls ends the process silently through the empty Catch.
            If sModo = "0" Then
                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                    If Datos.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                        t.aee(sArchivo, CadenaOriginal(), Datos)

                    Else
                        v.agu(sArchivo, CadenaOriginal(), Datos)
                    End If
                Else
                    v.agu(sArchivo, CadenaOriginal(), Datos)
                End If

            End If
        Catch
            End
        End Try

        ' The chain is rebuilt from oComprobante after the hand-off, and the same seal value is
        ' stored in both SelloDigital and SelloCFD. Unlike the constructor's queries, this UPDATE
        ' uses parameters, so chain text containing quotes is stored as is.
        Dim sCadena As String = CadenaOriginal()
        Dim sSello As String = oComprobante.sello.ToString
        sSQL = "UPDATE tbaVentaFE SET CadenaOriginal = @CadenaOriginal, SelloDigital = @SelloDigital, SelloCFD = @SelloCFD WHERE IDVenta = @IDVenta"
        Try
            ' Using disposes of Conexion when the block ends, which also closes it; this is the
            ' last database work the instance does.
            Using Conexion
                Dim cmdActualizar As New SqlCommand(sSQL, Conexion)
                cmdActualizar.Parameters.AddWithValue("@CadenaOriginal", sCadena)
                cmdActualizar.Parameters.AddWithValue("@SelloDigital", sSello)
                cmdActualizar.Parameters.AddWithValue("@SelloCFD", sSello)
                cmdActualizar.Parameters.AddWithValue("@IDVenta", IDVentaActual)
                cmdActualizar.ExecuteNonQuery()
            End Using
            If (DatosFaltantes <> "") Then
                MsgBox("Faltan datos requeridos para la factura:" & vbNewLine & DatosFaltantes, MsgBoxStyle.Information, "Factura NO válida")
            End If
        Catch ex As Exception
            ' On a failed update the user sees a critical message and the process ends, so no
            ' caller observes a partly stored result.
            Conexion.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try

        Conexion.Close()

    End Sub


    ''' <summary>
    ''' Same pipeline as CrearXML, except that it writes no XML itself: with sModo "0" it hands the
    ''' data to w.aif or x.ajq, and it then reads whatever XML is at sArchivo back into
    ''' oComprobante. The chain and seal stored afterwards are therefore taken from that file.
    ''' CamposConError is only reported when an exception occurs, not checked on its own.
    ''' </summary>
    Public Sub CrearXMLTimbrado(ByVal sModo As String)
        'Crear XML
        Dim sArchivo As String = (New DirectoryInfo(Application.StartupPath() & RutaRelativaVB)).FullName
        Dim sSQL As String

        Try
            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Serie")) Then
                If Datos.Tables("Venta").Rows(0).Item("Serie") <> "" Then
                    ' Here the serie follows the RFC directly and only the folio is preceded by a
                    ' hyphen, so with RFC X, serie A and folio 15 the file is XA-15.xml; the
                    ' no-serie case matches CrearXML.
                    sArchivo = RutaCFD & (Datos.Tables("Emisor").Rows(0).Item("rfc") + Datos.Tables("Venta").Rows(0).Item("serie") + "-" + Datos.Tables("Venta").Rows(0).Item("folio")) & ".xml"
                Else
                    sArchivo = RutaCFD & Datos.Tables("Emisor").Rows(0).Item("rfc") & ("-" + Datos.Tables("Venta").Rows(0).Item("folio")) & ".xml"
                End If
            End If
            LlenarComprobante()
        Catch ex As Exception
            MsgBox("Error en los siguientes datos " & CamposConError & " " & ex.Message)
            End
        End Try

        Try
            If sModo = "0" Then
                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                    If Datos.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                        ' Selection mirrors CrearXML: CondPago "D" goes to w.aif, any other or
                        ' null value to x.ajq, and any exception ends the process.
                        w.aif(sArchivo, CadenaOriginal(), Datos)

                    Else
                        x.ajq(sArchivo, CadenaOriginal(), Datos)
                    End If
                Else
                    x.ajq(sArchivo, CadenaOriginal(), Datos)
                End If

            End If
        Catch
            End
        End Try

        Try
            ' If the file cannot be read or does not deserialize as a Comprobante, the connection
            ' is closed, the full exception text is shown and the method returns without updating
            ' tbaVentaFE.
            LectorXML = New StreamReader(sArchivo)
            Dim Serializador As New Xml.Serialization.XmlSerializer(oComprobante.GetType)
            oComprobante = DirectCast(Serializador.Deserialize(LectorXML), Comprobante)
            LectorXML.Close()
        Catch ex As Exception
            If LectorXML IsNot Nothing Then LectorXML.Close()
            Conexion.Close()
            MsgBox(ex.ToString())
            Return
        End Try

        ' Computed from the deserialized object, so any attribute changed in the file since
        ' LlenarComprobante ran is reflected in the stored chain.
        Dim sCadena As String = CadenaOriginal()
        Dim sSello As String = oComprobante.sello.ToString
        sSQL = "UPDATE tbaVentaFE SET CadenaOriginal = @CadenaOriginal, SelloDigital = @SelloDigital, SelloCFD = @SelloCFD WHERE IDVenta = @IDVenta"
        Try
            Using Conexion
                Dim cmdActualizar As New SqlCommand(sSQL, Conexion)
                cmdActualizar.Parameters.AddWithValue("@CadenaOriginal", sCadena)
                cmdActualizar.Parameters.AddWithValue("@SelloDigital", sSello)
                cmdActualizar.Parameters.AddWithValue("@SelloCFD", sSello)
                cmdActualizar.Parameters.AddWithValue("@IDVenta", IDVentaActual)
                cmdActualizar.ExecuteNonQuery()
            End Using
            If (DatosFaltantes <> "") Then
                MsgBox("Faltan datos requeridos para la factura:" & vbNewLine & DatosFaltantes, MsgBoxStyle.Information, "Factura NO válida")
            End If
        Catch ex As Exception
            Conexion.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        Conexion.Close()
    End Sub

    ''' <summary>
    ''' Only CR LF pairs are removed; a lone CR or LF stays in the text. The result is returned
    ''' typed as Object.
    ''' </summary>
    Public Function ChecarCamposSAT(ByVal sTexto As String) As Object
        sTexto = sTexto.Replace(vbCrLf, "")

        Return sTexto
    End Function 'Prueba para checar si hay un salto de linea en algun dato

    ''' <summary>
    ''' Reads the certificate file whose path is in the issuer's Certificado column and returns its
    ''' raw DER bytes as Base64, the form stored in the comprobante's certificado attribute. A
    ''' missing or unreadable file throws to the caller.
    ''' </summary>
    Public Function ObtenerCertificado() As Object

        'Crear variable de la ubicación del certificado
        Dim Certificado As X509Certificate = X509Certificate.CreateFromCertFile(Datos.Tables("emisor").Rows(0).Item("Certificado"))
        Dim sSerie As String = StrReverse(System.Text.Encoding.ASCII.GetString(Certificado.GetSerialNumber()))
        Return Convert.ToBase64String(Certificado.GetRawCertData())
    End Function

    ''' <summary>
    ''' Loads the XML at sRuta and returns it as a single string through XmlTextWriter without added
    ''' indentation. When the file is not well-formed, the message goes to the console and the empty
    ''' document yields an empty string.
    ''' </summary>
    Private Function FormatearXML(ByVal sRuta As String) As String

        Dim Documento As New Xml.XmlDocument()
        Try
            Documento.Load(sRuta)
        Catch ex As Xml.XmlException
            Console.WriteLine(ex.Message)
        End Try
        Dim Escritor As New StringWriter()
        Dim EscritorXml As New Xml.XmlTextWriter(Escritor)
        Documento.WriteTo(EscritorXml)
        Return Escritor.ToString()

    End Function

    ''' <summary>
    ''' Builds the pipe-delimited original chain in a fixed field order: comprobante attributes,
    ''' issuer, fiscal and expedition addresses, regime, receiver, concepts, withholdings and
    ''' transfers. It starts with "||" and ends with "||". For example, version 2.2, serie A and
    ''' folio 15 start the chain as "||2.2|A|15|". In VB a comparison with "" treats Nothing as
    ''' equal, so fields tested with &lt;&gt; "" are skipped both when empty and when unset. Fields
    ''' appended without a test still add a pipe, leaving "||" when they are empty.
    ''' </summary>
    Public Function CadenaOriginal() As String
        'Confeccionar cadena original
        Dim sCadena As String = "||" & Me.oComprobante.version
        If Me.oComprobante.serie <> "" Then sCadena = sCadena & "|" & Me.oComprobante.serie
        If Me.oComprobante.folio <> "" Then sCadena = sCadena & "|" & Me.oComprobante.folio
        If Me.oComprobante.fecha <> "" Then sCadena = sCadena & "|" & Me.oComprobante.fecha.ToString()
        If Me.oComprobante.noAprobacion <> "" Then sCadena = sCadena & "|" & Me.oComprobante.noAprobacion
        If Me.oComprobante.anoAprobacion <> "" Then sCadena = sCadena & "|" & Me.oComprobante.anoAprobacion
        ' Appended unconditionally; the enum's ToString gives its member name, such as ingreso or
        ' egreso.
        sCadena = sCadena & "|" & Me.oComprobante.tipoDeComprobante.ToString()
        If Me.oComprobante.formaDePago <> "" Then sCadena = sCadena & "|" & Me.oComprobante.formaDePago
        sCadena = sCadena & "|" & Me.oComprobante.condicionesDePago
        sCadena = sCadena & "|" & Me.oComprobante.subTotal.ToString()
        ' descuento, TipoCambio, Moneda and the original-invoice fields are tested with IsNot
        ' Nothing, so an empty string still adds a pipe while an unset value adds nothing.
        If Me.oComprobante.descuento IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.descuento
        sCadena = sCadena & "|" & Me.oComprobante.total
        sCadena = sCadena & "|" & Me.oComprobante.metodoDePago
        sCadena = sCadena & "|" & Me.oComprobante.LugarExpedicion
        If Me.oComprobante.TipoCambio IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.TipoCambio
        If Me.oComprobante.Moneda IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Moneda

        If Me.oComprobante.FolioFiscalOrig IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.FolioFiscalOrig
        If Me.oComprobante.SerieFolioFiscalOrig IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.SerieFolioFiscalOrig
        If Me.oComprobante.FechaFolioFiscalOrig IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.FechaFolioFiscalOrig
        If Me.oComprobante.MontoFolioFiscalOrig IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.MontoFolioFiscalOrig

        'Emisor
        If Me.oComprobante.Emisor.rfc <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.rfc
        If Me.oComprobante.Emisor.nombre <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.nombre
        ' Address parts follow the order calle, noExterior, noInterior, colonia, localidad,
        ' referencia, municipio, estado, pais, codigoPostal, regardless of the order in which
        ' LlenarComprobante filled them.
        If Me.oComprobante.Emisor.DomicilioFiscal.calle <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.calle
        If Me.oComprobante.Emisor.DomicilioFiscal.noExterior <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.noExterior
        If Me.oComprobante.Emisor.DomicilioFiscal.noInterior IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.noInterior
        If Me.oComprobante.Emisor.DomicilioFiscal.colonia IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.colonia
        If Me.oComprobante.Emisor.DomicilioFiscal.localidad IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.localidad
        If Me.oComprobante.Emisor.DomicilioFiscal.referencia IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.referencia
        If Me.oComprobante.Emisor.DomicilioFiscal.municipio IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.municipio
        If Me.oComprobante.Emisor.DomicilioFiscal.estado IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.estado
        If Me.oComprobante.Emisor.DomicilioFiscal.pais IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.pais
        If Me.oComprobante.Emisor.DomicilioFiscal.codigoPostal IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.DomicilioFiscal.codigoPostal
        If Me.oComprobante.Emisor.ExpedidoEn.calle IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.calle
        If Me.oComprobante.Emisor.ExpedidoEn.noExterior IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.noExterior
        If Me.oComprobante.Emisor.ExpedidoEn.noInterior IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.noInterior
        If Me.oComprobante.Emisor.ExpedidoEn.colonia IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.colonia
        If Me.oComprobante.Emisor.ExpedidoEn.localidad IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.localidad
        If Me.oComprobante.Emisor.ExpedidoEn.referencia IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.referencia
        If Me.oComprobante.Emisor.ExpedidoEn.municipio IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.municipio
        If Me.oComprobante.Emisor.ExpedidoEn.estado IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.estado
        If Me.oComprobante.Emisor.ExpedidoEn.pais IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.pais
        If Me.oComprobante.Emisor.ExpedidoEn.codigoPostal IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Emisor.ExpedidoEn.codigoPostal

        ' Requires that LlenarComprobante created RegimenFiscal; when the regime was DBNull the
        ' array is Nothing and this line throws, which reaches the catch of the Crear method.
        sCadena = sCadena & "|" & Me.oComprobante.Emisor.RegimenFiscal(0).Regimen

        'Receptor
        If Me.oComprobante.Receptor.rfc <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.rfc
        If Me.oComprobante.Receptor.nombre <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.nombre
        If Me.oComprobante.Receptor.Domicilio.calle IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.calle
        If Me.oComprobante.Receptor.Domicilio.noExterior IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.noExterior
        If Me.oComprobante.Receptor.Domicilio.noInterior IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.noInterior
        If Me.oComprobante.Receptor.Domicilio.colonia IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.colonia
        If Me.oComprobante.Receptor.Domicilio.localidad IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.localidad
        If Me.oComprobante.Receptor.Domicilio.referencia IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.referencia
        If Me.oComprobante.Receptor.Domicilio.municipio IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.municipio
        If Me.oComprobante.Receptor.Domicilio.estado IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.estado
        If Me.oComprobante.Receptor.Domicilio.pais IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.pais
        If Me.oComprobante.Receptor.Domicilio.codigoPostal IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Receptor.Domicilio.codigoPostal

        'Conceptos
        Dim i As Integer = 0
        ' Each concept contributes cantidad, unidad, descripcion, valorUnitario and importe in
        ' that order. An empty unidad is written as "Pieza", matching the default
        ' LlenarComprobante sets. Zero concepts add nothing.
        Do While i <= Me.oComprobante.Conceptos.Length - 1
            If Me.oComprobante.Conceptos(i).cantidad <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Conceptos(i).cantidad

            If Me.oComprobante.Conceptos(i).unidad <> "" Then
                sCadena = sCadena & "|" & Me.oComprobante.Conceptos(i).unidad
            Else
                sCadena = sCadena & "|" & "Pieza"
            End If
            If Me.oComprobante.Conceptos(i).descripcion <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Conceptos(i).descripcion
            If Me.oComprobante.Conceptos(i).valorUnitario <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Conceptos(i).valorUnitario
            If Me.oComprobante.Conceptos(i).importe <> "" Then sCadena = sCadena & "|" & Me.oComprobante.Conceptos(i).importe
            i = i + 1
        Loop

        'Impuestos Retenidos
        If Me.oComprobante.Impuestos.Retenciones IsNot Nothing Then
            Dim j As Integer = 0
            Do While j <= Me.oComprobante.Impuestos.Retenciones.Length - 1
                sCadena = sCadena & "|" & Me.oComprobante.Impuestos.Retenciones(j).impuesto.ToString()
                sCadena = sCadena & "|" & Me.oComprobante.Impuestos.Retenciones(j).importe
                j = j + 1
            Loop
        End If

        If Me.oComprobante.Impuestos.totalImpuestosRetenidos IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Impuestos.totalImpuestosRetenidos

        ' Each transfer adds tax name, rate and amount, for example "|IVA|16.00|160.00", followed
        ' by the transferred total, which LlenarComprobante always sets.
        If Me.oComprobante.Impuestos.Traslados IsNot Nothing Then
            Dim k As Integer = 0
            Do While k <= Me.oComprobante.Impuestos.Traslados.Length - 1
                sCadena = sCadena & "|" & Me.oComprobante.Impuestos.Traslados(k).impuesto.ToString()
                sCadena = sCadena & "|" & Me.oComprobante.Impuestos.Traslados(k).tasa
                sCadena = sCadena & "|" & Me.oComprobante.Impuestos.Traslados(k).importe
                k = k + 1
            Loop
        End If

        If Me.oComprobante.Impuestos.totalImpuestosTrasladados IsNot Nothing Then sCadena = sCadena & "|" & Me.oComprobante.Impuestos.totalImpuestosTrasladados

        'Eliminar caracteres
        sCadena = Replace(sCadena, vbTab, " ")
        ' Tabs and line breaks become spaces, then single spaces next to pipes are removed and
        ' runs of spaces are collapsed; for example "| A  B |" becomes "|A B|". The closing "||"
        ' is added only after this cleanup, so the leading spaces rule cannot eat into it.
        sCadena = Replace(sCadena, vbCr, " ")
        sCadena = Replace(sCadena, vbLf, " ")
        sCadena = Replace(sCadena, " |", "|")
        sCadena = Replace(sCadena, "| ", "|")
        ' This repeats until no double space remains, so any run of spaces becomes one.
        Do While sCadena.Contains("  ")
            sCadena = Replace(sCadena, "  ", " ")
        Loop
        sCadena = sCadena & "||"

        Return sCadena

    End Function

    ''' <summary>
    ''' Signs the original chain with the issuer's private key and stores the Base64 signature in
    ''' oComprobante.sello. Tipo 0 (the default used by LlenarComprobante) signs with SHA-1 and Tipo
    ''' 1 with MD5; any other value stores an empty seal. The key file is PKCS#8 encrypted and is
    ''' opened with the password from the settings row.
    ''' </summary>
    Public Sub GenerarSello(Optional Tipo As Long = 0)

        'Generar el sello
        Dim rsa As New Chilkat.PrivateKey()
        Dim pem As String
        Dim rsa2 As New Chilkat.Rsa()
        Dim cer As New Chilkat.Cert()
        Dim sSello As String = ""
        ' CStr of a DBNull setting throws here, before any file is read, and the exception reaches
        ' the calling Crear method.
        Dim sCertificado As String = CStr(Datos.Tables("emisor").Rows(0).Item("Certificado"))
        Dim sLlavePrivada As String = CStr(Datos.Tables("emisor").Rows(0).Item("CertificadoLlavePrivada"))
        Dim sPassword As String = CStr(Datos.Tables("emisor").Rows(0).Item("CertificadoPassword"))

        'Leer certificado de disco
        cer.LoadFromFile(sCertificado)

        ' The decrypted key is exported with GetXml into pem and imported into the Rsa object,
        ' which is the object that performs the signing.
        rsa.LoadPkcs8EncryptedFile(sLlavePrivada, sPassword)

        pem = rsa.GetXml()

        'Desbloquear componente
        If (rsa2.UnlockComponent("CHILKAT_UNLOCK_CODE")) = False Then
            MsgBox(rsa2.LastErrorText)
            End
        End If

        ' An import failure is reported as a wrong certificate password together with the
        ' component's error text, and the process ends.
        If (rsa2.ImportPrivateKey(pem)) = False Then
            MsgBox("Contraseña de certificado incorrecta" & vbLf & rsa2.LastErrorText)
            End
        End If

        ' The chain is converted to UTF-8 bytes before hashing, the signature is taken big-endian,
        ' and the result is returned as Base64 text.
        rsa2.LittleEndian = False
        rsa2.Charset = "UTF-8"
        rsa2.EncodingMode = "base64"

        Dim sCadena As String
        'Cargar la cadena original
        If Tipo = 0 Then
            sCadena = CadenaOriginal()
            sSello = rsa2.SignStringENC(sCadena, "SHA-1")
        ElseIf Tipo = 1 Then
            sCadena = CadenaOriginal()
            sSello = rsa2.SignStringENC(sCadena, "MD5")
        End If

        oComprobante.sello = sSello
    End Sub

    ''' <summary>
    ''' Maps Datos onto oComprobante section by section: comprobante attributes, issuer, fiscal and
    ''' expedition addresses, regime, receiver, concepts and taxes, then signs. A DBNull required
    ''' value is added to CamposConError instead of being assigned, so one pass collects every
    ''' missing field. Values are assigned from Object with late binding, so an unexpected type
    ''' throws to the calling Crear method.
    ''' </summary>
    Private Sub LlenarComprobante()

        oComprobante.version = "2.2"

        ' AndAlso stops at DBNull, so the string comparison is never evaluated on a null Serie; a
        ' blank serie leaves the attribute unset and it is skipped in the chain.
        If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Serie")) AndAlso Datos.Tables("Venta").Rows(0).Item("Serie") <> "" Then oComprobante.serie = CStr(Datos.Tables("Venta").Rows(0).Item("Serie"))

        Dim dRetenidos As Double = 0
        Dim dTrasladados As Double = 0

        'Campos obligatorios

        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("NoDoc")) Or Datos.Tables("Venta").Rows(0).Item("NoDoc").ToString = "" Then
            CamposConError &= "Folio, "
        Else
            oComprobante.folio = Datos.Tables("Venta").Rows(0).Item("NoDoc")
        End If

        ' The timestamp joins the date part of Fecha with the time part of ImpresionHora as
        ' yyyy-MM-ddTHH:mm:ss; ImpresionHora is only checked when Fecha is present, so at most one
        ' of the two is reported.
        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("Fecha")) Or Datos.Tables("Venta").Rows(0).Item("Fecha").ToString = "" Then
            CamposConError &= "Fecha, "
        ElseIf IsDBNull(Datos.Tables("Venta").Rows(0).Item("ImpresionHora")) Or Datos.Tables("Venta").Rows(0).Item("ImpresionHora").ToString = "" Then
            CamposConError &= "ImpresionHora, "
        Else
            oComprobante.fecha = Format(Datos.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM-dd") & "T" & Format(Datos.Tables("Venta").Rows(0).Item("ImpresionHora"), "HH:mm:ss")
        End If


        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("NoAprobacion")) Or Datos.Tables("Venta").Rows(0).Item("NoAprobacion").ToString = "" Then
            CamposConError &= "NoAprobacion, "
        Else
            oComprobante.noAprobacion = Datos.Tables("Venta").Rows(0).Item("NoAprobacion")
        End If

        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("AnoAprobacion")) Or Datos.Tables("Venta").Rows(0).Item("AnoAprobacion").ToString = "" Then
            CamposConError &= "AnoAprobacion, "
        Else
            oComprobante.anoAprobacion = Datos.Tables("Venta").Rows(0).Item("AnoAprobacion")
        End If

        ' With FacturaOriginal present and a count of 3, formaDePago becomes "Parcialidad 3 DE X".
        ' When the table was never loaded, reading it throws and the Catch sets single payment.
        ' When it exists with no rows, formaDePago stays unset and is skipped in the chain.
        Try
            If Datos.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(Datos.Tables("FacturaOriginal").Rows(0).Item("Parcialidad")) Then
                    If Datos.Tables("FacturaOriginal").Rows(0).Item("Parcialidad").ToString <> "" Then
                        oComprobante.formaDePago = "Parcialidad " & Datos.Tables("FacturaOriginal").Rows(0).Item("Parcialidad") & " DE X"
                    Else
                        oComprobante.formaDePago = "Parcialidad 1 DE X"
                    End If
                Else
                    oComprobante.formaDePago = "Parcialidad 1 DE X"
                End If
            End If
        Catch
            oComprobante.formaDePago = "Pago en una sola exhibición"
        End Try

        ' The certificate number comes from the tbaVentaFE row of the sale, while the certificate
        ' body is read from the file on disk.
        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("CertificadoSerie")) Then
            CamposConError &= "CertificadoSerie, "
        Else
            oComprobante.noCertificado = Datos.Tables("Venta").Rows(0).Item("CertificadoSerie")
        End If

        oComprobante.certificado = ObtenerCertificado()

        ' Only "C" maps to Contado; any other non-null code, including "D", maps to Credito.
        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("CondPago")) Then
            CamposConError &= "CondPago, "
        ElseIf Datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
            oComprobante.condicionesDePago = "Contado"
        Else
            oComprobante.condicionesDePago = "Credito"
        End If

        ' The null check is on SubTotal, but the value written is ImporteConIVA plus
        ' ImporteSinIVA. The mask "##0.00##" keeps two to four decimals, so 1234.5 becomes
        ' "1234.50" and 10.125 stays "10.125".
        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("SubTotal")) Then
            CamposConError &= "SubTotal, "
        Else
            oComprobante.subTotal = Format((Datos.Tables("Venta").Rows(0).Item("ImporteConIVA") + Datos.Tables("Venta").Rows(0).Item("ImporteSinIVA")), "##0.00##")
        End If

        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("DescImporte")) Then
            CamposConError &= "DescImporte, "
        Else
            oComprobante.descuento = Format(Datos.Tables("Venta").Rows(0).Item("DescImporte"), "##0.00##")
        End If
        ' Taken from the first payment row. A missing ventafpago table or an empty one throws and
        ' the Catch uses "1"; a null value is reported as an error instead.
        Try
            If IsDBNull(Datos.Tables("Ventafpago").Rows(0).Item("TipoCambio")) Then
                CamposConError &= "TipoCambio, "
            Else
                oComprobante.TipoCambio = Datos.Tables("Ventafpago").Rows(0).Item("TipoCambio")
            End If
        Catch
            oComprobante.TipoCambio = "1"
        End Try


        ' Same pattern as TipoCambio: a missing table or no rows fall back to "Peso", while a null
        ' Moneda is reported as an error.
        Try
            If IsDBNull(Datos.Tables("Ventafpago").Rows(0).Item("Moneda")) Then
                CamposConError &= "Moneda, "
            Else
                oComprobante.Moneda = Datos.Tables("Ventafpago").Rows(0).Item("Moneda")
            End If
        Catch
            oComprobante.Moneda = "Peso"
        End Try


        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("Total")) Then
            CamposConError = CamposConError & "Total, "
        Else
            oComprobante.total = Format(Datos.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
        End If

        If IsDBNull(Datos.Tables("Venta").Rows(0).Item("TipoDoc")) Then
            CamposConError = CamposConError & "TipoDoc, "
        Else
            ' F and G give ingreso, D gives egreso, and any other code also gives ingreso.
            Select Case Datos.Tables("Venta").Rows(0).Item("TipoDoc")
                Case "F", "G"
                    oComprobante.tipoDeComprobante = ComprobanteTipoDeComprobante.ingreso

                Case "D"
                    oComprobante.tipoDeComprobante = ComprobanteTipoDeComprobante.egreso
                Case Else
                    oComprobante.tipoDeComprobante = ComprobanteTipoDeComprobante.ingreso
            End Select
        End If

        ' Uses the FormaPago text of the first payment row, which is the payment form description
        ' plus its notes; a missing table, no rows or a null value all give "No identificado".
        Try
            If Datos.Tables("VentaFPAgo").Rows.Count > 0 Then
                If Not IsDBNull(Datos.Tables("ventafpago").Rows(0).Item("FormaPago")) Then
                    oComprobante.metodoDePago = Datos.Tables("ventafpago").Rows(0).Item("formapago")
                Else
                    oComprobante.metodoDePago = "No identificado"
                End If
            Else
                oComprobante.metodoDePago = "No identificado"
            End If

        Catch
            oComprobante.metodoDePago = "No identificado"
        End Try

        ' Reported as missing when eEstado is DBNull or ePais is blank; otherwise the place of
        ' issue is "eEstado, ePais".
        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eEstado")) Or Datos.Tables("Emisor").Rows(0).Item("ePais").ToString = "" Then
            CamposConError &= "LugarExpedicion, "
        Else
            oComprobante.LugarExpedicion = Datos.Tables("Emisor").Rows(0).Item("eEstado") & ", " & Datos.Tables("Emisor").Rows(0).Item("ePais")
        End If

        'Campos NO obligatorios
        'Obligatorios en Notas de Crédito
        Try
            If Not IsDBNull(Datos.Tables("FacturaOriginal").Rows(0).Item("Total")) Then
                If Datos.Tables("FacturaOriginal").Rows(0).Item("Total").ToString <> "" Then oComprobante.MontoFolioFiscalOrig = Datos.Tables("FacturaOriginal").Rows(0).Item("Total")
            End If

            If Not IsDBNull(Datos.Tables("FacturaOriginal").Rows(0).Item("Fecha")) Then
                If Datos.Tables("FacturaOriginal").Rows(0).Item("Fecha").ToString <> "" Then oComprobante.FechaFolioFiscalOrig = Format(Datos.Tables("FacturaOriginal").Rows(0).Item("Fecha"), "yyyy-MM-ddTHH:mm:ss")
            End If

            If Not IsDBNull(Datos.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                If Datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then oComprobante.SerieFolioFiscalOrig = Datos.Tables("FacturaOriginal").Rows(0).Item("Serie")
            End If

            If Not IsDBNull(Datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                If Datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then oComprobante.FolioFiscalOrig = Datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc")
            End If

        Catch

        End Try

        ' Once the list passes 80 characters a line break is appended. Because the same test
        ' repeats after each section, every later check adds another break while the list stays
        ' long, which keeps the message box readable.
        If Len(CamposConError) > 80 Then CamposConError &= vbCrLf

        'Emisor
        oComprobante.Emisor = New ComprobanteEmisor

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Empresa")) Then
            CamposConError &= "Emisor.Nombre, "
        Else
            oComprobante.Emisor.nombre = Datos.Tables("Emisor").Rows(0).Item("Empresa")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("RFC")) Then
            CamposConError &= "Emisor.RFC, "
        Else
            oComprobante.Emisor.rfc = Datos.Tables("Emisor").Rows(0).Item("RFC")
        End If

        'Emisor.DomicilioFiscal
        'CP es obligatorio en la version 3.2
        oComprobante.Emisor.DomicilioFiscal = New t_UbicacionFiscal

        ' CP, Pais, Estado, Municipio, NoExt and Calle are required in the fiscal address;
        ' Referencia, Poblacion (as localidad), Colonia and NoInt are copied only when present.
        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("CP")) Then
            CamposConError &= "Emisor.DomicilioFiscal.CP, "
        Else
            oComprobante.Emisor.DomicilioFiscal.codigoPostal = Datos.Tables("Emisor").Rows(0).Item("CP")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Pais")) Then
            CamposConError &= "Emisor.DomicilioFiscal.Pais, "
        Else
            oComprobante.Emisor.DomicilioFiscal.pais = Datos.Tables("Emisor").Rows(0).Item("Pais")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Estado")) Then
            CamposConError &= "Emisor.DomicilioFiscal.Estado, "
        Else
            oComprobante.Emisor.DomicilioFiscal.estado = Datos.Tables("Emisor").Rows(0).Item("Estado")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Municipio")) Then
            CamposConError &= "Emisor.DomicilioFiscal.Municipio, "
        Else
            oComprobante.Emisor.DomicilioFiscal.municipio = Datos.Tables("Emisor").Rows(0).Item("Municipio")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Referencia")) Then
            oComprobante.Emisor.DomicilioFiscal.referencia = Datos.Tables("Emisor").Rows(0).Item("Referencia")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Poblacion")) Then
            oComprobante.Emisor.DomicilioFiscal.localidad = Datos.Tables("Emisor").Rows(0).Item("Poblacion")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Colonia")) Then
            oComprobante.Emisor.DomicilioFiscal.colonia = Datos.Tables("Emisor").Rows(0).Item("Colonia")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("NoInt")) Then
            oComprobante.Emisor.DomicilioFiscal.noInterior = Datos.Tables("Emisor").Rows(0).Item("NoInt")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("NoExt")) Then
            CamposConError &= "Emisor.DomicilioFiscal.NoExt, "
        Else
            oComprobante.Emisor.DomicilioFiscal.noExterior = Datos.Tables("Emisor").Rows(0).Item("NoExt")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("Calle")) Then
            CamposConError &= "Emisor.DomicilioFiscal.Calle, "
        Else
            oComprobante.Emisor.DomicilioFiscal.calle = Datos.Tables("Emisor").Rows(0).Item("Calle")
        End If

        If Len(CamposConError) > 80 Then CamposConError &= vbCrLf

        'Emisor.ExpedidoEn
        oComprobante.Emisor.ExpedidoEn = New t_Ubicacion


        ' Only ePais is required for the expedition address; every other part is copied when
        ' present and otherwise left out of the XML and the chain.
        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eCP")) Then
            oComprobante.Emisor.ExpedidoEn.codigoPostal = Datos.Tables("Emisor").Rows(0).Item("eCP")
        End If

        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("ePais")) Then
            CamposConError &= "Emisor.ExpedidoEn.ePais, "
        Else
            oComprobante.Emisor.ExpedidoEn.pais = Datos.Tables("Emisor").Rows(0).Item("ePais")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eEstado")) Then
            oComprobante.Emisor.ExpedidoEn.estado = Datos.Tables("Emisor").Rows(0).Item("eEstado")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eMunicipio")) Then
            oComprobante.Emisor.ExpedidoEn.municipio = Datos.Tables("Emisor").Rows(0).Item("eMunicipio")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("ePoblacion")) Then
            oComprobante.Emisor.ExpedidoEn.localidad = Datos.Tables("Emisor").Rows(0).Item("ePoblacion")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eColonia")) Then
            oComprobante.Emisor.ExpedidoEn.colonia = Datos.Tables("Emisor").Rows(0).Item("eColonia")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eNoInt")) Then
            oComprobante.Emisor.ExpedidoEn.noInterior = Datos.Tables("Emisor").Rows(0).Item("eNoInt")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eNoExt")) Then
            oComprobante.Emisor.ExpedidoEn.noExterior = Datos.Tables("Emisor").Rows(0).Item("eNoExt")
        End If

        If Not IsDBNull(Datos.Tables("Emisor").Rows(0).Item("eCalle")) Then
            oComprobante.Emisor.ExpedidoEn.calle = Datos.Tables("Emisor").Rows(0).Item("eCalle")
        End If

        'Emisor.RegimenFiscal
        If IsDBNull(Datos.Tables("Emisor").Rows(0).Item("RegimenFiscal")) Then
            CamposConError &= "Emisor.RegimenFiscal, "
        Else

            ' Array.Resize on an array that is Nothing creates a new one-element array, so this
            ' works on the freshly created ComprobanteEmisor.
            Array.Resize(oComprobante.Emisor.RegimenFiscal, 1)
            oComprobante.Emisor.RegimenFiscal(0) = New ComprobanteEmisorRegimenFiscal
            oComprobante.Emisor.RegimenFiscal(0).Regimen = Datos.Tables("Emisor").Rows(0).Item("RegimenFiscal")
        End If

        'Receptor
        If Datos.Tables("Venta").Rows.Count > 0 Then

            If Len(CamposConError) > 80 Then CamposConError &= vbCrLf
            oComprobante.Receptor = New ComprobanteReceptor

            ' For the receiver only RFC and Pais are required; the name and every other address
            ' part are copied when present.
            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Nombre")) Then
                oComprobante.Receptor.nombre = Datos.Tables("Venta").Rows(0).Item("Nombre")
            End If

            If IsDBNull(Datos.Tables("Venta").Rows(0).Item("RFC")) Then
                CamposConError &= "Receptor.RFC, "
            Else

                oComprobante.Receptor.rfc = Datos.Tables("Venta").Rows(0).Item("RFC")
            End If

            oComprobante.Receptor.Domicilio = New t_Ubicacion

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("CP")) Then
                oComprobante.Receptor.Domicilio.codigoPostal = Datos.Tables("Venta").Rows(0).Item("CP")
            End If

            If IsDBNull(Datos.Tables("Venta").Rows(0).Item("Pais")) Then
                CamposConError &= "Receptor.Pais, "
            Else
                oComprobante.Receptor.Domicilio.pais = Datos.Tables("Venta").Rows(0).Item("Pais")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Estado")) Then
                oComprobante.Receptor.Domicilio.estado = Datos.Tables("Venta").Rows(0).Item("Estado")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Municipio")) Then
                oComprobante.Receptor.Domicilio.municipio = Datos.Tables("Venta").Rows(0).Item("Municipio")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Referencia")) Then
                oComprobante.Receptor.Domicilio.referencia = Datos.Tables("Venta").Rows(0).Item("Referencia")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Poblacion")) Then
                oComprobante.Receptor.Domicilio.localidad = Datos.Tables("Venta").Rows(0).Item("Poblacion")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Colonia")) Then
                oComprobante.Receptor.Domicilio.colonia = Datos.Tables("Venta").Rows(0).Item("Colonia")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("NoInt")) Then
                oComprobante.Receptor.Domicilio.noInterior = Datos.Tables("Venta").Rows(0).Item("NoInt")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("NoExt")) Then
                oComprobante.Receptor.Domicilio.noExterior = Datos.Tables("Venta").Rows(0).Item("NoExt")
            End If

            If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("Calle")) Then
                oComprobante.Receptor.Domicilio.calle = Datos.Tables("Venta").Rows(0).Item("Calle")
            End If

            If Len(CamposConError) > 80 Then CamposConError &= vbCrLf

            ' One ComprobanteConcepto per detail row; with no rows the array is empty and the
            ' chain gets no concept fields.
            Array.Resize(oComprobante.Conceptos, Datos.Tables("Conceptos").Rows.Count)
            Dim i As Integer = 0

            Do While i <= Datos.Tables("Conceptos").Rows.Count - 1
                oComprobante.Conceptos(i) = New ComprobanteConcepto

                If Not IsDBNull(Datos.Tables("Conceptos").Rows(i).Item("Importe")) Then oComprobante.Conceptos(i).importe = Format(Datos.Tables("Conceptos").Rows(i).Item("Importe"), "##0.00##")
                ' The unit value is PrecioU minus DescImp, so a price of 100 with a discount of 10
                ' gives "90.00"; Importe is copied as stored, not recomputed from quantity and
                ' price.
                If Not IsDBNull(Datos.Tables("Conceptos").Rows(i).Item("PrecioU")) Then oComprobante.Conceptos(i).valorUnitario = Format((Datos.Tables("Conceptos").Rows(i).Item("PrecioU") - Datos.Tables("Conceptos").Rows(i).Item("DescImp")), "##0.00##")
                If Not IsDBNull(Datos.Tables("Conceptos").Rows(i).Item("Descripcion")) Then oComprobante.Conceptos(i).descripcion = Datos.Tables("Conceptos").Rows(i).Item("Descripcion")

                If Not IsDBNull(Datos.Tables("Conceptos").Rows(i).Item("Unidad")) Then
                    oComprobante.Conceptos(i).unidad = Datos.Tables("Conceptos").Rows(i).Item("Unidad")
                Else
                    oComprobante.Conceptos(i).unidad = "Pieza"
                End If

                If IsDBNull(Datos.Tables("Conceptos").Rows(i).Item("Cantidad")) Then
                    CamposConError &= "Conceptos.Cantidad, "
                Else
                    ' Quantity uses the same two-to-four-decimal mask, so 3 becomes "3.00"; a null
                    ' quantity is reported as an error rather than defaulted.
                    oComprobante.Conceptos(i).cantidad = Format(Datos.Tables("Conceptos").Rows(i).Item("Cantidad"), "##0.00##")
                End If

                i = i + 1
            Loop
            'impuestos

            dRetenidos = 0
            dTrasladados = 0

            ' The transferred total is TIVA plus TImpuesto2 through TImpuesto10, with null terms
            ' counted as zero. If any other term fails to add, the empty Catch leaves dTrasladados
            ' at 0 and no transfer entries are built.
            Try : dTrasladados = ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TIVA")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto2")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto3")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto4")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto5")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto6")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto7")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto8")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto9")) + ImporteImpuesto(Datos.Tables("Venta").Rows(0).Item("TImpuesto10")) : Catch : End Try
            ' Sum of the IVA and ISR withholding amounts taken with Val; for example 16 and 10
            ' give 26. A conversion failure leaves it at 0 through the empty Catch, so no
            ' withholding entries are built.
            Try : dRetenidos = CDbl(Val(Datos.Tables("Venta").Rows(0).Item("RetencionIVAImp")) + Val(Datos.Tables("Venta").Rows(0).Item("RetencionISRImp"))) : Catch : End Try

            oComprobante.Impuestos = New ComprobanteImpuestos

            ' The withholding total is set only when positive, while the transferred total is
            ' always set and is "0.00" when there are no transfers.
            If dRetenidos > 0 Then oComprobante.Impuestos.totalImpuestosRetenidos = Format(dRetenidos, "##0.00##")
            oComprobante.Impuestos.totalImpuestosTrasladados = Format(dTrasladados, "##0.00##")

            ' Entries are added in a fixed order, IVA first and then ISR, and each only when its
            ' own amount is greater than zero.
            If dRetenidos > 0 Then 'Retenciones
                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("RetencionIVAImp")) Then
                    If (Datos.Tables("Venta").Rows(0).Item("RetencionIVAImp")) > 0 Then
                        ' Grows the array by one, or creates it with one slot when it is Nothing,
                        ' and the new entry always goes in the last index.
                        Array.Resize(oComprobante.Impuestos.Retenciones, If(oComprobante.Impuestos.Retenciones Is Nothing, 1, oComprobante.Impuestos.Retenciones.Length + 1))
                        oComprobante.Impuestos.Retenciones(oComprobante.Impuestos.Retenciones.Length - 1) = New ComprobanteImpuestosRetencion
                        oComprobante.Impuestos.Retenciones(oComprobante.Impuestos.Retenciones.Length - 1).impuesto = ComprobanteImpuestosRetencionImpuesto.IVA
                        oComprobante.Impuestos.Retenciones(oComprobante.Impuestos.Retenciones.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("RetencionIVAImp"), "##0.00##")
                    End If
                End If


                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                    If (Datos.Tables("Venta").Rows(0).Item("RetencionISRImp")) > 0 Then
                        Array.Resize(oComprobante.Impuestos.Retenciones, If(oComprobante.Impuestos.Retenciones Is Nothing, 1, oComprobante.Impuestos.Retenciones.Length + 1))
                        oComprobante.Impuestos.Retenciones(oComprobante.Impuestos.Retenciones.Length - 1) = New ComprobanteImpuestosRetencion
                        oComprobante.Impuestos.Retenciones(oComprobante.Impuestos.Retenciones.Length - 1).impuesto = ComprobanteImpuestosRetencionImpuesto.ISR
                        oComprobante.Impuestos.Retenciones(oComprobante.Impuestos.Retenciones.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")
                    End If
                End If

            End If

            ' TIVA is written as IVA with the default rate times 100, so 0.16 becomes "16.00".
            ' TImpuesto2 through TImpuesto10 are each written as IEPS with their matching Imp2Porc
            ' to Imp10Porc rate times 100. Each tax is added only when its amount is above zero.
            If dTrasladados > 0 Then
                'Traslados
                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TIVA")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TIVA") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IVA
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("IVAXDefecto")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TIVA"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto2")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp2Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto3")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp3Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto4")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp4Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto5")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp5Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto6")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp6Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto7")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp7Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto8")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp8Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto9")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp9Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(Datos.Tables("Venta").Rows(0).Item("TImpuesto10")) Then
                    If Datos.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                        Array.Resize(oComprobante.Impuestos.Traslados, If(oComprobante.Impuestos.Traslados Is Nothing, 1, oComprobante.Impuestos.Traslados.Length + 1))
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1) = New ComprobanteImpuestosTraslado
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).tasa = Format(Val(Datos.Tables("Emisor").Rows(0).Item("Imp10Porc")) * 100, "##0.00##")
                        oComprobante.Impuestos.Traslados(oComprobante.Impuestos.Traslados.Length - 1).importe = Format(Datos.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")
                    End If
                End If

            End If

            ' Signing happens last, so the seal covers every attribute assigned above. It runs
            ' even when CamposConError is not empty; the callers decide afterwards whether to
            ' abort.
            Call GenerarSello()

        End If

    End Sub

    ''' <summary>
    ''' Turns a DBNull tax amount into 0 so the transfer sum can add all ten columns; any other
    ''' value goes through CDbl and throws when it is not numeric.
    ''' </summary>
    Private Function ImporteImpuesto(ByVal Valor As Object) As Double
        If IsDBNull(Valor) Then Return 0
        Return CDbl(Valor)
    End Function

End Class
End Namespace
