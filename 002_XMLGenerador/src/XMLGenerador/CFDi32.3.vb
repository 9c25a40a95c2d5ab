' Stamps (timbra) an invoice held in shared fields and records the result. Timbrar frees the
' target XML name by renaming any older file, serializes the comprobante, authenticates with the
' PAC web service and sends the XML for stamping. It then reloads the saved file to read the
' TimbreFiscalDigital attributes, builds the stamp's original string, draws the QR code and writes
' everything to tbaVentaFE. DS, comprobante, con, rVenta and rutaCFDi must be set before the call.
' Most failures show a MsgBox and then call End, which terminates the whole application.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports XMLGenerador.PGICliente
Imports System.ServiceModel

Namespace XMLGenerador
Partial Public Class CFDi32
    ''' <summary>
    ''' Used by the UPDATE in Timbrar. It is never opened there, so it must already be open, and the
    ''' Using block disposes it when the method ends.
    ''' </summary>
    Dim con As SqlConnection
    Dim DS As DataSet
    'Variables del CFD
    Private comprobante As cfdv32E.Comprobante
    Private timbreFiscal As TimbreFiscalDigital
    ''' <summary>
    ''' IDVenta key of the tbaVentaFE row that receives the stamp data.
    ''' </summary>
    Dim rVenta As Long
    ''' <summary>
    ''' If this is non-empty once the stamp is saved, Timbrar shows it as a warning and exits early.
    ''' </summary>
    Dim faltandatos As String
    'PARA TIMBRADO
    Dim Timbre As XMLGenerador.wsFac.TimbreFiscalDigital
    Dim cadenaOriginalTimbre As String
    ''' <summary>
    ''' Prefixed directly to the file name, so it must end with a path separator.
    ''' </summary>
    Private ReadOnly rutaCFDi As String
    ''' <summary>
    ''' Checked right after ValidarDatos; any text in it shows the message and ends the program.
    ''' </summary>
    Dim datosInvalidos As String
    Dim erroresvalidacion As Boolean
    Dim PACUsur As String
    Dim PACPas As String

    Public Sub Timbrar(ByVal sTipoFactura As String)
        Dim rutaReal As String = New DirectoryInfo(Application.StartupPath & "\..\..").FullName
        Dim tmpValidacion As String = ""
        Dim DSG As New DataSet
        Dim eT As String

        'Leemos el xml generado y lo enviamos a timbrar
        erroresvalidacion = True
        Try
            Try

                    ' File name is rfc-serie-NoDoc.xml, for example rfc R, serie A, NoDoc 15 gives
                    ' "R-A-15.xml".
                    If IsDBNull(DS.Tables("Venta").Rows(0).Item("Serie")) = False AndAlso DS.Tables("Venta").Rows(0).Item("Serie") <> "" Then
                        rutaReal = rutaCFDi & DS.Tables("emisor").Rows(0).Item("rfc") & "-" + DS.Tables("Venta").Rows(0).Item("serie") + "-" + DS.Tables("Venta").Rows(0).Item("NoDoc") & ".xml"
                        tmpValidacion = rutaReal
                        If File.Exists(rutaReal) = True Then
                            ' Appends "(1)" until the name is free, so "R-A-15.xml" becomes
                            ' "R-A-15(1).xml" and then "R-A-15(1)(1).xml". The old file moves
                            ' there so the stamped file can take the base name.
                            Do Until File.Exists(tmpValidacion) = False
                                tmpValidacion = Left(tmpValidacion, tmpValidacion.Length - 4) & "(1).xml"
                            Loop
                            System.IO.File.Move(rutaReal, tmpValidacion)
                        End If
                    Else
                        ' Without a serie the name is rfc-NoDoc.xml, for example "R-15.xml".
                        rutaReal = rutaCFDi & DS.Tables("emisor").Rows(0).Item("rfc") & "-" + DS.Tables("Venta").Rows(0).Item("NoDoc") & ".xml"
                        tmpValidacion = rutaReal
                        If File.Exists(rutaReal) = True Then
                            Do Until File.Exists(tmpValidacion) = False
                                tmpValidacion = Left(tmpValidacion, tmpValidacion.Length - 4) & "(1).xml"
                            Loop
                            System.IO.File.Move(rutaReal, tmpValidacion)
                        End If
                    End If
            Catch ex As Exception
                ' Any failure here ends the program, including a missing row or a null rfc or
                ' NoDoc.
                MsgBox("error al acceder rutaFE")
                End
            End Try
            Dim xml_doc As String
            Dim sWText As StringWriter
            Dim NSpace As XmlSerializerNamespaces
            Dim pacServ As Produccion.WSForcogsaService
            Dim Aut As Produccion.wsAutenticarResponse
            Dim timbrado As Produccion.wsTimbradoResponse
            Try
                ValidarDatos()
                If datosInvalidos <> "" Then
                    MsgBox("Error en los siguientes datos " & datosInvalidos)
                    End
                End If
            Catch ex As Exception
                MsgBox("Error en los datos " & datosInvalidos & vbCrLf & ex.Message)
                End
            End Try
            Dim enlace As New XmlSerializer(GetType(cfdv32E.Comprobante))
            sWText = New StringWriter
            NSpace = New XmlSerializerNamespaces
            NSpace.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            NSpace.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
            ' Writes the comprobante with the cfdi and xsi prefixes declared on the root.
            enlace.Serialize(sWText, comprobante, NSpace)
            xml_doc = sWText.ToString()
            sWText.Close()
            ' A StringWriter reports UTF-16, so the XML declaration says utf-16. Replace relabels
            ' it as utf-8 before sending.
            xml_doc = Replace(xml_doc, "utf-16", "utf-8")

            ' Process-wide setting that applies to every later HTTPS request, not only to the PAC
            ' calls.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
            Dim myCredetials As System.Net.CredentialCache = New System.Net.CredentialCache

            pacServ = New Produccion.WSForcogsaService

            Try
                PACUsur = DS.Tables("Emisor").Rows(0).Item("PACUsuario")
                PACPas = DS.Tables("Emisor").Rows(0).Item("PACPass")
            Catch ex As Exception
                MsgBox("Error al obtener usuario y contraseña de base de datos")
                End
            End Try
            ' Autenticar returns the token that the following Timbrar call requires.
            Aut = pacServ.Autenticar(PACUsur, PACPas)
            timbrado = pacServ.Timbrar(xml_doc, Aut.token)

            ' A non-empty cfdi means the stamp succeeded, and the stamped XML is saved to the
            ' freed rutaReal.
            If timbrado.cfdi IsNot Nothing AndAlso timbrado.cfdi.Trim.Length > 0 Then
                Grabcfditimb(timbrado.cfdi, rutaReal)
            Else
                ' On rejection, the unstamped XML goes to "-Error.xml" and cadenaOriginalTimbre to
                ' "-Error.txt". Both names are built from rfc and NoDoc without the serie, and
                ' then the program ends.
                MsgBox(timbrado.mensaje & "  Codigo de error: " & timbrado.codigo)
                'Escribimos nuestro archivo de error
                Grabcfditimb(xml_doc, rutaCFDi & DS.Tables("emisor").Rows(0).Item("rfc") & "-" + DS.Tables("Venta").Rows(0).Item("NoDoc") & "-Error.xml")
                Using sw As StreamWriter = File.CreateText(rutaCFDi & DS.Tables("emisor").Rows(0).Item("rfc") & "-" + DS.Tables("Venta").Rows(0).Item("NoDoc") & "-Error.txt")
                    sw.WriteLine("cadena original")
                    sw.WriteLine(cadenaOriginalTimbre)
                    sw.Close()
                End Using
                End

            End If
        Catch ex As Exception
            MsgBox("Error en timbrado " & ex.Message)
            End
        End Try

        'Comprobamos que se haya generado bien el xml timbrado
        Dim XmlDoctmp As New System.Xml.XmlDocument
        Try
            Try
                ' Rereads the file just written so the stamp values come from the PAC's output. A
                ' parse error only shows a message and continues; other errors end the program.
                XmlDoctmp.Load(rutaReal)
            Catch ex As XmlException
                MsgBox(ex.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try
        Try
            ' Looks for an element named tfd:TimbreFiscalDigital inside the last child of the
            ' cfdi:Comprobante root. If that element is absent, the indexer gives Nothing,
            ' GetAttribute throws and the catch ends the program.
            timbreFiscal.UUID = XmlDoctmp("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("UUID").ToString
            timbreFiscal.FechaTimbrado = XmlDoctmp("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("FechaTimbrado").ToString
            timbreFiscal.noCertificadoSAT = XmlDoctmp("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("noCertificadoSAT").ToString
            timbreFiscal.selloCFD = XmlDoctmp("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloCFD").ToString
            timbreFiscal.selloSAT = XmlDoctmp("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("selloSAT").ToString
            timbreFiscal.version = XmlDoctmp("cfdi:Comprobante").LastChild("tfd:TimbreFiscalDigital").GetAttribute("version").ToString
            ' Produces "||version|UUID|fecha|selloCFD|noCertificadoSAT||", with the stamp date in
            ' invariant yyyy-MM-ddTHH:mm:ss format.
            cadenaOriginalTimbre = "||" & timbreFiscal.version.ToString & "|" & timbreFiscal.UUID.ToString & "|" & timbreFiscal.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "|" & timbreFiscal.selloCFD.ToString & "|" & timbreFiscal.noCertificadoSAT.ToString & "||"
        Catch ex As Exception
            MsgBox("No se pudo obtener el timbre " & ex.Message)
            End
        End Try
        Try
            ' An empty UUID ends the program. If reading the UUID throws instead, the catch only
            ' shows the message and execution continues.
            If timbreFiscal.UUID.ToString = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
        End Try
        Try

            Dim qrcode As New QRCode
            ''Generamos CBB-QR
            qrcode.createQrcode("?re=" & EscaparXml(DS.Tables("Emisor").Rows(0).Item("RFC")) & "&rr=" & EscaparXml(DS.Tables("Venta").Rows(0).Item("RFC")) & "&tt=" & Format(DS.Tables("Venta").Rows(0).Item("Total"), "0000000000.000000") & "&id=" & timbreFiscal.UUID.ToString, rutaReal)

        Catch ex As Exception
            MsgBox("No se pudo generar el código QR " & ex.Message)
        End Try

        ' Stores the stamp values and also resets Cancelado to 0 and FechaCancelacion to NULL, so
        ' a restamped sale reads as not cancelled.
        Dim cadgraba As String = "UPDATE tbaVentaFE SET CadenaOriginal = @CadenaOriginal, SelloDigital = @SelloDigital" & _
                ", UUID = @UUID, selloCFD = @selloCFD, noCertificadoSAT = @noCertificadoSAT" & _
                ", selloSAT = @selloSAT, FechaTimbrado = @FechaTimbrado, Cancelado=0, FechaCancelacion=NULL WHERE IDVenta = @IDVenta"


        Try
            Using con
                Try
                    Dim sqlCmd As New SqlClient.SqlCommand(cadgraba, con)
                    ' If substitutes an empty string when no original string was built.
                    sqlCmd.Parameters.AddWithValue("@CadenaOriginal", If(cadenaOriginalTimbre, ""))
                    sqlCmd.Parameters.AddWithValue("@SelloDigital", timbreFiscal.selloCFD.ToString)
                    sqlCmd.Parameters.AddWithValue("@UUID", timbreFiscal.UUID.ToString)
                    sqlCmd.Parameters.AddWithValue("@selloCFD", timbreFiscal.selloCFD.ToString)
                    sqlCmd.Parameters.AddWithValue("@noCertificadoSAT", timbreFiscal.noCertificadoSAT.ToString)
                    sqlCmd.Parameters.AddWithValue("@selloSAT", timbreFiscal.selloSAT.ToString)
                    ' The stamp date is stored as a yyyyMMdd string.
                    sqlCmd.Parameters.AddWithValue("@FechaTimbrado", Format(timbreFiscal.FechaTimbrado, "yyyyMMdd"))
                    sqlCmd.Parameters.AddWithValue("@IDVenta", rVenta)
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    ' Rethrows to the outer handler, which closes con, shows a generic message and
                    ' ends the program.
                    Throw
                End Try
            End Using

            ' This early exit also skips the .jpg removal below.
            If faltandatos <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbCrLf & faltandatos, MsgBoxStyle.Information, "Factura NO válida")
                Exit Sub
            End If
        Catch ex As Exception
            con.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        con.Close()

        Try
            If sTipoFactura > "0" Then
            End If
        Catch
        End Try

        Try
            'Hacemos que se borre el que genera el scaneo de las facturas

            rutaReal = Microsoft.VisualBasic.Left(rutaReal, InStrRev(rutaReal, ".")) & "jpg"
            While System.IO.File.Exists(rutaReal)
                System.IO.File.Delete(rutaReal)
            End While

        Catch
        End Try
    End Sub


End Class
End Namespace
