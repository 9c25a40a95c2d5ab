' Builds a withholding document for one purchase and saves it. The parameterless constructor loads
' the issuing company through XmlReader, and New(IDCompra) adds the purchase with its supplier.
' GenerarXml fills a Retenciones object, derives its cadena original and signs it into Sello, and
' retencionXml writes the result. The calls must run in that order, as Module1's IDCompra case
' does. Each one returns without work when the state the step before it sets is Nothing, and every
' error ends in a MsgBox rather than an exception.
Imports System.Xml,System.Xml.Serialization,System.Text
Imports System.IO,System.Security.Cryptography

Namespace XMLGenerador
Partial Class Compras
    Sub New()
        ' Application.StartupPath is the executable's folder, so "Empresa Datos.xml" is read from
        ' there whatever the working directory is.
        Dim StrPath As String = Application.StartupPath

        ' On a new instance dtsEmpresa starts as Nothing, so both tests pass and the company file
        ' is read on every construction.
        If dtsEmpresa Is Nothing Then dtsEmpresa = New DataSet
        If dtsEmpresa.Tables("Datos") Is Nothing Then
            ' An unreadable file yields an empty DataSet, so Tables("Datos") stays Nothing and
            ' New(IDCompra) stops before touching the database.
            dtsEmpresa = XmlReader("Datos", 0, StrPath & "\Empresa Datos.xml", "/Empresa")
        End If

    End Sub

    ''' <summary>
    ''' The company as one row of table Datos, with one column per child element of /Empresa.
    ''' GenerarXml reads RFC, Razon, ArchivoCer, ArchivoKey and PassCSD from it.
    ''' </summary>
    Private dtsEmpresa As DataSet
    ''' <summary>
    ''' Set once by New(IDCompra); the parameterless New leaves it 0. It also becomes FolioInt and
    ''' part of DescRetenc.
    ''' </summary>
    Private ReadOnly IDCompra As Long
    ''' <summary>
    ''' Stays Nothing when the purchase is missing or the query fails; GenerarXml tests it first.
    ''' </summary>
    Private compra As DataRow
    ''' <summary>
    ''' Reset to Nothing when building or signing fails; retencionXml tests it first.
    ''' </summary>
    Private retencion As retencionpagov1.Retenciones

    ''' <summary>The company (New above) and the purchase with its supplier. A purchase that does not
    ''' exist ends in the program's message, and the calls after it do nothing.</summary>
    Sub New(ByVal IDCompra As Long)
        Me.New()
        Me.IDCompra = IDCompra
        ' The company data failed to load and XmlReader has already shown why, so the purchase is
        ' not queried.
        If dtsEmpresa.Tables("Datos") Is Nothing Then Exit Sub
        Try
            ' The LEFT JOIN keeps a purchase whose supplier row is absent, and its Nombre, RFC and
            ' CURP then come back as DBNull. Given a connection string, the adapter opens and
            ' closes its own connection inside Fill.
            Using da As New SqlClient.SqlDataAdapter("SELECT TbaCompra.Fecha, TbaCompra.SubTotal, TbaCompra.RetencionISRImp, TbaCompra.RetencionIVAImp, " &
                                                     "TbaProveedor.Nombre, TbaProveedor.RFC, TbaProveedor.CURP FROM TbaCompra " &
                                                     "LEFT JOIN TbaProveedor ON TbaProveedor.IDProveedor=TbaCompra.IDProveedor WHERE TbaCompra.IDCompra=@IDCompra", q.CadenaConexion(False))
                da.SelectCommand.Parameters.AddWithValue("@IDCompra", IDCompra)
                Dim tabla As New DataTable("Compra")
                da.Fill(tabla)
                If tabla.Rows.Count = 0 Then
                    MsgBox("No existe la compra " & IDCompra, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                Else
                    compra = tabla.Rows(0)
                End If
            End Using
        Catch ex As Exception
            MsgBox("Error al leer base de datos" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "XMLGen")
        End Try
    End Sub

    ''' <summary>The child elements of the indice-th node at the XPath nodo of the file archivo, as one
    ''' row of the table tabla. A file that can't be read ends in the program's message and an empty
    ''' DataSet.</summary>
    Private Function XmlReader(ByVal tabla As String, ByVal indice As Integer, ByVal archivo As String, ByVal nodo As String) As DataSet
        Dim datos As New DataSet
        Try
            Dim doc As New XmlDocument
            doc.Load(archivo)
            ' OfType(Of XmlElement) keeps only element children, dropping text and comments. An
            ' index past the matched nodes, or no match at all, throws inside the Try and ends in
            ' the message.
            Dim campos = doc.SelectNodes(nodo)(indice).ChildNodes.OfType(Of XmlElement)().ToList
            Dim t As DataTable = datos.Tables.Add(tabla)
            For Each campo In campos
                ' Column names are the element names, so <RFC> becomes column RFC. Two children
                ' with the same name throw on the second Add.
                t.Columns.Add(campo.Name)
            Next
            ' The values are the elements' InnerText, taken in the same order the columns were
            ' added, so each value lines up with its column.
            t.Rows.Add(campos.Select(Function(campo) campo.InnerText).ToArray)
        Catch ex As Exception
            MsgBox("No se pudieron leer los datos de la empresa" & vbCrLf & archivo & vbCrLf & ex.Message, MsgBoxStyle.Critical, "XMLGen")
            ' Replaced so that a table left half-built by a failure is never returned, since
            ' callers test only whether Datos exists.
            datos = New DataSet
        End Try
        Return datos
    End Function

    ''' <summary>The purchase's withholding CFDI (Retenciones 1.0): the company (RFC, Razon) withholds the
    ''' purchase's ISR and IVA from the supplier in the month of the purchase; sealed (SHA-256 RSA) with
    ''' the CSD named in "Empresa Datos.xml" (ArchivoCer, ArchivoKey, PassCSD).</summary>
    Public Sub GenerarXml()
        If compra Is Nothing Then Exit Sub
        Try
            Dim empresa As DataRow = dtsEmpresa.Tables("Datos").Rows(0)
            ' A DBNull Fecha or SubTotal throws on conversion and ends in the Catch below.
            Dim fecha As Date = compra("Fecha")
            ' InvariantCulture makes "." the decimal separator, so 1234.5 is written 1234.50
            ' whatever the machine's locale.
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim subTotal As Decimal = compra("SubTotal")
            Dim impuestos As New List(Of retencionpagov1.RetencionesTotalesImpRetenidos)
            ' Withholding 01 comes from RetencionISRImp and 02 from RetencionIVAImp, and a DBNull
            ' or nonpositive amount is left out. With SubTotal 1000, ISR 100 and IVA 0, one entry
            ' is added, with BaseRet 1000.00 and montoRet 100.00. Both entries use SubTotal as
            ' their base.
            For Each ret In {New With {.Impuesto = "01", .Campo = "RetencionISRImp"}, New With {.Impuesto = "02", .Campo = "RetencionIVAImp"}}
                If Not IsDBNull(compra(ret.Campo)) AndAlso compra(ret.Campo) > 0 Then
                    impuestos.Add(New retencionpagov1.RetencionesTotalesImpRetenidos With {.BaseRet = subTotal.ToString("0.00", inv), .Impuesto = ret.Impuesto,
                                  .montoRet = CDec(compra(ret.Campo)).ToString("0.00", inv), .TipoPagoRet = "Pago definitivo"})
                End If
            Next
            ' FechaExp is the local time now with its UTC offset (zzz). montoTotRet sums the
            ' entries: 100.00 in the example above, or 0.00 with none. With no entries,
            ' ImpRetenidos is Nothing and left out of the XML, and an empty CURP is set to Nothing
            ' for the same reason. MesIni and MesFin are both the purchase month.
            retencion = New retencionpagov1.Retenciones With {
                .FolioInt = IDCompra.ToString, .FechaExp = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:sszzz", inv),
                .CveRetenc = "25", .DescRetenc = "Retenciones de la compra " & IDCompra,
                .Emisor = New retencionpagov1.RetencionesEmisor With {.RFCEmisor = empresa("RFC"), .NomDenRazSocE = empresa("Razon")},
                .Receptor = New retencionpagov1.RetencionesReceptor With {.Nacional = New retencionpagov1.RetencionesReceptorNacional With {
                    .RFCRecep = compra("RFC"), .NomDenRazSocR = compra("Nombre").ToString, .CURPR = If(compra("CURP").ToString = "", Nothing, compra("CURP").ToString)}},
                .Periodo = New retencionpagov1.RetencionesPeriodo With {.MesIni = fecha.Month.ToString, .MesFin = fecha.Month.ToString, .Ejerc = fecha.Year.ToString},
                .Totales = New retencionpagov1.RetencionesTotales With {.montoTotOperacion = subTotal.ToString("0.00", inv), .montoTotGrav = subTotal.ToString("0.00", inv),
                    .montoTotExent = "0.00", .montoTotRet = impuestos.Sum(Function(i) Decimal.Parse(i.montoRet, inv)).ToString("0.00", inv),
                    .ImpRetenidos = If(impuestos.Count = 0, Nothing, impuestos.ToArray)}}

            Dim cer() As Byte = File.ReadAllBytes(empresa("ArchivoCer"))
            ' GetSerialNumber returns the serial least significant byte first. Reversing restores
            ' the written order, and the bytes are read as ASCII characters for NumCert.
            retencion.NumCert = Encoding.ASCII.GetString(New Global.System.Security.Cryptography.X509Certificates.X509Certificate2(cer).GetSerialNumber.Reverse.ToArray)
            retencion.Cert = Convert.ToBase64String(cer)
            ' The key file is decrypted with PassCSD. A wrong password, or a key that is not RSA
            ' and so fails the cast, throws and ends in the Catch.
            Dim llave = CType(Org.BouncyCastle.Security.PrivateKeyFactory.DecryptKey(empresa("PassCSD").ToString.ToCharArray, File.ReadAllBytes(empresa("ArchivoKey"))), Org.BouncyCastle.Crypto.Parameters.RsaPrivateCrtKeyParameters)
            Using rsa As RSA = Org.BouncyCastle.Security.DotNetUtilities.ToRSA(llave)
                ' NumCert must be set before this line because it is part of the cadena original,
                ' while Cert and Sello are excluded from it. Sello is still Nothing when
                ' serialized here, so filling it afterwards does not change what was signed. The
                ' padding is PKCS#1 v1.5.
                retencion.Sello = Convert.ToBase64String(rsa.SignData(Encoding.UTF8.GetBytes(CadenaOriginal(Serializar(retencion))), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
            End Using
        Catch ex As Exception
            MsgBox("Error al generar el sello digital de la retencion" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            retencion = Nothing
        End Try
    End Sub

    ''' <summary>Writes the purchase's withholding XML as XML\RFC\RFC-Retencion-IDCompra.xml in the
    ''' program's folder.</summary>
    Public Sub retencionXml(ByVal IDCompra As Long)
        If retencion Is Nothing Then Exit Sub
        Try
            ' CreateDirectory leaves an existing folder as it is. The file name uses the IDCompra
            ' passed in, so a second run for the same purchase overwrites the file.
            Dim carpeta As String = Path.Combine(My.Application.Info.DirectoryPath, "XML", retencion.Emisor.RFCEmisor)
            Directory.CreateDirectory(carpeta)
            ' Written as UTF-8 without a byte order mark, the same encoding Serializar declares.
            File.WriteAllText(Path.Combine(carpeta, retencion.Emisor.RFCEmisor & "-Retencion-" & IDCompra & ".xml"), Serializar(retencion), New UTF8Encoding(False))
        Catch ex As Exception
            MsgBox("Error al guardar el XML de la retencion" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "XMLGen")
        End Try
    End Sub

    Private Shared Function Serializar(ByVal documento As retencionpagov1.Retenciones) As String
        Dim ns As New XmlSerializerNamespaces
        ' Fixes the prefixes to retenciones and xsi instead of letting the serializer choose them.
        ns.Add("retenciones", retencionpagov1.Retenciones.Ns)
        ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        Using ms As New MemoryStream
            Using w = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
                ' The writer is disposed when its Using ends, which flushes it before ToArray
                ' reads the stream; reading earlier could miss buffered output.
                Call New XmlSerializer(GetType(retencionpagov1.Retenciones)).Serialize(w, documento, ns)
            End Using
            Return Encoding.UTF8.GetString(ms.ToArray)
        End Using
    End Function

    ''' <summary>The cadena original: "||", the attribute values in document order (the schema's order)
    ''' without Sello and Cert, each with its white space collapsed, joined by "|", then "||".</summary>
    Private Shared Function CadenaOriginal(ByVal xml As String) As String
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Dim valores As New List(Of String)
        For Each nodo As XmlElement In doc.SelectNodes("//*")
            For Each atributo As XmlAttribute In nodo.Attributes
                ' Attributes with any namespace URI are skipped, which drops the xmlns
                ' declarations and xsi:schemaLocation; only unprefixed attributes count.
                If atributo.NamespaceURI = "" AndAlso atributo.Name <> "Sello" AndAlso atributo.Name <> "Cert" Then
                    ' For attributes A="1" and B=" a   b ", the values become "1" and "a b", and
                    ' the result is ||1|a b||.
                    valores.Add(Global.System.Text.RegularExpressions.Regex.Replace(atributo.Value.Trim, "\s+", " "))
                End If
            Next
        Next
        Return "||" & String.Join("|", valores) & "||"
    End Function
End Class
End Namespace
