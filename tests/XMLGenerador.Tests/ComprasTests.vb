Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports XMLGenerador

''' <summary>
''' IDCompra=&lt;id&gt; as Module1 calls it: New Compras(id), GenerarXml(), retencionXml(id), with the
''' company in "Empresa Datos.xml" beside the program (test CSD) and the SQL Server stand-in with
''' data/compras.sql.
''' </summary>
<Collection("Cnx.cfg")>
Public Class ComprasTests
    Implements IDisposable

    Private ReadOnly sql As Process
    Private ReadOnly cnxCfg, empresaXml, carpetaXml As String

    Public Sub New()
        Dim puerto As Integer
        sql = IniciarSqlServer("compras.sql", puerto)
        cnxCfg = EscribirCnx(puerto)
        ' Read from Application.StartupPath (here the test host's folder); written beside XMLGen.exe.
        empresaXml = Path.Combine(Windows.Forms.Application.StartupPath, "Empresa Datos.xml")
        carpetaXml = Path.Combine(Path.GetDirectoryName(GetType(Encriptacion).Assembly.Location), "XML")
        File.WriteAllText(empresaXml, New XElement("Empresa", New XElement("RFC", "EKU9003173C9"), New XElement("Razon", "ESCUELA KEMPER URGATE"),
            New XElement("ArchivoCer", Dato("csd.cer")), New XElement("ArchivoKey", Dato("csd.key")), New XElement("PassCSD", "12345678a")).ToString)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(cnxCfg)
        File.Delete(empresaXml)
        Detener(sql)
        If Directory.Exists(carpetaXml) Then Directory.Delete(carpetaXml, True)
    End Sub

    ' Compras is Friend in XMLGen: created by name, its members called late-bound.
    Private Shared Sub IDCompra(id As Long)
        Dim generaXML As Object = Activator.CreateInstance(GetType(Encriptacion).Assembly.GetType("XMLGenerador.Compras"), id)
        generaXML.GenerarXml()
        generaXML.retencionXml(id)
    End Sub

    <Fact>
    Public Sub CompraDejaSuRetencionSellada()
        Assert.Empty(Mensajes(Sub() IDCompra(1)))
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(carpetaXml, "EKU9003173C9", "EKU9003173C9-Retencion-1.xml"))
        Dim raiz = doc.DocumentElement
        Assert.Equal({"http://www.sat.gob.mx/esquemas/retencionpago/1", "1.0", "30001000000500003416"},
                     {raiz.NamespaceURI, raiz.GetAttribute("Version"), raiz.GetAttribute("NumCert")})
        ' The cadena original of SAT's retenciones 1.0 stylesheet, in its order; the supplier's name
        ' with its spaces collapsed.
        Dim cadena = "||1.0|1|30001000000500003416|" & raiz.GetAttribute("FechaExp") & "|25|Retenciones de la compra 1|EKU9003173C9|ESCUELA KEMPER URGATE|" &
                     "Nacional|XAXX010101000|Proveedor Uno|11|11|2026|10000.00|10000.00|0.00|2066.67|" &
                     "10000.00|01|1000.00|Pago definitivo|10000.00|02|1066.67|Pago definitivo||"
        Dim rsa As RSA = New X509Certificate2(Convert.FromBase64String(raiz.GetAttribute("Cert"))).PublicKey.Key
        Assert.True(rsa.VerifyData(Text.Encoding.UTF8.GetBytes(cadena), Convert.FromBase64String(raiz.GetAttribute("Sello")), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
    End Sub

    <Fact>
    Public Sub CompraInexistenteTerminaEnSuMensaje()
        Assert.Equal({"No existe la compra 99"}, Mensajes(Sub() IDCompra(99)))
        Assert.False(Directory.Exists(carpetaXml))
    End Sub
End Class
