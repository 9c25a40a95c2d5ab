' Loads everything needed for one sale's electronic invoice from SQL Server, then prepares a
' monthly output folder and calls ee. The constructor runs a chain of queries on one open
' connection and one reused command, filling named tables in dataset cs: sale header with client,
' issuer settings, line items, taxes, payment forms, the original invoice for installment sales,
' and shipping fields. The most recent TbaVentaFE row goes into a separate dataset, ct. Several
' optional queries are wrapped in empty catches, so their tables can be missing without stopping
' construction.
Option Explicit On
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.Text
Imports System.Windows.Forms
Imports System.Net.Mail
Imports Chilkat
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols
Imports Newtonsoft.Json

Namespace XMLGenerador
Partial Public Class CFDi32

	''' <summary>
	''' Opened in the constructor and also assigned to CNN, so later code reuses this same open
	''' connection.
	''' </summary>
	Private co As System.Data.SqlClient.SqlConnection
	Private cp As String
	Private cq As System.Data.SqlClient.SqlDataAdapter
	''' <summary>
	''' One command object serves every query in the constructor; each query only replaces
	''' CommandText, so the command stays bound to co.
	''' </summary>
	Private cr As New System.Data.SqlClient.SqlCommand("")
	''' <summary>
	''' cs collects tables Venta, Emisor, Conceptos, Retenciones, ventafpago, FacturaOriginal and
	''' CartaPorte; ct holds only the FE table.
	''' </summary>
	Private cs, ct As System.Data.DataSet

	''' <summary>
	''' Handed out through xmlCFD in the constructor, as cv is through TimbreFiscal.
	''' </summary>
	Private cu As New cfdv32E.Comprobante
	Private cv As New TimbreFiscalDigital
	Private cw As New ImpuestosLocales
	Private cx As Integer
	Private cy As Long
	Private cz As New wsFac.TimbreFiscalDigital
	Private da As New XmlDocument
	Private db As New XmlDocument
	Private dc As String = ""
	Private dd As String = ""
	Private de As New wsFac.TimbreFiscalDigital
	Private df As String = ""

	Private ReadOnly dg As String
	Private ReadOnly dh As String
	Private ReadOnly di As String
	Private ReadOnly dj As StringBuilder

	''' <summary>
	''' Four parent-directory steps; appended to the startup path, it lets di resolve to the folder
	''' four levels above the executable.
	''' </summary>
	Private Const dk As String = "\..\..\..\.."

	Private dl As String = ""
	Private dm As String = ""
	Private dn As String = ""
	Private dp As Boolean = False
	Private dq As String = ""
	Private dr As String = ""

    Sub New(ByVal IDVenta As Long, ByVal idPAC As Integer)
		Dim c As String
		dg = New DirectoryInfo(Application.StartupPath).FullName
		di = New DirectoryInfo(Application.StartupPath & dk).FullName
		dj = New StringBuilder()

		' Errors inside the inner Try are reported by message and construction continues; only the
		' outer catch stops the application with End.
		Try
			cy = IDVenta
			Try
				cp = CadenaConexion(False)
				co = New SqlClient.SqlConnection(cp)
				co.Open()
				cq = New System.Data.SqlClient.SqlDataAdapter

				' Left joins keep the sale row even when the client, FE record or country is
				' missing; those columns then come back as DBNull.
				c = "Select TbaVenta.Fecha, TbaVenta.ImpresionHora, TbaVenta.Serie, TbaVenta.NoDoc, TbaVenta.TipoDoc, TbaVenta.CondPago, TbaVenta.SubTotal," &
						 "TbaVenta.DescImporte, TbaVenta.Total,TbaCliente.Nombre, TbaCliente.RFC, TbaCliente.Calle, " &
						 "TbaCliente.NoExt, TbaCliente.NoInt, TbaCliente.Referencia, TbaCliente.Colonia, " &
						 "TbaCliente.Poblacion, TbaCliente.Municipio, TbaCliente.Estado, " &
						 "TbaPais.Descripcion As Pais, TbaCliente.CP, TbaVenta.TIVA, tbaventa.formaPago, " &
						 "tbaVentaFE.Folio,tbaVentaFE.CertificadoSerie, " &
						 "tbaVenta.Subtotal, tbaVenta.total, " &
						 "TbaVenta.TImpuesto2, TbaVenta.TImpuesto3, TbaVenta.TImpuesto4, TbaVenta.TImpuesto5, " &
						 "TbaVenta.TImpuesto6, TbaVenta.TImpuesto7, TbaVenta.TImpuesto8, TbaVenta.TImpuesto9, " &
						 "TbaVenta.TImpuesto10, TbaVenta.RetencionIVAPorc,  " &
						 "TbaVenta.RetencionIVAImp, TbaVenta.RetencionISRPorc, " &
						 "TbaVenta.RetencionISRImp, TbaVenta.ImporteConIVA,TbaVenta.RetencionOtrasImp, " &
						 "TbaVenta.ImporteSinIVA, TbaVenta.IDVenta2, PagoParcialidades, TbaVenta.Observaciones " &
						 "From TbaVenta " &
						 "Left Join TbaCliente ON TbaVenta.IDCliente=TbaCliente.IDCliente " &
						 "Left Join tbaVentaFE On tbaVenta.IDVenta = tbaVentaFE.IDVenta " &
						 "Left Join TbaPais ON TbaCliente.IDPais=TbaPais.IDPais " &
						 "Where TbaVenta.IDVenta=" & IDVenta
				cr = New System.Data.SqlClient.SqlCommand(c, co)
				cr.CommandType = CommandType.Text
				cq.SelectCommand = cr
				cs = New DataSet
				cq.Fill(cs, "Venta")

				' Only the first row of tbaSistema is read and used as the issuer configuration,
				' including certificate data and the RutaFE base folder.
				c = "Select top 1 RFC, Empresa, Calle, NoInt, NoExt, Referencia, Colonia, CP, Municipio, Poblacion, Estado, Pais, IVAxDefecto," &
						 " Certificado,CertificadoSerie, CertificadoLlavePrivada, CertificadoPassword, RutaFE, eCalle, eNoInt, eNoExt, eReferencia, eColonia, " &
						 "eCP, eMunicipio, ePoblacion, eEstado, ePais, Imp2Nombre, Imp3Nombre, Imp4Nombre, Imp5Nombre, Imp6Nombre, " &
						 "Imp7Nombre,Imp8Nombre,Imp9Nombre, Imp10Nombre, Imp2Porc, Imp3Porc, Imp4Porc, Imp5Porc, Imp6Porc, Imp7Porc, " &
						 "Imp8Porc, Imp9Porc, Imp10Porc, CodigoUsuario, Sucursal, Retardo, regimenfiscal, PACUsuario, PACPass,NombreComercial,FormatoFactura " &
						 "From tbaSistema"
				cr.CommandText = c
				cq.SelectCommand = cr
				cq.Fill(cs, "Emisor")

				' The inner join drops detail lines whose product is missing; the left join on
				' tbaUMed keeps products with no unit, leaving Unidad null.
				c = "select tbaproducto.descripcion, TbaVentaDet.descripcion2, tbaventadet.cantidad, tbaventadet.precioU, tbaventadet.DescImp, " &
						"tbaventadet.importe, tbaumed.descripcion As Unidad, tbaventadet.IVAImporte, tbaproducto.codigo from tbaventadet " &
						"Inner join tbaproducto ON tbaventadet.idproducto=tbaproducto.idproducto " &
						"Left Join tbaUMed On tbaproducto.idumed=tbaumed.idumed " &
						"where tbaventadet.idventa=" & IDVenta
				cr.CommandText = c
				cq.SelectCommand = cr
				cq.Fill(cs, "Conceptos")

                Try
                    ' Rows come ordered by Posicion. If this query fails, the empty catch leaves
                    ' the Retenciones table absent from cs.
                    c = "SELECT TbaVentaImp.IDVenta, TbaVentaImp.Descripcion, TbaImpuesto.SumaSN,  TbaImpuesto.Posicion,ImporteFederalMostrar as Federal,ImporteEstatalMostrar AS Estatal,ImporteTotalMostrar AS Total " &
                        "FROM TbaVentaImp " &
                        "INNER JOIN TbaImpuesto ON TbaVentaImp.IDImpuesto = TbaImpuesto.IDImpuesto " &
                        "where IDVenta=" & IDVenta & " order by posicion"
                    cr.CommandText = c
                    cq.SelectCommand = cr
                    cq.Fill(cs, "Retenciones")
                Catch

                End Try

                ' Taking top 1 ordered by idventaFE descending selects the latest FE record when a
                ' sale has several.
                c = "select top 1 * from TbaVentaFE where idventa=" & IDVenta & " order by idventaFE desc"
                cr.CommandText = c
				cq.SelectCommand = cr
				ct = New DataSet
				cq.Fill(ct, "FE")
				' Publishes the loaded datasets, the connection and the cu and cv objects through
				' these members for later use.
				Datos = cs : datosFE = ct : CNN = co : dts = cs : xmlCFD = cu : TimbreFiscal = cv
                Try
                    ' FormaPago joins the method description and its notes with a space only when
                    ' notes exist. Importe is net of change: 500 paid with 20 change gives 480.
                    c = "SELECT TbaVentaFPago.IDVenta,TbaFormaPago.Codigo, " &
                    "TbaFormaPago.Descripcion + CASE WHEN TbaVentaFPago.Notas IS NULL " &
                    "THEN '' ELSE ' ' + TbaVentaFPago.Notas END AS FormaPago, " &
                    "TbaVentaFPago.Importe - TbaVentaFPago.Cambio AS Importe, TbaFormaPago.IDFormaPago, " &
                    "TbaVentaFPago.IDVentaFPago, TbaVentaFPago.Notas, " &
                    "TbaMoneda.Descripcion AS Moneda, TbaMoneda.ImporteCobrar AS TipoCambio FROM TbaVentaFPago " &
                    "LEFT JOIN TbaFormaPago ON TbaVentaFPago.IDFormaPago = TbaFormaPago.IDFormaPago " &
                    "LEFT JOIN TbaMoneda ON TbaFormaPago.IDMoneda = TbaMoneda.IDMoneda " &
                    "Where TbaVentaFPago.IDVenta=" & IDVenta
                    cr.CommandText = c
                    cq.SelectCommand = cr
                    cq.Fill(cs, "ventafpago")
                Catch

                End Try

                Try
                    ' Runs only for CondPago "D" with a non-null, nonzero IDVenta2. It loads that
                    ' referenced sale only if it is of type F or I, and counts how many sales
                    ' point to it as parcialidad; three sales with the same IDVenta2 give 3.
                    If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("CondPago")) Then
                        If cs.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("IDVenta2")) Then
                                If cs.Tables("Venta").Rows(0).Item("IDVenta2") <> 0 Then
                                    c = "SELECT Fecha, NoDoc, Serie, Total," &
                                             "(select count(idventa) from tbaventa where idventa2=" & cs.Tables("Venta").Rows(0).Item("IDVenta2") & ")as parcialidad " &
                                             "FROM TbaVenta " &
                                             "Where IDVenta=" & cs.Tables("Venta").Rows(0).Item("IDVenta2") & " and (TipoDoc='F' or TipoDoc='I')"
                                    cr.CommandText = c
                                    cq.SelectCommand = cr
                                    cq.Fill(cs, "FacturaOriginal")

                                End If
                            End If
                        End If
                    End If
                Catch

                End Try

			Catch ex As Exception
				MsgBox("Error al conectar a la base de datos" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
			End Try
		Catch ex As Exception
			MsgBox("Error al leer base de datos")
			End
		End Try

		Try
			' Shipping fields of the same sale; a failed query leaves CartaPorte missing without
			' any message.
			c = "SELECT EnviarRFC, EnviarNombre, EnviarContacto, EnviarDom, EnviarPob, EnviarNotas, EnviarTel, EnviarCol FROM TbaVenta Where IDVenta=" & IDVenta
			cr.CommandText = c
			cq.SelectCommand = cr
			cq.Fill(cs, "CartaPorte")
		Catch ex As Exception
		End Try

        ' RutaFE is concatenated directly, so it must end with a backslash. The yyyy-MM format
        ' gives one subfolder per month of the sale's Fecha, and the trailing backslash lets file
        ' names be appended.
        dh = cs.Tables("emisor").Rows(0).Item("RutaFE") & Format(cs.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM") & "\"

        ' The folder is created only when it does not exist; if creation fails, the application
        ' ends and ee is never reached.
        If Not Directory.Exists(dh) Then
            Try
                ' Crear Directorio
                Directory.CreateDirectory(dh)
            Catch
                MessageBox.Show("No se pudo crear el directorio donde se van a almacenar el CFDI." & vbLf & dh, "Crear Directorio", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ' End stops the program here, before the generation call below.
                End
            End Try
        End If

        ' Any exception from ee is swallowed, so the constructor returns normally even when that
        ' step fails.
        Try
            ee()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows a fixed notice that the PAC is no longer enabled; it does nothing else.
    ''' </summary>
    Sub PacDeshabilitado(ByVal c As String)
        MsgBox("Este pac ya no esta habilitado")
    End Sub

End Class
End Namespace
