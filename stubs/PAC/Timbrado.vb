' Stand-in for the PAC's stamping core and SAT's register of CFDIs, shared by the Formas Digitales,
' SW and SIFEI stand-ins and the SAT status stand-in: checks the seal of a CFDI 3.3/4.0 against its
' certificate, adds a TimbreFiscalDigital 1.1 signed with this program's own key, and keeps each
' UUID with its XML and whether it was cancelled (in memory, and in the --store folder if given).
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports System.Xml.Xsl

Namespace PAC

    ''' <summary>A failure with the code and message the services answer with.</summary>
    Public Class ErrorPAC
        Inherits Exception
        Public ReadOnly Codigo As String
        Public Sub New(codigo As String, mensaje As String)
            MyBase.New(mensaje)
            Me.Codigo = codigo
        End Sub
    End Class

    Public Class Registro
        Public UUID As String
        Public Xml As String
        Public RfcEmisor As String
        Public RfcReceptor As String
        Public Total As String
        Public Cancelado As Boolean
        Public FechaCancelacion As String
    End Class

    Public Module Timbrado
        Public Const NsTfd As String = "http://www.sat.gob.mx/TimbreFiscalDigitalv11"
        Public Usuario As String = "pruebas"
        Public Contrasena As String = "pruebas"
        Public RfcProvCertif As String = "SPR190613I52"
        Public NoCertificadoSAT As String = "00001000000500000001"
        Public Carpeta As String = ""
        ''' <summary>
        ''' A new signing key is generated in memory on every start, where a real stamp's SelloSAT
        ''' comes from the fixed SAT certificate named by NoCertificadoSAT. Stamps reloaded from the
        ''' store folder therefore keep a SelloSAT made with an earlier run's key.
        ''' </summary>
        Private ReadOnly llave As New RSACryptoServiceProvider(2048)
        Private ReadOnly registros As New ConcurrentDictionary(Of String, Registro)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly tokens As New ConcurrentDictionary(Of String, Boolean)
        Private ReadOnly xslts As New Dictionary(Of String, XslCompiledTransform)

        ''' <summary>Loads the XSLTs and the records kept in the store folder.</summary>
        Public Sub Iniciar()
            Dim dir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XSLT")
            For Each version In {"3.3", "4.0"}
                Dim texto As String = File.ReadAllText(Path.Combine(dir, "cadenaoriginal_" & version.Replace(".", "_") & ".xslt"))
                Dim x As New XslCompiledTransform()
                Using r = XmlReader.Create(New StringReader(texto.Replace("ruta\", dir & Path.DirectorySeparatorChar)))
                    x.Load(r, XsltSettings.Default, New XmlUrlResolver())
                End Using
                xslts(version) = x
            Next
            If Carpeta <> "" Then
                Directory.CreateDirectory(Carpeta)
                For Each archivo In Directory.GetFiles(Carpeta, "*.xml")
                    Dim reg = Leer(File.ReadAllText(archivo))
                    reg.Cancelado = File.Exists(Path.ChangeExtension(archivo, ".cancelado"))
                    If reg.Cancelado Then reg.FechaCancelacion = File.ReadAllText(Path.ChangeExtension(archivo, ".cancelado"))
                    registros(reg.UUID) = reg
                Next
            End If
        End Sub

        Public Function Autenticar(usuario As String, contrasena As String) As String
            ' Only the single pair held in Usuario and Contrasena is accepted. Each success adds a
            ' new token, and no code here ever removes tokens.
            If usuario <> Timbrado.Usuario OrElse contrasena <> Timbrado.Contrasena Then Return Nothing
            Dim token As String = Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
            tokens(token) = True
            Return token
        End Function

        Public Function TokenValido(token As String) As Boolean
            Return token IsNot Nothing AndAlso tokens.ContainsKey(token)
        End Function

        Public Function Firmar(texto As String) As String
            Return Convert.ToBase64String(llave.SignData(Encoding.UTF8.GetBytes(texto), CryptoConfig.MapNameToOID("SHA256")))
        End Function

        Public Function CadenaOriginal(doc As XmlDocument, version As String) As String
            Dim sw As New StringWriter()
            xslts(version).Transform(doc, Nothing, sw)
            Return sw.ToString()
        End Function

        ''' <summary>Checks the CFDI's seal and returns it with its TimbreFiscalDigital added.</summary>
        Public Function Timbrar(cfdi As String) As String
            Dim doc As New XmlDocument With {.PreserveWhitespace = True}
            Try
                doc.LoadXml(cfdi.Trim())
            Catch ex As Exception
                Throw New ErrorPAC("301", "XML mal formado: " & ex.Message)
            End Try
            Dim raiz = doc.DocumentElement
            Dim version As String = raiz.GetAttribute("Version")
            Dim ns As String = If(version = "4.0", "http://www.sat.gob.mx/cfd/4", If(version = "3.3", "http://www.sat.gob.mx/cfd/3", ""))
            If ns = "" OrElse raiz.LocalName <> "Comprobante" OrElse raiz.NamespaceURI <> ns Then
                Throw New ErrorPAC("301", "El documento no es un CFDI 3.3 o 4.0")
            End If
            If doc.GetElementsByTagName("TimbreFiscalDigital", NsTfd).Count > 0 Then
                Throw New ErrorPAC("307", "El CFDI contiene un timbre previo")
            End If
            Dim cert As X509Certificate2
            Try
                cert = New X509Certificate2(Convert.FromBase64String(raiz.GetAttribute("Certificado")))
            Catch ex As Exception
                Throw New ErrorPAC("303", "El atributo Certificado no contiene un certificado válido")
            End Try
            Dim serie As String = Encoding.ASCII.GetString(cert.GetSerialNumber().Reverse().ToArray())
            If raiz.GetAttribute("NoCertificado") <> serie Then
                Throw New ErrorPAC("303", "NoCertificado " & raiz.GetAttribute("NoCertificado") & " no corresponde al certificado (" & serie & ")")
            End If
            Dim cadena As String = CadenaOriginal(doc, version)
            Dim sello() As Byte
            Try
                sello = Convert.FromBase64String(raiz.GetAttribute("Sello"))
            Catch ex As Exception
                Throw New ErrorPAC("302", "Sello mal formado")
            End Try
            Dim rsa As RSA = cert.PublicKey.Key
            If Not rsa.VerifyData(Encoding.UTF8.GetBytes(cadena), sello, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1) Then
                Throw New ErrorPAC("302", "Sello mal formado o inválido")
            End If

            Dim uuid As String = Guid.NewGuid().ToString().ToUpper()
            Dim fecha As String = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")
            Dim selloCFD As String = raiz.GetAttribute("Sello")
            Dim tfd = doc.CreateElement("tfd", "TimbreFiscalDigital", NsTfd)
            Dim ubicacion = doc.CreateAttribute("xsi", "schemaLocation", "http://www.w3.org/2001/XMLSchema-instance")
            ubicacion.Value = NsTfd & " http://www.sat.gob.mx/sitio_internet/cfd/TimbreFiscalDigital/TimbreFiscalDigitalv11.xsd"
            tfd.Attributes.Append(ubicacion)
            tfd.SetAttribute("xmlns:tfd", NsTfd)
            If raiz.GetNamespaceOfPrefix("xsi") = "" Then tfd.SetAttribute("xmlns:xsi", ubicacion.NamespaceURI)
            tfd.SetAttribute("Version", "1.1")
            tfd.SetAttribute("UUID", uuid)
            tfd.SetAttribute("FechaTimbrado", fecha)
            tfd.SetAttribute("RfcProvCertif", RfcProvCertif)
            tfd.SetAttribute("SelloCFD", selloCFD)
            tfd.SetAttribute("NoCertificadoSAT", NoCertificadoSAT)
            ' The stamp's seal covers this string built here, not a chain produced by an XSLT as
            ' for the CFDI itself.
            tfd.SetAttribute("SelloSAT", Firmar("||1.1|" & uuid & "|" & fecha & "|" & RfcProvCertif & "|" & selloCFD & "|" & NoCertificadoSAT & "||"))
            Dim complemento As XmlElement = raiz.Item("Complemento", ns)
            If complemento Is Nothing Then
                complemento = doc.CreateElement(raiz.Prefix, "Complemento", ns)
                Dim addenda = raiz.Item("Addenda", ns)
                If addenda Is Nothing Then raiz.AppendChild(complemento) Else raiz.InsertBefore(complemento, addenda)
            End If
            complemento.AppendChild(tfd)

            Dim timbrado As String = doc.OuterXml
            Dim reg = Leer(timbrado)
            registros(uuid) = reg
            If Carpeta <> "" Then File.WriteAllText(Path.Combine(Carpeta, uuid & ".xml"), timbrado)
            Return timbrado
        End Function

        ''' <summary>Cancels the UUIDs issued by rfcEmisor and returns the acuse XML.</summary>
        Public Function Cancelar(rfcEmisor As String, uuids As IEnumerable(Of String)) As String
            Dim lista = uuids.Where(Function(u) Not String.IsNullOrWhiteSpace(u)).Select(Function(u) u.Trim()).ToList()
            If lista.Count = 0 Then Throw New ErrorPAC("205", "No se indicó UUID a cancelar")
            For Each u In lista
                Dim reg = Buscar(u)
                If reg Is Nothing OrElse Not String.Equals(reg.RfcEmisor, rfcEmisor, StringComparison.OrdinalIgnoreCase) Then
                    Throw New ErrorPAC("205", "UUID " & u & " no existe para el emisor " & rfcEmisor)
                End If
                If reg.Cancelado Then Throw New ErrorPAC("202", "UUID " & u & " previamente cancelado")
            Next
            Dim fecha As String = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")
            Dim acuse As New StringBuilder()
            acuse.Append("<Acuse Fecha=""" & fecha & """ RfcEmisor=""" & Esc(rfcEmisor) & """>")
            For Each u In lista
                Dim reg = Buscar(u)
                ' Cancellation takes effect at once and is always answered 201. No reason is asked
                ' for, and no acceptance by the receiver is needed.
                reg.Cancelado = True
                reg.FechaCancelacion = fecha
                If Carpeta <> "" Then File.WriteAllText(Path.Combine(Carpeta, reg.UUID & ".cancelado"), fecha)
                acuse.Append("<Folios><UUID>" & reg.UUID & "</UUID><EstatusUUID>201</EstatusUUID></Folios>")
            Next
            acuse.Append("<SelloSAT>" & Firmar(fecha & "|" & rfcEmisor & "|" & String.Join("|", lista)) & "</SelloSAT></Acuse>")
            Return acuse.ToString()
        End Function

        Public Function Buscar(uuid As String) As Registro
            Dim reg As Registro = Nothing
            If uuid IsNot Nothing Then registros.TryGetValue(uuid.Trim(), reg)
            Return reg
        End Function

        Private Function Leer(xml As String) As Registro
            Dim doc As New XmlDocument()
            doc.LoadXml(xml)
            Dim raiz = doc.DocumentElement
            Dim tfd = CType(doc.GetElementsByTagName("TimbreFiscalDigital", NsTfd)(0), XmlElement)
            Return New Registro With {.UUID = tfd.GetAttribute("UUID"), .Xml = xml, .Total = raiz.GetAttribute("Total"),
                .RfcEmisor = raiz.Item("Emisor", raiz.NamespaceURI).GetAttribute("Rfc"),
                .RfcReceptor = raiz.Item("Receptor", raiz.NamespaceURI).GetAttribute("Rfc")}
        End Function

        Public Function Esc(texto As String) As String
            Return Security.SecurityElement.Escape(If(texto, ""))
        End Function
    End Module
End Namespace
