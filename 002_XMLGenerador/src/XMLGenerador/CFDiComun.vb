' Holds what the 3.3 and 4.0 classes share. Cargar loads the issuer, sale, lines and payments into
' one DataSet. Generar then drives the pipeline: the subclass's Comprobante, Sellar (certificate,
' cadena original through the version's XSLT, RSA signature), Timbrar at the configured PAC, then
' Guardar, LeerTimbre and Registrar, and finally Imprimir for the QR and PDF. ds, cadena and
' timbre are shared state. ds stays Nothing if Cargar fails, Sellar sets cadena, and LeerTimbre
' sets timbre for the steps after it. Cancelar finds the newest TbaVentaFE row and marks it once
' the PAC returns an acuse.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Xsl
Imports System.Text
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SqlClient
Imports SW.Services

Namespace XMLGenerador
''' <summary>
''' What CFDi33 and CFDi40 share: reading the sale or payment from the POS database, sealing with
''' the company's CSD, stamping and cancelling at the PAC (tbaSistema.PACTimbrar: 4 SW, 5 SIFEI,
''' any other Formas Digitales), the file beside RutaFE, the TbaVentaFE row and the PDF with its QR.
''' Each version gives its number, namespace, comprobante and printer.
''' </summary>
Public MustInherit Class CFDiBase

    ''' <summary>
    ''' PAC codes as stored in tbaSistema.PACTimbrar. Any code other than PACSW or PACSIFEI,
    ''' including 0, takes the default branch.
    ''' </summary>
    Protected Const PACFD As Integer = 1
    Protected Const PACSW As Integer = 4
    Protected Const PACSIFEI As Integer = 5
    Protected Const NsTfd As String = "http://www.sat.gob.mx/TimbreFiscalDigitalv11"
    ''' <summary>
    ''' Used wherever a number is formatted for the XML, so amounts and rates use a dot whatever the
    ''' machine's culture.
    ''' </summary>
    Protected Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Protected conexion As String
    Protected idVenta As Long
    Protected idCobranza As Long
    ''' <summary>
    ''' Nothing after a failed Cargar, and each public entry checks it first. Llenar replaces its
    ''' tables by name.
    ''' </summary>
    Protected ds As DataSet
    ''' <summary>
    ''' The cadena original of the last comprobante certified. Registrar stores it and Timbrar
    ''' writes it to the error file.
    ''' </summary>
    Protected cadena As String
    ''' <summary>
    ''' Filled by LeerTimbre from the stamped XML. Registrar, Imprimir and the subclasses' printers
    ''' read it.
    ''' </summary>
    Protected timbre As TFDv11.TimbreFiscalDigital

    ''' <summary>"3.3" or "4.0".</summary>
    Protected MustOverride ReadOnly Property VersionCfdi As String
    Protected MustOverride ReadOnly Property NsCfdi As String
    ''' <summary>The comprobante (cfdv33 or cfdv40) of the sale or of the payment, without seal.</summary>
    Protected MustOverride Function Comprobante(ByVal pago As Boolean, ByVal cartaPorte As Boolean) As Object
    ''' <summary>
    ''' resguardo is True when the sale has rows in Retenciones and is not a payment.
    ''' </summary>
    Protected MustOverride Sub ImprimirPDF(ByVal rutaXml As String, ByVal cadenaTimbre As String, ByVal datos As DataSet, ByVal resguardo As Boolean)

    ''' <summary>The issuer, then the sale (IDVenta) or the payment (IDCobranza); on a failure the
    ''' program's message and ds stays Nothing.</summary>
    Protected Sub Cargar(ByVal IDVenta As Long, ByVal IDCobranza As Long)
        ' The ids are kept in fields because NombreArchivo, Registrar, Cancelar and CargarPago
        ' read them later. CargarPago may replace idCobranza.
        Me.idVenta = IDVenta
        Me.idCobranza = IDCobranza
        Try
            ' The connection string that every later Llenar and Ejecutar opens.
            conexion = CadenaConexion(False)
            ds = New DataSet
            Llenar("Emisor", "SELECT TOP 1 RFC, Empresa, NombreComercial, RegimenFiscal, Calle, NoExt, NoInt, Colonia, CP, Municipio, Poblacion, Estado, Pais, " &
                   "eCalle, eNoExt, eNoInt, eColonia, eCP, eMunicipio, ePoblacion, eEstado, ePais, Imp2Nombre, Imp3Nombre, Imp4Nombre, Imp5Nombre, " &
                   "Imp6Nombre, Imp7Nombre, Imp8Nombre, Imp9Nombre, Imp10Nombre, Certificado, CertificadoLlavePrivada, CertificadoPassword, RutaFE, " &
                   "PACUsuario, PACPass, PACTimbrar FROM tbaSistema")
            ' The issuer is read first. A sale is read before its payment so that CargarPago can
            ' find it already loaded.
            If ds.Tables("Emisor").Rows.Count = 0 Then
                MsgBox("No estan capturados los datos de la empresa (tbaSistema)", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                ds = Nothing
            ElseIf IDVenta <> 0 AndAlso Not CargarVenta(IDVenta) Then
                MsgBox("No existe la venta " & IDVenta, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                ds = Nothing
            ElseIf IDCobranza <> 0 AndAlso Not CargarPago() Then
                ds = Nothing
            End If
        Catch ex As Exception
            MsgBox("Error al leer base de datos" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "XMLGen")
            ds = Nothing
        End Try
    End Sub

    ''' <summary>Stamps the sale (or, when pago, its payment) through the PAC's production service.
    ''' regen "1" (NoPDF) skips the PDF.</summary>
    Public Sub generarxml(ByVal regen As String, ByVal pago As Boolean, ByVal cartaPorte As Boolean)
        ' pruebas False sends the document to the production service.
        Generar(regen, pago, cartaPorte, False)
    End Sub

    ''' <summary>The P forms: the same document, stamped through the PAC's test (pruebas) service.</summary>
    Public Sub generarxmlpenles(ByVal regen As String, ByVal pago As Boolean, ByVal cartaPorte As Boolean)
        Generar(regen, pago, cartaPorte, True)
    End Sub

    ''' <summary>Builds, seals, stamps (at the PAC's test service when pruebas), saves, records and,
    ''' unless regen is "1" (NoPDF), prints the sale or its payment.</summary>
    Protected Sub Generar(ByVal regen As String, ByVal pago As Boolean, ByVal cartaPorte As Boolean, ByVal pruebas As Boolean)
        ' Stops silently when loading failed, since Cargar already reported it.
        If ds Is Nothing Then Exit Sub
        ' A payment requested from a sale id, with Cobranza not yet loaded, loads that sale's
        ' latest payment. If that fails, CargarPago's message has already been shown.
        If pago AndAlso Not ds.Tables.Contains("Cobranza") AndAlso Not CargarPago() Then Exit Sub
        ' Computed before sealing, so that a stamping error can write its -Error files where the
        ' XML would go.
        Dim nombre As String = NombreArchivo(pago)
        Dim xml As String = Nothing
        Try
            ' Any exception while building or signing, such as a missing certificate or key file
            ' or a wrong password, ends the run with this message.
            xml = Sellar(Comprobante(pago, cartaPorte))
        Catch ex As Exception
            MsgBox("Error al generar el sello digital version " & VersionCfdi & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            Exit Sub
        End Try
        ' Nothing means the PAC refused or the call failed. Timbrar has already reported it and
        ' written its error files.
        Dim timbrado As String = Timbrar(xml, pruebas, nombre)
        If timbrado Is Nothing Then Exit Sub
        Try
            ' The file is written first, then the stamp is parsed from the same text, then the row
            ' is inserted. Registrar needs timbre and the cadena set by Sellar. A failure in any
            ' of these skips the PDF, possibly after the file is already saved.
            Guardar(timbrado, nombre & ".xml")
            LeerTimbre(timbrado)
            Registrar(pago)
        Catch ex As Exception
            MsgBox("Error al guardar el timbre" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "XMLGen")
            Exit Sub
        End Try
        ' regen "1" skips only the PDF. The XML and the database row are already written.
        If regen <> "1" Then Imprimir(nombre & ".xml", pago)
    End Sub

    ''' <summary>Cancels the last stamp of the sale (or of the payment) at the PAC given, keeps the
    ''' acuse beside the XML and marks the TbaVentaFE row Cancelado = -1.</summary>
    Protected Sub Cancelar(ByVal pac As Integer, ByVal pruebas As Boolean)
        If ds Is Nothing Then Exit Sub
        ' Whether a payment or a sale is cancelled depends only on a nonzero idCobranza. CFDi33
        ' sets it to 0 whenever a sale id is given.
        Dim pago As Boolean = idCobranza <> 0
        ' Takes the newest TbaVentaFE row of the document, whatever its version or cancelled
        ' state.
        Dim fe As DataTable = Llenar("FE", "SELECT TOP 1 IDVentaFE, UUID FROM TbaVentaFE WHERE " & If(pago, "IDCobranza", "IDVenta") & "=@ID ORDER BY IDVentaFE DESC",
                                     New SqlParameter("@ID", If(pago, idCobranza, idVenta)))
        ' DBNull's ToString is empty, so a row without a UUID counts as not stamped.
        If fe.Rows.Count = 0 OrElse fe.Rows(0)("UUID").ToString = "" Then
            MsgBox("El documento no ha sido timbrado, no hay UUID que cancelar", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            Exit Sub
        End If
        Dim uuid As String = fe.Rows(0)("UUID").ToString
        Dim respuesta As String = Nothing
        ' CancelarEnPAC fills respuesta on both outcomes, and it is shown to the user either way.
        Dim acuse As String = CancelarEnPAC(uuid, pac, pruebas, respuesta)
        If acuse Is Nothing Then
            MsgBox("Error al Cancelar" & vbCrLf & respuesta, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            Exit Sub
        End If
        Try
            ' The acuse file is best effort. If writing it fails, the row is still marked.
            File.WriteAllText(NombreArchivo(pago) & "-AcuseCancelacion.txt", acuse)
        Catch
        End Try
        ' Marks only the row found above, with the local time of the cancellation.
        Ejecutar("UPDATE TbaVentaFE SET Cancelado=-1, FechaCancelacion=@FechaCancelacion WHERE IDVentaFE=@IDVentaFE",
                 New SqlParameter("@FechaCancelacion", Now), New SqlParameter("@IDVentaFE", fe.Rows(0)("IDVentaFE")))
        MsgBox(respuesta, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "XMLGen")
    End Sub

#Region "Datos"
    Protected Function Llenar(ByVal tabla As String, ByVal sql As String, ByVal ParamArray parametros() As SqlParameter) As DataTable
        ' Each call opens its own connection. The adapter's Fill opens and closes it.
        Using cn As New SqlConnection(conexion), da As New SqlDataAdapter(sql, cn)
            da.SelectCommand.Parameters.AddRange(parametros)
            ' Lets the same name be filled again, as FE and Cobranza are. Without the removal,
            ' Fill would add the new rows to the old ones.
            If ds.Tables.Contains(tabla) Then ds.Tables.Remove(tabla)
            ' The table stays in ds, where the printers and later steps read it.
            da.Fill(ds, tabla)
        End Using
        Return ds.Tables(tabla)
    End Function

    Protected Sub Ejecutar(ByVal sql As String, ByVal ParamArray parametros() As SqlParameter)
        Using cn As New SqlConnection(conexion), cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddRange(parametros)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The sale, its lines, taxes and payments in the tables the printers read.</summary>
    Protected Function CargarVenta(ByVal id As Long) As Boolean
        ' The LEFT JOINs keep a sale that has no customer or country. Those fields are then
        ' DBNull, and Texto's fallbacks apply.
        Llenar("Venta", "SELECT TbaVenta.IDVenta, TbaVenta.Fecha, TbaVenta.Serie, TbaVenta.NoDoc, TbaVenta.TipoDoc, TbaVenta.CondPago, TbaVenta.SubTotal, " &
               "TbaVenta.DescImporte, TbaVenta.Total, TbaVenta.TIVA, TbaVenta.RetencionIVAImp, TbaVenta.RetencionISRImp, TbaVenta.RetencionOtrasImp, " &
               "TbaVenta.IDVenta2, TbaVenta.Observaciones, TbaVenta.EnviarRFC, TbaVenta.EnviarNombre, TbaCliente.Nombre, TbaCliente.RFC, TbaCliente.Calle, " &
               "TbaCliente.NoExt, TbaCliente.NoInt, TbaCliente.Colonia, TbaCliente.Poblacion, TbaCliente.Municipio, TbaCliente.Estado, " &
               "TbaPais.Descripcion AS Pais, TbaCliente.CP, TbaCliente.RegimenFiscal AS RegimenFiscalReceptor, TbaCliente.UsoCFDI " &
               "FROM TbaVenta LEFT JOIN TbaCliente ON TbaVenta.IDCliente=TbaCliente.IDCliente LEFT JOIN TbaPais ON TbaCliente.IDPais=TbaPais.IDPais " &
               "WHERE TbaVenta.IDVenta=@IDVenta", New SqlParameter("@IDVenta", id))
        ' Only a missing sale returns False. The other tables may come back empty.
        If ds.Tables("Venta").Rows.Count = 0 Then Return False
        ' The INNER JOIN leaves out any line whose product row is missing.
        Llenar("Conceptos", "SELECT TbaProducto.Codigo, TbaProducto.Descripcion, TbaVentaDet.Descripcion2, TbaVentaDet.Cantidad, TbaVentaDet.PrecioU, " &
               "TbaVentaDet.DescImp, TbaVentaDet.Importe, TbaVentaDet.IVAImporte, TbaProducto.IVA, TbaProducto.CodigoSAT, TbaProducto.Peso, " &
               "TbaProducto.RFCTercero, TbaProducto.NombreTercero, " &
               "TbaUMed.Descripcion AS Unidad, TbaUMed.ClaveSAT FROM TbaVentaDet INNER JOIN TbaProducto ON TbaVentaDet.IDProducto=TbaProducto.IDProducto " &
               "LEFT JOIN TbaUMed ON TbaProducto.IDUMed=TbaUMed.IDUMed WHERE TbaVentaDet.IDVenta=@IDVenta", New SqlParameter("@IDVenta", id))
        ' Its row count decides the resguardo flag that Imprimir passes to the printer.
        Llenar("Retenciones", "SELECT TbaVentaImp.Descripcion, ImporteFederalMostrar AS Federal, ImporteEstatalMostrar AS Estatal FROM TbaVentaImp " &
               "INNER JOIN TbaImpuesto ON TbaVentaImp.IDImpuesto=TbaImpuesto.IDImpuesto WHERE IDVenta=@IDVenta ORDER BY Posicion", New SqlParameter("@IDVenta", id))
        ' Importe is net of the change given. For PUE sales, the first row's Codigo becomes
        ' FormaPago.
        Llenar("ventafpago", "SELECT TbaFormaPago.Codigo, TbaFormaPago.Descripcion AS FormaPago, TbaVentaFPago.Importe - TbaVentaFPago.Cambio AS Importe, " &
               "TbaFormaPago.IDFormaPago, TbaVentaFPago.IDVentaFPago, TbaMoneda.Descripcion AS Moneda, TbaMoneda.ImporteCobrar AS TipoCambio FROM TbaVentaFPago " &
               "LEFT JOIN TbaFormaPago ON TbaVentaFPago.IDFormaPago=TbaFormaPago.IDFormaPago LEFT JOIN TbaMoneda ON TbaFormaPago.IDMoneda=TbaMoneda.IDMoneda " &
               "WHERE TbaVentaFPago.IDVenta=@IDVenta", New SqlParameter("@IDVenta", id))
        ' A credit note (CondPago D) names the invoice it comes from (IDVenta2) and relates its UUID.
        Dim original As Object = ds.Tables("Venta").Rows(0)("IDVenta2")
        ' A DBNull IDVenta2 is replaced by 0 so the parameter has a value. The LEFT JOIN keeps an
        ' original sale that has no stamp, so its UUID may be DBNull. Rows come newest stamp
        ' first.
        Llenar("FacturaOriginal", "SELECT TbaVenta.Serie, TbaVenta.NoDoc, TbaVentaFE.UUID FROM TbaVenta LEFT JOIN TbaVentaFE ON TbaVentaFE.IDVenta=TbaVenta.IDVenta " &
               "WHERE TbaVenta.IDVenta=@IDVenta2 ORDER BY TbaVentaFE.IDVentaFE DESC", New SqlParameter("@IDVenta2", If(IsDBNull(original), 0, original)))
        Return True
    End Function

    ''' <summary>The payment (TbaCobranza) and every document paid under its folio. From a sale
    ''' (IDVenta4.0CP) it takes the sale's last payment.</summary>
    Protected Function CargarPago() As Boolean
        ' When a sale id was given without a payment id, the sale's payment with the highest
        ' IDCobranza is used.
        If idCobranza = 0 Then
            Dim ultimo = Llenar("Cobranza", "SELECT MAX(IDCobranza) AS IDCobranza FROM TbaCobranza WHERE IDVenta=@IDVenta", New SqlParameter("@IDVenta", idVenta))
            ' MAX over no rows returns one row holding DBNull, not zero rows.
            If IsDBNull(ultimo.Rows(0)(0)) Then
                MsgBox("La venta " & idVenta & " no tiene pagos registrados", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                Return False
            End If
            ' Replaces the field, so ComprobantePago, NombreArchivo and Registrar use this payment
            ' id.
            idCobranza = ultimo.Rows(0)(0)
        End If
        ' The self-join on Folio returns every TbaCobranza row that shares the given payment's
        ' folio, one per document paid. PagadoAntes sums that sale's payments with a lower
        ' IDCobranza, and Parcialidad counts them including this one. Example: a sale paid by ids
        ' 10, 15 and 20, each for 100; row 20 has PagadoAntes 200 and Parcialidad 3.
        Dim pagos = Llenar("Cobranza", "SELECT C2.IDCobranza, C2.IDVenta, C2.FechaCobro, C2.Importe, TbaFormaPago.Codigo AS FormaDePagoP, TbaVenta.Serie, TbaVenta.NoDoc, " &
               "TbaVenta.SubTotal, TbaVenta.TIVA, TbaVenta.Total, " &
               "(SELECT ISNULL(SUM(C3.Importe), 0) FROM TbaCobranza AS C3 WHERE C3.IDVenta=C2.IDVenta AND C3.IDCobranza<C2.IDCobranza) AS PagadoAntes, " &
               "(SELECT COUNT(C3.IDCobranza) FROM TbaCobranza AS C3 WHERE C3.IDVenta=C2.IDVenta AND C3.IDCobranza<=C2.IDCobranza) AS Parcialidad " &
               "FROM TbaCobranza INNER JOIN TbaCobranza AS C2 ON C2.Folio=TbaCobranza.Folio LEFT JOIN TbaVenta ON TbaVenta.IDVenta=C2.IDVenta " &
               "LEFT JOIN TbaFormaPago ON TbaFormaPago.IDFormaPago=C2.IDFormaPago WHERE TbaCobranza.IDCobranza=@IDCobranza", New SqlParameter("@IDCobranza", idCobranza))
        If pagos.Rows.Count = 0 Then
            MsgBox("No existe el pago " & idCobranza, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            Return False
        End If
        ' Added in memory, since the query returns no UUID.
        pagos.Columns.Add("UUID", GetType(String))
        For Each fila As DataRow In pagos.Rows
            ' Each paid sale needs its newest UUID, of any version. One unstamped document aborts
            ' the whole payment.
            Dim fe = Llenar("FE", "SELECT TOP 1 UUID FROM TbaVentaFE WHERE IDVenta=@IDVenta AND UUID IS NOT NULL ORDER BY IDVentaFE DESC", New SqlParameter("@IDVenta", fila("IDVenta")))
            If fe.Rows.Count = 0 Then
                MsgBox("La venta " & fila("Serie").ToString & " " & fila("NoDoc").ToString & " del pago no ha sido timbrada", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                Return False
            End If
            fila("UUID") = fe.Rows(0)("UUID")
        Next
        ' The customer and the printed tables come from the first document paid.
        Dim venta = ds.Tables("Venta")
        ' Loads the first paid sale when no sale, or a different one, is loaded. The header, the
        ' file name and the printed tables all come from it.
        If venta Is Nothing OrElse venta.Rows.Count = 0 OrElse CLng(venta.Rows(0)("IDVenta")) <> CLng(pagos.Rows(0)("IDVenta")) Then CargarVenta(pagos.Rows(0)("IDVenta"))
        Return True
    End Function
#End Region

#Region "Comprobante"
    Protected Shared Function Importe(ByVal valor As Object) As String
        ' Two decimals in invariant culture, with DBNull as zero: 1234.5 gives 1234.50.
        Return CDec(If(IsDBNull(valor), 0, valor)).ToString("0.00", Inv)
    End Function

    Protected Shared Function Texto(ByVal valor As Object, Optional ByVal omision As String = Nothing) As String
        ' Returns the trimmed text. DBNull or blank gives omision, Nothing by default, and a
        ' Nothing value is then left out by Nodo and by the serializer's attributes.
        Return If(IsDBNull(valor) OrElse Trim(valor.ToString) = "", omision, Trim(valor.ToString))
    End Function

    ''' <summary>A complement element (prefix:name in ns) under padre with the attributes given as
    ''' name/value pairs; a Nothing value leaves its attribute out.</summary>
    Protected Shared Function Nodo(ByVal padre As XmlNode, ByVal nombre As String, ByVal ns As String, ByVal ParamArray atributos() As String) As XmlElement
        ' Creates the element in the document that owns padre, or in padre when it is the document
        ' itself. Appended to a document it becomes the root, so each complement starts from a new
        ' XmlDocument.
        Dim e = If(TypeOf padre Is XmlDocument, CType(padre, XmlDocument), padre.OwnerDocument).CreateElement(nombre, ns)
        ' Reads the arguments as name/value pairs, and a trailing unpaired name is ignored.
        ' Example: ("a", "1", "b", Nothing) writes only a="1".
        For i As Integer = 0 To atributos.Length - 2 Step 2
            If atributos(i + 1) IsNot Nothing Then e.SetAttribute(atributos(i), atributos(i + 1))
        Next
        padre.AppendChild(e)
        Return e
    End Function

    ''' <summary>Carta porte 2.0 in its plainest form: from the issuer's address to the customer's
    ''' (or the EnviarRFC/EnviarNombre consignee), with one Mercancia per line.</summary>
    Protected Function CartaPorte20(ByVal rfcEmisor As String, ByVal rfcReceptor As String) As XmlElement
        Const ns As String = "http://www.sat.gob.mx/CartaPorte20"
        Dim doc As New XmlDocument
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        Dim venta As DataRow = ds.Tables("Venta").Rows(0)
        ' The sale's date serves as both the departure and the arrival time.
        Dim fecha As String = CDate(venta("Fecha")).ToString("yyyy-MM-ddTHH:mm:ss")
        ' Root of a new document. It is returned for the caller to place in Complemento.
        Dim cp = Nodo(doc, "cartaporte20:CartaPorte", ns, "Version", "2.0", "TranspInternac", "No")
        Dim ubicaciones = Nodo(cp, "cartaporte20:Ubicaciones", ns)
        Nodo(Nodo(ubicaciones, "cartaporte20:Ubicacion", ns, "TipoUbicacion", "Origen", "RFCRemitenteDestinatario", rfcEmisor, "FechaHoraSalidaLlegada", fecha),
             "cartaporte20:Domicilio", ns, "Calle", Texto(emisor("Calle")), "NumeroExterior", Texto(emisor("NoExt")), "Municipio", Texto(emisor("Municipio")),
             "Estado", Texto(emisor("Estado")), "Pais", "MEX", "CodigoPostal", Texto(emisor("CP")))
        ' The destination RFC is EnviarRFC when present and otherwise the comprobante's receptor
        ' RFC. The postal code falls back to the issuer's.
        Nodo(Nodo(ubicaciones, "cartaporte20:Ubicacion", ns, "TipoUbicacion", "Destino", "RFCRemitenteDestinatario", Texto(venta("EnviarRFC"), rfcReceptor),
                  "NombreRemitenteDestinatario", Texto(venta("EnviarNombre")), "FechaHoraSalidaLlegada", fecha),
             "cartaporte20:Domicilio", ns, "Calle", Texto(venta("Calle")), "NumeroExterior", Texto(venta("NoExt")), "Municipio", Texto(venta("Municipio")),
             "Estado", Texto(venta("Estado")), "Pais", "MEX", "CodigoPostal", Texto(venta("CP"), Texto(emisor("CP"))))
        Dim lineas = ds.Tables("Conceptos").Rows.Cast(Of DataRow)
        ' A line's weight is the product's Peso times the quantity, with DBNull Peso counting as
        ' zero: Peso 2.5 and Cantidad 4 give 10.000.
        Dim peso = Function(l As DataRow) CDec(If(IsDBNull(l("Peso")), 0, l("Peso"))) * CDec(l("Cantidad"))
        ' PesoBrutoTotal sums the same lambda over every line. NumTotalMercancias is the line
        ' count.
        Dim mercancias = Nodo(cp, "cartaporte20:Mercancias", ns, "PesoBrutoTotal", lineas.Sum(peso).ToString("0.000", Inv), "UnidadPeso", "KGM", "NumTotalMercancias", lineas.Count.ToString)
        For Each l In lineas
            Nodo(mercancias, "cartaporte20:Mercancia", ns, "BienesTransp", Texto(l("CodigoSAT"), "01010101"), "Descripcion", Texto(l("Descripcion"), "-"),
                 "Cantidad", CDec(l("Cantidad")).ToString("0.######", Inv), "ClaveUnidad", Texto(l("ClaveSAT"), "H87"), "PesoEnKg", peso(l).ToString("0.000", Inv))
        Next
        Return cp
    End Function
#End Region

#Region "Sello, timbre, archivo"
    Protected Function Serializar(ByVal cfdi As Object) As String
        Dim ns As New XmlSerializerNamespaces
        ' Fixes the cfdi and xsi prefixes so the output uses them instead of generated ones.
        ns.Add("cfdi", NsCfdi)
        ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        Using ms As New MemoryStream
            ' UTF-8 without a byte order mark.
            Using w = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
                Dim serializador As New XmlSerializer(cfdi.GetType)
                serializador.Serialize(w, cfdi, ns)
            End Using
            ' Decodes the bytes the writer produced, so the returned text is exactly the
            ' serialized XML.
            Return Encoding.UTF8.GetString(ms.ToArray)
        End Using
    End Function

    ''' <summary>Cadena original through cadenaoriginal_3_3/4_0.xslt beside the exe (written from the
    ''' resources, as every start does, when it is missing).</summary>
    Protected Function CadenaOriginal(ByVal xml As String) As String
        Dim ruta As String = My.Application.Info.DirectoryPath
        Dim hoja As String = "cadenaoriginal_" & VersionCfdi.Replace(".", "_")
        ' Files are written only when the main sheet is missing. Complement sheets are written
        ' where absent. In the main sheet, the text ruta is replaced with the XSLT folder so its
        ' references point there.
        If Not File.Exists(ruta & "\" & hoja & ".xslt") Then
            Directory.CreateDirectory(ruta & "\XSLT")
            With My.Resources.ResourceManager
                For Each complemento In {"Pagos10", "Pagos20", "terceros11", "CartaPorte20", "implocal", "nomina12"}
                    If Not File.Exists(ruta & "\XSLT\" & complemento & ".xslt") Then File.WriteAllText(ruta & "\XSLT\" & complemento & ".xslt", .GetString(complemento))
                Next
                File.WriteAllText(ruta & "\" & hoja & ".xslt", .GetString(hoja).Replace("ruta", ruta & "\XSLT"))
            End With
        End If
        Dim xslt As New XslCompiledTransform
        ' XmlUrlResolver lets the sheet's references be read from disk.
        xslt.Load(ruta & "\" & hoja & ".xslt", XsltSettings.Default, New XmlUrlResolver)
        ' Applies the sheet to the serialized XML. The output is the cadena that gets signed.
        Using lector = Global.System.Xml.XmlReader.Create(New StringReader(xml)), salida As New StringWriter
            xslt.Transform(lector, Nothing, salida)
            Return salida.ToString
        End Using
    End Function

    ''' <summary>SAT's certificate number: the serial's bytes are ASCII digits.</summary>
    Protected Shared Function NoCertificado(ByVal certificado As X509Certificate2) As String
        ' GetSerialNumber returns the bytes least significant first, so they are reversed before
        ' being read as text.
        Return Encoding.ASCII.GetString(certificado.GetSerialNumber.Reverse.ToArray)
    End Function

    ''' <summary>The CSD private key: SAT's .key is a password-encrypted PKCS#8 (DER).</summary>
    Protected Function LlavePrivada() As Org.BouncyCastle.Crypto.Parameters.RsaPrivateCrtKeyParameters
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        ' Reads the .key path and password from tbaSistema. A wrong password makes DecryptKey
        ' throw, which Generar reports as a seal error.
        Return Org.BouncyCastle.Security.PrivateKeyFactory.DecryptKey(emisor("CertificadoPassword").ToString.ToCharArray, File.ReadAllBytes(emisor("CertificadoLlavePrivada")))
    End Function

    ''' <summary>Adds NoCertificado and Certificado to the comprobante and returns its cadena original.</summary>
    Protected Function Certificar(ByVal cfdi As Object) As String
        ' The .cer comes from the path in tbaSistema.Certificado. The same bytes give both the
        ' number and the base64 text.
        Dim cer() As Byte = File.ReadAllBytes(ds.Tables("Emisor").Rows(0)("Certificado"))
        ' Late-bound: cfdi is a cfdv33 or cfdv40 Comprobante, and both have these properties.
        cfdi.NoCertificado = NoCertificado(New X509Certificate2(cer))
        cfdi.Certificado = Convert.ToBase64String(cer)
        ' Serialized with the certificate fields and no Sello, which is the form the cadena is
        ' taken from.
        Return CadenaOriginal(Serializar(cfdi))
    End Function

    ''' <summary>Adds NoCertificado, Certificado and Sello (SHA-256 RSA of the cadena original) and
    ''' returns the XML to stamp.</summary>
    Protected Function Sellar(ByVal cfdi As Object) As String
        ' Sets the shared cadena field that Timbrar and Registrar read.
        cadena = Certificar(cfdi)
        ' The BouncyCastle key is converted to a .NET RSA, which is disposed after signing.
        Using rsa As RSA = Org.BouncyCastle.Security.DotNetUtilities.ToRSA(LlavePrivada())
            ' Signs the cadena's UTF-8 bytes with SHA-256 and PKCS#1 v1.5 padding. The base64
            ' signature becomes the Sello.
            cfdi.Sello = Convert.ToBase64String(rsa.SignData(Encoding.UTF8.GetBytes(cadena), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
        End Using
        ' Serialized again so that the returned XML carries the Sello.
        Return Serializar(cfdi)
    End Function

    Protected Function PAC() As Integer
        Dim valor As Object = ds.Tables("Emisor").Rows(0)("PACTimbrar")
        ' A DBNull setting counts as 0, which takes the default branch in Timbrar and
        ' CancelarEnPAC.
        Return If(IsDBNull(valor), 0, CInt(valor))
    End Function

    Private Function UrlSW(ByVal pruebas As Boolean) As String
        ' pruebas chooses the test or the production URL from the application settings.
        Return If(pruebas, My.Settings.SWURLPruebas, My.Settings.SWURL)
    End Function

    Private Function ServicioFD(ByVal pruebas As Boolean) As Produccion.WSForcogsaService
        ' A new proxy on each call, with its URL taken from the settings according to pruebas.
        Return New Produccion.WSForcogsaService With {.Url = If(pruebas, My.Settings.XMLGen_CFDI33FDPruebas_WSForcogsaService, My.Settings.XMLGen_Produccion_WSForcogsaService)}
    End Function

    ''' <summary>Sends the sealed XML to the company's PAC. On a refusal shows the PAC's message,
    ''' writes nombre-Error.txt (message and cadena original) and nombre-Error.xml, and returns Nothing.</summary>
    Protected Function Timbrar(ByVal xml As String, ByVal pruebas As Boolean, ByVal nombre As String) As String
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        ' The PAC credentials come from tbaSistema and are sent in whichever branch is taken.
        Dim usuario As String = emisor("PACUsuario").ToString, clave As String = emisor("PACPass").ToString
        Dim falla As String
        Try
            Select Case PAC()
                Case PACSW
                    ' Succeeds only on status "success". Otherwise the message and its detail
                    ' become the error.
                    Dim respuesta = New Stamp.StampService(UrlSW(pruebas), usuario, clave).Timbrar(xml)
                    If respuesta.status = "success" Then Return respuesta.data.cfdi
                    falla = respuesta.message & " " & respuesta.messageDetail
                Case PACSIFEI
                    ' Packs the XML into an in-memory zip as its single entry, cfdi.xml.
                    Dim zip As New MemoryStream
                    Using archivo As New Ionic.Zip.ZipFile
                        archivo.AddEntry("cfdi.xml", Encoding.UTF8.GetBytes(xml))
                        archivo.Save(zip)
                    End Using
                    ' This branch calls the same service whatever pruebas is. The reply bytes are
                    ' read as a zip, and its first entry, decoded as UTF-8, is returned as the
                    ' stamped XML.
                    Dim timbrado = New PruebasSIFEI.SIFEIService().getCFDI(usuario, clave, zip.ToArray, "", "")
                    Using archivo = Ionic.Zip.ZipFile.Read(New MemoryStream(timbrado)), lector As New StreamReader(archivo.Entries.First.OpenReader, Encoding.UTF8)
                        Return lector.ReadToEnd
                    End Using
                Case Else
                    Dim servicio = ServicioFD(pruebas)
                    ' Authenticates first, then stamps with the returned token.
                    Dim timbrado = servicio.Timbrar(xml, servicio.Autenticar(usuario, clave).token)
                    ' A blank cfdi counts as a refusal. mensaje and codigo become the error.
                    If timbrado.cfdi IsNot Nothing AndAlso timbrado.cfdi.Trim.Length > 0 Then Return timbrado.cfdi
                    falla = timbrado.mensaje & "  Codigo de error: " & timbrado.codigo
            End Select
        Catch ex As Exception
            ' Any exception, from the network or from reading a reply, is reported the same way as
            ' a refusal.
            falla = ex.Message
        End Try
        MsgBox("Error en timbrado " & falla, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
        Try
            ' The error files are best effort, and a failure writing them is ignored.
            File.WriteAllText(nombre & "-Error.txt", falla & vbCrLf & "cadena original" & vbCrLf & cadena)
            File.WriteAllText(nombre & "-Error.xml", xml)
        Catch
        End Try
        ' Nothing tells Generar to stop before saving.
        Return Nothing
    End Function

    ''' <summary>Asks the PAC (PACFD, PACSW or PACSIFEI) to cancel the UUID. Returns the acuse, or
    ''' Nothing with the PAC's answer in respuesta.</summary>
    Private Function CancelarEnPAC(ByVal uuid As String, ByVal pac As Integer, ByVal pruebas As Boolean, ByRef respuesta As String) As String
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        Dim usuario As String = emisor("PACUsuario").ToString, clave As String = emisor("PACPass").ToString, rfc As String = emisor("RFC").ToString
        Try
            Select Case pac
                Case PACSW
                    ' Succeeds only on status "success", returning its acuse. respuesta is filled
                    ' either way.
                    Dim r = New Cancelation.CancelationService(UrlSW(pruebas), usuario, clave).Cancelar(rfc, uuid, "02")
                    respuesta = "uuid=" & uuid & ",estatus=" & r.status & ",msg=" & r.message
                    If r.status = "success" Then Return r.data.acuse
                Case PACSIFEI
                    ' Sends the CSD as PKCS#12 with its password. Any reply that raises no
                    ' exception is treated as success.
                    Dim acuse = New PruebasSIFEI.SIFEIService().cancelaCFDI(usuario, clave, rfc, Pfx(), emisor("CertificadoPassword").ToString, {uuid})
                    respuesta = "uuid=" & uuid & ",estatus=201"
                    Return acuse
                Case Else
                    Dim servicio = ServicioFD(pruebas)
                    ' Sends the raw .cer and .key bytes, the password and the current time, after
                    ' authenticating for a token.
                    Dim r = servicio.Cancelacion_1(rfc, Now.ToString("yyyy-MM-ddTHH:mm:ss"), {uuid}, File.ReadAllBytes(emisor("Certificado")),
                                                   File.ReadAllBytes(emisor("CertificadoLlavePrivada")), emisor("CertificadoPassword").ToString, servicio.Autenticar(usuario, clave).token)
                    If r.folios IsNot Nothing AndAlso r.folios.Length > 0 Then
                        respuesta = "uuid=" & r.folios(0).uuid & ",estatus=" & r.folios(0).estatusUUID & ",msg=" & r.folios(0).mensaje
                        ' Only estatusUUID 201 or 202 on the first folio counts as cancelled.
                        If r.folios(0).estatusUUID = "201" OrElse r.folios(0).estatusUUID = "202" Then Return r.acuse
                    Else
                        ' With no folios, the service's message and status code become the answer.
                        respuesta = r.mensaje & vbCrLf & r.codEstatus
                    End If
            End Select
        Catch ex As Exception
            respuesta = ex.Message
        End Try
        ' Reached on every failure path, with respuesta holding the reason.
        Return Nothing
    End Function

    ''' <summary>The CSD as PKCS#12, as SIFEI's cancellation takes it.</summary>
    Private Function Pfx() As Byte()
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        ' The store holds one key entry under the alias csd, with the certificate as its chain. It
        ' is saved under the same password as the .key.
        Dim almacen = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        Dim certificado = New Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(File.ReadAllBytes(emisor("Certificado")))
        almacen.SetKeyEntry("csd", New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(LlavePrivada()), {New Org.BouncyCastle.Pkcs.X509CertificateEntry(certificado)})
        Using ms As New MemoryStream
            almacen.Save(ms, emisor("CertificadoPassword").ToString.ToCharArray, New Org.BouncyCastle.Security.SecureRandom)
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>RutaFE\yyyy-MM\ and the name the mail job looks for (without extension):
    ''' RFC[-Serie]-NoDoc, TipoDoc-RFC[-Serie]-NoDoc for other than F/I/D, and RFC[-Serie]-NoDoc-P-IDCobranza
    ''' for a payment (the first document paid, the month of its payment).</summary>
    Protected Function NombreArchivo(ByVal pago As Boolean) As String
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        Dim documento As DataRow = If(pago, ds.Tables("Cobranza").Rows(0), ds.Tables("Venta").Rows(0))
        ' RutaFE is joined as stored, so it needs its trailing separator. The yyyy-MM folder comes
        ' from the sale date or the payment date and is created when missing.
        Dim carpeta As String = emisor("RutaFE").ToString & Format(documento(If(pago, "FechaCobro", "Fecha")), "yyyy-MM") & "\"
        Directory.CreateDirectory(carpeta)
        Dim tipoDoc As String = ds.Tables("Venta").Rows(0)("TipoDoc").ToString
        ' TipoDoc comes from the loaded sale even for a payment, and a payment never takes the
        ' prefix. Example: TipoDoc R, Serie A and NoDoc 15 give R-RFC-A-15. Payment 7 on that
        ' document gives RFC-A-15-P-7.
        Dim nombre As String = If(pago OrElse tipoDoc = "F" OrElse tipoDoc = "I" OrElse tipoDoc = "D", "", tipoDoc & "-") & emisor("RFC").ToString
        If Texto(documento("Serie")) IsNot Nothing Then nombre &= "-" & documento("Serie").ToString
        nombre &= "-" & documento("NoDoc").ToString
        If pago Then nombre &= "-P-" & idCobranza
        Return carpeta & nombre
    End Function

    ''' <summary>Writes the stamped XML; a file of the same name is kept as name(1).xml.</summary>
    Protected Shared Sub Guardar(ByVal xml As String, ByVal ruta As String)
        ' The existing file is moved aside and the new one takes the original name. Each loop step
        ' appends (1) before the extension until the name is free: with a.xml and a(1).xml
        ' present, the old a.xml becomes a(1)(1).xml.
        If File.Exists(ruta) Then
            Dim anterior As String = ruta
            While File.Exists(anterior)
                anterior = Left(anterior, anterior.Length - 4) & "(1).xml"
            End While
            File.Move(ruta, anterior)
        End If
        ' Written as UTF-8 without a byte order mark.
        File.WriteAllText(ruta, xml, New UTF8Encoding(False))
    End Sub

    Protected Sub LeerTimbre(ByVal xml As String)
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        ' Looked up by namespace, so the prefix does not matter, and the first match is taken. If
        ' there is none, tfd is Nothing, and the next line's failure is reported by Generar.
        Dim tfd = CType(doc.GetElementsByTagName("TimbreFiscalDigital", NsTfd)(0), XmlElement)
        timbre = New TFDv11.TimbreFiscalDigital With {.Version = tfd.GetAttribute("Version"), .UUID = tfd.GetAttribute("UUID"),
            .FechaTimbrado = CDate(tfd.GetAttribute("FechaTimbrado")), .RfcProvCertif = tfd.GetAttribute("RfcProvCertif"), .SelloCFD = tfd.GetAttribute("SelloCFD"),
            .NoCertificadoSAT = tfd.GetAttribute("NoCertificadoSAT"), .SelloSAT = tfd.GetAttribute("SelloSAT")}
    End Sub

    Private Sub Registrar(ByVal pago As Boolean)
        ' For a payment the first Cobranza row is used, but the row is stored with an empty Serie
        ' and the payment id as Folio.
        Dim documento As DataRow = If(pago, ds.Tables("Cobranza").Rows(0), ds.Tables("Venta").Rows(0))
        ' SelloDigital and selloCFD both store the stamp's SelloCFD. The id of the other kind is
        ' stored as 0. CertificadoSerie reads the certificate again from its path.
        Ejecutar("INSERT INTO TbaVentaFE (CadenaOriginal, SelloDigital, UUID, selloCFD, noCertificadoSAT, selloSAT, FechaTimbrado, RfcProvCertif, Cancelado, FechaCancelacion, " &
                 "IDVenta, IDCobranza, Version, Serie, Folio, CertificadoSerie) VALUES (@CadenaOriginal, @SelloDigital, @UUID, @selloCFD, @noCertificadoSAT, @selloSAT, " &
                 "@FechaTimbrado, @RfcProvCertif, 0, NULL, @IDVenta, @IDCobranza, @Version, @Serie, @Folio, @CertificadoSerie)",
                 New SqlParameter("@CadenaOriginal", cadena), New SqlParameter("@SelloDigital", timbre.SelloCFD), New SqlParameter("@UUID", timbre.UUID),
                 New SqlParameter("@selloCFD", timbre.SelloCFD), New SqlParameter("@noCertificadoSAT", timbre.NoCertificadoSAT), New SqlParameter("@selloSAT", timbre.SelloSAT),
                 New SqlParameter("@FechaTimbrado", timbre.FechaTimbrado), New SqlParameter("@RfcProvCertif", timbre.RfcProvCertif),
                 New SqlParameter("@IDVenta", If(pago, 0, idVenta)), New SqlParameter("@IDCobranza", If(pago, idCobranza, 0)), New SqlParameter("@Version", VersionCfdi),
                 New SqlParameter("@Serie", If(pago, "", documento("Serie").ToString)), New SqlParameter("@Folio", If(pago, idCobranza.ToString, documento("NoDoc").ToString)),
                 New SqlParameter("@CertificadoSerie", NoCertificado(New X509Certificate2(CStr(ds.Tables("Emisor").Rows(0)("Certificado"))))))
    End Sub

    ''' <summary>QR (SAT's verification URL) beside the XML, then the version's PDF; the QR image is
    ''' removed afterwards, as the sibling printers do.</summary>
    Protected Sub Imprimir(ByVal rutaXml As String, ByVal pago As Boolean)
        Dim venta As DataRow = ds.Tables("Venta").Rows(0)
        Try
            Dim qr As New QRCode
            ' Verification URL built from the stamp's UUID, the issuer and receptor RFCs, the
            ' total (0 for a payment) and the last 8 characters of the issuer's seal.
            qr.GeneraQR("https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?id=" & timbre.UUID & "&re=" & ds.Tables("Emisor").Rows(0)("RFC") &
                                  "&rr=" & Texto(venta("RFC"), "XAXX010101000") & "&tt=" & If(pago, "0", Importe(venta("Total"))) & "&fe=" & Right(timbre.SelloCFD, 8), rutaXml)
            ' The stamp's fields joined by pipes for printing, with SelloSAT left out.
            Dim cadenaTimbre As String = "||" & timbre.Version & "|" & timbre.UUID & "|" & Format(timbre.FechaTimbrado, "yyyy-MM-ddTHH:mm:ss") & "|" & timbre.RfcProvCertif &
                                         "|" & timbre.SelloCFD & "|" & timbre.NoCertificadoSAT & "||"
            ' A payment prints a rebuilt copy of the data. A sale prints ds itself.
            ImprimirPDF(rutaXml, cadenaTimbre, If(pago, DatosPago(), ds), ds.Tables("Retenciones").Rows.Count > 0 AndAlso Not pago)
        Catch ex As Exception
            MsgBox("Error al generar el PDF" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
        End Try
        Try
            ' The image path is the text up to and including the last dot, plus jpg, so x.xml
            ' gives x.jpg. Errors are ignored.
            File.Delete(Left(rutaXml, InStrRev(rutaXml, ".")) & "jpg")
        Catch
        End Try
    End Sub

    ''' <summary>The tables the printers print for a payment: the customer of the first document, one
    ''' line per document paid, the amount as total and the payment's form.</summary>
    Private Function DatosPago() As DataSet
        ' Works on a copy so that ds keeps the sale's real values.
        Dim datos As DataSet = ds.Copy
        Dim pagos As DataTable = ds.Tables("Cobranza")
        Dim monto As Decimal = pagos.Rows.Cast(Of DataRow).Sum(Function(f) CDec(f("Importe")))
        ' The header shows the payment as a cash sale whose subtotal and total are the folio's
        ' amount.
        With datos.Tables("Venta").Rows(0)
            .Item("CondPago") = "C"
            .Item("SubTotal") = monto
            .Item("DescImporte") = 0
            .Item("Total") = monto
            .Item("Observaciones") = "Complemento de pago " & idCobranza
        End With
        ' Replaces the sale lines with one line per paid document, and the payment forms with one
        ' row for the whole amount.
        datos.Tables("Conceptos").Rows.Clear()
        datos.Tables("ventafpago").Rows.Clear()
        For Each f As DataRow In pagos.Rows
            Dim l = datos.Tables("Conceptos").NewRow
            l("Codigo") = "84111506" : l("Cantidad") = 1 : l("Unidad") = "ACT" : l("PrecioU") = f("Importe") : l("Importe") = f("Importe")
            l("Descripcion") = "Pago " & Texto(f("Serie"), "") & " " & f("NoDoc").ToString & " parcialidad " & f("Parcialidad").ToString & " " & f("UUID").ToString
            l("Descripcion2") = ""
            datos.Tables("Conceptos").Rows.Add(l)
        Next
        Dim fp = datos.Tables("ventafpago").NewRow
        ' The form code comes from the first payment row, with 01 when it is blank.
        fp("Codigo") = Texto(pagos.Rows(0)("FormaDePagoP"), "01") : fp("FormaPago") = "" : fp("Importe") = monto : fp("IDFormaPago") = 0 : fp("IDVentaFPago") = 0 : fp("Moneda") = "MXN" : fp("TipoCambio") = 1
        datos.Tables("ventafpago").Rows.Add(fp)
        Return datos
    End Function
#End Region

End Class
End Namespace
