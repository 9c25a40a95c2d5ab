' Builds and records an electronic invoice for the sale held in the cs DataSet. It names the XML
' file from the issuer RFC, the optional series and the document number, moving aside any earlier
' file with that name. It then serializes cu with the cfdi and xsi prefixes and hands the text and
' path to ef. Next it fills the cv stamp fields, derives df from them, calls akd on a QRCode,
' writes the stamp data to tbaVentaFE for sale cy over co, optionally produces a PDF and deletes
' the .jpg beside the XML. Most failures show a message box and end the whole process with End.
Imports System.Data
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Net.Security
Imports System.Net.ServicePointManager
Imports ThoughtWorks.QRCode.Codec
Imports XMLGenerador.cfdv32E
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Windows.Forms
Imports XMLGenerador.cfdiComplementoDePago10
Namespace XMLGenerador
Partial Public Class CFDi32

    Public Sub Facturar33(ByVal c As String)
        ' This starting path is always replaced by the invoice file name before z is used, because
        ' any failure before that assignment ends the process.
        Dim z As String = New System.IO.DirectoryInfo(Application.StartupPath & "\..\..").FullName

        Dim mFacturaExistente As String = ""
        Dim ds1 As New DataSet
        'CREAR EL ARCHIVO XML
        Dim ar As XmlDocument
        Dim temptext As String
        Try
            Try
                    If cs.Tables("Venta").Rows(0).Item("Serie").ToString <> "" Then
                        z = dh & cs.Tables("emisor").Rows(0).Item("rfc") & "-" + cs.Tables("Venta").Rows(0).Item("serie") + "-" + cs.Tables("Venta").Rows(0).Item("NoDoc") & ".xml"
                        mFacturaExistente = z
                        If System.IO.File.Exists(z) Then
                            ' Each pass cuts ".xml" and appends "(1).xml". For example,
                            ' "R-A-15.xml" becomes "R-A-15(1).xml", and if that exists too it
                            ' becomes "R-A-15(1)(1).xml". This continues until the name is free,
                            ' so the older file is kept rather than overwritten.
                            While System.IO.File.Exists(mFacturaExistente)
                                mFacturaExistente = Left(mFacturaExistente, mFacturaExistente.Length - 4) & "(1).xml"
                            End While
                            System.IO.File.Move(z, mFacturaExistente)
                        End If
                    Else
                        z = dh & cs.Tables("emisor").Rows(0).Item("rfc") & "-" + cs.Tables("Venta").Rows(0).Item("NoDoc") & ".xml"
                        mFacturaExistente = z
                        If System.IO.File.Exists(z) Then
                            While System.IO.File.Exists(mFacturaExistente)
                                mFacturaExistente = Left(mFacturaExistente, mFacturaExistente.Length - 4) & "(1).xml"
                            End While
                            System.IO.File.Move(z, mFacturaExistente)
                        End If
                    End If
            Catch
                ' End stops the application at once, without unwinding the rest of this method.
                MsgBox("error al acceder rutaFE")
                End
            End Try

            Try
                ' en must run first, because dl is checked right after it. A non-empty dl lists
                ' the faulty data and ends the process.
                en()
                If dl <> "" Then
                    MsgBox("Error en los siguientes datos " & dl)
                    End
                End If
            Catch EX As Exception
                MsgBox("Error en los datos " & dl & vbCrLf & EX.Message)
                End
            End Try

            Dim miStreamXML As New XmlSerializer(GetType(cfdv32E.Comprobante))
            Dim mySchema As String = "http://www.sat.gob.mx/cfd/3"
            Dim myInstance As String = "http://www.w3.org/2001/XMLSchema-instance"

            Dim stringwriter As New System.IO.StringWriter

            Dim ns As New System.Xml.Serialization.XmlSerializerNamespaces()
            ns.Add("cfdi", mySchema)
            ns.Add("xsi", myInstance)

            miStreamXML.Serialize(stringwriter, cu, ns)
            temptext = stringwriter.ToString
            stringwriter.Close()
            ' StringWriter writes a utf-16 declaration. Every "utf-16" in the text is replaced, so
            ' the declaration names utf-8 before the text reaches ef.
            temptext = Replace(temptext, "utf-16", "utf-8")
            ef(temptext, z)
        Catch exTimbrado As Exception
            MsgBox("Error en timbrado " & exTimbrado.Message)
            End
        End Try

        ' CREAR O LEER EL XML
        ar = New XmlDocument()
        'CARGAR ARCHIVO XML
        Try
            Try
                ' Only an XmlException is shown and execution continues. Any other load failure
                ' reaches the outer catch and ends the process.
                ar.Load(z)
            Catch ex As XmlException
                MsgBox(ex.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try

        Try
            'recuperamos los datos del timbre
            cv.UUID = "UUID"
            cv.FechaTimbrado = "2014-03-05T17:54:11"

            cv.noCertificadoSAT = "nocertificado"
            cv.selloCFD = "sellocfd"
            cv.selloSAT = "sellosat"
            cv.version = "1.0"

            ' Joins version, UUID, FechaTimbrado (yyyy-MM-ddTHH:mm:ss), selloCFD and noCertificadoSAT
            ' with "|" and wraps the result in "||". This value is saved as CadenaOriginal.
            df = "||" + cv.version.ToString() + "|" + cv.UUID.ToString() + "|" + cv.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) + "|" + cv.selloCFD.ToString() + "|" + cv.noCertificadoSAT.ToString() + "||"

        Catch EX As Exception
            MsgBox("No se pudo obtener el timbre " & EX.Message)
            End
        End Try

        Try
            ' An empty UUID ends the process. An exception while reading it is only reported, and
            ' the method carries on.
            If cv.UUID.ToString() = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")

        End Try
        '----------------------------------- QR ---------------------------------

        Try
            Dim qr As New QRCode
            ' The total is formatted with six decimals, so 1234.5 becomes "1234.500000". Any
            ' failure here is ignored and the invoice continues without stopping.
            qr.akd("?re=" + eo(cs.Tables("Emisor").Rows(0).Item("RFC")) + "&rr=" + eo(cs.Tables("Venta").Rows(0).Item("RFC")) + "&tt=" + Format(cs.Tables("Venta").Rows(0).Item("Total"), "#0.000000") + "&id=" + cv.UUID.ToString(), z)

        Catch
        End Try
        '-------------------------------------------------------------------------

        'actualizamos la BD con los datos del timbre
        Dim q As String
        ' The sale id is appended from cy, while every stamp value is passed as a parameter.
        ' Cancelado and FechaCancelacion are reset, so stamping a sale again clears an earlier
        ' cancellation.
        q = "UPDATE tbaVentaFE SET CadenaOriginal =@CadenaOriginal, SelloDigital =@SelloDigital, UUID=@UUID, selloCFD=@selloCFD, noCertificadoSAT=@noCertificadoSAT, selloSAT=@selloSAT, FechaTimbrado=@FechaTimbrado, Cancelado=0, FechaCancelacion=NULL WHERE IDVenta = " & cy

        Try
            ' Using disposes co at the end of the block. The inner catch rethrows, so a failed
            ' update reaches the outer catch, which ends the process.
            Using co
                Dim cmd As SqlClient.SqlCommand
                Try
                    cmd = New SqlClient.SqlCommand(q, co)
                    cmd.Parameters.AddWithValue("@CadenaOriginal", df)
                    cmd.Parameters.AddWithValue("@SelloDigital", cv.selloCFD.ToString())
                    cmd.Parameters.AddWithValue("@UUID", cv.UUID.ToString())
                    cmd.Parameters.AddWithValue("@selloCFD", cv.selloCFD.ToString())
                    cmd.Parameters.AddWithValue("@noCertificadoSAT", cv.noCertificadoSAT.ToString())
                    cmd.Parameters.AddWithValue("@selloSAT", cv.selloSAT.ToString())
                    ' Only the date part is stored, as an eight-digit yyyyMMdd string.
                    cmd.Parameters.AddWithValue("@FechaTimbrado", Format(cv.FechaTimbrado, "yyyyMMdd"))
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString())
                    Throw
                End Try
            End Using
            ' the connection is automatically closed when 
            ' the code exits the using block

            If dd <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" + vbCrLf + dd, MsgBoxStyle.Information, "Factura NO válida")
                Exit Sub
            End If

        Catch ex As Exception
            co.Close()
            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        co.Close()
        Try
            ' Only c = "0" produces a PDF, and any error from it is ignored.
            If c = "0" Then
                PdfFactura.GenerarPdf(z, df, cs, cv, False)
            End If

        Catch

        End Try

        Try
            ' Keeps everything up to and including the last dot, so "R-A-15.xml" becomes
            ' "R-A-15.jpg". The loop deletes the file until it no longer exists, and errors are
            ' ignored.
            z = Left(z, InStrRev(z, ".")) & "jpg"
            Do While System.IO.File.Exists(z)
                System.IO.File.Delete(z)
            Loop
        Catch
        End Try

    End Sub

End Class
End Namespace
