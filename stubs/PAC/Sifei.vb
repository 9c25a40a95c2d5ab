' Stand-in for SIFEI's SOAP service (SIFEIService, namespace http://MApeados/, as the PruebasSIFEI
' proxy calls it): getCFDI(Usuario, Password, archivoXMLZip, Serie, IdEquipo) takes a zip holding the
' sealed CFDI and returns <return>base64 zip holding the stamped CFDI (UUID.xml)</return>;
' cancelaCFDI(usuarioSIFEI, passUser, rfc, pfx, passPFX, UUIDS...) returns <return>acuse XML</return>
' (also under SIFEI's cancellation service, whatever its namespace; a UUIDS entry may be "UUID|...").
' Any failure (user, seal, unknown or already cancelled UUID) is a SOAP fault "codigo - mensaje".
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

Namespace PAC
    Public Module Sifei

        Public Function Atender(op As XmlElement) As String
            Select Case op.LocalName
                Case "getCFDI"
                    Autorizar(Parametro(op, "Usuario"), Parametro(op, "Password"))
                    Dim xml As String
                    Try
                        Using zip As New ZipArchive(New MemoryStream(Convert.FromBase64String(Parametro(op, "archivoXMLZip"))))
                            Using r As New StreamReader(zip.Entries(0).Open())
                                xml = r.ReadToEnd()
                            End Using
                        End Using
                    Catch ex As Exception
                        Throw New ErrorPAC("301", "archivoXMLZip no es un zip con el CFDI")
                    End Try
                    Dim sellado = Timbrado.Timbrar(xml)
                    Dim salida As New MemoryStream()
                    Using zip As New ZipArchive(salida, ZipArchiveMode.Create, True)
                        Using w As New StreamWriter(zip.CreateEntry(UuidDe(sellado) & ".xml").Open())
                            w.Write(sellado)
                        End Using
                    End Using
                    Return RespuestaSoap(op, Elemento("return", Convert.ToBase64String(salida.ToArray())))
                Case "cancelaCFDI"
                    Autorizar(Parametro(op, "usuarioSIFEI"), If(Parametro(op, "passUser"), Parametro(op, "password")))
                    Dim uuids = Parametros(op, "UUIDS").Select(Function(e) e.InnerText.Split("|"c)(0))
                    Return RespuestaSoap(op, Elemento("return", Timbrado.Cancelar(Parametro(op, "rfc"), uuids)))
            End Select
            Throw New ErrorPAC("400", "Operación no disponible: " & op.LocalName)
        End Function

        Private Sub Autorizar(usuario As String, contrasena As String)
            If Timbrado.Autenticar(usuario, contrasena) Is Nothing Then Throw New ErrorPAC("300", "Usuario o contraseña inválidos")
        End Sub

        Private Function UuidDe(xml As String) As String
            Dim doc As New XmlDocument()
            doc.LoadXml(xml)
            Return CType(doc.GetElementsByTagName("TimbreFiscalDigital", NsTfd)(0), XmlElement).GetAttribute("UUID")
        End Function
    End Module
End Namespace
