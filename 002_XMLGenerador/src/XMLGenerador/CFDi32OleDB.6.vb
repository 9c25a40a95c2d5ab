' Generates a CFDI 3.2 invoice XML for one sale and records its stamp data. It builds the output
' path from the emitter RFC, series and folio, and renames any file already at that path. It
' serializes the `comprobante` object to that path, re-reads the file, and fills the `timbre`
' fields to build the stamp's original string. It then writes those values to tbaVentaFE over the
' OleDb connection and optionally produces a PDF. Most failures show a message box and then stop
' the whole application with `End`.
Imports System.Xml
Imports System.IO
Imports System.Net.Mail
Imports System.Data
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Environment
Imports System.Math
Imports System.Security.Cryptography
Imports SW.Exception
Imports ThoughtWorks.QRCode
Imports SAT.Adapters.Implementation

Namespace XMLGenerador
Partial Public Class CFDi32OleDB
    ''' <summary>
    ''' Connection used only by the tbaVentaFE update. The `Using` block disposes it after that one
    ''' command.
    ''' </summary>
    Dim cn As OleDbConnection
    ''' <summary>
    ''' Invoice object serialized to XML. `od()` must run before serialization.
    ''' </summary>
    Dim comprobante As cfdv32.Comprobante
    ''' <summary>
    ''' Stamp data that feeds the original string, the QR text, the database update and the PDF.
    ''' </summary>
    Dim timbre As TimbreFiscalDigital

    ''' <summary>
    ''' Sale key bound to the WHERE IDVenta parameter of the update.
    ''' </summary>
    Dim ID As Long
    ''' <summary>
    ''' Missing-field list. When it is non-empty after the update, the method stops before the PDF
    ''' step.
    ''' </summary>
    Dim VariableParaValidar As String
    Dim CadenaOriginal As String 'Cadena Original utilizada para generar el CFD
    ''' <summary>
    ''' A non-empty value after `od()` returns is treated as a data error and ends the application.
    ''' </summary>
    Dim nom_campo As String

    Public Sub ejecutarXML(ByVal Imprimir As String)

        Dim rutaXML As String = New DirectoryInfo(System.Windows.Forms.Application.StartupPath + "\..\..").FullName

        Dim nom_arch As String = ""
        Dim Ds1 As New DataSet
        Dim ArchivoXML As XmlDocument

        Try
            Try
                ' With a series the name is RFC-serie-folio.xml, and without one it is
                ' RFC-folio.xml. A null Serie is treated as having no series.
                    If Not IsDBNull(Ds.Tables("Venta").Rows(0)("Serie")) AndAlso Ds.Tables("Venta").Rows(0)("Serie") <> "" Then
                        ' For example, "AAA010101AAA-A-15.xml" placed under RutaFE.
                        rutaXML = RutaFE & Ds.Tables("emisor").Rows(0).Item("rfc") & "-" + Ds.Tables("Venta").Rows(0)("serie") + "-" + Ds.Tables("Venta").Rows(0)("folio") & ".xml"
                        nom_arch = rutaXML
                        If System.IO.File.Exists(rutaXML) Then
                            While System.IO.File.Exists(nom_arch) 'Mientras exista el archivo
                                ' Each pass adds "(1)" before the extension, giving "x.xml", then
                                ' "x(1).xml", then "x(1)(1).xml", until the name is free.
                                nom_arch = Left$(nom_arch, nom_arch.Length - 4) + "(1)" + ".xml"
                            End While
                            ' The old file moves to the free name so the new XML can take the
                            ' original name.
                            System.IO.File.Move(rutaXML, nom_arch)

                        End If
                    Else
                        rutaXML = RutaFE & Ds.Tables("emisor").Rows(0).Item("rfc") & "-" + Ds.Tables("Venta").Rows(0)("folio") & ".xml"
                        nom_arch = rutaXML
                        If System.IO.File.Exists(rutaXML) Then
                            While System.IO.File.Exists(nom_arch) 'Mientras exista el archivo
                                nom_arch = Left$(nom_arch, nom_arch.Length - 4) + "(1)" + ".xml"
                            End While
                            System.IO.File.Move(rutaXML, nom_arch)
                        End If
                    End If
            Catch
                ' Any failure while naming or moving the file ends the application, because `End`
                ' terminates the process.
                MsgBox("error al acceder rutaFE")
                End
            End Try
            Try


                od()
                If nom_campo <> "" Then
                    MsgBox("Error en los siguientes datos " & nom_campo)
                    End
                End If
            Catch ex As Exception
                MsgBox("Error en los datos " + nom_campo + vbCrLf + ex.Message)
                End
            End Try


            ' Ruta que se guarda el XML del periodo
            Dim serializer As System.Xml.Serialization.XmlSerializer
            serializer = New System.Xml.Serialization.XmlSerializer(GetType(cfdv32.Comprobante))

            Dim sww As New System.IO.StringWriter
            Dim literal As String

            Dim ns As New Xml.Serialization.XmlSerializerNamespaces()
            ' These prefixes make the root element cfdi:Comprobante, with xsi available for schema
            ' attributes.
            ns.Add("cfdi", "http://www.sat.gob.mx/cfd/3")
            ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")

            serializer.Serialize(sww, comprobante, ns)
            literal = sww.ToString
            sww.Close()
            'Esto se agrega porque (supongo) la clase está en framework2
            literal = Replace(literal, "utf-16", "utf-8")
            ' A StringWriter makes the serializer declare encoding "utf-16". The Replace above
            ' turns that into "utf-8" before the text is written to rutaXML.
            guardar_cadena(literal, rutaXML)
        Catch ex As Exception
            MsgBox("Error en timbrado " + ex.Message)
            End
        End Try

        ArchivoXML = New XmlDocument
        Try
            Try
                ' Re-parsing the saved file catches malformed XML. An XmlException only shows a
                ' message and execution continues, while any other error ends the application.
                ArchivoXML.Load(rutaXML)
            Catch vaex As XmlException
                MsgBox(vaex.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            End
        End Try
        Try
            timbre.UUID = "UUID"
            ' For the line-118 format call to work, this literal must convert to a date/time
            ' value.
            timbre.FechaTimbrado = "2014-03-05T17:54:11"
            timbre.noCertificadoSAT = "nocertificado"
            timbre.selloCFD = "sellocfd"
            timbre.selloSAT = "sellosat"
            timbre.version = "1.0"
            ' With these values this gives "||1.0|UUID|2014-03-05T17:54:11|sellocfd|nocertificado||".
            ' The selloSAT is not part of it.
            CadenaOriginal = "||" & timbre.version.ToString & "|" & timbre.UUID.ToString & "|" & timbre.FechaTimbrado.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "|" & timbre.selloCFD.ToString & "|" & timbre.noCertificadoSAT.ToString & "||"

        Catch tim As Exception
            MsgBox("No se pudo obtener el timbre " & tim.Message)
            End
        End Try


        Try
            ' An empty UUID ends the application. An exception raised during the check only shows
            ' a message and execution continues.
            If timbre.UUID.ToString = "" Then
                MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")
                End
            End If
        Catch
            MsgBox("No se pudo obtener el timbre, verifique los datos o no haya sido timbrado anteriormente.")

        End Try

        Try

            Dim savequiero As New QRCode
            ' The total is written with ten integer digits and six decimals, e.g. 1160.5 becomes
            ' "0000001160.500000". Any error here is ignored.
            savequiero.Save("?re=" & Ds.Tables("Emisor").Rows(0)("RFC") & "&rr=" & Ds.Tables("Venta").Rows(0)("RFC") & "&tt=" & Format(Ds.Tables("Venta").Rows(0)("Total"), "0000000000.000000") & "&id=" & timbre.UUID.ToString, rutaXML)
        Catch
        End Try


        Dim SqlUpdateVitacora As String

        ' OleDb binds `?` placeholders by position, not by name. The AddWithValue calls must stay
        ' in this exact order. The update also clears any earlier cancellation.
        SqlUpdateVitacora = "UPDATE tbaVentaFE SET CadenaOriginal = ?, SelloDigital = ?, UUID = ?, selloCFD = ?, noCertificadoSAT = ?, selloSAT = ?, FechaTimbrado = ?, Cancelado=0, FechaCancelacion=NULL WHERE IDVenta = ?"
        Try
            Using cn
                Dim cc As OleDbCommand
                Try
                    cc = New OleDbCommand(SqlUpdateVitacora, cn)
                    cc.Parameters.AddWithValue("@CadenaOriginal", CadenaOriginal)
                    ' SelloDigital and selloCFD both receive the same selloCFD value.
                    cc.Parameters.AddWithValue("@SelloDigital", timbre.selloCFD.ToString)
                    cc.Parameters.AddWithValue("@UUID", timbre.UUID.ToString)
                    cc.Parameters.AddWithValue("@selloCFD", timbre.selloCFD.ToString)
                    cc.Parameters.AddWithValue("@noCertificadoSAT", timbre.noCertificadoSAT.ToString)
                    cc.Parameters.AddWithValue("@selloSAT", timbre.selloSAT.ToString)
                    ' The date is stored as yyyyMMdd, for example 20140305.
                    cc.Parameters.AddWithValue("@FechaTimbrado", Format(timbre.FechaTimbrado, "yyyyMMdd"))
                    cc.Parameters.AddWithValue("@IDVenta", ID)
                    cc.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    ' Rethrowing sends the error to the outer handler, which closes the connection
                    ' and ends the application.
                    Throw
                End Try
            End Using
            ' This check runs after the database row has already been updated. Exiting here skips
            ' the PDF and the jpg cleanup.
            If VariableParaValidar <> "" Then
                MsgBox("Faltan datos requeridos para la factura:" & vbCrLf & VariableParaValidar, MsgBoxStyle.Information, "Factura NO válida")
                Exit Sub
            End If
        Catch ex As Exception
            cn.Close()

            MsgBox("Error al Actualizar la Cadena y Sello Original", MsgBoxStyle.Critical, "VISUAL CAJA 3D - XMLGen")
            End
        End Try
        cn.Close()

        Try
            ' The PDF is produced only when Imprimir is "0", and any error from it is ignored.
            If Imprimir = "0" Then
                PdfFactura.GenerarPdf(rutaXML, CadenaOriginal, Ds, timbre, False)
            End If
        Catch

        End Try

        Try
            ' Keeps the path up to and including the last dot, so "...-15.xml" becomes
            ' "...-15.jpg".
            rutaXML = Left$(rutaXML, InStrRev(rutaXML, ".")) + "jpg"

            ' The same-named .jpg is deleted, and any error during the delete is ignored.
            While File.Exists(rutaXML)
                File.Delete(rutaXML) ' mientras exista el archivo se borra
            End While
        Catch

        End Try


    End Sub
End Class
End Namespace
