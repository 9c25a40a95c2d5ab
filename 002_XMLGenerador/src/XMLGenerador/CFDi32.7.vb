' Builds a pipe-delimited string from the fields of a voucher object and signs it with RSA, using
' a certificate and an encrypted private key whose paths and password come from the first row of
' the data set's "emisor" table. The voucher, the data set and the complement flag are shared
' fields that must be filled before either method runs. ek calls cadenaOriginal at signing time,
' so the string always reflects the voucher's current state. cadenaOriginal leaves its result in
' cadenaOriginalCFDi, and ek leaves the certificate text in certificadoSAT. On any failure ek
' shows a message box and ends the whole process with End instead of returning an error.
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.IO
Imports System.Reflection
Imports System.Web.Services.Protocols
Imports System.ServiceModel

Namespace XMLGenerador
Partial Public Class CFDi32

#Region "Sellos"
    ''' <summary>
    ''' Supplies the "emisor" row read by ek and the "Venta" and "Retenciones" tables read by the
    ''' complement block of cadenaOriginal.
    ''' </summary>
    Dim dts As DataSet
    ''' <summary>
    ''' cadenaOriginal reads Emisor, DomicilioFiscal, ExpedidoEn, Receptor.Domicilio, Conceptos and
    ''' Impuestos without null checks, so each of these must be set, and RegimenFiscal needs at
    ''' least one element.
    ''' </summary>
    Dim xmlCFD As cfdv32E.Comprobante
    Dim objTimbre As wsFac.TimbreFiscalDigital
    ''' <summary>
    ''' Holds the string from the most recent cadenaOriginal call.
    ''' </summary>
    Dim cadenaOriginalCFDi As String
    Dim SelloDigitalCFDi As String
    ''' <summary>
    ''' Set by ek to the certificate's encoded text with its last two characters removed.
    ''' </summary>
    Dim certificadoSAT As String
    ''' <summary>
    ''' When True, cadenaOriginal appends an extra complement segment built from the "Venta" and
    ''' "Retenciones" tables.
    ''' </summary>
    Dim soloComplemento As Boolean

    ''' <summary>
    ''' md chooses the digest: 0 gives SHA-1 and 1 gives MD5. Any other value skips signing, so an
    ''' empty Signed is stored.
    ''' </summary>
    Public Sub ek(Optional ByVal md As Long = 0)
        Dim xPrivada As Object
        Dim xmlKey As String
        Dim rsa As New Chilkat.Rsa
        Dim x509 As Object
        Dim Signed As String = ""
        Dim strCertificadoSAT As String

        Dim PathChilkat As String

        PathChilkat = My.Application.Info.DirectoryPath
        PathChilkat = String.Concat(PathChilkat, "\ChilkatDotNet2016.dll")
        ' The key and certificate classes are created by reflection from the assembly in the
        ' application folder, so xPrivada and x509 are Object and their members are resolved at
        ' run time.
        If File.Exists(PathChilkat) = True Then
            Dim objectAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(PathChilkat)
            xPrivada = objectAssembly.CreateInstance("Chilkat.PrivateKey")
            x509 = objectAssembly.CreateInstance("Chilkat.Cert")
        Else
            ' End stops the whole application, not just this method.
            MsgBox("No se encontro el archivo ChilkatDotNet2016.dll")
            End
        End If
        'Clase para el certificado y llave privada
        Try
            Dim rutaCertificado As String
            Dim rutaCertificadoKey As String
            Dim passwdCertificado As String

            ' Only row 0 is read. A missing table, row or column throws and reaches the outer
            ' Catch.
            rutaCertificado = dts.Tables("emisor").Rows(0)("Certificado")
            rutaCertificadoKey = dts.Tables("emisor").Rows(0)("CertificadoLlavePrivada")
            passwdCertificado = dts.Tables("emisor").Rows(0)("CertificadoPassword")

            'cargamos el certificado
            q.acu(rutaCertificado)
            x509.LoadFromFile(rutaCertificado)

            ' The PKCS#8 key file is decrypted with the password and exported as XML, which is how
            ' the key passes from the late-bound object into the early-bound Rsa object.
            xPrivada.LoadPkcs8EncryptedFile(rutaCertificadoKey, passwdCertificado)
            xmlKey = xPrivada.GetXml

            ' The component must be unlocked before the key is imported or anything is signed. A
            ' failure shows the library's error text and ends the process.
            If rsa.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE") = False Then
                MsgBox(rsa.LastErrorText)
                End
                Exit Sub
            End If

            ' An import failure is shown as a wrong certificate password, with the library's error
            ' text appended.
            If (rsa.ImportPrivateKey(xmlKey) = False) Then
                MsgBox("Contraseña de certificado incorrecta" + vbLf + rsa.LastErrorText)
                End
            End If

            ' The signature covers the UTF-8 bytes of the string and comes back as base64 text.
            rsa.LittleEndian = False
            rsa.Charset = "utf-8"
            rsa.EncodingMode = "base64"

            ' Exceptions from cadenaOriginal, including those rethrown by its complement block,
            ' end here and stop the process.
            Try
                If md = 0 Then
                    Signed = rsa.SignStringENC(cadenaOriginal(), "SHA-1")
                ElseIf md = 1 Then
                    Signed = rsa.SignStringENC(cadenaOriginal(), "MD5")
                End If

            Catch ex As Exception
                MsgBox("Error en la cadena original" + vbCrLf + ex.Message)
                End
            End Try

            ' Keeps all of the certificate's encoded text except the final two characters.
            strCertificadoSAT = x509.GetEncoded.Substring(0, Len(x509.GetEncoded) - 2)

            'Retornamos los sellos para agregarlo al addenda
            dm = Signed
            certificadoSAT = strCertificadoSAT

            Exit Sub
        Catch ex As Exception
            MsgBox("Error al generar el sello digital" + vbCrLf + ex.Message)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Appends fields in a fixed order, each preceded by "|". The signature covers this exact
    ''' string, so reordering or adding fields changes the signature.
    ''' </summary>
    Public Function cadenaOriginal() As String
        Dim cadena As String

        ' The opening "||" plus version means the result always starts with two pipes. For
        ' example, version "3.2" and an enum value named ingreso give "||3.2|…|ingreso".
        cadena = "||" & xmlCFD.version
        ' In VB, <> "" treats Nothing as equal to "", so these tests skip both null and empty
        ' values. The IsNot Nothing tests skip only null, so an empty string there still adds an
        ' empty segment such as "||".
        If xmlCFD.fecha <> "" Then cadena = cadena & "|" & xmlCFD.fecha.ToString
        cadena = cadena & "|" & xmlCFD.tipoDeComprobante.ToString
        If xmlCFD.formaDePago <> "" Then cadena = cadena & "|" & xmlCFD.formaDePago
        ' subTotal, total, metodoDePago and LugarExpedicion are always appended, even when empty.
        If xmlCFD.condicionesDePago <> "" Then cadena = cadena & "|" & xmlCFD.condicionesDePago
        cadena = cadena & "|" & xmlCFD.subTotal.ToString
        If xmlCFD.descuento IsNot Nothing Then cadena = cadena & "|" & xmlCFD.descuento
        If xmlCFD.TipoCambio IsNot Nothing Then cadena = cadena & "|" & xmlCFD.TipoCambio
        If xmlCFD.Moneda IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Moneda
        cadena = cadena & "|" & xmlCFD.total
        cadena = cadena & "|" & xmlCFD.metodoDePago
        cadena = cadena & "|" & xmlCFD.LugarExpedicion
        If xmlCFD.NumCtaPago IsNot Nothing Then cadena = cadena & "|" & xmlCFD.NumCtaPago

        ' The four original-folio fields are appended only when they are set.
        If xmlCFD.FolioFiscalOrig IsNot Nothing Then cadena = cadena & "|" & xmlCFD.FolioFiscalOrig
        If xmlCFD.SerieFolioFiscalOrig IsNot Nothing Then cadena = cadena & "|" & xmlCFD.SerieFolioFiscalOrig
        If xmlCFD.FechaFolioFiscalOrig IsNot Nothing Then cadena = cadena & "|" & xmlCFD.FechaFolioFiscalOrig
        If xmlCFD.MontoFolioFiscalOrig IsNot Nothing Then cadena = cadena & "|" & xmlCFD.MontoFolioFiscalOrig

        'Emisor
        If xmlCFD.Emisor.rfc <> "" Then cadena = cadena & "|" & xmlCFD.Emisor.rfc
        If xmlCFD.Emisor.nombre <> "" Then cadena = cadena & "|" & xmlCFD.Emisor.nombre
        'Emisor DomicilioFiscal
        If xmlCFD.Emisor.DomicilioFiscal.calle <> "" Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.calle
        If xmlCFD.Emisor.DomicilioFiscal.noExterior <> "" Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.noExterior
        If xmlCFD.Emisor.DomicilioFiscal.noInterior IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.noInterior
        If xmlCFD.Emisor.DomicilioFiscal.colonia IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.colonia
        If xmlCFD.Emisor.DomicilioFiscal.localidad IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.localidad
        If xmlCFD.Emisor.DomicilioFiscal.referencia IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.referencia
        If xmlCFD.Emisor.DomicilioFiscal.municipio IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.municipio
        If xmlCFD.Emisor.DomicilioFiscal.estado IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.estado
        If xmlCFD.Emisor.DomicilioFiscal.pais IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.pais
        If xmlCFD.Emisor.DomicilioFiscal.codigoPostal IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.DomicilioFiscal.codigoPostal
        'Emisor ExpedidoEn
        If xmlCFD.Emisor.ExpedidoEn.calle IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.calle
        If xmlCFD.Emisor.ExpedidoEn.noExterior IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.noExterior
        If xmlCFD.Emisor.ExpedidoEn.noInterior IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.noInterior
        If xmlCFD.Emisor.ExpedidoEn.colonia IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.colonia
        If xmlCFD.Emisor.ExpedidoEn.localidad IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.localidad
        If xmlCFD.Emisor.ExpedidoEn.referencia IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.referencia
        If xmlCFD.Emisor.ExpedidoEn.municipio IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.municipio
        If xmlCFD.Emisor.ExpedidoEn.estado IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.estado
        If xmlCFD.Emisor.ExpedidoEn.pais IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.pais
        If xmlCFD.Emisor.ExpedidoEn.codigoPostal IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Emisor.ExpedidoEn.codigoPostal
        'Regimen
        cadena = cadena & "|" & xmlCFD.Emisor.RegimenFiscal(0).Regimen
        'Receptor
        If xmlCFD.Receptor.rfc <> "" Then cadena = cadena & "|" & xmlCFD.Receptor.rfc
        If xmlCFD.Receptor.nombre <> "" Then cadena = cadena & "|" & xmlCFD.Receptor.nombre
        'Receptor domicilio
        If xmlCFD.Receptor.Domicilio.calle IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.calle
        If xmlCFD.Receptor.Domicilio.noExterior IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.noExterior
        If xmlCFD.Receptor.Domicilio.noInterior IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.noInterior
        If xmlCFD.Receptor.Domicilio.colonia IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.colonia
        If xmlCFD.Receptor.Domicilio.localidad IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.localidad
        If xmlCFD.Receptor.Domicilio.referencia IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.referencia
        If xmlCFD.Receptor.Domicilio.municipio IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.municipio
        If xmlCFD.Receptor.Domicilio.estado IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.estado
        If xmlCFD.Receptor.Domicilio.pais IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.pais
        If xmlCFD.Receptor.Domicilio.codigoPostal IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Receptor.Domicilio.codigoPostal
        'Conceptos
        For i As Integer = 0 To xmlCFD.Conceptos.Length - 1
            If xmlCFD.Conceptos(i).cantidad <> "" Then cadena = cadena & "|" & xmlCFD.Conceptos(i).cantidad
            ' An empty or null unit is replaced by the literal "Pieza", so the unit segment is
            ' always present.
            If xmlCFD.Conceptos(i).unidad <> "" Then
                cadena = cadena & "|" & xmlCFD.Conceptos(i).unidad
            Else
                cadena = cadena & "|Pieza"
            End If
            If xmlCFD.Conceptos(i).descripcion <> "" Then cadena = cadena & "|" & xmlCFD.Conceptos(i).descripcion
            If xmlCFD.Conceptos(i).valorUnitario <> "" Then cadena = cadena & "|" & xmlCFD.Conceptos(i).valorUnitario
            If xmlCFD.Conceptos(i).importe <> "" Then cadena = cadena & "|" & xmlCFD.Conceptos(i).importe
        Next
        'Impuestos
        'Retenciones
        If xmlCFD.Impuestos.Retenciones IsNot Nothing Then
            For j As Integer = 0 To xmlCFD.Impuestos.Retenciones.Length - 1
                cadena = cadena & "|" & xmlCFD.Impuestos.Retenciones(j).impuesto.ToString
                cadena = cadena & "|" & xmlCFD.Impuestos.Retenciones(j).importe
            Next
        End If
        If xmlCFD.Impuestos.totalImpuestosRetenidos IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Impuestos.totalImpuestosRetenidos
        'Traslados
        If xmlCFD.Impuestos.Traslados IsNot Nothing Then
            For k As Integer = 0 To xmlCFD.Impuestos.Traslados.Length - 1
                cadena = cadena & "|" & xmlCFD.Impuestos.Traslados(k).impuesto.ToString
                cadena = cadena & "|" & xmlCFD.Impuestos.Traslados(k).tasa
                cadena = cadena & "|" & xmlCFD.Impuestos.Traslados(k).importe
            Next
        End If
        If xmlCFD.Impuestos.totalImpuestosTrasladados IsNot Nothing Then cadena = cadena & "|" & xmlCFD.Impuestos.totalImpuestosTrasladados
        'ComplementoConceptoDetallista
        If soloComplemento = True Then
            ' Any exception in this block is passed on to the caller, so no partial string is
            ' returned for signing.
            Try
                ' The complement is added only when the "Retenciones" table has rows.
                If dts.Tables("Retenciones").Rows.Count > 0 Then
                    Dim TasaIVA As Double = 0
                    Dim diferencia As Double = 0
                    ' Adds ImporteConIVA and ImporteSinIVA, formats the sum to 2 to 4 decimals and
                    ' adds the total transferred taxes. Example: 100 + 50 + 16 = 166. If Total is
                    ' 165.5, diferencia becomes 0.5. If they match, it stays 0.
                    TasaIVA = CDbl(Format(dts.Tables("Venta").Rows(0)("ImporteConIVA") + dts.Tables("Venta").Rows(0)("ImporteSinIVA"), "##0.00##")) + CDbl(xmlCFD.Impuestos.totalImpuestosTrasladados)
                    If CDbl(Format(dts.Tables("Venta").Rows(0)("Total"), "##0.00##")) <> TasaIVA Then
                        diferencia = TasaIVA - CDbl(Format(dts.Tables("Venta").Rows(0)("Total"), "##0.00##"))
                    End If

                    ' With a difference of 0.5 this appends "|1.0|0.5|0".
                    cadena = cadena & "|1.0|" & Math.Round(diferencia, 2) & "|0"
                    For j As Integer = 0 To dts.Tables("Retenciones").Rows.Count - 1
                        ' Only rows whose description matches this text exactly contribute. Each
                        ' match adds its negated Total twice, around the description and a fixed
                        ' "0.5". A Total of -25 gives "|25|INSPECCION Y VIGILANCIA PARA LA SFP
                        ' 0.5%|0.5|25".
                        If dts.Tables("Retenciones").Rows(j)("Descripcion").ToString = "INSPECCION Y VIGILANCIA PARA LA SFP 0.5%" Then
                            cadena = cadena & "|" & (Convert.ToDouble(dts.Tables("Retenciones").Rows(j)("Total")) * -1).ToString
                            cadena = cadena & "|" & dts.Tables("Retenciones").Rows(j)("Descripcion")
                            cadena = cadena & "|0.5"
                            cadena = cadena & "|" & (Convert.ToDouble(dts.Tables("Retenciones").Rows(j)("Total")) * -1).ToString
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw
            End Try
        End If

        ' Tabs, carriage returns and line feeds become spaces, and the loop then shrinks each run
        ' of spaces to one space.
        cadena = Replace(cadena, vbTab, " ")
        cadena = Replace(cadena, vbCr, " ")
        cadena = Replace(cadena, vbLf, " ")
        Do While cadena.Contains("  ")
            cadena = Replace(cadena, "  ", " ")
        Loop
        ' Spaces next to a pipe are dropped, which trims every field. For example, "| Calle 5 |"
        ' becomes "|Calle 5|".
        cadena = Replace(cadena, " |", "|")
        cadena = Replace(cadena, "| ", "|")
        ' Runs of spaces are already collapsed to one above.
        cadena = Replace(cadena, "  ", " ")

        'Agregamos 2 pipes
        cadena = cadena & "||"
        ' The conversion runs after the closing "||" is added. ek signs its result, and the same
        ' value is kept in cadenaOriginalCFDi.
        cadena = cadenaUTF8(cadena)

        'Regresamos la cadena original para ser usada al generar el sello digital
        cadenaOriginalCFDi = cadena
        Return cadena
    End Function

#End Region

#Region "timbrado"
#End Region

End Class
End Namespace
