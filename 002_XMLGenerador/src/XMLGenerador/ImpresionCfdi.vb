' Renders a stamped CFDI, read from its XML file, into a PDF with Root.Reports, then saves the PDF
' beside the XML and opens it. imprime stores the caller's DataSet, original string and stamp in
' module fields and deserializes the XML into comprobanteCfdi. It then calls impri, which draws
' one page: the logo through pdf, one of two headers chosen by CondPago, the concept rows through
' conceptos, then the totals (total or TotResguardos) and the footer (pieCadenaImg). Pagination is
' recursive: conceptos and impri call impri again for continuation pages, and the totalImpreso and
' pieImpreso flags keep totals and footer to a single page. Vertical positions are millimetres
' from the top, passed between methods as the row where the next block starts. Concept rows are
' read from the Conceptos table at the same index as the XML's Conceptos array, so both must list
' the same concepts in the same order.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Root.Reports
Imports XMLGenerador
Namespace XMLGenerador
''' <summary>
''' All state lives in module fields shared by every method, so calls to imprime must not overlap.
''' imprime resets the report, most fonts, the two flags and the inputs at its start, so the
''' previous document's pages and flags are not carried into the next one.
''' </summary>
Module ImpresionCfdi
    ''' <summary>
    ''' Page being drawn. Each impri call replaces it with a fresh page of reporte, and every
    ''' drawing method adds to whichever page is current.
    ''' </summary>
    Private pagina As Page
    ''' <summary>
    ''' Report that collects every page. imprime replaces this initial instance with a fresh Report,
    ''' so a second document does not keep the first one's pages. It also rebuilds the fonts, brush
    ''' and pen against the new instance.
    ''' </summary>
    Private reporte As New Report(New PdfFormatter)
    ''' <summary>
    ''' Set by pieCadenaImg once the footer is drawn. impri checks it, so across the nested impri
    ''' calls of one document the footer lands on one page only.
    ''' </summary>
    Private pieImpreso As Boolean = False
    ''' <summary>
    ''' Set by total and TotResguardos. impri checks it, so the totals block is drawn once per
    ''' document even when several pages are chained.
    ''' </summary>
    Private totalImpreso As Boolean = False
    ''' <summary>
    ''' Characters per line for a concept's main description, in both conceptos and
    ''' descripcionCalculo. Descripcion2 lines use this plus 25, which is 100 characters.
    ''' </summary>
    Private anchoDescripcion As Integer = 75
    ''' <summary>
    ''' Height budget, in millimetres, for concept rows below y 98. At 3 mm per line it allows 25
    ''' lines, and conceptos compares line counts against maxRenglones / 3.
    ''' </summary>
    Private maxRenglones As Integer = 75
    ''' <summary>
    ''' Reader over the XML file. imprime opens it and closes it in the Finally after
    ''' deserialization, whether or not parsing succeeds.
    ''' </summary>
    Friend lectorXml As StreamReader
    ''' <summary>
    ''' Full path of the XML file. pieCadenaImg derives the footer image path from it. imprime cuts
    ''' it back to the base name plus dot only after all pages are drawn.
    ''' </summary>
    Private rutaArchivo As String
    ''' <summary>
    ''' Text printed in the footer, wrapped at 90 characters. imprime empties this same builder and
    ''' appends the caller's string on each call.
    ''' </summary>
    Friend cadenaOriginal As New StringBuilder("")
    ''' <summary>
    ''' Used by total and TotResguardos for the amount in words; it is given the integer part of the
    ''' total.
    ''' </summary>
    Dim conversorLetras As New XMLGenerador.Letras
    ''' <summary>
    ''' Caller's DataSet. The code reads the tables Venta, Emisor, Conceptos, Retenciones,
    ''' VentaFPago and FacturaOriginal, taking row 0 of Venta and Emisor. It indexes Conceptos in
    ''' step with comprobanteCfdi.Conceptos.
    ''' </summary>
    Private datosVenta As DataSet
    ''' <summary>
    ''' Public, so callers can read the deserialized document afterwards. The initial empty instance
    ''' only supplies the type for the XmlSerializer in imprime and is then replaced.
    ''' </summary>
    Public comprobanteCfdi As New cfdv33.Comprobante
    Private banderaAuxiliar As Boolean
    ''' <summary>
    ''' Stamp supplied by the caller. The headers print its certification date and SAT certificate
    ''' number, and the footer prints its seals and UUID.
    ''' </summary>
    Dim timbreFiscal As TFDv11.TimbreFiscalDigital
    ''' <summary>
    ''' Most recently opened image stream: pdf sets it to the logo, and pieCadenaImg replaces it
    ''' with the footer image. The headers draw whatever it holds, so pdf has to run before the
    ''' header on each page.
    ''' </summary>
    Dim imagen As FileStream
    ''' <summary>
    ''' Every stream opened while drawing, one logo per page plus each footer image. imprime closes
    ''' and clears them only after the PDF is saved, so they stay open while the report is written.
    ''' </summary>
    Private imagenesAbiertas As New List(Of FileStream)

    'fuentes
    Private fuenteBase As New FontDef(reporte, FontDef.StandardFont.Courier)
    ''' <summary>
    ''' Fonts are Courier sized in millimetres. The drawing methods change rSizeMM on these shared
    ''' FontProp objects for single strings and set it back, so later text keeps the base 1.5 mm.
    ''' </summary>
    Private fuenteEmisor As FontProp = New FontPropMM(fuenteBase, 1.5, Color.Black)
    Private fuenteTexto As FontProp = New FontPropMM(fuenteBase, 1.5, Color.Black)
    ''' <summary>
    ''' Titles are dark blue, and headers resize this shared font for long labels.
    ''' </summary>
    Private fuenteTitulo As FontProp = New FontPropMM(fuenteBase, 1.5, Color.DarkBlue)
    Private fuenteRoja As FontProp = New FontPropMM(fuenteBase, 1.5, Color.Red)
    ''' <summary>
    ''' 0.75 mm text, used for the place-of-issue address lines in both headers.
    ''' </summary>
    Private fuenteChica As FontProp = New FontPropMM(fuenteBase, 0.75, Color.Black)
    Private fuenteMediana As FontProp = New FontPropMM(fuenteBase, 1, Color.Black)
    Private brochaBlanca As BrushProp = New BrushProp(reporte, Color.White)
    'color de pluma
    Private plumaGris As PenProp = New PenProp(reporte, 0.2, Color.Gray)
    ''' <summary>
    ''' Copied from the resguardo argument. impri uses it to choose TotResguardos instead of total.
    ''' </summary>
    Private esResguardo As Boolean

    ''' <summary>
    ''' Reads the stamped XML into comprobanteCfdi and lays out the pages. The PDF is saved next to
    ''' the XML under the same base name and then opened; an error on a page is shown instead, and
    ''' no PDF is saved. resguardo selects the withholding-receipt totals layout instead of the
    ''' invoice totals.
    ''' </summary>
    Public Sub imprime(ByVal rutaXml As String, ByVal cadena As String, ByVal ds As System.Data.DataSet, ByVal timbre As TFDv11.TimbreFiscalDigital, ByVal resguardo As Boolean)
        ' Fonts, brush and pen are tied to a specific Report, so they are recreated right after
        ' the new Report. The flags are cleared so this document's pages print totals and footer
        ' again.
        Try
            reporte = New Report(New PdfFormatter)
            fuenteBase = New FontDef(reporte, FontDef.StandardFont.Courier)
            fuenteEmisor = New FontPropMM(fuenteBase, 1.5, Color.Black)
            fuenteTexto = New FontPropMM(fuenteBase, 1.5, Color.Black)
            fuenteTitulo = New FontPropMM(fuenteBase, 1.5, Color.DarkBlue)
            fuenteChica = New FontPropMM(fuenteBase, 0.75, Color.Black)
            brochaBlanca = New BrushProp(reporte, Color.White)
            plumaGris = New PenProp(reporte, 0.2, Color.Gray)
            totalImpreso = False
            pieImpreso = False
            esResguardo = resguardo
            rutaArchivo = rutaXml
            ' Length = 0 empties the shared builder before the new string is appended.
            cadenaOriginal.Length = 0
            cadenaOriginal.Append(cadena)
            lectorXml = New System.IO.StreamReader(rutaArchivo)
            timbreFiscal = timbre
            datosVenta = ds

        Catch ex As Exception
            ' A failure in this block is only reported, and execution goes on to the
            ' deserialization step.
            MsgBox(ex.ToString)

        End Try

        Try
            Dim ln_serializer As XmlSerializer
            ' The serializer is built from the runtime type of the current comprobanteCfdi, and
            ' the parsed result replaces it. On any parse error the message is shown and nothing
            ' is drawn.
            ln_serializer = New XmlSerializer(comprobanteCfdi.GetType)
            comprobanteCfdi = CType(ln_serializer.Deserialize(lectorXml), XMLGenerador.cfdv33.Comprobante)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            ' Runs on success, on failure and on the Exit Sub alike, so the XML file is released
            ' before drawing starts.
            If Not lectorXml Is Nothing Then lectorXml.Close()
        End Try
        Try
            ' Starts at concept 0 with main descriptions and with Descripcion2 read from character
            ' 1. All further pages come from nested impri calls made inside this one.
            impri(0, False, 1)
            ' Keeps the path up to and including its last dot, so facturas\A1.xml becomes
            ' facturas\A1. and appending pdf gives facturas\A1.pdf.
            Dim li_pos As Long = InStrRev(rutaArchivo, ".")
            rutaArchivo = Left(rutaArchivo, li_pos)
            ' An existing PDF with that name is deleted first, so the saved file replaces it.
            If File.Exists(rutaArchivo + "pdf") Then
                File.Delete(rutaArchivo + "pdf")
            End If
            reporte.Save(rutaArchivo + "pdf")
            Root.Reports.RT.ViewPDF(rutaArchivo + "pdf")
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        ' Runs whether or not drawing succeeded, releasing the logo and footer image files. The
        ' list is cleared so the next call starts empty.
        If Not imagen Is Nothing Then imagen.Close()
        For Each fs As FileStream In imagenesAbiertas
            fs.Close()
        Next
        imagenesAbiertas.Clear()
    End Sub

    ''' <summary>
    ''' Draws one page. ArraystringBuilder is the first concept to print, and -1 means no concepts
    ''' are printed. ReiniciaS set to True skips that concept's main description. IDPago is the
    ''' character position at which its Descripcion2 resumes. Any exception is passed on to imprime,
    ''' which shows it and saves no PDF.
    ''' </summary>
    Private Sub impri(ByVal ArraystringBuilder As Integer, ByVal ReiniciaS As Boolean, ByVal IDPago As Integer)
        ' Holds the y position, in mm, where the next block starts: first as returned by
        ' conceptos, then as returned by the totals method.
        Dim li_salto1 As Integer = 0
        Try
            pagina = New Page(reporte)
            ' pdf must run before the header, because the header draws the stream it leaves in
            ' imagen. Its result is not checked, and when opening fails imagen keeps its previous
            ' value.
            pdf()
            'pdf encabezado
            If Not IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("CondPago")) Then
                If datosVenta.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                    EncabezadoDotCom()
                Else
                    encabezado()
                End If
            Else
                encabezado()
            End If
            'pdf conceptos
            li_salto1 = conceptos(ArraystringBuilder, ReiniciaS, IDPago)
            If li_salto1 > 0 Then
                ' Totals are drawn by the first call to reach this point. In a chain of
                ' continuation pages that is the innermost, last page, because each nested call
                ' runs before its caller gets here.
                If esResguardo Then
                    If totalImpreso = False Then
                        li_salto1 = TotResguardos(li_salto1)
                    End If
                Else
                    If totalImpreso = False Then
                        li_salto1 = total(li_salto1)
                    End If
                End If
                ' If the totals end below y 240 there is no room left for the footer, so a further
                ' page with an empty concept frame is drawn. totalImpreso is already True, so that
                ' page gets only the header, the frame ending at 96 and the footer. Exit Sub keeps
                ' the footer off this page.
                If li_salto1 > 240 Then
                    Call impri(-1, False, 1)
                    Exit Sub
                End If
                If pieImpreso = False Then
                    pieCadenaImg(li_salto1)
                End If
            End If

        Catch ex As Exception
            ' Throw without an argument passes the original exception up to imprime unchanged.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Opens the logo for the current page. It uses logo.jpg in the application directory if
    ''' present; otherwise it copies one there from the parent directory, taking logo.jpg there or
    ''' else logo.bmp saved under the name logo.jpg. Each opened stream is recorded in
    ''' imagenesAbiertas for imprime to close. Returns False on any error, leaving imagen unchanged.
    ''' </summary>
    Private Function pdf() As Boolean
        Dim av_directorio As String = My.Application.Info.DirectoryPath.ToString

        Try
            If System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                ' Read access with FileShare.Read lets several streams on this file be open
                ' together, since one is opened per page and all stay open until imprime ends.
                imagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Else
                ' Mid up to the last backslash keeps the parent path with its trailing separator,
                ' so C:\App\bin becomes C:\App\.
                av_directorio = Mid$(av_directorio, 1, InStrRev(av_directorio, "\"))

                If System.IO.File.Exists(av_directorio & "\logo.jpg") Then
                    System.IO.File.Copy(av_directorio & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")

                    ' Waits until the copied file is visible before opening it.
                    While System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = False
                    End While

                    imagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                Else
                    System.IO.File.Copy(av_directorio & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")

                    While System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = False
                    End While

                    imagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                End If
            End If
            imagenesAbiertas.Add(imagen)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the standard header from the deserialized comprobante, the stamp, and the Emisor and
    ''' Venta rows. Rectangles are anchored at their lower edge, so the 155 by 33 mm emisor box
    ''' placed at y 55 spans y 22 to 55, just under the EMISOR title at y 21. Most DataSet fields
    ''' are read in their own Try, so a missing column is simply left out.
    ''' </summary>
    Public Sub encabezado()
        Dim sb2 As New StringBuilder("")
        'Serie y folio
        pagina.AddRightMM(130, 12, New Root.Reports.RepString(fuenteTitulo, "Serie"))
        pagina.AddRightMM(130, 16, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Serie))
        pagina.AddRightMM(150, 12, New Root.Reports.RepString(fuenteTitulo, "Folio"))
        pagina.AddRightMM(150, 16, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Folio))
        pagina.AddRightMM(200, 12, New Root.Reports.RepString(fuenteTitulo, "No. de Serie del Certificado:"))
        pagina.AddRightMM(200, 16, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.NoCertificado))

        pagina.AddMM(10, 12, New Root.Reports.RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        pagina.AddMM(10, 16, New Root.Reports.RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))


        pagina.AddMM(10, 21, New Root.Reports.RepString(fuenteTitulo, "EMISOR"))
        pagina.AddMM(120, 21, New Root.Reports.RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))
        pagina.AddMM(9, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 155, 33))
        'datos del emisor
        pagina.AddMM(165, 30, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddMM(166, 21, New Root.Reports.RepString(fuenteTitulo, "Fecha de Expedición"))
        Dim valor As String
        Try
            ' The trade name is drawn at 3 mm. The size is set back to 1.5 mm in both the normal
            ' and the error path, so a null or missing value does not leave the shared font
            ' enlarged for the rest of the document.
            fuenteTexto.rSizeMM = 3
            pagina.AddMM(39, 27, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("Emisor").Rows(0).Item("NombreComercial")))
            fuenteTexto.rSizeMM = 1.5
        Catch ex As Exception
            fuenteTexto.rSizeMM = 1.5
        End Try
        ' Draws the logo opened by pdf as a 26 by 25 mm image. Any error from the image is ignored
        ' and the header continues.
        If Not imagen Is Nothing Then
            Try
                pagina.AddMM(10, 48, New Root.Reports.RepImageMM(imagen, 26, 25))
            Catch
            End Try
        End If
        ' The unprefixed Emisor columns are the place-of-issue address, printed in small type
        ' under LUGAR DE EXPEDICION. A null value becomes an empty string through ToString, so its
        ' label (No., Col., C.P.) still appears; only a missing column reaches the Catch.
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("Calle").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            ' A missing NoExt column still appends a period.
            sb2.Append(" No. " + datosVenta.Tables("Emisor").Rows(0).Item("NoExt").ToString + ".")
        Catch ex As Exception
            sb2.Append(".")
        End Try
        Try
            sb2.Append(" Interior " + datosVenta.Tables("Emisor").Rows(0).Item("NoInt").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" Col. " + datosVenta.Tables("Emisor").Rows(0).Item("Colonia").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" C.P. " + datosVenta.Tables("Emisor").Rows(0).Item("CP").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(120, 30, New Root.Reports.RepString(fuenteChica, sb2.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("Poblacion").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Mpio.: " + datosVenta.Tables("Emisor").Rows(0).Item("Municipio").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Edo.: " + datosVenta.Tables("Emisor").Rows(0).Item("Estado").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("Pais").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(120, 32, New Root.Reports.RepString(fuenteChica, sb2.ToString))
        pagina.AddMM(39, 32, New Root.Reports.RepString(fuenteEmisor, Mid(comprobanteCfdi.Emisor.Nombre.ToString, 1, 34)))
        pagina.AddMM(39, 35, New Root.Reports.RepString(fuenteEmisor, Mid(comprobanteCfdi.Emisor.Nombre.ToString, 35, comprobanteCfdi.Emisor.Nombre.ToString.Length)))
        pagina.AddMM(39, 39, New Root.Reports.RepString(fuenteEmisor, comprobanteCfdi.Emisor.Rfc.ToString))
        sb2 = New StringBuilder("")
        ' The e-prefixed Emisor columns are the emisor's own address, printed at normal size under
        ' the name. eCalle is read outside any Try, so if that column is missing the exception
        ' reaches imprime and no PDF is saved.
        sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("eCalle").ToString)
        Try
            sb2.Append(" No. " + datosVenta.Tables("Emisor").Rows(0).Item("eNoExt").ToString + ".")
        Catch ex As Exception
            sb2.Append(".")
        End Try
        Try
            sb2.Append(" Interior " + datosVenta.Tables("Emisor").Rows(0).Item("eNoInt").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" Col. " + datosVenta.Tables("Emisor").Rows(0).Item("eColonia").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" C.P. " + datosVenta.Tables("Emisor").Rows(0).Item("eCP").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 50, New Root.Reports.RepString(fuenteTexto, sb2.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("ePoblacion").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Mpio.: " + datosVenta.Tables("Emisor").Rows(0).Item("eMunicipio").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Edo.: " + datosVenta.Tables("Emisor").Rows(0).Item("eEstado").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("ePais").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 54, New Root.Reports.RepString(fuenteTexto, sb2.ToString))

        ' The issue date is centred on x 182.5, the middle of the 35 mm box that starts at x 165.
        pagina.AddCB_MM(182.5, 27, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Fecha))
        pagina.AddMM(166, 34, New Root.Reports.RepString(fuenteTitulo, "Fecha de Certificación"))
        pagina.AddMM(165, 43, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))

        ' Formats the stamp's certification date as the date, a space and the 24-hour time.
        valor = Format(timbreFiscal.FechaTimbrado, "yyyy-MM-dd") + " " + Format(timbreFiscal.FechaTimbrado, "HH:mm:ss")
        pagina.AddCB_MM(182.5, 40, New Root.Reports.RepString(fuenteTexto, valor))
        ' The longer title is shrunk to 1.3 mm to fit its 35 mm box, and the size is restored
        ' right after.
        fuenteTitulo.rSizeMM = 1.3
        pagina.AddMM(166, 46, New Root.Reports.RepString(fuenteTitulo, "No. Serie Certificado SAT"))
        fuenteTitulo.rSizeMM = 1.5
        pagina.AddMM(165, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddCB_MM(182.5, 52, New Root.Reports.RepString(fuenteTexto, timbreFiscal.NoCertificadoSAT.ToString))
        ' CondPago "C" or null prints Contado., and any other value prints Credito., right-aligned
        ' just inside the emisor box. A missing column prints nothing.
        Try
            If Not IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("CondPago")) Then
                If datosVenta.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                    pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteTexto, "Contado."))
                Else
                    pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteTexto, "Credito."))
                End If
            Else
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteTexto, "Contado."))
            End If
        Catch ex As Exception
        End Try
        ' The receptor name wraps after 105 characters. Mid from position 106 yields an empty
        ' string for shorter names.
        pagina.AddMM(10, 60, New Root.Reports.RepString(fuenteTitulo, "RECEPTOR"))
        pagina.AddMM(9, 85, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 191, 23))
        pagina.AddMM(10, 66, New Root.Reports.RepString(fuenteTexto, Mid(comprobanteCfdi.Receptor.Nombre, 1, 105)))
        pagina.AddMM(10, 69, New Root.Reports.RepString(fuenteTexto, Mid(comprobanteCfdi.Receptor.Nombre, 106)))
        pagina.AddMM(10, 72, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Receptor.Rfc.ToString))
        sb2 = New StringBuilder("")
        ' The recipient address comes from the Venta row, each part under its own Try so that
        ' missing columns are skipped.
        Try
            sb2.Append(datosVenta.Tables("Venta").Rows(0).Item("Calle").ToString + " ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("No. " + datosVenta.Tables("Venta").Rows(0).Item("NoExt").ToString + ". ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Interior " + datosVenta.Tables("Venta").Rows(0).Item("NoInt").ToString + ". ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Col. " + datosVenta.Tables("Venta").Rows(0).Item("Colonia").ToString + ". ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("C.P. " + datosVenta.Tables("Venta").Rows(0).Item("CP").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 75, New Root.Reports.RepString(fuenteTexto, sb2.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Venta").Rows(0).Item("Poblacion").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Mpio.: " + datosVenta.Tables("Venta").Rows(0).Item("Municipio").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Edo.: " + datosVenta.Tables("Venta").Rows(0).Item("Estado").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(datosVenta.Tables("Venta").Rows(0).Item("Pais").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 78, New Root.Reports.RepString(fuenteTexto, sb2.ToString))
    End Sub
    ''' <summary>
    ''' Draws the concept table starting at concept indice and returns the y, in mm, of the frame's
    ''' bottom edge, or 93 when the rest went to a nested page. Rows start at y 98, and
    ''' li_renglonesc is the offset below that, 3 mm per text line. continuacion and posicionInicial
    ''' only affect the first concept drawn, for resuming a concept cut on the previous page.
    ''' </summary>
    Public Function conceptos(ByVal indice As Integer, ByVal continuacion As Boolean, ByVal posicionInicial As Integer) As Integer
        Dim li_renglonesc As Integer = 0
        Dim li_posicionA As Integer = 0
        Dim ls_descripcion As String = ""
        Dim ls_descripcion1 As String = ""
        Dim lb_pasa As Boolean = False
        Dim li_posicionDesc As Integer
        Dim li_sgteRen As Integer
        Dim lb_parcial As Boolean = False
        ' Column headings sit at y 95 under the rule at y 91, and their x positions match the row
        ' values drawn below.
        pagina.AddMM(10, 90, New Root.Reports.RepString(fuenteTitulo, "Conceptos"))
        pagina.AddMM(9, 91, New Root.Reports.RepLineMM(plumaGris, 191, 0))
        pagina.AddRightMM(20, 95, New Root.Reports.RepString(fuenteTexto, "Cod."))
        pagina.AddRightMM(30, 95, New Root.Reports.RepString(fuenteTexto, "Cant."))
        pagina.AddRightMM(48, 95, New Root.Reports.RepString(fuenteTexto, "U. Medida"))
        pagina.AddMM(50, 95, New Root.Reports.RepString(fuenteTexto, "Descripción"))
        pagina.AddRightMM(199, 95, New Root.Reports.RepString(fuenteTexto, "Importe"))
        pagina.AddRightMM(180, 95, New Root.Reports.RepString(fuenteTexto, "P.U."))
        ' indice -1 draws only the headings and an empty frame; impri uses this for a footer-only
        ' page.
        If indice > -1 Then
            While indice <= comprobanteCfdi.Conceptos.Length - 1
                ' Stops before a concept once more than 75 mm of rows are used; that concept starts
                ' the next page.
                If li_renglonesc > maxRenglones Then
                    lb_pasa = True
                    Exit While
                End If
                ' descripcionCalculo returns a line count, not millimetres, for the concept's two
                ' descriptions.
                li_posicionA = descripcionCalculo(indice)
                ' Zero comes from an empty description or from a read error in descripcionCalculo.
                ' The concept then counts as one line.
                If li_posicionA = 0 Then li_posicionA = 1
                ' Compares in lines: the concept's lines plus the lines already used (mm / 3, a
                ' fractional division) against 25. For example, 4 lines with 70 mm used gives 4 +
                ' 23.33 > 25, so a break is expected. The flag can still be cleared in the
                ' Descripcion2 loop or recomputed after the concept.
                If li_posicionA + li_renglonesc / 3 > maxRenglones / 3 Then
                    lb_pasa = True
                End If
                fuenteTexto.rSizeMM = 1
                ' Code, quantity, unit and prices go on the concept's first line at sizes from 1
                ' to 1.3 mm. A null Codigo prints blank, a null Unidad prints Pieza, and any other
                ' unit is cut to 10 characters.
                pagina.AddRightMM(18, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datosVenta.Tables("Conceptos").Rows(indice).Item("Codigo")), "", datosVenta.Tables("Conceptos").Rows(indice).Item("Codigo"))))
                fuenteTexto.rSizeMM = 1.2
                pagina.AddRightMM(32, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("Conceptos").Rows(indice).Item("Cantidad")))
                pagina.AddRightMM(48, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datosVenta.Tables("Conceptos").Rows(indice).Item("Unidad")), "Pieza", Mid(datosVenta.Tables("Conceptos").Rows(indice).Item("Unidad"), 1, 10))))
                fuenteTexto.rSizeMM = 1.3
                ' PrecioU and Importe go through CDec and the standard format, which gives two
                ' decimals with group separators. A null value here throws, and the exception
                ' passes up through impri to imprime.
                pagina.AddRightMM(180, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, Format(CDec(datosVenta.Tables("Conceptos").Rows(indice).Item("PrecioU")), "standard")))
                pagina.AddRightMM(199, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, Format(CDec(datosVenta.Tables("Conceptos").Rows(indice).Item("Importe")), "standard")))
                fuenteTexto.rSizeMM = 1.5
                ' On a continuation page the first concept skips its main description, which was
                ' already printed on the previous page.
                If continuacion = False Then
                    ls_descripcion = datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion").ToString
                    While ls_descripcion <> ""
                        ' The main description is wrapped at 75 characters at x 50. Each full
                        ' chunk moves down 3 mm, but a final short chunk does not, because the
                        ' step after the concept adds that spacing. A 160-character text prints
                        ' 75, 75 and 10 characters and moves down 6 mm.
                        ls_descripcion1 = Left(ls_descripcion, anchoDescripcion)
                        pagina.AddMM(50, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, ls_descripcion1))
                        If ls_descripcion.Length >= anchoDescripcion Then
                            ls_descripcion = Right(ls_descripcion, ls_descripcion.Length - anchoDescripcion)
                            li_renglonesc = li_renglonesc + 3

                        Else
                            ls_descripcion = ""

                        End If
                    End While
                End If
                If Not datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2").ToString = "" Then
                    Dim li_Pos As Integer

                    ' Descripcion2 begins on a new line and runs from x 10 across the full width,
                    ' 100 characters per line.
                    li_renglonesc = li_renglonesc + 3
                    Dim ls_cadena As String = vbNewLine
                    ' Walks Descripcion2 in CRLF-separated segments from posicionInicial. Each
                    ' segment is wrapped at 100 characters with 3 mm per line, including its last
                    ' line, and an empty segment (a blank line) still moves down 3 mm.
                    For li_Pos = posicionInicial To Len(datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"))
                        li_posicionDesc = -1

                        li_posicionDesc = InStr(li_Pos, datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"), ls_cadena)
                        If li_posicionDesc > 0 Then
                            ls_descripcion = Mid(datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"), li_Pos, li_posicionDesc - li_Pos)
                            If ls_descripcion = "" Then
                                li_renglonesc = li_renglonesc + 3
                            End If
                            While ls_descripcion <> ""
                                ls_descripcion1 = Left(ls_descripcion, anchoDescripcion + 25)
                                pagina.AddMM(10, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, ls_descripcion1))
                                If ls_descripcion.Length >= anchoDescripcion + 25 Then
                                    ls_descripcion = Right(ls_descripcion, ls_descripcion.Length - anchoDescripcion - 25)
                                    li_renglonesc = li_renglonesc + 3

                                Else
                                    ls_descripcion = ""
                                    li_renglonesc = li_renglonesc + 3

                                End If
                            End While
                            ' Setting li_Pos to the CR position + 1, plus the For step of 1,
                            ' starts the next segment just past CR LF. For "AB" CRLF "CD", the
                            ' first pass prints AB and sets li_Pos to 4; the next pass starts at 5
                            ' and prints CD as the remainder.
                            li_Pos = li_posicionDesc + 1
                        Else
                            ' No CRLF is left, so the rest is printed and the loop ends; this
                            ' branch skips the page-break check below.
                            ls_descripcion = Mid(datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"), li_Pos)
                            While ls_descripcion <> ""
                                ls_descripcion1 = Left(ls_descripcion, anchoDescripcion + 25)
                                pagina.AddMM(10, 98 + li_renglonesc, New Root.Reports.RepString(fuenteTexto, ls_descripcion1))
                                If ls_descripcion.Length >= anchoDescripcion + 25 Then
                                    ls_descripcion = Right(ls_descripcion, ls_descripcion.Length - anchoDescripcion - 25)
                                    li_renglonesc = li_renglonesc + 3
                                Else
                                    ls_descripcion = ""
                                    li_renglonesc = li_renglonesc + 3
                                End If
                            End While
                            Exit For
                        End If

                        ' li_sgteRen is where the next segment begins (the CR position + 2). It
                        ' becomes the resume position if the page breaks here.
                        li_sgteRen = li_Pos + 1
                        ' The page can only break between segments, so the rows can run past 75 mm
                        ' by the length of the last segment drawn. The concept is then marked
                        ' partial so that the next page resumes at li_sgteRen.
                        If li_renglonesc > maxRenglones Then
                            lb_pasa = True
                            lb_parcial = True
                            Exit For
                        End If
                        ' Reaching here means the budget still holds, so a break expected earlier
                        ' for this concept is cancelled.
                        lb_pasa = False
                    Next
                End If
                ' indice is left on the current concept only when its Descripcion2 was cut, so the
                ' next page resumes that concept. A concept printed in full moves indice on.
                If li_renglonesc > maxRenglones Then
                    indice = indice
                    If Not lb_parcial Then indice = indice + 1
                    ' A break is needed when the concept was cut or more concepts remain. A final
                    ' concept that ends past 75 mm leaves lb_pasa False, so the totals follow on
                    ' this same page.
                    lb_pasa = lb_parcial OrElse indice <= comprobanteCfdi.Conceptos.Length - 1
                    li_renglonesc = li_renglonesc + 3
                    Exit While
                End If
                ' Moving to the next concept: the resume arguments only apply to the first
                ' concept, so they are reset, and 3 mm separates concepts.
                indice = indice + 1
                continuacion = False
                posicionInicial = 1
                li_renglonesc = li_renglonesc + 3
            End While
            ' Both paths leave 3 mm below the last row, so for indice -1 the frame ends at y 96.
            li_renglonesc = li_renglonesc + 3
        Else
            li_renglonesc = li_renglonesc + 3
        End If
        ' The side lines are anchored at their lower end at y 93 + li_renglonesc and are
        ' li_renglonesc + 2 tall, so they reach up to the rule at y 91. The third line closes the
        ' frame at the bottom.
        pagina.AddMM(9, 93 + li_renglonesc, New Root.Reports.RepLineMM(plumaGris, 0, li_renglonesc + 2))
        pagina.AddMM(200, 93 + li_renglonesc, New Root.Reports.RepLineMM(plumaGris, 0, li_renglonesc + 2))
        pagina.AddMM(9, 93 + li_renglonesc, New Root.Reports.RepLineMM(plumaGris, 191, 0))
        If lb_pasa = True Then

            ' When the concepts overflow, a nested impri draws the rest on a new page. If a concept
            ' was cut, it resumes at that concept, skips its main description and restarts
            ' Descripcion2 at li_sgteRen; otherwise it starts the next concept in full. That nested
            ' call also prints the totals and footer, so this page ends at its frame.
            Call impri(indice, lb_parcial, If(lb_parcial, li_sgteRen, 1))
            ' Resetting the offset makes this call return 93 to impri, and impri adds nothing more
            ' here because the nested call already set both flags.
            li_renglonesc = 0
        End If
        ' The returned y of the bottom rule is the renglon from which total and TotResguardos lay
        ' out their blocks.
        conceptos = li_renglonesc + 93
    End Function


    ''' <summary>
    ''' Draws the invoice totals block under the concepts. On the left is the total in words and the
    ''' payment text. On the right, 4 mm apart, are the subtotal, discount, transferred taxes,
    ''' withholdings and total. It returns 27 mm below renglon, or 5 mm below the total line when
    ''' the lines run further down.
    ''' </summary>
    Private Function total(ByVal renglon As Integer) As Integer
        ' The totals box on the right spans from renglon to renglon + 24 and ends at x 200. The
        ' words box on the left spans from renglon + 10 to renglon + 24.
        pagina.AddMM(9, 9 + renglon, New Root.Reports.RepString(fuenteTitulo, "Total en letra:"))
        pagina.AddRightMM(200, 24 + renglon, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 40, 24))
        pagina.AddMM(9, 24 + renglon, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 149, 14))
        ' Amount in words: for a Total of 1234.56 in a culture with comma groups and dot decimals,
        ' the standard format gives 1,234.56. Dropping the last three characters leaves 1,234,
        ' which CDec and the digit-only format turn into 1234 for conversorLetras. The cents are
        ' the last two characters of the formatted total, here 56, followed by /100 M.N.
        Dim numero As String = Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("Total")), "standard").ToString
        Dim NumeroITotal = Left(numero, Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
        pagina.AddMM(10, 14 + renglon, New Root.Reports.RepString(fuenteTexto, conversorLetras.ack(Format(CDec(NumeroITotal), "############0")) + "PESOS " + Right(Format(datosVenta.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) + "/100 M.N."))
        'agregar tipo de comprobante y forma de pago 

        Dim ls_tipo_pago As String = ""
        ' CondPago "C" prints "Pago en una sola exhibición"; any other value prints "Pago inicial
        ' y parcialidades". A null value prints the first text.
        If datosVenta.Tables("Venta").Rows.Count > 0 Then
            If Not IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("CondPago")) Then
                If datosVenta.Tables("Venta").Rows(0).Item("CondPago").ToString = "C" Then
                    ls_tipo_pago = "Pago en una sola exhibición"
                Else
                    ls_tipo_pago = "Pago inicial y parcialidades"
                End If
            Else
                ls_tipo_pago = "Pago en una sola exhibición"
            End If
        End If

        pagina.AddMM(10, 22 + renglon, New Root.Reports.RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO " + ls_tipo_pago))

        ' Each right-hand line has its label right-aligned at x 178 and its value at x 199.
        ' li_ren2 is the next free line and grows by 4 mm for each line drawn.
        pagina.AddRightMM(178, 6 + renglon, New Root.Reports.RepString(fuenteTexto, "SubTotal:"))
        pagina.AddRightMM(199, 6 + renglon, New Root.Reports.RepString(fuenteTexto, Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        Dim li_ren2 As Integer = 6 + renglon + 4
        Try
            ' A discount line appears only for a non-zero DescImporte. A null or missing value
            ' throws inside the Try, and the line is left out.
            If datosVenta.Tables("Venta").Rows(0).Item("DescImporte") <> 0 Then
                pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, "Desc.:"))
                li_ren2 = li_ren2 + 4


            End If
        Catch ex As Exception
        End Try
        Dim ld_iva As Double = 0
        Try
            ' When Impuestos is Nothing, evaluating this condition throws, and the Catch below
            ' leaves out all transfer lines.
            If comprobanteCfdi.Impuestos IsNot Nothing And comprobanteCfdi.Impuestos.Traslados IsNot Nothing Then


                ' When the first transfer's Impuesto is the enum's zero value, its amount is
                ' printed under IVA: ahead of the per-transfer lines below.
                If comprobanteCfdi.Impuestos.Traslados(0).Impuesto = 0 Then
                    pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, "IVA:"))
                    pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, Format(CDec(comprobanteCfdi.Impuestos.Traslados(0).Importe), "standard")))
                    li_ren2 = li_ren2 + 4

                End If

                If comprobanteCfdi.Impuestos.Traslados IsNot Nothing Then
                    Dim li_i As Integer
                    Dim ls_desImp As String = ""
                    li_i = 1
                    ' Each transfer coded c_Impuesto.IVA gets its own line. li_i starts at 1 and
                    ' is raised before use, so the first such transfer is labelled from
                    ' Imp2Nombre, the second from Imp3Nombre, and the ninth from Imp10Nombre. From
                    ' the tenth on, the label is IEPS with the rate, so a rate of 0.08 prints IEPS
                    ' 0.08%.
                    For Each t_traslados In comprobanteCfdi.Impuestos.Traslados
                        If t_traslados.Impuesto = cfdv33.c_Impuesto.IVA Then
                            li_i = li_i + 1
                            ld_iva += CDbl(t_traslados.Importe)

                            Select Case (li_i)
                                Case 2
                                    ' A null or empty name keeps the previous label, since
                                    ' ls_desImp is not reset between transfers; for the first
                                    ' transfer that label is an empty string.
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp2Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp2Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp2Nombre")
                                    End If
                                Case 3
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp3Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp3Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp3Nombre")
                                    End If
                                Case 4
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp4Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp4Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp4Nombre")
                                    End If
                                Case 5
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp5Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp5Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp5Nombre")
                                    End If
                                Case 6
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp6Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp6Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp6Nombre")
                                    End If
                                Case 7
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp7Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp7Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp7Nombre")
                                    End If
                                Case 8
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp8Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp8Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp8Nombre")
                                    End If
                                Case 9
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp9Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp9Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp9Nombre")
                                    End If
                                Case 10
                                    If Not IsDBNull(datosVenta.Tables("Emisor").Rows(0).Item("Imp10Nombre")) AndAlso datosVenta.Tables("Emisor").Rows(0).Item("Imp10Nombre") <> "" Then
                                        ls_desImp = datosVenta.Tables("Emisor").Rows(0).Item("Imp10Nombre")
                                    End If
                                Case Else
                                    ls_desImp = "IEPS " + Format(CDec(t_traslados.TasaOCuota), "standard") + "%"
                            End Select

                            pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, ls_desImp))
                            pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, Format(CDec(t_traslados.Importe), "standard")))
                            li_ren2 = li_ren2 + 4
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' Retentions print only when the document's total withheld is non-zero. Any error,
            ' such as Impuestos being Nothing, drops them without a message.
            If comprobanteCfdi.Impuestos.TotalImpuestosRetenidos <> 0 Then

                For Each t_retenciones In comprobanteCfdi.Impuestos.Retenciones
                    ' For the enum's zero code, the amount is matched against the Venta columns,
                    ' each rounded by the ##0.00## format to 2 to 4 decimals. A match with
                    ' RetencionISRImp prints an ISR line and a match with RetencionOtrasImp prints
                    ' an Otras line, so one retention can print both or neither. Any other code
                    ' prints as an IVA retention.
                    If t_retenciones.Impuesto = 0 Then
                        If Not IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                            If datosVenta.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 _
                            AndAlso CDbl(t_retenciones.Importe) = CDbl(Format(datosVenta.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")) Then
                                pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, "Retenciones de ISR:"))
                                pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, Format(CDec(t_retenciones.Importe), "standard")))
                                li_ren2 = li_ren2 + 4

                            End If
                        End If
                        If Not IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then
                            If datosVenta.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 _
                            AndAlso CDbl(t_retenciones.Importe) = CDbl(Format(datosVenta.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")) Then
                                pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, "Otras retenciones:"))
                                pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, Format(CDec(t_retenciones.Importe), "standard")))
                                li_ren2 = li_ren2 + 4
                            End If
                        End If
                    Else
                        pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, "Retenciones de IVA:"))
                        pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, Format(CDec(t_retenciones.Importe), "standard")))
                        li_ren2 = li_ren2 + 4
                    End If
                Next

            End If
        Catch ex As Exception
        End Try
        Try
            ' The total gets a $ prefix and the same standard format as the other amounts.
            pagina.AddRightMM(178, li_ren2, New Root.Reports.RepString(fuenteTexto, "Total:"))
            pagina.AddRightMM(199, li_ren2, New Root.Reports.RepString(fuenteTexto, "$ " + Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("Total")), "standard")))
        Catch ex As Exception
        End Try

        ' Marking the totals as printed stops impri from drawing them again on another page of
        ' this document.
        totalImpreso = True
        ' For renglon 150: SubTotal at 156, a discount at 160, two transfer lines at 164 and 168,
        ' and Total at 172. li_ren2 + 5 = 177, which here equals renglon + 27.
        total = Math.Max(renglon + 27, li_ren2 + 5)
    End Function
    ''' <summary>
    ''' Draws the totals for a withholding receipt. Each row of the Retenciones table gets a 4 mm
    ''' line showing its description, cut to 50 characters, and its Estatal plus Federal amount.
    ''' Below those come the discount, the withholding total, the summed IVA-coded transfers, the
    ''' total, and the total in words placed above them.
    ''' </summary>
    Private Function TotResguardos(ByVal renglon As Integer) As Integer
        Dim ls_cad1 As String
        Dim li_contRen As Integer = 0
        Dim ld_totret As Double = 0
        ' The first row sits 5 mm below renglon, in 1.3 mm text. A row whose Estatal or Federal is
        ' null or missing prints its description with no amount.
        For li_cont = 0 To datosVenta.Tables("Retenciones").Rows.Count - 1
            li_contRen = li_contRen + 4
            fuenteTexto.rSizeMM = 1.3
            Try
                ls_cad1 = Left(datosVenta.Tables("Retenciones").Rows(li_cont).Item("descripcion").ToString, 50)
                pagina.AddRightMM(180, 1 + li_contRen + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad1))
            Catch
            End Try
            Try
                ld_totret = datosVenta.Tables("Retenciones").Rows(li_cont).Item("Estatal") + datosVenta.Tables("Retenciones").Rows(li_cont).Item("Federal")
                pagina.AddRightMM(198, 1 + li_contRen + renglon, New Root.Reports.RepString(fuenteTexto, Format(CDec(ld_totret), "standard")))
            Catch

            End Try
            fuenteTexto.rSizeMM = 1.5
        Next
        ' First free line below the rows. For renglon 120 with three rows, the rows sit at 125,
        ' 129 and 133, and this starts at 139.
        Dim ld_totinguri As Integer = 6 + renglon + 1 + li_contRen
        Try
            If datosVenta.Tables("Venta").Rows(0).Item("DescImporte") <> 0 Then
                pagina.AddRightMM(199, ld_totinguri, New Root.Reports.RepString(fuenteTexto, Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                pagina.AddRightMM(178, ld_totinguri, New Root.Reports.RepString(fuenteTexto, "Desc.:"))
                ld_totinguri = ld_totinguri + 4
            End If
        Catch ex As Exception
        End Try
        Dim ld_iva As Double = 0
        Try
            ' Only sums the IVA-coded transfer amounts into ld_iva for the IVA line further down;
            ' nothing is drawn in this block.
            If comprobanteCfdi.Impuestos IsNot Nothing And comprobanteCfdi.Impuestos.Traslados IsNot Nothing Then

                If comprobanteCfdi.Impuestos.Traslados(0).Impuesto = 0 Then

                End If

                If comprobanteCfdi.Impuestos.Traslados IsNot Nothing Then
                    For Each t_traslados In comprobanteCfdi.Impuestos.Traslados
                        If t_traslados.Impuesto = cfdv33.c_Impuesto.IVA Then

                            ld_iva += CDbl(t_traslados.Importe)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
        End Try


        Try
            ' Prints the document's TotalImpuestosRetenidos as one line, not one per retention,
            ' and only when a Retenciones array is present.
            If comprobanteCfdi.Impuestos.TotalImpuestosRetenidos <> 0 Then
                If Not comprobanteCfdi.Impuestos.Retenciones Is Nothing Then
                    pagina.AddRightMM(178, ld_totinguri, New Root.Reports.RepString(fuenteTexto, "Retenciones:"))
                    pagina.AddRightMM(199, ld_totinguri, New Root.Reports.RepString(fuenteTexto, Format(CDec(comprobanteCfdi.Impuestos.TotalImpuestosRetenidos), "standard")))
                    ld_totinguri = ld_totinguri + 4
                End If

            End If
        Catch ex As Exception
        End Try
        Try
            ' The sum of the IVA-coded transfers is printed here under the "IVA:" label.
            If ld_iva > 0 Then
                pagina.AddRightMM(178, ld_totinguri, New Root.Reports.RepString(fuenteTexto, "IVA:"))
                pagina.AddRightMM(199, ld_totinguri, New Root.Reports.RepString(fuenteTexto, Format(CDec(ld_iva), "standard")))
                ld_totinguri = ld_totinguri + 4
            End If
        Catch ex As Exception
        End Try
        ' Everything from Total onward shares one Try, so a null or missing Total also drops the
        ' frame, the amount in words and the payment text.
        Try
            pagina.AddRightMM(178, ld_totinguri, New Root.Reports.RepString(fuenteTexto, "Total:"))
            pagina.AddRightMM(199, ld_totinguri, New Root.Reports.RepString(fuenteTexto, "$ " + Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("Total")), "standard")))
            ' Frame lines: a 70 mm rule 2 mm under the Total line from x 130, and two sides
            ' anchored there with height ld_totinguri - renglon + 2, so they rise up to renglon.
            pagina.AddMM(130, ld_totinguri + 2, New Root.Reports.RepLineMM(plumaGris, 70, 0))
            pagina.AddMM(130, ld_totinguri + 2, New Root.Reports.RepLineMM(plumaGris, 0, ld_totinguri - renglon + 2))
            pagina.AddMM(200, ld_totinguri + 2, New Root.Reports.RepLineMM(plumaGris, 0, ld_totinguri - renglon + 2))

            ' The words box is anchored at ld_totinguri + 2 and is 14 mm tall, so its title sits 1
            ' mm above the box and the words and payment text fall inside it. The amount in words
            ' is built as in total.
            pagina.AddMM(9, ld_totinguri - 13, New Root.Reports.RepString(fuenteTitulo, "Total en letra:"))
            Dim numero As String = Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("Total")), "standard").ToString
            Dim NumeroITotal = Left(numero, Format(CDec(datosVenta.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
            pagina.AddMM(9, ld_totinguri + 2, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 119, 14))
            pagina.AddMM(10, ld_totinguri - 8, New Root.Reports.RepString(fuenteTexto, conversorLetras.ack(Format(CDec(NumeroITotal), "############0")) + "PESOS " + Right(Format(datosVenta.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) + "/100 M.N."))
            Dim ls_tipo_pago As String = ""
            If datosVenta.Tables("Venta").Rows.Count > 0 Then
                If Not IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("CondPago")) Then
                    If datosVenta.Tables("Venta").Rows(0).Item("CondPago").ToString = "C" Then
                        ls_tipo_pago = "Pago en una sola exhibición"
                    Else
                        ls_tipo_pago = "Pago inicial y parcialidades"
                    End If
                Else
                    ls_tipo_pago = "Pago en una sola exhibición"
                End If
            End If
            pagina.AddMM(10, ld_totinguri, New Root.Reports.RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO " + ls_tipo_pago))
        Catch ex As Exception
        End Try
        totalImpreso = True
        ' Continuing the example from 139 with one retention and one IVA line: Total lands at 147
        ' and 152 is returned.
        TotResguardos = ld_totinguri + 5
    End Function

    ''' <summary>
    ''' Draws the footer from renglon down: fiscal regime, the wrapped original string, the SAT and
    ''' CFDI seals, the UUID with an image beside it, the payment method row and the observations.
    ''' The image is the jpg file that shares the XML's base name; if it cannot be opened, the
    ''' exception reaches imprime and no PDF is saved. pieImpreso is set only when the end is
    ''' reached.
    ''' </summary>
    Private Sub pieCadenaImg(ByVal renglon As Integer)
        Dim ls_cad As String = cadenaOriginal.ToString
        Dim ls_cad2 As String

        renglon = renglon + 3
        Try
            ' A missing regimenfiscal is reported in a message box, but the footer continues.
            ' Table and column names here differ in case from elsewhere; DataSet lookups ignore
            ' case when only one name matches.
            pagina.AddMM(10, renglon, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("emisor").Rows(0).Item("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try
        pagina.AddMM(10, 3 + renglon, New Root.Reports.RepString(fuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))
        Try
            ' Wraps the original string at 90 characters, 3 mm per line including the last, so
            ' renglon ends below it. A 200-character string prints as 90, 90 and 20 characters and
            ' adds 9 mm.
            While ls_cad <> ""
                ls_cad2 = Left(ls_cad, 90)
                pagina.AddMM(10, 6 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad2))
                If ls_cad.Length >= 90 Then
                    ls_cad = Right(ls_cad, ls_cad.Length - 90)
                    renglon = renglon + 3
                Else
                    ls_cad = ""
                    renglon = renglon + 3
                End If
            End While
        Catch

        End Try
        Dim ls_cad3, ls_cad4 As String
        Try
            ' Only the first 90 and last 82 characters of each seal are printed, so a longer seal
            ' has its middle left out. An exception puts an error text on both lines instead.
            ls_cad3 = Left(timbreFiscal.SelloSAT, 90)
            ls_cad4 = Right(timbreFiscal.SelloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            ls_cad3 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            ls_cad4 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try
        pagina.AddMM(10, 7 + renglon, New Root.Reports.RepString(fuenteTexto, "Sello del SAT:"))
        pagina.AddMM(10, 10 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad3))
        pagina.AddMM(10, 13 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad4))
        Try
            ls_cad3 = Left(timbreFiscal.SelloCFD, 90)
            ls_cad4 = Right(timbreFiscal.SelloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            ls_cad3 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            ls_cad4 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try
        pagina.AddMM(10, 16 + renglon, New Root.Reports.RepString(fuenteTexto, "Sello Digital del CFDI:"))
        pagina.AddMM(10, 19 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad3))
        pagina.AddMM(10, 22 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad4))

        ' The image path is the XML path up to its last dot plus jpg, so A1.xml gives A1.jpg.
        ' rutaArchivo still holds the full XML path here, because imprime trims it only after
        ' drawing.
        Dim modu As Long = InStrRev(rutaArchivo, ".")
        Dim imangen As String = Left(rutaArchivo, modu)
        imagen = New FileStream(imangen + "jpg", FileMode.Open)
        imagenesAbiertas.Add(imagen)

        ' The 32 mm square image is right-aligned on x 196, with its lower edge at renglon + 29.
        pagina.AddRightMM(196, 29 + renglon, New Root.Reports.RepImageMM(imagen, 32, 32))

        pagina.AddMM(10, 25 + renglon, New Root.Reports.RepString(fuenteTexto, "Folio Fiscal:"))
        pagina.AddMM(10, 28 + renglon, New Root.Reports.RepString(fuenteTexto, timbreFiscal.UUID.ToString))
        Try
            ' Only the first payment row is used. An empty table, or a null IDFormaPago or
            ' IDVentaFPago, prints Otros with no currency columns. Otherwise the code and name go
            ' at x 10, and the currency, exchange rate and amount go at x 100, 120 and 150.
            If datosVenta.Tables("VentaFPAgo").Rows.Count > 0 Then
                pagina.AddMM(10, 31 + renglon, New Root.Reports.RepString(fuenteTexto, "Metodo de pago"))
                If IsDBNull(datosVenta.Tables("ventafpago").Rows(0).Item("IDFormaPago")) Or IsDBNull(datosVenta.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) Then
                    pagina.AddMM(10, 34 + renglon, New Root.Reports.RepString(fuenteTexto, "Otros"))
                Else
                    pagina.AddMM(10, 34 + renglon, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("ventafpago").Rows(0).Item("codigo") & " " & datosVenta.Tables("ventafpago").Rows(0).Item("FormaPago")))
                    pagina.AddMM(100, 31 + renglon, New Root.Reports.RepString(fuenteTexto, "Moneda"))
                    pagina.AddMM(100, 34 + renglon, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datosVenta.Tables("ventafpago").Rows(0).Item("Moneda")), "", datosVenta.Tables("ventafpago").Rows(0).Item("Moneda"))))

                    pagina.AddMM(120, 31 + renglon, New Root.Reports.RepString(fuenteTexto, "Tipo de cambio"))
                    pagina.AddMM(120, 34 + renglon, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datosVenta.Tables("ventafpago").Rows(0).Item("tipocambio")), "", Format(datosVenta.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))

                    pagina.AddMM(150, 31 + renglon, New Root.Reports.RepString(fuenteTexto, "Importe"))
                    pagina.AddMM(150, 34 + renglon, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datosVenta.Tables("ventafpago").Rows(0).Item("importe")), "", Format(datosVenta.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
                End If
            Else
                pagina.AddMM(10, 31 + renglon, New Root.Reports.RepString(fuenteTexto, "Metodo de pago"))
                pagina.AddMM(10, 34 + renglon, New Root.Reports.RepString(fuenteTexto, "Otros"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " + ex.Message())
        End Try


        Dim ls_Observaciones As String = ""
        Dim ls_cad12 As String
        Dim li_renglon As Integer = 0
        Dim li_numc3 As Integer = 120

        Try
            If Not (datosVenta.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("Observaciones"))) Then
                pagina.AddMM(10, 36 + renglon, New Root.Reports.RepString(fuenteTexto, "Observaciones"))
                ls_Observaciones = datosVenta.Tables("Venta").Rows(0).Item("Observaciones")

                ls_cad12 = Left(ls_Observaciones, li_numc3)
                pagina.AddMM(10, 39 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad12))
                ls_Observaciones = Right(ls_Observaciones, ls_Observaciones.Length - li_numc3)
                If ls_Observaciones.Length >= li_numc3 Then
                    ls_cad12 = Left(ls_Observaciones, li_numc3)
                    pagina.AddMM(10, 42 + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad12))
                    ls_Observaciones = Right(ls_Observaciones, ls_Observaciones.Length - li_numc3)
                    While ls_Observaciones.Length >= li_numc3
                        li_renglon = li_renglon + 3
                        ls_cad12 = Left(ls_Observaciones, li_numc3)
                        pagina.AddMM(10, 42 + li_renglon + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad12))
                        ls_Observaciones = Right(ls_Observaciones, ls_Observaciones.Length - li_numc3)
                    End While
                    li_renglon = li_renglon + 3
                    ls_cad12 = Left(ls_Observaciones, li_numc3)
                    pagina.AddMM(10, 42 + li_renglon + renglon, New Root.Reports.RepString(fuenteTexto, ls_cad12))
                ElseIf ls_Observaciones <> "" Then
                    pagina.AddMM(10, 42 + renglon, New Root.Reports.RepString(fuenteTexto, ls_Observaciones))
                End If
            End If
        Catch ex As Exception

        End Try

        ' Set last, so impri and its nested calls draw the footer only once per document.
        pieImpreso = True
    End Sub

    ''' <summary>
    ''' Estimates a concept's printed height in lines for the page-break check in conceptos,
    ''' wrapping at 75 characters for Descripcion and 100 per CRLF-separated segment of
    ''' Descripcion2. It counts every chunk, always reads Descripcion2 from character 1, and does
    ''' not count empty segments. For a 160-character Descripcion and a Descripcion2 of "AB" CRLF
    ''' "CD" it returns 3 + 2 = 5. Any error shows a message and returns 0.
    ''' </summary>
    Private Function descripcionCalculo(ByVal indice As Integer) As Integer
        Dim ls_descripcion As String = ""
        Dim ls_descripcion1 As String
        Dim li_ren As Integer = 0
        Try
            ls_descripcion = datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion").ToString
            While ls_descripcion <> ""
                ls_descripcion1 = Left(ls_descripcion, anchoDescripcion)
                li_ren = li_ren + 1

                If ls_descripcion.Length >= anchoDescripcion Then
                    ls_descripcion = Right(ls_descripcion, ls_descripcion.Length - anchoDescripcion)

                Else
                    ls_descripcion = ""

                End If
            End While
            If Not datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2").ToString = "" Then

                Dim li_Pos As Integer
                Dim li_posicionDesc As Integer
                Dim ls_cadena As String = vbNewLine
                For li_Pos = 1 To Len(datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"))
                    li_posicionDesc = -1

                    li_posicionDesc = InStr(li_Pos, datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"), ls_cadena)
                    If li_posicionDesc > 0 Then
                        ls_descripcion = Mid(datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"), li_Pos, li_posicionDesc - li_Pos)
                        While ls_descripcion <> ""
                            ls_descripcion1 = Left(ls_descripcion, anchoDescripcion + 25)
                            li_ren = li_ren + 1
                            If ls_descripcion.Length >= anchoDescripcion + 25 Then
                                ls_descripcion = Right(ls_descripcion, ls_descripcion.Length - anchoDescripcion - 25)

                            Else
                                ls_descripcion = ""

                            End If
                        End While
                        ' As in conceptos, the For step adds 1 more, so the next segment starts
                        ' just past CR LF.
                        li_Pos = li_posicionDesc + 1
                    Else
                        ls_descripcion = Mid(datosVenta.Tables("Conceptos").Rows(indice).Item("Descripcion2"), li_Pos)
                        While ls_descripcion <> ""
                            ls_descripcion1 = Left(ls_descripcion, anchoDescripcion + 25)
                            li_ren = li_ren + 1
                            If ls_descripcion.Length >= anchoDescripcion + 25 Then
                                ls_descripcion = Right(ls_descripcion, ls_descripcion.Length - anchoDescripcion - 25)

                            Else
                                ls_descripcion = ""

                            End If
                        End While
                        Exit For
                    End If

                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        End Try
        Return li_ren

    End Function
    ''' <summary>
    ''' Variant of encabezado used when CondPago is D. It draws the same emisor, stamp and recipient
    ''' blocks, with series and folio moved left to make room for the original invoice's series and
    ''' number from FacturaOriginal. Titles and text start at 1.3 mm. fuenteTexto returns to 1.5 mm
    ''' after the top row, but fuenteTitulo only after the SAT certificate title, so the emisor and
    ''' date titles come out smaller than in encabezado.
    ''' </summary>
    Public Sub EncabezadoDotCom()
        Dim sb2 As New StringBuilder("")
        fuenteTitulo.rSizeMM = 1.3
        fuenteTexto.rSizeMM = 1.3
        'Serie y folio
        pagina.AddRightMM(95, 12, New Root.Reports.RepString(fuenteTitulo, "Serie"))
        Try
            pagina.AddRightMM(95, 16, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Serie))
        Catch ex As Exception

        End Try

        pagina.AddRightMM(103, 12, New Root.Reports.RepString(fuenteTitulo, "Folio"))
        pagina.AddRightMM(103, 16, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Folio))
        ' The Original labels are drawn first, so they appear even when FacturaOriginal is
        ' missing. The values print only when they are non-null and non-empty.
        Try
            pagina.AddRightMM(125, 12, New Root.Reports.RepString(fuenteTitulo, "Serie Original"))
            pagina.AddRightMM(145, 12, New Root.Reports.RepString(fuenteTitulo, "Folio Original"))
            If datosVenta.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(datosVenta.Tables("FacturaOriginal").Rows(0).Item("Serie")) AndAlso datosVenta.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                    pagina.AddRightMM(125, 16, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString))
                End If
                If Not IsDBNull(datosVenta.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) AndAlso datosVenta.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                    pagina.AddRightMM(145, 16, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                End If
            End If
        Catch ex As Exception
        End Try
        fuenteTexto.rSizeMM = 1.5
        pagina.AddRightMM(200, 12, New Root.Reports.RepString(fuenteTitulo, "No. de Serie del Certificado:"))
        pagina.AddRightMM(200, 16, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.NoCertificado))

        pagina.AddMM(10, 12, New Root.Reports.RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        ' Only the disclaimer uses the smaller size; it is set back so that the name and RFC lines
        ' keep 1.5 mm.
        fuenteEmisor.rSizeMM = 1.3
        pagina.AddMM(10, 16, New Root.Reports.RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))
        fuenteEmisor.rSizeMM = 1.5

        pagina.AddMM(10, 21, New Root.Reports.RepString(fuenteTitulo, "EMISOR"))
        ' The title moves to x 100, while the place-of-issue address below stays at x 120.
        pagina.AddMM(100, 21, New Root.Reports.RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))
        pagina.AddMM(9, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 155, 33))
        'datos del emisor
        pagina.AddMM(165, 30, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddMM(166, 21, New Root.Reports.RepString(fuenteTitulo, "Fecha de Expedición"))
        Dim valor As String
        Try
            fuenteTexto.rSizeMM = 3
            pagina.AddMM(39, 27, New Root.Reports.RepString(fuenteTexto, datosVenta.Tables("Emisor").Rows(0).Item("NombreComercial")))
            fuenteTexto.rSizeMM = 1.5
        Catch ex As Exception
            fuenteTexto.rSizeMM = 1.5
        End Try
        If Not imagen Is Nothing Then
            Try
                pagina.AddMM(10, 48, New Root.Reports.RepImageMM(imagen, 26, 25))
            Catch
            End Try
        End If
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("Calle").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" No. " + datosVenta.Tables("Emisor").Rows(0).Item("NoExt").ToString + ".")
        Catch ex As Exception
            sb2.Append(".")
        End Try
        Try
            sb2.Append(" Interior " + datosVenta.Tables("Emisor").Rows(0).Item("NoInt").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" Col. " + datosVenta.Tables("Emisor").Rows(0).Item("Colonia").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" C.P. " + datosVenta.Tables("Emisor").Rows(0).Item("CP").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(120, 30, New Root.Reports.RepString(fuenteChica, sb2.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("Poblacion").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Mpio.: " + datosVenta.Tables("Emisor").Rows(0).Item("Municipio").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Edo.: " + datosVenta.Tables("Emisor").Rows(0).Item("Estado").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("Pais").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(120, 32, New Root.Reports.RepString(fuenteChica, sb2.ToString))
        pagina.AddMM(39, 32, New Root.Reports.RepString(fuenteEmisor, Mid(comprobanteCfdi.Emisor.Nombre.ToString, 1, 34)))
        pagina.AddMM(39, 35, New Root.Reports.RepString(fuenteEmisor, Mid(comprobanteCfdi.Emisor.Nombre.ToString, 35, comprobanteCfdi.Emisor.Nombre.ToString.Length)))
        pagina.AddMM(39, 39, New Root.Reports.RepString(fuenteEmisor, comprobanteCfdi.Emisor.Rfc.ToString))
        sb2 = New StringBuilder("")
        sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("eCalle").ToString)
        Try
            sb2.Append(" No. " + datosVenta.Tables("Emisor").Rows(0).Item("eNoExt").ToString + ".")
        Catch ex As Exception
            sb2.Append(".")
        End Try
        Try
            sb2.Append(" Interior " + datosVenta.Tables("Emisor").Rows(0).Item("eNoInt").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" Col. " + datosVenta.Tables("Emisor").Rows(0).Item("eColonia").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(" C.P. " + datosVenta.Tables("Emisor").Rows(0).Item("eCP").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 50, New Root.Reports.RepString(fuenteTexto, sb2.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("ePoblacion").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Mpio.: " + datosVenta.Tables("Emisor").Rows(0).Item("eMunicipio").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Edo.: " + datosVenta.Tables("Emisor").Rows(0).Item("eEstado").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(datosVenta.Tables("Emisor").Rows(0).Item("ePais").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 54, New Root.Reports.RepString(fuenteTexto, sb2.ToString))

        pagina.AddCB_MM(182.5, 27, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Fecha))
        pagina.AddMM(166, 34, New Root.Reports.RepString(fuenteTitulo, "Fecha de Certificación"))
        pagina.AddMM(165, 43, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))

        valor = Format(timbreFiscal.FechaTimbrado, "yyyy-MM-dd") + " " + Format(timbreFiscal.FechaTimbrado, "HH:mm:ss")
        pagina.AddCB_MM(182.5, 40, New Root.Reports.RepString(fuenteTexto, valor))
        pagina.AddMM(166, 46, New Root.Reports.RepString(fuenteTitulo, "No. Serie Certificado SAT"))
        ' Restores the title size set at the top of this method, so RECEPTOR and the concept and
        ' totals titles use 1.5 mm.
        fuenteTitulo.rSizeMM = 1.5
        pagina.AddMM(165, 55, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 35, 8))
        pagina.AddCB_MM(182.5, 52, New Root.Reports.RepString(fuenteTexto, timbreFiscal.NoCertificadoSAT.ToString))
        Try
            ' Same outcome as in encabezado: a null value or C prints Contado., anything else
            ' prints Credito., and any error leaves the text out.
            If IsDBNull(datosVenta.Tables("Venta").Rows(0).Item("CondPago")) Then
                pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteTexto, "Contado."))
            Else
                If datosVenta.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                    pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteTexto, "Contado."))
                Else
                    pagina.AddRightMM(163.5, 54, New Root.Reports.RepString(fuenteTexto, "Credito."))
                End If
            End If

        Catch
        End Try
        pagina.AddMM(10, 60, New Root.Reports.RepString(fuenteTitulo, "RECEPTOR"))
        pagina.AddMM(9, 85, New Root.Reports.RepRectMM(plumaGris, brochaBlanca, 191, 23))
        pagina.AddMM(10, 66, New Root.Reports.RepString(fuenteTexto, Mid(comprobanteCfdi.Receptor.Nombre, 1, 105)))
        pagina.AddMM(10, 69, New Root.Reports.RepString(fuenteTexto, Mid(comprobanteCfdi.Receptor.Nombre, 106)))
        pagina.AddMM(10, 72, New Root.Reports.RepString(fuenteTexto, comprobanteCfdi.Receptor.Rfc.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Venta").Rows(0).Item("Calle").ToString + " ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("No. " + datosVenta.Tables("Venta").Rows(0).Item("NoExt").ToString + ". ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Interior " + datosVenta.Tables("Venta").Rows(0).Item("NoInt").ToString + ". ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Col. " + datosVenta.Tables("Venta").Rows(0).Item("Colonia").ToString + ". ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("C.P. " + datosVenta.Tables("Venta").Rows(0).Item("CP").ToString + ".")
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 75, New Root.Reports.RepString(fuenteTexto, sb2.ToString))
        sb2 = New StringBuilder("")
        Try
            sb2.Append(datosVenta.Tables("Venta").Rows(0).Item("Poblacion").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Mpio.: " + datosVenta.Tables("Venta").Rows(0).Item("Municipio").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append("Edo.: " + datosVenta.Tables("Venta").Rows(0).Item("Estado").ToString + ", ")
        Catch ex As Exception
            sb2.Append("")
        End Try
        Try
            sb2.Append(datosVenta.Tables("Venta").Rows(0).Item("Pais").ToString)
        Catch ex As Exception
            sb2.Append("")
        End Try
        pagina.AddMM(10, 78, New Root.Reports.RepString(fuenteTexto, sb2.ToString))
    End Sub
End Module
End Namespace
