' Builds and signs an invoice held in f32 as a cfdv32.Comprobante. ObtieneCadenaOriginal flattens
' chosen fields into a pipe-delimited string. GeneraSello reads the certificate path, key path and
' password from the first row of the "emisor" table in ds, signs that string with RSA through
' Chilkat, and keeps the signature and certificate text. Helpers read a connection string from a
' file beside the executable, tidy spaces in every cell of ds, save XML text, reverse an
' XOR-and-check-digit encoding and read a whole stream into bytes. f32 must be filled before
' either of the first two methods runs.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlDbType
Imports System.Web
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Ionic.Zip
Imports Chilkat
Imports System.Xml.Schema

Namespace XMLGenerador
Partial Public Class CFDi32OleDB
    ''' <summary>
    ''' Read member by member with no null checks, so Emisor, its DomicilioFiscal and ExpedidoEn,
    ''' Receptor.Domicilio, Conceptos and Impuestos must all be set before ObtieneCadenaOriginal
    ''' runs.
    ''' </summary>
    Dim f32 As cfdv32.Comprobante
    ''' <summary>
    ''' Holds the last string built by ObtieneCadenaOriginal and is overwritten on each call.
    ''' </summary>
    Dim CadenaOriginal2 As String
    Dim Sello2 As String
    Dim Cert2 As String

    ''' <summary>
    ''' Field order here is the output layout: the result starts with "||", each value is preceded
    ''' by "|", and a skipped optional field leaves no empty slot. VB treats Nothing as equal to "",
    ''' so the &lt;&gt; "" checks skip both null and empty values, while the Is Nothing checks still
    ''' append "|" for an empty string.
    ''' </summary>
    Function ObtieneCadenaOriginal() As String

        Dim cadena As String
        cadena = "||" + f32.version
        If f32.fecha <> "" Then cadena += "|" + f32.fecha.ToString
        cadena += "|" + f32.tipoDeComprobante.ToString
        If f32.formaDePago <> "" Then cadena += "|" + f32.formaDePago
        If f32.condicionesDePago <> "" Then cadena += "|" + f32.condicionesDePago
        cadena += "|" + f32.subTotal.ToString
        If Not f32.descuento Is Nothing Then cadena += "|" + f32.descuento
        If Not f32.TipoCambio Is Nothing Then cadena += "|" + f32.TipoCambio
        If Not f32.Moneda Is Nothing Then cadena += "|" + f32.Moneda
        ' total, metodoDePago and LugarExpedicion are always appended, even when empty.
        cadena = cadena + "|" + f32.total
        cadena += "|" + f32.metodoDePago
        cadena += "|" + f32.LugarExpedicion
        If Not f32.NumCtaPago Is Nothing Then cadena += "|" + f32.NumCtaPago
        If Not f32.FolioFiscalOrig Is Nothing Then cadena += "|" + f32.FolioFiscalOrig
        If Not f32.SerieFolioFiscalOrig Is Nothing Then cadena += "|" + f32.SerieFolioFiscalOrig
        If Not f32.FechaFolioFiscalOrig Is Nothing Then cadena += "|" + f32.FechaFolioFiscalOrig
        If Not f32.MontoFolioFiscalOrig Is Nothing Then cadena += "|" + f32.MontoFolioFiscalOrig

        If f32.Emisor.rfc <> "" Then cadena += "|" + f32.Emisor.rfc
        If f32.Emisor.nombre <> "" Then cadena += "|" + f32.Emisor.nombre
        If f32.Emisor.DomicilioFiscal.calle <> "" Then cadena += "|" + f32.Emisor.DomicilioFiscal.calle
        If f32.Emisor.DomicilioFiscal.noExterior <> "" Then cadena += "|" + f32.Emisor.DomicilioFiscal.noExterior
        If Not f32.Emisor.DomicilioFiscal.noInterior Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.noInterior
        If Not f32.Emisor.DomicilioFiscal.colonia Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.colonia
        If Not f32.Emisor.DomicilioFiscal.localidad Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.localidad
        If Not f32.Emisor.DomicilioFiscal.referencia Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.referencia
        If Not f32.Emisor.DomicilioFiscal.municipio Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.municipio
        If Not f32.Emisor.DomicilioFiscal.estado Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.estado
        If Not f32.Emisor.DomicilioFiscal.pais Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.pais
        If Not f32.Emisor.DomicilioFiscal.codigoPostal Is Nothing Then cadena += "|" + f32.Emisor.DomicilioFiscal.codigoPostal

        If Not f32.Emisor.ExpedidoEn.calle Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.calle
        If Not f32.Emisor.ExpedidoEn.noExterior Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.noExterior
        If Not f32.Emisor.ExpedidoEn.noInterior Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.noInterior
        If Not f32.Emisor.ExpedidoEn.colonia Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.colonia
        If Not f32.Emisor.ExpedidoEn.localidad Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.localidad
        If Not f32.Emisor.ExpedidoEn.referencia Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.referencia
        If Not f32.Emisor.ExpedidoEn.municipio Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.municipio
        If Not f32.Emisor.ExpedidoEn.estado Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.estado
        If Not f32.Emisor.ExpedidoEn.pais Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.pais
        If Not f32.Emisor.ExpedidoEn.codigoPostal Is Nothing Then cadena += "|" + f32.Emisor.ExpedidoEn.codigoPostal

        ' Only the first RegimenFiscal entry is used, and an empty or missing array throws here.
        cadena += "|" + f32.Emisor.RegimenFiscal(0).Regimen

        If f32.Receptor.rfc <> "" Then cadena += "|" + f32.Receptor.rfc
        If f32.Receptor.nombre <> "" Then cadena += "|" + f32.Receptor.nombre
        If Not f32.Receptor.Domicilio.calle Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.calle
        If Not f32.Receptor.Domicilio.noExterior Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.noExterior
        If Not f32.Receptor.Domicilio.noInterior Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.noInterior
        If Not f32.Receptor.Domicilio.colonia Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.colonia
        If Not f32.Receptor.Domicilio.localidad Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.localidad
        If Not f32.Receptor.Domicilio.referencia Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.referencia
        If Not f32.Receptor.Domicilio.municipio Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.municipio
        If Not f32.Receptor.Domicilio.estado Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.estado
        If Not f32.Receptor.Domicilio.pais Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.pais
        If Not f32.Receptor.Domicilio.codigoPostal Is Nothing Then cadena += "|" + f32.Receptor.Domicilio.codigoPostal

        ' Each concept adds cantidad, unidad, descripcion, valorUnitario and importe in that
        ' order. A blank unidad becomes "Pieza" rather than being skipped.
        For i As Integer = 0 To f32.Conceptos.Length - 1
            If f32.Conceptos(i).cantidad <> "" Then cadena += "|" + f32.Conceptos(i).cantidad
            If f32.Conceptos(i).unidad <> "" Then
                cadena += "|" + f32.Conceptos(i).unidad
            Else
                cadena += "|Pieza"
            End If
            If f32.Conceptos(i).descripcion <> "" Then cadena += "|" + f32.Conceptos(i).descripcion
            If f32.Conceptos(i).valorUnitario <> "" Then cadena += "|" + f32.Conceptos(i).valorUnitario
            If f32.Conceptos(i).importe <> "" Then cadena += "|" + f32.Conceptos(i).importe
        Next

        ' Each withholding adds an impuesto/importe pair, followed by the withheld total when it
        ' is set.
        If Not f32.Impuestos.Retenciones Is Nothing Then
            For i As Integer = 0 To f32.Impuestos.Retenciones.Length - 1
                cadena += "|" + f32.Impuestos.Retenciones(i).impuesto.ToString
                cadena += "|" + f32.Impuestos.Retenciones(i).importe
            Next
        End If
        If Not f32.Impuestos.totalImpuestosRetenidos Is Nothing Then cadena += "|" + f32.Impuestos.totalImpuestosRetenidos

        ' Each transfer tax adds an impuesto/tasa/importe triple, followed by the transferred
        ' total when it is set.
        If Not f32.Impuestos.Traslados Is Nothing Then
            For i As Integer = 0 To f32.Impuestos.Traslados.Length - 1
                cadena += "|" + f32.Impuestos.Traslados(i).impuesto.ToString
                cadena += "|" + f32.Impuestos.Traslados(i).tasa
                cadena += "|" + f32.Impuestos.Traslados(i).importe
            Next
        End If
        If Not f32.Impuestos.totalImpuestosTrasladados Is Nothing Then cadena += "|" + f32.Impuestos.totalImpuestosTrasladados

        ' Tabs, CR and LF become spaces, spaces touching a pipe are dropped, and runs of spaces
        ' collapse. For example "x<tab><tab>y | z" becomes "x  y | z", then "x  y| z", then "x
        ' y|z", then "x y|z".
        cadena = Replace(cadena, Chr(9), " ")
        cadena = Replace(cadena, Chr(13), " ")
        cadena = Replace(cadena, Chr(10), " ")
        cadena = Replace(cadena, " |", "|")
        cadena = Replace(cadena, "| ", "|")
        While cadena.Contains("  ")
            cadena = Replace(cadena, "  ", " ")
        End While
        ' The closing "||" is added after the cleanup, so the replacements never touch it.
        cadena = cadena + "||"
        CadenaOriginal2 = cadena
        Return cadena

    End Function

    ''' <summary>
    ''' MetodoFirmado 0 signs with SHA-1 and 1 with MD5. Any other value leaves sello as "" and that
    ''' empty value is still stored. Failures show a message and then End stops the whole
    ''' application.
    ''' </summary>
    Public Sub GeneraSello(Optional ByVal MetodoFirmado As Long = 0)
        Dim pk As New PrivateKey
        Dim pem As String

        Dim rsa As New Chilkat.Rsa()
        Dim cert As New Cert
        Dim sello As String = ""
        Try
            ' All three values come from row 0 of the "emisor" table; the first two are file paths
            ' and the third is the key password.
            Dim certi As String = ds.Tables.Item("emisor").Rows(0)("Certificado")
            Dim llave As String = ds.Tables.Item("emisor").Rows(0)("CertificadoLlavePrivada")
            Dim clave As String = ds.Tables.Item("emisor").Rows(0)("CertificadoPassword")

            q.acu(certi)

            cert.LoadFromFile(certi)

            ' The PKCS#8 key file is decrypted with the password and exported as XML, because
            ' ImportPrivateKey takes that text form.
            pk.LoadPkcs8EncryptedFile(llave, clave)

            pem = pk.GetXml()

            ' Other Rsa calls depend on a successful unlock. End terminates the process, so the
            ' Exit Sub after it is never reached.
            If Not rsa.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE") Then
                MsgBox(rsa.LastErrorText)
                End
                Exit Sub
            End If
            ' An import failure is reported as a wrong certificate password.
            If Not rsa.ImportPrivateKey(pem) Then
                MsgBox("Contraseña de certificado incorrecta" + Chr(10) + rsa.LastErrorText)
                End
            End If

            ' These settings make the signer hash the UTF-8 bytes of the string and return the
            ' signature as base64 text.
            rsa.LittleEndian = False
            rsa.Charset = "utf-8"
            rsa.EncodingMode = "base64"

            Try
                If MetodoFirmado = 0 Then
                    ' The string is rebuilt from f32 at signing time, which also refreshes
                    ' CadenaOriginal2.
                    sello = rsa.SignStringENC(ObtieneCadenaOriginal(), "SHA-1")
                ElseIf MetodoFirmado = 1 Then
                    sello = rsa.SignStringENC(ObtieneCadenaOriginal(), "MD5")
                End If
            Catch ex As Exception
                MsgBox("Error en la cadena original" + Chr(13) + Chr(10) + ex.Message)
                End
            End Try

            Dim certificado As String
            ' GetEncoded is called twice, and the last two characters of its text are dropped
            ' before storing.
            certificado = cert.GetEncoded().Substring(0, Len(cert.GetEncoded()) - 2)
            ' The signature goes to ne and the trimmed certificate text to Cert2.
            ne = sello
            Cert2 = certificado

        Catch ex As Exception
            MsgBox("Error al generar el sello digital" + Chr(13) + Chr(10) + ex.Message)
            End
        End Try

    End Sub


    ''' <summary>
    ''' Returns the whole text of conexion.txt from the startup folder, unmodified. A missing file
    ''' or a read error shows a message and ends the application.
    ''' </summary>
    Private Function ObtieneConexion() As String
        Dim cn As String = Nothing
        Dim oDir As New DirectoryInfo(Application.StartupPath)
        Dim path As String = oDir.FullName
        Try
            Dim archivo As String = path + "\conexion.txt"

            With My.Computer.FileSystem

                If .FileExists(archivo) Then

                    cn = .ReadAllText(archivo)

                Else

                    MsgBox("No existe archivo de conexion", MsgBoxStyle.Critical)

                    End

                End If

            End With

        Catch ex As Exception

            MsgBox("No existe archivo de conexion", MsgBoxStyle.Critical)

            End

        End Try

        Return (cn)
    End Function

    ''' <summary>
    ''' Trims each cell and collapses runs of spaces. A table that has a column named "Descripcion2"
    ''' is left entirely untouched. A cell that cannot be converted or written back raises an error
    ''' that the inner Catch ignores, so the loop goes on to the next cell.
    ''' </summary>
    Public Sub remove_spaces()
        Try

            For t As Integer = 0 To ds.Tables.Count - 1

                For r As Integer = 0 To ds.Tables(t).Rows.Count - 1

                    For c As Integer = 0 To ds.Tables(t).Columns.Count - 1

                        Try

                            If Not ds.Tables(t).Columns.Contains("Descripcion2") Then
                                ds.Tables(t).Rows(r)(c) = Trim((ds.Tables(t).Rows(r)(c)))

                                While (ds.Tables(t).Rows(r)(c).ToString.Contains("  "))
                                    ds.Tables(t).Rows(r)(c) = ds.Tables(t).Rows(r)(c).ToString.Replace("  ", " ")
                                End While
                            End If

                        Catch

                        End Try

                    Next

                Next

            Next

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' XmlResolver is set to Nothing so that no external resources are resolved while loading.
    ''' Malformed XML is written to the console and rethrown, so the fixed text is returned only
    ''' after a successful save.
    ''' </summary>
    Private Function guardar_cadena(ByVal cadena As String, ByVal path As String) As String

        Dim xml As New XmlDocument
        xml.XmlResolver = Nothing

        Try

            xml.LoadXml(cadena)
            xml.Save(path)

        Catch ex As System.Xml.XmlException

            Console.WriteLine(ex.Message)
            Throw

        End Try

        Return ("Se guardo")

    End Function

    ''' <summary>
    ''' Skips the first character and XORs the code of each remaining character with 137. The result
    ''' is accepted only if its last character equals the check digit that nul_multiply computes
    ''' over the rest; in that case the rest is returned, otherwise "". Runtime errors are passed
    ''' over by On Error Resume Next instead of being raised.
    ''' </summary>
    Private Function des_multiply(ByVal Code As String) As String
        On Error Resume Next
        Dim i As Long
        Dim parte As String

        parte = ""

        For i = 2 To Len(Code)
            parte = parte & Chr(Asc(Mid$(Code, i, 1)) Xor 137)
        Next i

        If parte = nul_multiply(Left(parte, Len(parte) - 1)) Then
            des_multiply = Left(parte, Len(parte) - 1)
        Else
            des_multiply = ""
        End If

    End Function

    ''' <summary>
    ''' Appends a check digit: the first digit of the sum over i of Asc(char i) + Len - i. For "AB":
    ''' (65+1) + (66+0) = 132, so the result is "AB1".
    ''' </summary>
    Private Function nul_multiply(ByVal Code As String) As String
        Dim i As Long
        Dim suma As Long

        suma = 0

        For i = 1 To Len(Code)
            suma = suma + Asc(Mid$(Code, i, 1)) + Len(Code) - i
        Next i

        nul_multiply = Code & Left(Trim(Str(suma)), 1)
    End Function


    ''' <summary>
    ''' Read can return fewer bytes than requested, so the loop keeps reading until it returns 0. A
    ''' zero-length stream gives an empty array. The stream is closed in Finally even when reading
    ''' fails.
    ''' </summary>
    Private Function codificar_bytes(ByVal arch As IO.FileStream) As Byte()
        Dim archvByt As Byte()
        Dim tam As Integer
        Dim Leido As Integer
        Dim n As Integer
        Try
            tam = arch.Length
            ReDim archvByt(tam - 1)
            Leido = 0
            n = arch.Read(archvByt, Leido, tam - Leido)
            While (n > 0)
                Leido += n
                n = arch.Read(archvByt, Leido, tam - Leido)
            End While
        Finally
            arch.Close()
        End Try
        Return (archvByt)
    End Function
End Class
End Namespace
