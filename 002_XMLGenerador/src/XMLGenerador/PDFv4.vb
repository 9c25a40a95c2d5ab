' Builds the printed PDF form of a stamped CFDI 4.0 invoice or credit note with Root.Reports. The
' fiscal fields come from the XML, while addresses, concepts, totals and payment data come from a
' DataSet. GenerarPDF resets the module's report, fonts and flags, deserializes the XML into cfdi,
' and calls GenerarPagina, which draws a header, the concept table, the totals and the footer on
' the page held in pagina. When the concepts do not fit, ImprimirConceptos calls GenerarPagina
' again for the next page, so later pages are built by recursion on the same shared fields. The
' flags totalesImpresos and pieImpreso make the totals and footer appear once, on the last page
' reached. Positions are millimetres, with x from the left edge and y growing down the page.
Imports Root.Reports
Imports System.Xml.Serialization
Imports System
Imports System.IO
Imports System.Data

Namespace XMLGenerador
''' <summary>
''' Module fields carry the state of one PDF run between the methods, and GenerarPDF reassigns or
''' clears them before each run.
''' </summary>
Module PDFv4

#Region "DECLARACION DE VARIABLES"

    ''' <summary>
    ''' The font, brush and pen objects below are created against this report, which is why
    ''' GenerarPDF builds a new report and then recreates each of them for every run.
    ''' </summary>
    Private reporte As New Root.Reports.Report( _
       New Root.Reports.PdfFormatter)
    ''' <summary>
    ''' Page currently being drawn. GenerarPagina replaces it with each new page, and every Imprimir
    ''' method draws on whatever page it holds at that moment.
    ''' </summary>
    Private pagina As Root.Reports.Page
    ''' <summary>
    ''' Set once totals are printed, by ImprimirTotales or ImprimirTotalesRetencion. GenerarPagina
    ''' checks it, so totals drawn by a recursive call for a later page are not drawn again when the
    ''' earlier page's call resumes. pieImpreso plays the same role for ImprimirPie.
    ''' </summary>
    Private pieImpreso As Boolean = False
    Private totalesImpresos As Boolean = False
    ''' <summary>
    ''' Characters per Descripcion line. Descripcion2 lines use this plus 25, which gives 100, and
    ''' ContarRenglones relies on the same two widths.
    ''' </summary>
    Private anchoDescripcion As Integer = 75
    ''' <summary>
    ''' Compared against renglon, which counts millimetres at 3 per printed line. This lets about 25
    ''' lines fit below the column headings at y 98 before a page break.
    ''' </summary>
    Private limiteRenglones As Integer = 75
    Friend lectorXml As IO.StreamReader
    Private rutaArchivo As String
    ''' <summary>
    ''' Cleared and refilled by GenerarPDF; ImprimirPie prints it in 90-character lines.
    ''' </summary>
    Friend cadenaOriginal As System.Text.StringBuilder = New System.Text.StringBuilder("")
    ''' <summary>
    ''' Tables read by name: Venta, whose row 0 holds the receptor address, CondPago, totals and
    ''' observations, plus Emisor, Conceptos, Retenciones, VentaFPago and FacturaOriginal.
    ''' </summary>
    Private datos As DataSet
    Private procesado As Boolean
    Private conversorLetras As New Letras
    ''' <summary>
    ''' Replaced by the deserialized comprobante in each run; the instance it holds beforehand only
    ''' supplies the type for the XmlSerializer.
    ''' </summary>
    Public cfdi As New cfdv40.Comprobante
    ''' <summary>
    ''' Stamp data from the caller: stamping date, SAT certificate number, both seals and the UUID,
    ''' printed in the header and footer.
    ''' </summary>
    Private timbre As TFDv11.TimbreFiscalDigital
    ''' <summary>
    ''' Holds the logo stream opened by CargarLogo for each page. ImprimirPie later moves that
    ''' stream to logo and opens the QR image here.
    ''' </summary>
    Private imagen As System.IO.FileStream
    Private logo As System.IO.FileStream
    ''' <summary>
    ''' Chooses ImprimirTotalesRetencion over ImprimirTotales in GenerarPagina.
    ''' </summary>
    Private conRetenciones As Boolean
#End Region

#Region "DECLARACION DE FONTS Y PENS"
    ''' <summary>
    ''' Courier is monospaced, so the fixed character counts used to wrap text (75, 90, 100, 120)
    ''' give lines of fixed width. The sizes given to FontPropMM below are in millimetres.
    ''' </summary>
    Private fuenteBase As New Root.Reports.FontDef(reporte, FontDef.StandardFont.Courier)
    Private fuenteEmisor As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
    ''' <summary>
    ''' fuenteNormal is shared by most text. Several methods change its rSizeMM for one string and
    ''' then set it back to 1.5, so later text keeps the default size.
    ''' </summary>
    Private fuenteNormal As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
    Private fuenteTitulo As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.DarkBlue)
    Private fuenteRoja As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Red)
    Private fuenteChica As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 0.75, Color.Black)
    Private fuenteMediana As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1, Color.Black)
    Private brochaBlanca As New Root.Reports.BrushProp(reporte, Color.White)
    Private plumaGris As New Root.Reports.PenProp(reporte, 0.2, Color.Gray)
#End Region


    ''' <summary>
    ''' Entry point. It reads the stamped XML into cfdi and lays out one or more pages from
    ''' datosFactura and the TimbreFiscalDigital. It then saves the PDF beside the XML and passes
    ''' its path to RT.ViewPDF; an error on a page is shown instead, and no PDF is saved.
    ''' </summary>
    Public Sub GenerarPDF(ByVal rutaXml As String, _
                  ByVal cadena As String, _
                  ByVal datosFactura As DataSet, _
                  ByVal timbreFiscal As TFDv11.TimbreFiscalDigital, _
                  ByVal usarRetenciones As Boolean)

        Try

            ' A new report for each run. The FontDef, FontProp, brush and pen built on the
            ' previous report are recreated against it in the lines that follow.
            reporte = New Root.Reports.Report(New Root.Reports.PdfFormatter)
            fuenteBase = New Root.Reports.FontDef(reporte, FontDef.StandardFont.Courier)
            fuenteEmisor = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
            fuenteNormal = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
            fuenteTitulo = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.DarkBlue)
            fuenteRoja = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Red)
            fuenteChica = New Root.Reports.FontPropMM(fuenteBase, 0.75, Color.Black)
            fuenteMediana = New Root.Reports.FontPropMM(fuenteBase, 1, Color.Black)
            brochaBlanca = New Root.Reports.BrushProp(reporte, Color.White)
            plumaGris = New Root.Reports.PenProp(reporte, 0.2, Color.Gray)
            ' Module fields keep their values between calls. Without clearing these flags, a
            ' second invoice would skip its totals and footer.
            pieImpreso = False
            totalesImpresos = False
            conRetenciones = usarRetenciones
            rutaArchivo = rutaXml
            ' Cleared first because the StringBuilder lives in the module and would otherwise
            ' still hold the previous invoice's cadena.
            cadenaOriginal.Clear()
            cadenaOriginal.Append(cadena)
            ' The reader is consumed by the deserialization below and closed in its Finally.
            lectorXml = New StreamReader(rutaArchivo)
            timbre = timbreFiscal
            datos = datosFactura

        Catch ex As Exception
            ' A failure here is only shown. Execution goes on to the deserialization with whatever
            ' state was set before the failure.
            MsgBox(ex.ToString)
        End Try

        Try
            ' cfdi.GetType gives the cfdv40.Comprobante type, so the XML root has to match that
            ' class's serialization mapping for Deserialize to succeed.
            Dim serializer As XmlSerializer = New XmlSerializer(cfdi.GetType)
            cfdi = CType(serializer.Deserialize(lectorXml), cfdv40.Comprobante)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' On a deserialization error no page is built. Finally still closes the reader on the
            ' way out of Return.
            Return
        Finally
            If Not lectorXml Is Nothing Then lectorXml.Close()
        End Try

        Try
            ' Starts with concept 0, not a continuation, with Descripcion2 read from character 1,
            ' since Mid and InStr are 1-based. Pages after the first are added from inside this
            ' call.
            GenerarPagina(0, False, 1)
            ' The path is cut only after the pages are built, because ImprimirPie still needs the
            ' full XML path. For factura.xml, punto is 8 and the prefix is factura., so the PDF is
            ' written as factura.pdf.
            Dim punto As Long = InStrRev(rutaArchivo, ".")
            rutaArchivo = Left(rutaArchivo, CInt(punto))
            If System.IO.File.Exists(rutaArchivo & "pdf") Then
                System.IO.File.Delete(rutaArchivo & "pdf")
            End If
            reporte.Save(rutaArchivo & "pdf")
            RT.ViewPDF(rutaArchivo & "pdf")
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

        ' Closes the stream held in imagen, which after a printed footer is the QR image, and the
        ' logo stream kept in logo.
        If Not imagen Is Nothing Then imagen.Close()
        If Not logo Is Nothing Then logo.Close()

    End Sub
#Region "PROCEDIMIENTOS A UTILIZAR"
    ''' <summary>
    ''' Builds one page: logo, header, and concept rows from indice, then totals and footer if they
    ''' are still pending. continuacion and inicio resume a concept whose Descripcion2 was cut on
    ''' the previous page. An indice of -1 gives a page with only the column headings and an empty
    ''' table, used to move the footer to a new page.
    ''' </summary>
    Private Sub GenerarPagina(ByVal indice As Integer, _
             ByVal continuacion As Boolean, _
             ByVal inicio As Integer)
        Dim posicion As Integer = 0
        ' Any exception in the page is passed on to GenerarPDF, which shows it and saves no PDF.
        Try
            ' The new page is added to reporte, and from here on every Imprimir method draws on it
            ' through pagina.
            pagina = New Root.Reports.Page(reporte)
            ' Opened again for each page so imagen holds a logo stream for this page's header. A
            ' failure leaves imagen as it was.
            CargarLogo()
            ' CondPago D selects the credit-note header; a null or any other value uses the
            ' regular one.
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                If datos.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                    ImprimirEncabezadoNotaCredito()
                Else
                    ImprimirEncabezado()
                End If
            Else
                ImprimirEncabezado()
            End If
            ' ImprimirConceptos returns the y of the table's bottom line, which is at least 93,
            ' and exactly 93 when it went on to another page. The block below therefore runs on
            ' every page. When it recursed, the later page has already printed the totals and
            ' footer, and the flags skip them here.
            posicion = ImprimirConceptos(indice, continuacion, inicio)
            If posicion > 0 Then
                If conRetenciones Then
                    If Not totalesImpresos Then
                        posicion = ImprimirTotalesRetencion(posicion)
                    End If
                Else
                    If Not totalesImpresos Then
                        posicion = ImprimirTotales(posicion)
                    End If
                End If

                ' When the totals end below 240 mm the footer does not fit. A page with indice -1
                ' carries only headings, an empty table and the footer, and Exit Sub stops this
                ' page from going further.
                If posicion > 240 Then
                    GenerarPagina(-1, False, 1)
                    Exit Sub
                End If
                If Not pieImpreso Then ImprimirPie(posicion)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens logo.jpg from the application folder into imagen. If it is missing there, the parent
    ''' folder's logo.jpg is copied in as logo.jpg and opened; failing that, its logo.bmp is copied
    ''' under the jpg name. Returns False on any exception, such as neither source existing, and
    ''' then imagen is left unchanged.
    ''' </summary>
    Private Function CargarLogo() As Boolean
        Dim DirPath As String = My.Application.Info.DirectoryPath.ToString
        Try
            If File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                imagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", IO.FileMode.Open)
            Else
                ' DirPath is cut after its last backslash, which gives the parent of the
                ' application folder.
                DirPath = Mid(DirPath, 1, InStrRev(DirPath, "\"))
                If File.Exists(DirPath & "\logo.jpg") Then
                    System.IO.File.Copy(DirPath & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' File.Copy has already returned; the empty loop waits until File.Exists
                    ' reports the copy before the stream is opened.
                    Do
                    Loop While File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = False
                    imagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", IO.FileMode.Open)
                Else
                    System.IO.File.Copy(DirPath & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do
                    Loop While File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = False
                    imagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", IO.FileMode.Open)
                End If
            End If
            ' True once a stream is open in imagen.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the regular header. Serie, folio and certificate number run across the top, and the
    ''' emisor box holds the trade name, logo, name, RFC and address. The expedition place appears
    ''' in small type, and the issue date, stamping date and SAT certificate sit in boxes on the
    ''' right. Below them come the payment condition and the receptor box.
    ''' </summary>
    Public Sub ImprimirEncabezado()
        Dim direccion As New System.Text.StringBuilder("")
        Dim fechaCertificacion As String
        pagina.AddRightMM(130, 12, New Root.Reports.RepString(fuenteTitulo, "Serie"))
        pagina.AddRightMM(130, 16, New Root.Reports.RepString(fuenteNormal, CStr(cfdi.Serie)))
        pagina.AddRightMM(150, 12, New Root.Reports.RepString(fuenteTitulo, "Folio"))
        pagina.AddRightMM(150, 16, New Root.Reports.RepString(fuenteNormal, cfdi.Folio))
        pagina.AddRightMM(200, 12, New Root.Reports.RepString(fuenteTitulo, CStr("No. de Serie del Certificado:")))
        pagina.AddRightMM(200, 16, New Root.Reports.RepString(fuenteNormal, cfdi.NoCertificado))
        pagina.AddMM(10, 12, New Root.Reports.RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        pagina.AddMM(10, 16, New Root.Reports.RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))
        pagina.AddMM(10, 21, New Root.Reports.RepString(fuenteTitulo, "EMISOR"))
        pagina.AddMM(120, 21, New Root.Reports.RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))
        pagina.AddMM(9, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 155, 33))
        pagina.AddMM(165, 30, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddMM(166, 21, New Root.Reports.RepString(fuenteTitulo, "Fecha de Expedición"))
        Try
            ' The trade name is printed at 3 mm. The size is restored in both paths because
            ' fuenteNormal is shared, and a missing NombreComercial would otherwise leave later
            ' strings on that font at 3 mm.
            fuenteNormal.rSizeMM = 3
            pagina.AddMM(39, 27, New Root.Reports.RepString(fuenteNormal, CStr(datos.Tables("Emisor").Rows(0).Item("NombreComercial"))))
            fuenteNormal.rSizeMM = 1.5
        Catch ex As Exception
            fuenteNormal.rSizeMM = 1.5
        End Try

        ' The logo is added only when a stream is open, and any failure adding it is ignored so
        ' the header goes on without it.
        If Not imagen Is Nothing Then
            Try
                pagina.AddMM(10, 48, New Root.Reports.RepImageMM(imagen, 26, 25))
            Catch
            End Try
        End If
        ' Each address part is read in its own Try. A null value becomes an empty string through
        ' ToString, while a missing column lands in the Catch, which appends its fallback; for
        ' NoExt the fallback is a lone dot. These Emisor columns make up the expedition address
        ' under LUGAR DE EXPEDICION.
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("Calle").ToString)
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" No. " & datos.Tables("Emisor").Rows(0).Item("NoExt").ToString & ".")
        Catch
            direccion.Append(".")
        End Try
        Try
            direccion.Append(" Interior " & datos.Tables("Emisor").Rows(0).Item("NoInt").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" Col. " & datos.Tables("Emisor").Rows(0).Item("Colonia").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" C.P. " & datos.Tables("Emisor").Rows(0).Item("CP").ToString & ".")
        Catch ex As Exception
            direccion.Append("")
        End Try
        pagina.AddMM(120, 30, New Root.Reports.RepString(fuenteChica, direccion.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("Poblacion").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Mpio.: " & datos.Tables("Emisor").Rows(0).Item("Municipio").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Edo.: " & datos.Tables("Emisor").Rows(0).Item("Estado").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("Pais").ToString)
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(120, 32, New Root.Reports.RepString(fuenteChica, direccion.ToString))
        ' The emisor name is split at 34 characters: characters 1 to 34 go on this line and the
        ' rest on the next, 3 mm lower. A 50-character name gives 34 and 16.
        pagina.AddMM(39, 32, New Root.Reports.RepString(fuenteEmisor, Mid(CStr(cfdi.Emisor.Nombre.ToString), 1, 34)))
        pagina.AddMM(39, 35, New Root.Reports.RepString(fuenteEmisor, Mid(CStr(cfdi.Emisor.Nombre.ToString), 35, cfdi.Emisor.Nombre.ToString.Length)))
        pagina.AddMM(39, 39, New Root.Reports.RepString(fuenteEmisor, CStr(cfdi.Emisor.Rfc.ToString)))

        ' The e-prefixed Emisor columns give the address printed under EMISOR. eCalle is read
        ' outside a Try, so a missing column is raised to GenerarPDF, which shows the error and
        ' saves no PDF.
        direccion = New System.Text.StringBuilder("")
        direccion.Append(datos.Tables("Emisor").Rows(0).Item("eCalle").ToString)
        Try
            direccion.Append(" No. " & datos.Tables("Emisor").Rows(0).Item("eNoExt").ToString & ".")
        Catch
            direccion.Append(".")
        End Try
        Try
            direccion.Append(" Interior " & datos.Tables("Emisor").Rows(0).Item("eNoInt").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" Col. " & datos.Tables("Emisor").Rows(0).Item("eColonia").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" C.P. " & datos.Tables("Emisor").Rows(0).Item("eCP").ToString & ".")
        Catch ex As Exception
            direccion.Append("")
        End Try
        pagina.AddMM(10, 50, New Root.Reports.RepString(fuenteNormal, direccion.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("ePoblacion").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Mpio.: " & datos.Tables("Emisor").Rows(0).Item("eMunicipio").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Edo.: " & datos.Tables("Emisor").Rows(0).Item("eEstado").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("ePais").ToString)
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(10, 54, New Root.Reports.RepString(fuenteNormal, direccion.ToString))

        ' AddCB_MM centres the text on x 182.5, the middle of the 35 mm box that starts at 165.
        pagina.AddCB_MM(182.5, 27, New Root.Reports.RepString(fuenteNormal, CStr(cfdi.Fecha)))
        pagina.AddMM(166, 34, New Root.Reports.RepString(fuenteTitulo, "Fecha de Certificación"))
        pagina.AddMM(165, 43, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        ' Date and time are formatted separately and joined with a space, giving yyyy-MM-dd
        ' HH:mm:ss.
        fechaCertificacion = Format(timbre.FechaTimbrado, "yyyy-MM-dd") & " " & Format(timbre.FechaTimbrado, "HH:mm:ss")
        pagina.AddCB_MM(182.5, 40, New Root.Reports.RepString(fuenteNormal, fechaCertificacion))

        fuenteTitulo.rSizeMM = 1.3
        pagina.AddMM(166, 46, New Root.Reports.RepString(fuenteTitulo, "No. Serie Certificado SAT"))
        fuenteTitulo.rSizeMM = 1.5
        pagina.AddMM(165, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddCB_MM(182.5, 52, New Root.Reports.RepString(fuenteNormal, timbre.NoCertificadoSAT.ToString))

        ' The payment condition is right-aligned at 163.5 inside the emisor box: null or C prints
        ' Contado, and any other value prints Credito. Errors here, such as a missing Venta table,
        ' only leave the text out.
        Try

            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteNormal, CStr("Contado.")))
            ElseIf datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteNormal, CStr("Contado.")))
            Else
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteNormal, CStr("Credito.")))
            End If

        Catch
        End Try
        pagina.AddMM(10, 60, New Root.Reports.RepString(fuenteTitulo, "RECEPTOR"))
        pagina.AddMM(9, 85, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 191, 23))
        ' The receptor name is split at 105 characters: 1 to 105 on this line and from 106 on the
        ' next. A 120-character name gives 105 and 15.
        pagina.AddMM(10, 66, New Root.Reports.RepString(fuenteNormal, CStr(Mid(CStr(cfdi.Receptor.Nombre.ToString), 1, 105))))
        pagina.AddMM(10, 69, New Root.Reports.RepString(fuenteNormal, CStr(Mid(cfdi.Receptor.Nombre.ToString, 106, cfdi.Receptor.Nombre.ToString.Length))))
        pagina.AddMM(10, 72, New Root.Reports.RepString(fuenteNormal, cfdi.Receptor.Rfc.ToString))
        ' The receptor address comes from the Venta row, not from Emisor. Each part keeps its
        ' label even when the value is null, so a null NoInt still prints Interior followed by a
        ' dot.
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Venta").Rows(0).Item("Calle").ToString & " ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("No. " & datos.Tables("Venta").Rows(0).Item("NoExt").ToString & ". ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Interior " & datos.Tables("Venta").Rows(0).Item("NoInt").ToString & ". ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Col. " & datos.Tables("Venta").Rows(0).Item("Colonia").ToString & ". ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("C.P. " & datos.Tables("Venta").Rows(0).Item("CP").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(10, 75, New Root.Reports.RepString(fuenteNormal, direccion.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Venta").Rows(0).Item("Poblacion").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Mpio.: " & datos.Tables("Venta").Rows(0).Item("Municipio").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Edo.: " & datos.Tables("Venta").Rows(0).Item("Estado").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(datos.Tables("Venta").Rows(0).Item("Pais").ToString)
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(10, 78, New Root.Reports.RepString(fuenteNormal, direccion.ToString))
    End Sub
    ''' <summary>
    ''' Draws the Conceptos table from concept indice onward and returns the y of its bottom line.
    ''' renglon is the offset in mm below y 98 and grows 3 per printed line. When concepts remain or
    ''' a Descripcion2 is cut, it closes the table on this page, then calls GenerarPagina for the
    ''' next one with the concept, continuacion flag and resume position, and returns 93.
    ''' </summary>
    Public Function ImprimirConceptos(ByVal indice As Integer, _
         ByVal continuacion As Boolean, _
         ByVal inicio As Integer) As Integer
        Dim renglon As Integer = 0
        Dim lineas As Integer = 0
        Dim texto As String = ""
        Dim linea As String = ""
        Dim otraPagina As Boolean = False
        Dim ultimaPosicion As Integer
        Dim partido As Boolean = False

        ' Headings are drawn at y 90 to 95 on every page, continuation pages included, and rows
        ' start at 98.
        pagina.AddMM(10, 90, New Root.Reports.RepString(fuenteTitulo, "Conceptos"))
        pagina.AddMM(9, 91, New Root.Reports.RepLineMM(plumaGris, 191, 0))
        pagina.AddRightMM(20, 95, New Root.Reports.RepString(fuenteNormal, "Cod."))
        pagina.AddRightMM(30, 95, New Root.Reports.RepString(fuenteNormal, "Cant."))
        pagina.AddRightMM(48, 95, New Root.Reports.RepString(fuenteNormal, "U. Medida"))
        pagina.AddMM(50, 95, New Root.Reports.RepString(fuenteNormal, "Descripción"))
        pagina.AddRightMM(199, 95, New Root.Reports.RepString(fuenteNormal, "Importe"))
        pagina.AddRightMM(180, 95, New Root.Reports.RepString(fuenteNormal, "P.U."))
        ' An indice of -1 skips the rows and leaves an empty table 3 mm high.
        If indice > -1 Then

            ' Stops after the last concept or once renglon has passed 75. Each pass prints a whole
            ' concept, except that its Descripcion2 can be cut between CRLF segments below.
            Do Until indice > cfdi.Conceptos.Length - 1 Or renglon > limiteRenglones
                lineas = ContarRenglones(indice)
                ' ContarRenglones returns 0 when both descriptions are empty or reading them
                ' failed; the concept then counts as one line.
                If lineas = 0 Then lineas = 1
                ' renglon / 3 is the number of lines already used, and VB's / gives a Double. With
                ' renglon 66 (22 lines), a 4-line concept gives 26 > 25 and sets otraPagina. The
                ' concept is still printed here, and the Descripcion2 loop below can clear the
                ' flag again. If it is still set when the loop ends with no concepts left, the
                ' next page gets an empty table followed by the totals and footer.
                If lineas + (renglon / 3) > (limiteRenglones / 3) Then
                    otraPagina = True
                End If
                ' The code is printed at 1 mm, quantity and unit at 1.2 mm, and prices at 1.3 mm;
                ' the size returns to 1.5 for the descriptions.
                fuenteNormal.rSizeMM = 1
                pagina.AddRightMM(18, 98 + renglon, New Root.Reports.RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("Conceptos").Rows(indice).Item("Codigo")), "", datos.Tables("Conceptos").Rows(indice).Item("Codigo")))))
                fuenteNormal.rSizeMM = 1.2
                pagina.AddRightMM(32, 98 + renglon, New Root.Reports.RepString(fuenteNormal, CStr(datos.Tables("Conceptos").Rows(indice).Item("Cantidad"))))
                ' A null Unidad prints Pieza; otherwise only its first 10 characters are printed.
                pagina.AddRightMM(48, 98 + renglon, New Root.Reports.RepString(fuenteNormal, If(IsDBNull(datos.Tables("Conceptos").Rows(indice).Item("Unidad")), "Pieza", Mid(CStr(datos.Tables("Conceptos").Rows(indice).Item("Unidad")), 1, 10))))
                fuenteNormal.rSizeMM = 1.3
                ' PrecioU and Importe use VB's Standard format, which groups thousands and shows
                ' two decimals, so 1234.5 prints as 1,234.50 under a culture with comma grouping.
                pagina.AddRightMM(180, 98 + renglon, New Root.Reports.RepString(fuenteNormal, Format(CDec(datos.Tables("Conceptos").Rows(indice).Item("PrecioU")), "standard")))
                pagina.AddRightMM(199, 98 + renglon, New Root.Reports.RepString(fuenteNormal, Format(CDec(datos.Tables("Conceptos").Rows(indice).Item("Importe")), "standard")))
                fuenteNormal.rSizeMM = 1.5
                ' On a continuation page this concept's Descripcion was printed before, so only
                ' Descripcion2 resumes, while the code, quantity, unit and prices above are
                ' printed again.
                If Not continuacion Then
                    texto = datos.Tables("Conceptos").Rows(indice).Item("Descripcion").ToString
                    ' Wraps in 75-character chunks at x 50. renglon grows only when a chunk used
                    ' the full width, so a short last line leaves renglon on that line: 160
                    ' characters give lines at renglon, +3 and +6 and end at +6. A length that is
                    ' an exact multiple of 75 ends one line further down.
                    Do While texto <> ""
                        linea = Left(texto, anchoDescripcion)
                        pagina.AddMM(50, 98 + renglon, New Root.Reports.RepString(fuenteNormal, linea))
                        If texto.Length >= anchoDescripcion Then
                            texto = Right(texto, texto.Length - anchoDescripcion)
                            renglon = renglon + 3
                        Else
                            texto = ""
                        End If
                    Loop
                End If
                ' Descripcion2 starts 3 mm below the last Descripcion line and runs from x 10 at
                ' 100 characters per line, split at each CRLF.
                If datos.Tables("Conceptos").Rows(indice).Item("Descripcion2").ToString <> "" Then
                    renglon = renglon + 3
                    Dim saltoLinea As String = vbCrLf
                    Dim posicion, finLinea As Integer
                    ' posicion starts at inicio: 1 normally, or the resume point on a continuation
                    ' page. After a segment, posicion is set to finLinea + 1 and Next adds 1,
                    ' which skips both CR and LF. For AB, CRLF, CD: finLinea is 3, AB is printed,
                    ' and posicion moves to 5, the C.
                    For posicion = inicio To Len(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"))
                        finLinea = InStr(posicion, CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), saltoLinea)
                        If finLinea > 0 Then
                            texto = Mid(CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), posicion, finLinea - posicion)
                            ' An empty segment, from two CRLF in a row, leaves a blank 3 mm line.
                            If texto = "" Then
                                renglon = renglon + 3
                            Else
                                Do While texto <> ""
                                    linea = Left(texto, anchoDescripcion + 25)

                                    pagina.AddMM(10, 98 + renglon, New Root.Reports.RepString(fuenteNormal, linea))
                                    ' Unlike in Descripcion, every chunk here advances renglon,
                                    ' the last one included.
                                    If texto.Length >= anchoDescripcion + 25 Then
                                        texto = Right(texto, texto.Length - anchoDescripcion - 25)
                                        renglon = renglon + 3
                                    Else
                                        texto = ""

                                        renglon = renglon + 3
                                    End If
                                Loop
                            End If
                            posicion = finLinea + 1
                        Else
                            ' With no CRLF left, the rest of the text is printed and the For ends.
                            ' This last segment is not checked against the page limit, so it
                            ' always finishes on this page.
                            texto = Mid(CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), posicion)
                            Do While texto <> ""
                                linea = Left(texto, anchoDescripcion + 25)
                                pagina.AddMM(10, 98 + renglon, New Root.Reports.RepString(fuenteNormal, linea))
                                If texto.Length >= anchoDescripcion + 25 Then
                                    texto = Right(texto, texto.Length - anchoDescripcion - 25)
                                    renglon = renglon + 3
                                Else
                                    texto = ""
                                    renglon = renglon + 3
                                End If
                            Loop
                            Exit For
                        End If
                        ' Start of the next segment, finLinea + 2, used as inicio if the page
                        ' breaks here.
                        ultimaPosicion = posicion + 1
                        ' The limit is checked only between CRLF segments, so a long segment can
                        ' run past 75 before the break. The Else clears otraPagina, including a
                        ' flag set by the line-count test above.
                        If renglon > limiteRenglones Then
                            otraPagina = True
                            partido = True
                            Exit For
                        Else
                            otraPagina = False
                        End If
                    Next
                End If
                ' indice is not advanced when Descripcion2 is cut by the page end, so the same
                ' concept is picked up again on the next page. There continuacion skips its
                ' Descripcion and Descripcion2 resumes at ultimaPosicion. The next concept starts
                ' with its Descripcion and Descripcion2 from the first character.
                If partido Then
                    renglon = renglon + 3
                    continuacion = True
                    inicio = ultimaPosicion
                    Exit Do
                End If
                indice = indice + 1
                continuacion = False
                inicio = 1
                renglon = renglon + 3
            Loop
            ' Concepts left after the loop, whether from the renglon limit or a cut Descripcion2,
            ' always force another page.
            If indice <= cfdi.Conceptos.Length - 1 Then otraPagina = True
            ' Leaves 3 mm below the last row before the bottom line.
            renglon = renglon + 3
        Else
            renglon = renglon + 3
        End If
        ' The side lines span renglon + 2 mm, which is exactly the distance from the bottom line
        ' at renglon + 93 up to the rule under the heading at 91. They are drawn before the
        ' recursive call because GenerarPagina replaces pagina with the next page.
        pagina.AddMM(9, renglon + 93, New Root.Reports.RepLineMM(plumaGris, 0, renglon + 2))
        pagina.AddMM(200, renglon + 93, New Root.Reports.RepLineMM(plumaGris, 0, renglon + 2))
        pagina.AddMM(9, renglon + 93, New Root.Reports.RepLineMM(plumaGris, 191, 0))
        If otraPagina Then
            ' The next page prints the remaining concepts and, through the flags, the totals and
            ' footer. Setting renglon to 0 makes this page return 93, and its caller then skips
            ' both.
            GenerarPagina(indice, continuacion, inicio)
            renglon = 0
        End If
        Return renglon + 93
    End Function
    ''' <summary>
    ''' Totals used when conRetenciones is off. The amount in words and the payment note go in a 149
    ''' mm box on the left. SubTotal, discount, IVA, IEPS rows, retentions and Total stack
    ''' right-aligned at x 178 and 199, starting 6 mm below posicionInicial and 4 mm apart.
    ''' </summary>
    Private Function ImprimirTotales(ByVal posicionInicial As Integer) As Integer
        Dim importeEntero As String
        pagina.AddMM(9, 9 + posicionInicial, New Root.Reports.RepString(fuenteTitulo, "Total en letra:"))
        pagina.AddRightMM(200, 24 + posicionInicial, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 40, 24))
        pagina.AddMM(9, 24 + posicionInicial, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 149, 14))
        ' The amount is split on its Standard-format text: everything but the last three
        ' characters is the integer part, and the last two characters are the cents. For a Total
        ' of 1234.56, the text 1,234.56 gives 1,234, which CDec reads back and reformats as 1234
        ' for conversorLetras.ack, and 56 is printed as 56/100 M.N.
        importeEntero = Left(Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
        pagina.AddMM(10, 14 + posicionInicial, New Root.Reports.RepString(fuenteNormal, conversorLetras.ack(Format(CDec(importeEntero), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        Dim formaPago As String = ""
        If datos.Tables("Venta").Rows.Count > 0 Then
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                ' CondPago "C" or a null prints "Pago en una sola exhibición"; any other value
                ' prints "Pago inicial y parcialidades".
                If datos.Tables("Venta").Rows(0).Item("CondPago").ToString = "C" Then
                    formaPago = "Pago en una sola exhibición"
                Else
                    formaPago = "Pago inicial y parcialidades"
                End If
            Else
                formaPago = "Pago en una sola exhibición"
            End If
        End If
        pagina.AddMM(10, 22 + posicionInicial, New Root.Reports.RepString(fuenteNormal, CStr("EFECTOS FISCALES AL PAGO " & formaPago)))
        pagina.AddRightMM(178, 6 + posicionInicial, New Root.Reports.RepString(fuenteNormal, CStr("SubTotal:")))
        pagina.AddRightMM(199, 6 + posicionInicial, New Root.Reports.RepString(fuenteNormal, CStr(Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard"))))

        ' Rows below SubTotal start 4 mm lower, and each printed row moves posicion down another 4
        ' mm.
        Dim posicion As Integer = 6 + posicionInicial + 4
        Try
            ' The discount row appears only for a non-zero DescImporte; any error reading it
            ' leaves the row out.
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, "Desc.:"))
                posicion = posicion + 4
            End If
        Catch ex As Exception

        End Try

        Dim totalIeps As Double = 0.0

        Try
            ' One Try covers all tax rows, so an error on any traslado, such as an empty Traslados
            ' array or a missing ImpNombre column, stops the rest. Rows already drawn stay, and
            ' posicion keeps their height.
            If (Not cfdi.Impuestos Is Nothing) And (Not cfdi.Impuestos?.Traslados Is Nothing) Then
                ' Only the first traslado is tested for Impuesto 0, and it is printed as IVA with
                ' its Importe.
                If cfdi.Impuestos.Traslados(0).Impuesto = 0.0 Then
                    pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr("IVA:")))
                    pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, CStr(Format(CDec(cfdi.Impuestos.Traslados(0).Importe), "standard"))))
                    posicion = posicion + 4
                End If
                If Not cfdi.Impuestos.Traslados Is Nothing Then
                    ' numeroImpuesto counts traslados with Impuesto 1, starting from 2. The first
                    ' such traslado takes its label from Emisor's Imp2Nombre, the second from
                    ' Imp3Nombre, and so on up to Imp10Nombre for the ninth; from the tenth on,
                    ' the label is IEPS with the rate. A null or empty ImpNombre keeps the
                    ' previous label, which is empty for the first.
                    Dim numeroImpuesto As Integer = 1
                    Dim nombreImpuesto As String = ""
                    For Each traslado As cfdv40.ComprobanteImpuestosTraslado In cfdi.Impuestos.Traslados
                        If traslado.Impuesto = 1.0 Then
                            numeroImpuesto = numeroImpuesto + 1
                            totalIeps = totalIeps + CDbl(traslado.Importe)
                            Select Case numeroImpuesto
                                Case 2
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp2Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp2Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp2Nombre")
                                Case 3
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp3Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp3Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp3Nombre")
                                Case 4
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp4Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp4Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp4Nombre")
                                Case 5
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp5Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp5Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp5Nombre")
                                Case 6
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp6Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp6Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp6Nombre")
                                Case 7
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp7Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp7Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp7Nombre")
                                Case 8
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp8Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp8Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp8Nombre")
                                Case 9
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp9Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp9Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp9Nombre")
                                Case 10
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp10Nombre")) AndAlso datos.Tables("Emisor").Rows(0).Item("Imp10Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp10Nombre")
                                Case Else
                                    nombreImpuesto = "IEPS " & CStr(Format(traslado.TasaOCuota, "standard")) & "%"
                            End Select
                            pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr(nombreImpuesto)))
                            pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, CStr(Format(CDec(traslado.Importe), "standard"))))
                            posicion = posicion + 4
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' ?. gives Nothing when Impuestos is missing, and If treats that as False, so no
            ' retention rows are drawn.
            If cfdi.Impuestos?.TotalImpuestosRetenidos <> 0 Then
                For Each retencion As cfdv40.ComprobanteImpuestosRetencion In cfdi.Impuestos.Retenciones
                    ' A retention with Impuesto 0 is labelled by matching its Importe against two
                    ' Venta columns rounded with ##0.00##. A match with RetencionISRImp gives an
                    ' ISR row, a match with RetencionOtrasImp gives an Otras row, a match with
                    ' both gives two rows, and no match gives none. A stored 106.666667 becomes
                    ' 106.6667, which matches an Importe of 106.6667 but not 106.67. Any other
                    ' Impuesto is printed as Retenciones de IVA.
                    If retencion.Impuesto = 0.0 Then
                        If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                            If (datos.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0) Then
                                If CDbl(retencion.Importe) = CDbl(Format(datos.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")) Then
                                    pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr("Retenciones de ISR:")))
                                    pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, CStr(Format(CDec(retencion.Importe), "standard"))))
                                    posicion = posicion + 4
                                End If
                            End If
                        End If

                        If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then
                            If (datos.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0) Then
                                If CDbl(retencion.Importe) = CDbl(Format(datos.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")) Then
                                    pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr("Otras retenciones:")))
                                    pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, CStr(Format(CDec(retencion.Importe), "standard"))))
                                    posicion = posicion + 4
                                End If
                            End If
                        End If
                    Else
                        pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr("Retenciones de IVA:")))
                        pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, CStr(Format(CDec(retencion.Importe), "standard"))))
                        posicion = posicion + 4
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr("Total:")))
            pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, CStr("$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard"))))
        Catch
        End Try

        ' Set even when some rows failed, so no later page draws the totals again.
        totalesImpresos = True
        ' The value returned is 27 mm below posicionInicial, or 5 mm below the Total row when the
        ' tax and retention rows push it further down.
        Return Math.Max(posicionInicial + 27, posicion + 5)

    End Function
    ''' <summary>
    ''' Totals layout used when conRetenciones is set. It prints one row per Retenciones table row,
    ''' then the discount, the summed IEPS, the retained total and the total. The amount in words
    ''' goes to the left, aligned to the bottom of that column.
    ''' </summary>
    Private Function ImprimirTotalesRetencion(ByVal posicionInicial As Integer) As Integer
        Dim texto As String
        Dim desplazamiento As Integer = 0
        Dim importeRetencion As Double = 0.0
        Dim fila As Integer
        ' Each Retenciones row moves down 4 mm before it is drawn, so the first sits at
        ' posicionInicial + 5. With two rows they sit at +5 and +9, and posicion below starts at
        ' +15.
        For fila = 0 To datos.Tables("Retenciones").Rows.Count - 1
            desplazamiento += 4
            fuenteNormal.rSizeMM = 1.3
            Try
                texto = Left(datos.Tables("Retenciones").Rows(fila).Item("descripcion").ToString, 50)
                pagina.AddRightMM(180, 1 + desplazamiento + posicionInicial, New Root.Reports.RepString(fuenteNormal, texto))
            Catch
            End Try
            Try
                ' Estatal and Federal are added as Objects and then converted. A failure leaves
                ' that row's amount out, while its description stays.
                importeRetencion = CDbl(datos.Tables("Retenciones").Rows(fila).Item("Estatal") + datos.Tables("Retenciones").Rows(fila).Item("Federal"))
                pagina.AddRightMM(198, 1 + desplazamiento + posicionInicial, New Root.Reports.RepString(fuenteNormal, Format(CDec(importeRetencion), "standard")))
            Catch
            End Try
            fuenteNormal.rSizeMM = 1.5
        Next fila
        Dim posicion As Integer = 6 + posicionInicial + 1 + desplazamiento
        Try
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, "Desc.:"))
                posicion = posicion + 4
            End If
        Catch ex As Exception

        End Try

        Dim totalIeps As Double = 0.0

        Try
            ' Sums the Importe of every traslado with Impuesto 1 for a single IEPS row. When
            ' Impuestos is Nothing, And still evaluates the second operand, which throws, and the
            ' Catch leaves totalIeps at 0. An empty Traslados array throws at index 0 with the
            ' same result.
            If Not cfdi.Impuestos Is Nothing And Not cfdi.Impuestos.Traslados Is Nothing Then
                Dim primerImpuesto As Double = cfdi.Impuestos.Traslados(0).Impuesto
                If Not cfdi.Impuestos.Traslados Is Nothing Then
                    Dim traslado As cfdv40.ComprobanteImpuestosTraslado
                    For Each traslado In cfdi.Impuestos.Traslados
                        If traslado.Impuesto = 1 Then
                            totalIeps += CDbl(traslado.Importe)
                        End If
                    Next
                End If
            End If
        Catch
        End Try

        Try
            ' The retained total is shown. Without Impuestos the access throws and is caught, so
            ' this row is not drawn.
            If cfdi.Impuestos.TotalImpuestosRetenidos <> 0 Then
                If Not cfdi.Impuestos.Retenciones Is Nothing Then
                    pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, CStr("Retenciones:")))
                    pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, Format(cfdi.Impuestos.TotalImpuestosRetenidos, "standard")))
                    posicion = posicion + 4
                End If
            End If
        Catch
        End Try

        Try
            If totalIeps > 0 Then
                pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, "IEPS:"))
                pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, Format(CDec(totalIeps), "standard")))
                posicion = posicion + 4
            End If
        Catch ex As Exception

        End Try

        ' One Try covers the Total row, the frame, the amount in words and the payment note, so an
        ' error anywhere in it leaves the remaining items undrawn.
        Try
            pagina.AddRightMM(178, posicion, New Root.Reports.RepString(fuenteNormal, "Total:"))
            pagina.AddRightMM(199, posicion, New Root.Reports.RepString(fuenteNormal, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

            ' The totals frame closes below the Total row with a 70 mm line at posicion + 2. Its
            ' sides are posicion - posicionInicial + 2 mm long, which reaches from there up to
            ' posicionInicial, the concept table's bottom line, and that line serves as its top
            ' edge.
            pagina.AddMM(130, posicion + 2, New Root.Reports.RepLineMM(plumaGris, 70, 0))
            pagina.AddMM(130, posicion + 2, New Root.Reports.RepLineMM(plumaGris, 0, posicion - posicionInicial + 2))
            pagina.AddMM(200, posicion + 2, New Root.Reports.RepLineMM(plumaGris, 0, posicion - posicionInicial + 2))

            ' The amount in words is placed relative to the Total row: the label 13 mm above it,
            ' the words 8 mm above, a 119 mm box ending 2 mm below, and the payment note on the
            ' Total line. With posicionInicial 150, one Retenciones row and a retained total,
            ' posicion becomes 165. The label is then at 152, the words at 157, the box runs from
            ' 153 to 167, and the function returns 170.
            pagina.AddMM(9, posicion - 13, New Root.Reports.RepString(fuenteTitulo, "Total en letra:"))
            ' Same split as in ImprimirTotales: the integer part drops the last three characters
            ' of the formatted total, and the cents are its last two.
            texto = Left(Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
            pagina.AddMM(9, posicion + 2, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 119, 14))
            pagina.AddMM(10, posicion - 8, New Root.Reports.RepString(fuenteNormal, conversorLetras.ack(Format(CDec(texto), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))

            Dim formaPago As String = ""
            ' Same CondPago rule as in ImprimirTotales.
            If datos.Tables("Venta").Rows.Count > 0 Then
                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                    If datos.Tables("Venta").Rows(0).Item("CondPago").ToString = "C" Then
                        formaPago = "Pago en una sola exhibición"
                    Else
                        formaPago = "Pago inicial y parcialidades"
                    End If
                Else
                    formaPago = "Pago en una sola exhibición"
                End If
            End If
            pagina.AddMM(10, posicion, New Root.Reports.RepString(fuenteNormal, CStr("EFECTOS FISCALES AL PAGO " & formaPago)))
        Catch
        End Try
        totalesImpresos = True
        ' As in ImprimirTotales, the height returned follows the number of rows printed.
        Return posicion + 5
    End Function


    ''' <summary>
    ''' Draws the footer from posicion + 3: the regime, cadena original, SAT and CFD seals, QR
    ''' image, folio fiscal, payment data and observations. posicion grows 3 mm with each cadena
    ''' line, and every later item is placed relative to it.
    ''' </summary>
    Private Sub ImprimirPie(ByVal posicion As Integer)
        Dim texto As String = cadenaOriginal.ToString
        Dim linea As String
        Dim parte1 As String
        Dim punto As Long
        Dim parte2 As String
        Dim rutaBase As String
        posicion = posicion + 3
        Try
            ' DataSet and DataRow fall back to a case-insensitive name match when no exact match
            ' exists, so emisor and regimenfiscal reach the Emisor table's column; the same
            ' applies to VentaFPAgo and ventafpago below.
            pagina.AddMM(10, posicion, New Root.Reports.RepString(fuenteNormal, CStr(datos.Tables("emisor").Rows(0).Item("regimenfiscal"))))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try
        pagina.AddMM(10, 3 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Cadena original del complemento de certificación digital del SAT:")))

        Try
            ' The cadena is printed 90 characters per line from posicion + 6, and every line,
            ' short or full, adds 3 to posicion. 200 characters give three lines and move posicion
            ' down 9 mm.
            Do While texto <> ""
                linea = Left(texto, 90)
                pagina.AddMM(10, 6 + posicion, New Root.Reports.RepString(fuenteNormal, linea))
                If texto.Length >= 90 Then
                    texto = Right(texto, texto.Length - 90)
                    posicion = posicion + 3
                Else
                    texto = ""
                    posicion = posicion + 3
                End If
            Loop
        Catch
        End Try
        Try
            ' The first 90 and last 82 characters are printed, so a 172-character seal appears
            ' exactly once across the two lines.
            parte1 = Left(timbre.SelloSAT, 90)
            parte2 = Right(timbre.SelloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            parte1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            parte2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        pagina.AddMM(10, 7 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Sello del SAT:")))
        pagina.AddMM(10, 10 + posicion, New Root.Reports.RepString(fuenteNormal, parte1))
        pagina.AddMM(10, 13 + posicion, New Root.Reports.RepString(fuenteNormal, parte2))
        Try
            ' Same split for the CFD seal, with the same error text if reading it fails.
            parte1 = Left(timbre.SelloCFD, 90)
            parte2 = Right(timbre.SelloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            parte1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            parte2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        pagina.AddMM(10, 16 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Sello Digital del CFDI:")))
        pagina.AddMM(10, 19 + posicion, New Root.Reports.RepString(fuenteNormal, parte1))
        pagina.AddMM(10, 22 + posicion, New Root.Reports.RepString(fuenteNormal, parte2))

        ' With the XML path factura.xml, the QR image opened below is factura.jpg in the same
        ' folder.
        punto = InStrRev(rutaArchivo, ".")
        rutaBase = Left(rutaArchivo, CInt(punto))
        ' Opening the QR image is not inside a Try. If the file is missing, the exception reaches
        ' GenerarPDF's handler, and no PDF is saved.
        ' This stream replaces the logo stream in imagen; the logo stream is kept in logo, and
        ' both are closed at the end of GenerarPDF.
        logo = imagen
        imagen = New System.IO.FileStream(rutaBase & "jpg", IO.FileMode.Open)
        ' The QR is right-aligned at x 196 and is 32 mm square, beside the folio and payment
        ' lines.
        pagina.AddRightMM(196, 29 + posicion, New Root.Reports.RepImageMM(imagen, 32, 32))
        pagina.AddMM(10, 25 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Folio Fiscal:")))
        pagina.AddMM(10, 28 + posicion, New Root.Reports.RepString(fuenteNormal, CStr(timbre.UUID.ToString)))
        Try
            ' Payment data comes from the first VentaFPago row. An empty table, or a row with a
            ' null IDFormaPago or IDVentaFPago, prints only Otros. A missing table ends in the
            ' message box, and the footer goes on.
            If datos.Tables("VentaFPAgo").Rows.Count > 0 Then
                pagina.AddMM(10, 31 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Metodo de pago")))
                If IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDFormaPago")) Or IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) Then
                    pagina.AddMM(10, 34 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Otros")))
                Else
                    pagina.AddMM(10, 34 + posicion, New Root.Reports.RepString(fuenteNormal, CStr(datos.Tables("ventafpago").Rows(0).Item("codigo") & " " & datos.Tables("ventafpago").Rows(0).Item("FormaPago"))))
                    pagina.AddMM(100, 31 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Moneda")))
                    pagina.AddMM(100, 34 + posicion, New Root.Reports.RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("Moneda")), "", datos.Tables("ventafpago").Rows(0).Item("Moneda")))))
                    pagina.AddMM(120, 31 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Tipo de cambio")))
                    pagina.AddMM(120, 34 + posicion, New Root.Reports.RepString(fuenteNormal, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("tipocambio")), "", Format(datos.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))

                    pagina.AddMM(150, 31 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Importe")))
                    pagina.AddMM(150, 34 + posicion, New Root.Reports.RepString(fuenteNormal, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("importe")), "", Format(datos.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
                End If
            Else
                pagina.AddMM(10, 31 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Metodo de pago")))
                pagina.AddMM(10, 34 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Otros")))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try
        Try
            Dim observaciones As String = ""
            Dim desplazamiento As Integer = 0
            Dim ancho As Integer = 120
            If Not (datos.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(datos.Tables("Venta").Rows(0).Item("Observaciones"))) Then
                pagina.AddMM(10, 36 + posicion, New Root.Reports.RepString(fuenteNormal, CStr("Observaciones")))
                observaciones = datos.Tables("Venta").Rows(0).Item("Observaciones")
                linea = Left(observaciones, ancho)
                pagina.AddMM(10, 39 + posicion, New Root.Reports.RepString(fuenteNormal, linea))
                ' For text under 120 characters, Right gets a negative length and throws. The
                ' empty Catch then ends the block with the first line already drawn.
                observaciones = Right(observaciones, observaciones.Length - ancho)

                If observaciones.Length >= ancho Then
                    linea = Left(observaciones, ancho)
                    pagina.AddMM(10, 42 + posicion, New Root.Reports.RepString(fuenteNormal, linea))

                    observaciones = Right(observaciones, observaciones.Length - ancho)
                    Do While observaciones.Length >= ancho
                        desplazamiento += 3
                        linea = Left(observaciones, ancho)
                        pagina.AddMM(10, 42 + desplazamiento + posicion, New Root.Reports.RepString(fuenteNormal, linea))
                        observaciones = Right(observaciones, observaciones.Length - ancho)
                    Loop
                    desplazamiento += 3
                    linea = Left(observaciones, ancho)
                    pagina.AddMM(10, 42 + desplazamiento + posicion, New Root.Reports.RepString(fuenteNormal, linea))

                ElseIf observaciones <> "" Then
                    pagina.AddMM(10, 42 + posicion, New Root.Reports.RepString(fuenteNormal, observaciones))
                End If
            End If
        Catch ex As Exception
        End Try
        pieImpreso = True
    End Sub

    ''' <summary>
    ''' Counts printed lines, not millimetres, for one concept. It uses the same widths as
    ''' ImprimirConceptos: 75 for Descripcion and 100 for each CRLF-separated part of Descripcion2,
    ''' so the page-break test can tell whether the concept fits. A wrap width changed in one place
    ''' needs the same change in the other. Returns 0 after showing the message if reading the row
    ''' fails.
    ''' </summary>
    Private Function ContarRenglones(ByVal indice As Integer) As Integer
        Dim texto As String = ""
        Dim renglones As Integer = 0

        Try

            texto = datos.Tables("Conceptos").Rows(indice).Item("Descripcion").ToString
            ' Every chunk counts as one line, the short last one included, so 160 characters count
            ' as 3.
            Do While texto <> ""
                renglones = renglones + 1
                If texto.Length >= anchoDescripcion Then
                    texto = Right(texto, texto.Length - anchoDescripcion)
                Else
                    texto = ""
                End If
            Loop

            If datos.Tables("Conceptos").Rows(indice).Item("Descripcion2").ToString <> "" Then
                Dim saltoLinea As String = vbCrLf
                Dim finLinea, posicion As Integer
                ' The whole Descripcion2 is counted from character 1, whatever inicio
                ' ImprimirConceptos resumes at. The CRLF stepping is the same as in the printing
                ' loop.
                For posicion = 1 To Len(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"))
                    finLinea = InStr(posicion, CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), saltoLinea)
                    If finLinea > 0 Then
                        texto = Mid(CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), posicion, finLinea - posicion)
                        Do While texto <> ""
                            renglones = renglones + 1
                            If texto.Length >= anchoDescripcion + 25 Then
                                texto = Right(texto, texto.Length - anchoDescripcion - 25)
                            Else
                                texto = ""
                            End If
                        Loop
                        posicion = finLinea + 1
                    Else
                        texto = Mid(CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), posicion)
                        Do While texto <> ""
                            renglones = renglones + 1
                            If texto.Length >= anchoDescripcion + 25 Then
                                texto = Right(texto, texto.Length - anchoDescripcion - 25)
                            Else
                                texto = ""
                            End If
                        Loop
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        End Try

        Return renglones
    End Function
    ''' <summary>
    ''' Credit-note header, chosen when CondPago is D. It matches ImprimirEncabezado except for
    ''' three things. The Serie/Folio block also shows the original invoice's Serie and NoDoc from
    ''' FacturaOriginal. The disclaimer is smaller. LUGAR DE EXPEDICION is labelled at x 100, while
    ''' its address stays at x 120.
    ''' </summary>
    Public Sub ImprimirEncabezadoNotaCredito()
        Dim direccion As System.Text.StringBuilder = New System.Text.StringBuilder("")
        Dim fechaCertificacion As String
        ' Title and normal fonts drop to 1.3 mm for the four Serie/Folio columns, right-aligned at
        ' 95, 103, 125 and 145. fuenteNormal returns to 1.5 after them, but fuenteTitulo stays at
        ' 1.3 for every title up to the SAT certificate label, and RECEPTOR is the first title
        ' back at 1.5.
        fuenteTitulo.rSizeMM = 1.3
        fuenteNormal.rSizeMM = 1.3
        pagina.AddRightMM(95, 12, New Root.Reports.RepString(fuenteTitulo, "Serie"))
        Try
            pagina.AddRightMM(95, 16, New Root.Reports.RepString(fuenteNormal, CStr(cfdi.Serie)))
        Catch
        End Try
        pagina.AddRightMM(103, 12, New Root.Reports.RepString(fuenteTitulo, "Folio"))
        pagina.AddRightMM(103, 16, New Root.Reports.RepString(fuenteNormal, cfdi.Folio))
        Try
            pagina.AddRightMM(125, 12, New Root.Reports.RepString(fuenteTitulo, "Serie Original"))
            pagina.AddRightMM(145, 12, New Root.Reports.RepString(fuenteTitulo, "Folio Original"))
            ' The original serie and folio print only when FacturaOriginal has a row with
            ' non-null, non-empty values. A missing table lands in the Catch after the two labels
            ' are already drawn.
            If datos.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(datos.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                    If datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                        pagina.AddRightMM(125, 16, New Root.Reports.RepString(fuenteNormal, datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString))
                    End If
                End If
                If Not IsDBNull(datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                    If datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                        pagina.AddRightMM(145, 16, New Root.Reports.RepString(fuenteNormal, datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                    End If
                End If
            End If
        Catch
        End Try

        fuenteNormal.rSizeMM = 1.5
        pagina.AddRightMM(200, 12, New Root.Reports.RepString(fuenteTitulo, CStr("No. de Serie del Certificado:")))
        pagina.AddRightMM(200, 16, New Root.Reports.RepString(fuenteNormal, CStr(cfdi.NoCertificado)))
        pagina.AddMM(10, 12, New Root.Reports.RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        fuenteEmisor.rSizeMM = 1.3
        pagina.AddMM(10, 16, New Root.Reports.RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))
        fuenteEmisor.rSizeMM = 1.5
        pagina.AddMM(10, 21, New Root.Reports.RepString(fuenteTitulo, "EMISOR"))
        pagina.AddMM(100, 21, New Root.Reports.RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))
        pagina.AddMM(9, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 155, 33))
        pagina.AddMM(165, 30, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddMM(166, 21, New Root.Reports.RepString(fuenteTitulo, "Fecha de Expedición"))
        Try
            fuenteNormal.rSizeMM = 3
            pagina.AddMM(39, 27, New Root.Reports.RepString(fuenteNormal, CStr(datos.Tables("Emisor").Rows(0).Item("NombreComercial"))))
            fuenteNormal.rSizeMM = 1.5
        Catch ex As Exception
            fuenteNormal.rSizeMM = 1.5
        End Try
        If Not imagen Is Nothing Then
            Try
                pagina.AddMM(10, 48, New Root.Reports.RepImageMM(imagen, 26, 25))
            Catch

            End Try
        End If
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("Calle").ToString)
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" No. " & datos.Tables("Emisor").Rows(0).Item("NoExt").ToString & ".")
        Catch
            direccion.Append(".")
        End Try
        Try
            direccion.Append(" Interior " & datos.Tables("Emisor").Rows(0).Item("NoInt").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" Col. " & datos.Tables("Emisor").Rows(0).Item("Colonia").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" C.P. " & datos.Tables("Emisor").Rows(0).Item("CP").ToString & ".")
        Catch ex As Exception
            direccion.Append("")
        End Try
        pagina.AddMM(120, 30, New Root.Reports.RepString(fuenteChica, direccion.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("Poblacion").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Mpio.: " & datos.Tables("Emisor").Rows(0).Item("Municipio").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Edo.: " & datos.Tables("Emisor").Rows(0).Item("Estado").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("Pais").ToString)
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(120, 32, New Root.Reports.RepString(fuenteChica, direccion.ToString))
        pagina.AddMM(39, 32, New Root.Reports.RepString(fuenteEmisor, Mid(CStr(cfdi.Emisor.Nombre.ToString), 1, 34)))
        pagina.AddMM(39, 35, New Root.Reports.RepString(fuenteEmisor, Mid(CStr(cfdi.Emisor.Nombre.ToString), 35, cfdi.Emisor.Nombre.ToString.Length)))
        pagina.AddMM(39, 39, New Root.Reports.RepString(fuenteEmisor, CStr(cfdi.Emisor.Rfc.ToString)))

        direccion = New System.Text.StringBuilder("")
        ' eCalle is again read outside a Try, so a missing column stops the page as in the regular
        ' header.
        direccion.Append(datos.Tables("Emisor").Rows(0).Item("eCalle").ToString)
        Try
            direccion.Append(" No. " & datos.Tables("Emisor").Rows(0).Item("eNoExt").ToString & ".")
        Catch
            direccion.Append(".")
        End Try
        Try
            direccion.Append(" Interior " & datos.Tables("Emisor").Rows(0).Item("eNoInt").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" Col. " & datos.Tables("Emisor").Rows(0).Item("eColonia").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(" C.P. " & datos.Tables("Emisor").Rows(0).Item("eCP").ToString & ".")
        Catch ex As Exception
            direccion.Append("")
        End Try
        pagina.AddMM(10, 50, New Root.Reports.RepString(fuenteNormal, direccion.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("ePoblacion").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Mpio.: " & datos.Tables("Emisor").Rows(0).Item("eMunicipio").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Edo.: " & datos.Tables("Emisor").Rows(0).Item("eEstado").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(datos.Tables("Emisor").Rows(0).Item("ePais").ToString)
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(10, 54, New Root.Reports.RepString(fuenteNormal, direccion.ToString))

        pagina.AddCB_MM(182.5, 27, New Root.Reports.RepString(fuenteNormal, CStr(cfdi.Fecha)))
        pagina.AddMM(166, 34, New Root.Reports.RepString(fuenteTitulo, "Fecha de Certificación"))
        pagina.AddMM(165, 43, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        fechaCertificacion = Format(timbre.FechaTimbrado, "yyyy-MM-dd") & " " & Format(timbre.FechaTimbrado, "HH:mm:ss")
        pagina.AddCB_MM(182.5, 40, New Root.Reports.RepString(fuenteNormal, fechaCertificacion))
        pagina.AddMM(166, 46, New Root.Reports.RepString(fuenteTitulo, "No. Serie Certificado SAT"))
        fuenteTitulo.rSizeMM = 1.5
        pagina.AddMM(165, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddCB_MM(182.5, 52, New Root.Reports.RepString(fuenteNormal, timbre.NoCertificadoSAT.ToString))

        Try

            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteNormal, CStr("Contado.")))
            ElseIf datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteNormal, CStr("Contado.")))
            Else
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteNormal, CStr("Credito.")))
            End If
        Catch
        End Try
        pagina.AddMM(10, 60, New Root.Reports.RepString(fuenteTitulo, "RECEPTOR"))
        pagina.AddMM(9, 85, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 191, 23))
        pagina.AddMM(10, 66, New Root.Reports.RepString(fuenteNormal, CStr(Mid(CStr(cfdi.Receptor.Nombre.ToString), 1, 105))))
        pagina.AddMM(10, 69, New Root.Reports.RepString(fuenteNormal, CStr(Mid(cfdi.Receptor.Nombre.ToString, 106, cfdi.Receptor.Nombre.ToString.Length))))
        pagina.AddMM(10, 72, New Root.Reports.RepString(fuenteNormal, cfdi.Receptor.Rfc.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Venta").Rows(0).Item("Calle").ToString & " ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("No. " & datos.Tables("Venta").Rows(0).Item("NoExt").ToString & ". ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Interior " & datos.Tables("Venta").Rows(0).Item("NoInt").ToString & ". ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Col. " & datos.Tables("Venta").Rows(0).Item("Colonia").ToString & ". ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("C.P. " & datos.Tables("Venta").Rows(0).Item("CP").ToString & ".")
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(10, 75, New Root.Reports.RepString(fuenteNormal, direccion.ToString))
        direccion = New System.Text.StringBuilder("")
        Try
            direccion.Append(datos.Tables("Venta").Rows(0).Item("Poblacion").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Mpio.: " & datos.Tables("Venta").Rows(0).Item("Municipio").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append("Edo.: " & datos.Tables("Venta").Rows(0).Item("Estado").ToString & ", ")
        Catch
            direccion.Append("")
        End Try
        Try
            direccion.Append(datos.Tables("Venta").Rows(0).Item("Pais").ToString)
        Catch
            direccion.Append("")
        End Try
        pagina.AddMM(10, 78, New Root.Reports.RepString(fuenteNormal, direccion.ToString))

    End Sub
#End Region
End Module
End Namespace
