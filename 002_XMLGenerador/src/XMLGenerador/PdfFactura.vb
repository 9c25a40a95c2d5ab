' Turns a stamped CFDI XML file into a PDF using Root.Reports. GenerarPdf deserializes the XML
' into factura and keeps the DataSet, the stamp and the original chain in module fields. It then
' calls GenerarPagina, saves the report beside the XML and opens it. GenerarPagina draws one page:
' the logo, then an invoice or credit-note header chosen by Venta.CondPago, then the concept
' table, which calls GenerarPagina again for every further page before it returns. The totals and
' the footer go on the first page to reach them, guarded by totalesAgregados and pieAgregado, so
' they land on the last concept page, or the footer moves to an extra page past 240 mm. Every
' method shares pagina, the fonts and these flags, so within one GenerarPdf run the calls must
' follow this order.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Root.Reports
Imports XMLGenerador.cfdv32

Namespace XMLGenerador
Module PdfFactura

    ''' <summary>
    ''' The page that every drawing method writes to. GenerarPagina replaces it, so after a nested
    ''' GenerarPagina returns, pagina refers to the newest page, not the one the caller began.
    ''' </summary>
    Private pagina As Page
    ''' <summary>
    ''' Opened on the XML path in GenerarPdf and closed in the Finally after deserialization.
    ''' </summary>
    Friend lectorXml As StreamReader

    ''' <summary>
    ''' Collects all pages. GenerarPdf replaces it on each run and saves it only after every page is
    ''' built.
    ''' </summary>
    Dim reporte As Report = New Root.Reports.Report(New Root.Reports.PdfFormatter)
    ''' <summary>
    ''' rutaArchivo holds the XML path until the pages are built, and is then cut to its base ending
    ''' in a dot. The two flags stop the totals and the footer from being drawn again as the
    ''' recursive page calls unwind.
    ''' </summary>
    Dim rutaArchivo As String, pieAgregado As Boolean = False, totalesAgregados As Boolean = False
    ''' <summary>
    ''' Characters per printed row of Descripcion. Descripcion2 rows use this value plus 25, which
    ''' gives 100.
    ''' </summary>
    Dim anchoDescripcion As Integer = 75
    ''' <summary>
    ''' Vertical offset in mm, counted from the first concept row at 98 mm. Once a concept pushes
    ''' the offset past this value, the table moves to a new page.
    ''' </summary>
    Dim limiteConceptos As Integer = 75
    ''' <summary>
    ''' Replaced from the cadena argument on each run. ImprimirPie wraps it into 90-character rows.
    ''' </summary>
    Friend cadenaOriginal As StringBuilder = New StringBuilder("")
    ''' <summary>
    ''' Read by table name: row 0 of Venta and Emisor for the header and totals, and Conceptos rows
    ''' by the same index as factura.Conceptos.
    ''' </summary>
    Dim datos As DataSet
    Dim bandera As Boolean
    ''' <summary>
    ''' Source of FechaTimbrado, noCertificadoSAT, selloSAT, selloCFD and UUID on the page.
    ''' </summary>
    Dim timbre As XMLGenerador.TimbreFiscalDigital

    Private conversorLetras As XMLGenerador.Letras = New XMLGenerador.Letras()
    ''' <summary>
    ''' Replaced by the deserialized XML on each run. Its Conceptos length bounds the concept loop.
    ''' </summary>
    Public factura As Comprobante = New Comprobante()

    ''' <summary>
    ''' archivoImagen holds the image stream opened last, either a logo or the footer image.
    ''' imagenesAbiertas collects each logo stream so GenerarPdf can close them all after saving.
    ''' </summary>
    Private archivoImagen As System.IO.FileStream
    Private imagenesAbiertas As New System.Collections.Generic.List(Of System.IO.FileStream)
    ''' <summary>
    ''' Copied from retencionesLocales. It selects ImprimirTotalesRetenciones instead of
    ''' ImprimirTotales.
    ''' </summary>
    Private conRetenciones As Boolean

    ''' <summary>
    ''' Every font is Courier built on this one definition, with sizes in millimetres. The drawing
    ''' methods change rSizeMM on the shared fuenteNormal, fuenteTitulo and fuenteEmisor and set it
    ''' back to 1.5 afterwards.
    ''' </summary>
    Private fuenteBase As Root.Reports.FontDef = New Root.Reports.FontDef(reporte, Root.Reports.FontDef.StandardFont.Courier)
    Private fuenteEmisor As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
    Private fuenteNormal As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
    Private fuenteTitulo As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.DarkBlue)
    Private fuenteRoja As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Red)
    Private fuenteChica As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 0.75, Color.Black)
    Private fuenteMediana As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuenteBase, 1, Color.Black)
    ''' <summary>
    ''' The white fill and the 0.2 mm grey outline are used for every box and rule on the page.
    ''' </summary>
    Private brochaBlanca As Root.Reports.BrushProp = New Root.Reports.BrushProp(reporte, Color.White)
    Private plumaGris As Root.Reports.PenProp = New Root.Reports.PenProp(reporte, 0.2, Color.Gray)

    ''' <summary>
    ''' Builds and opens the PDF for one stamped document; an error on a page is shown instead, and
    ''' no PDF is saved. archivo is the XML path; the PDF and QR image share its base name. cadena
    ''' is printed as the original chain. datosVenta must supply the Venta, Emisor and Conceptos
    ''' tables, and the footer also reads VentaFPago. retencionesLocales selects the totals layout.
    ''' </summary>
    Public Sub GenerarPdf(ByVal archivo As String, ByVal cadena As String, ByVal datosVenta As DataSet, ByVal timbreFiscal As XMLGenerador.TimbreFiscalDigital, ByVal retencionesLocales As Boolean)
        ' Each run starts a new Report, so the fonts, pen and brush tied to it are created again.
        reporte = New Root.Reports.Report(New Root.Reports.PdfFormatter)
        fuenteBase = New Root.Reports.FontDef(reporte, Root.Reports.FontDef.StandardFont.Courier)
        fuenteEmisor = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
        fuenteNormal = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Black)
        fuenteTitulo = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.DarkBlue)
        fuenteRoja = New Root.Reports.FontPropMM(fuenteBase, 1.5, Color.Red)
        fuenteChica = New Root.Reports.FontPropMM(fuenteBase, 0.75, Color.Black)
        fuenteMediana = New Root.Reports.FontPropMM(fuenteBase, 1, Color.Black)
        brochaBlanca = New Root.Reports.BrushProp(reporte, Color.White)
        plumaGris = New Root.Reports.PenProp(reporte, 0.2, Color.Gray)
        ' These flags live in the module and keep their values between runs. If they were still
        ' True from an earlier call, this run would skip the totals and the footer.
        pieAgregado = False
        totalesAgregados = False
        ' An error in this block is only shown. timbre and datos are assigned after the reader is
        ' opened, so if the open fails they keep whatever the previous run left.
        Try
            conRetenciones = retencionesLocales
            rutaArchivo = archivo 'nombre del archivo para guardarlo
            cadenaOriginal = New StringBuilder(cadena)
            lectorXml = New System.IO.StreamReader(rutaArchivo) 'Copiamos la info para serializarla

            timbre = timbreFiscal
            datos = datosVenta 'La copiamos al DataSet

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Try
            ' Deserializing replaces factura with a new Comprobante. On failure the Sub returns
            ' before any page exists, so no logo stream has been opened yet.
            Dim serializador As New XmlSerializer(factura.GetType)
            factura = serializador.Deserialize(lectorXml)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            If lectorXml IsNot Nothing Then lectorXml.Close()
        End Try

        Try
            ' Page 1 starts at concept 0, is not a continuation, and reads Descripcion2 from its
            ' first character. Every later page is built inside this call.
            GenerarPagina(0, False, 1)
            ' Keeps the path up to and including its last dot. factura.xml becomes factura., so
            ' the PDF is written as factura.pdf beside it.
            Dim punto As Long = InStrRev(rutaArchivo, ".")
            rutaArchivo = Left(rutaArchivo, punto)
            If File.Exists(rutaArchivo & "pdf") Then File.Delete(rutaArchivo & "pdf")
            reporte.Save(rutaArchivo & "pdf")
            ' ViewPDF runs only after Save has completed without an exception.
            Root.Reports.RT.ViewPDF(rutaArchivo & "pdf")
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

        ' The streams are closed only after Save and ViewPDF. archivoImagen is closed on its own
        ' because the footer image stream is kept there and is not added to imagenesAbiertas.
        If Not archivoImagen Is Nothing Then archivoImagen.Close()
        For Each flujo As System.IO.FileStream In imagenesAbiertas
            flujo.Close()
        Next
        imagenesAbiertas.Clear()
    End Sub

    ''' <summary>
    ''' Builds one page and, through ImprimirConceptos, every page after it. inicio is the first
    ''' concept index, or -1 for a page without concepts. continuacion says the concept at inicio
    ''' was cut on the page before, and posicion is where its Descripcion2 resumes.
    ''' </summary>
    Private Sub GenerarPagina(ByVal inicio As Integer, ByVal continuacion As Boolean, ByVal posicion As Integer)
        Dim y As Integer = 0

        Try
            pagina = New Root.Reports.Page(reporte)

            ' Each page opens the logo again and adds its own stream to imagenesAbiertas. The
            ' Boolean result is not checked; the headers test archivoImagen instead.
            CargarLogo()

            ' A DBNull CondPago gives the invoice header, and only the value D gives the
            ' credit-note header.
            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                EncabezadoFactura()
            Else
                If datos.Tables("Venta").Rows(0).Item("CondPago") = "D" Then
                    EncabezadoNotaCredito()
                Else
                    EncabezadoFactura()
                End If
            End If

            ' Later pages are built inside ImprimirConceptos before it returns. The deepest page
            ' therefore reaches the totals and footer first, and each earlier page finds both
            ' flags already set.
            y = ImprimirConceptos(inicio, continuacion, posicion)
            ' Example: a table that ends at 105 mm puts the totals there. ImprimirTotales returns
            ' at least 132, which is under 240, so the footer follows on the same page.
            If y > 0 Then
                If conRetenciones Then
                    If Not totalesAgregados Then y = ImprimirTotalesRetenciones(y)
                Else
                    If Not totalesAgregados Then y = ImprimirTotales(y)
                End If
                ' When the totals end past 240 mm, the footer goes on a fresh page. inicio -1
                ' draws the headers and an empty concept box, and totalesAgregados stops the
                ' totals from repeating.
                If y > 240 Then
                    GenerarPagina(-1, False, 1)
                    Exit Sub
                End If
                If pieAgregado = False Then ImprimirPie(y)
            End If

        Catch ex As Exception
            ' Rethrown unchanged, so the handler around page building in GenerarPdf receives it.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens logo.jpg from the application folder. If it is not there, it first copies the parent
    ''' folder's logo.jpg, or failing that the parent's logo.bmp, into the application folder under
    ''' the name logo.jpg. Any exception returns False and leaves archivoImagen holding its previous
    ''' stream.
    ''' </summary>
    Private Function CargarLogo() As Boolean
        Dim carpeta As String = My.Application.Info.DirectoryPath.ToString
        Try
            If System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg") Then
                archivoImagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", IO.FileMode.Open, IO.FileAccess.Read)
            Else
                ' Cuts the folder path after its last backslash, so C:\app\bin becomes C:\app\,
                ' the parent folder.
                carpeta = Mid(carpeta, 1, InStrRev(carpeta, "\"))
                If System.IO.File.Exists(carpeta + "\logo.jpg") Then
                    System.IO.File.Copy(carpeta + "\logo.jpg", My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    ' Spins until the copied file is visible before opening it.
                    Do While Not (System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg"))
                    Loop
                    archivoImagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", IO.FileMode.Open)
                Else
                    System.IO.File.Copy(carpeta + "\logo.bmp", My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    Do While Not (System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg"))
                    Loop
                    archivoImagen = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", IO.FileMode.Open)
                End If
            End If
            ' The stream is recorded so GenerarPdf can close it after saving.
            imagenesAbiertas.Add(archivoImagen)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the invoice header. Serie, folio and certificate number go along the top; the issuer
    ''' block holds the logo, trade name, name, RFC and fiscal address; then come the place of
    ''' issue, the issue and stamp dates, the SAT certificate number, the payment condition and the
    ''' receiver block. Each optional address part is in its own Try, so a missing part is left out
    ''' and the rest still prints.
    ''' </summary>
    Public Sub EncabezadoFactura()
        Dim c As StringBuilder = New StringBuilder("")

        'Serie y Folio
        pagina.AddRightMM(130, 12, New RepString(fuenteTitulo, "Serie"))
        pagina.AddRightMM(130, 16, New RepString(fuenteNormal, factura.serie))
        pagina.AddRightMM(150, 12, New RepString(fuenteTitulo, "Folio"))
        pagina.AddRightMM(150, 16, New RepString(fuenteNormal, factura.folio))

        'Numero de Serie del Certificado
        pagina.AddRightMM(200, 12, New RepString(fuenteTitulo, "No. de Serie del Certificado:"))
        pagina.AddRightMM(200, 16, New RepString(fuenteNormal, factura.noCertificado))

        'COMPROBANTE FISCAL DIGITAL

        pagina.AddMM(10, 12, New RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        pagina.AddMM(10, 16, New RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))

        'Cuadros de fechas
        pagina.AddMM(10, 21, New RepString(fuenteTitulo, "EMISOR"))
        pagina.AddMM(120, 21, New RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))

        pagina.AddMM(9, 55, New RepRectMM(plumaGris, brochaBlanca, 155, 33)) 'Recuadro completo
        pagina.AddMM(165, 30, New RepRectMM(plumaGris, brochaBlanca, 35, 8)) 'Recuadro fecha expedicion

        pagina.AddMM(166, 21, New RepString(fuenteTitulo, "Fecha de Expedición"))

        Dim fecha As String
        Try
            ' The trade name is drawn at 3 mm, and the size goes back to 1.5 on both the success
            ' and the error path, so later rows keep the normal size.
            fuenteNormal.rSizeMM = 3
            pagina.AddMM(39, 27, New RepString(fuenteNormal, CStr(datos.Tables("Emisor").Rows(0).Item("NombreComercial"))))
            fuenteNormal.rSizeMM = 1.5
        Catch ex As Exception
            fuenteNormal.rSizeMM = 1.5
        End Try

        If Not archivoImagen Is Nothing Then
            Try
                pagina.AddMM(10, 48, New RepImageMM(archivoImagen, 26, 25))
            Catch ex As Exception
            End Try
        End If

        ' Joins the ExpedidoEn parts into one row. A missing part throws on ToString and adds
        ' nothing, except noExterior, whose handler still appends the period.
        Try
            c.Append(factura.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" No. " & factura.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch ex As Exception
            c.Append(".")
        End Try

        Try
            c.Append(" Interior " & factura.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append(" Col. " & factura.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append(" C.P. " & factura.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        ' The place of issue uses fuenteChica, 0.75 mm, in two rows at 30 and 32 mm.
        pagina.AddMM(120, 30, New RepString(fuenteChica, c.ToString))

        c = New StringBuilder("")

        Try
            c.Append(factura.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Mpio.: " & factura.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append("Edo.: " & factura.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(factura.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(120, 32, New RepString(fuenteChica, c.ToString))

        ' The issuer name is split after character 34, so a 40-character name prints as 34
        ' characters and then 6.
        pagina.AddMM(39, 32, New RepString(fuenteEmisor, Mid(factura.Emisor.nombre.ToString, 1, 34)))
        pagina.AddMM(39, 35, New RepString(fuenteEmisor, Mid(factura.Emisor.nombre.ToString, 35, factura.Emisor.nombre.ToString.Length)))
        pagina.AddMM(39, 39, New RepString(fuenteEmisor, factura.Emisor.rfc.ToString))

        c = New StringBuilder("")
        ' DomicilioFiscal.calle is read outside any Try. A missing value throws out of the header,
        ' and through GenerarPagina no PDF is saved.
        c.Append(factura.Emisor.DomicilioFiscal.calle.ToString)
        Try
            c.Append(" No. " & factura.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception
            c.Append(".")
        End Try
        Try
            c.Append(" Interior " & factura.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" Col. " & factura.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" C.P. " & factura.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        pagina.AddMM(10, 50, New RepString(fuenteNormal, c.ToString))

        c = New StringBuilder("")
        Try
            c.Append(factura.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Mpio.: " & factura.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Edo.: " & factura.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(factura.Emisor.DomicilioFiscal.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try
        pagina.AddMM(10, 54, New RepString(fuenteNormal, c.ToString))

        'Fecha de Expedicion 
        pagina.AddCB_MM(182.5, 27, New RepString(fuenteNormal, factura.fecha))

        'Fecha de Certificacion 
        pagina.AddMM(166, 34, New RepString(fuenteTitulo, "Fecha de Certificación"))
        pagina.AddMM(165, 43, New RepRectMM(plumaGris, brochaBlanca, 35, 8))
        ' The stamp date is shown as yyyy-MM-dd HH:mm:ss and centred in its box at x 182.5.
        fecha = Format(timbre.FechaTimbrado, "yyyy-MM-dd") + " " + Format(timbre.FechaTimbrado, "HH:mm:ss")
        pagina.AddCB_MM(182.5, 40, New RepString(fuenteNormal, fecha))
        ' This label is drawn at 1.3 mm, and the title size is restored right after.
        fuenteTitulo.rSizeMM = 1.3
        pagina.AddMM(166, 46, New RepString(fuenteTitulo, "No. Serie Certificado SAT"))
        fuenteTitulo.rSizeMM = 1.5
        pagina.AddMM(165, 55, New RepRectMM(plumaGris, brochaBlanca, 35, 8))

        pagina.AddCB_MM(182.5, 52, New RepString(fuenteNormal, timbre.noCertificadoSAT.ToString))

        ' DBNull or C prints Contado., and any other value prints Credito.. An exception leaves
        ' the slot empty.
        Try
            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                pagina.AddRightMM(163.5, 54, New RepString(fuenteNormal, "Contado."))
            Else
                If datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                    pagina.AddRightMM(163.5, 54, New RepString(fuenteNormal, "Contado."))
                Else
                    pagina.AddRightMM(163.5, 54, New RepString(fuenteNormal, "Credito."))
                End If
            End If
        Catch ex As Exception
        End Try

        'Aqui inicio del cliente
        pagina.AddMM(10, 60, New RepString(fuenteTitulo, "RECEPTOR"))
        pagina.AddMM(9, 85, New RepRectMM(plumaGris, brochaBlanca, 191, 23))
        ' The receiver name is split after character 105 into two rows at 66 and 69 mm.
        pagina.AddMM(10, 66, New RepString(fuenteNormal, Mid(factura.Receptor.nombre, 1, 105)))
        pagina.AddMM(10, 69, New RepString(fuenteNormal, Mid(factura.Receptor.nombre, 106, Len(factura.Receptor.nombre))))
        ' rfc is read outside any Try, so a missing receiver RFC throws out of the header.
        pagina.AddMM(10, 72, New RepString(fuenteNormal, factura.Receptor.rfc.ToString))

        c = New StringBuilder("")
        Try
            c.Append(factura.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("No. " & factura.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Interior " & factura.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Col. " & factura.Receptor.Domicilio.colonia.ToString & ". ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("C.P. " & factura.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(10, 75, New RepString(fuenteNormal, c.ToString))

        c = New StringBuilder("")
        Try
            c.Append(factura.Receptor.Domicilio.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Mpio.: " & factura.Receptor.Domicilio.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Edo.: " & factura.Receptor.Domicilio.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(factura.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(10, 78, New RepString(fuenteNormal, c.ToString))
    End Sub

    ''' <summary>
    ''' Draws the concept table starting at concept indice and returns the y in mm just below it,
    ''' where the totals begin. Code, quantity, unit, unit price and amount share a concept's first
    ''' row, Descripcion wraps beside them, and Descripcion2 follows at full width, split on CR LF.
    ''' When the offset passes limiteConceptos, this function builds the next page through
    ''' GenerarPagina and then reports 93.
    ''' </summary>
    Public Function ImprimirConceptos(ByVal indice As Integer, ByVal continuacion As Boolean, ByVal posicion As Integer) As Integer

        Dim desplazamiento As Integer = 0, lineas As Integer = 0, texto As String = "", linea As String = "", siguiente As Integer, otraPagina As Boolean = False

        'CONCEPTOS
        pagina.AddMM(10, 90, New RepString(fuenteTitulo, "Conceptos"))
        pagina.AddMM(9, 91, New RepLineMM(plumaGris, 191, 0))

        pagina.AddRightMM(20, 95, New RepString(fuenteNormal, "Cod."))
        pagina.AddRightMM(30, 95, New RepString(fuenteNormal, "Cant."))
        pagina.AddRightMM(48, 95, New RepString(fuenteNormal, "U. Medida"))
        pagina.AddMM(50, 95, New RepString(fuenteNormal, "Descripción"))
        pagina.AddRightMM(199, 95, New RepString(fuenteNormal, "Importe"))
        pagina.AddRightMM(180, 95, New RepString(fuenteNormal, "P.U."))

        'Recorremos el total de los conceptos
        If indice > -1 Then
            ' The loop is bounded by the XML concept count but reads the Conceptos table at the
            ' same index. Table row i must therefore describe concept i.
            Do While Not (indice > factura.Conceptos.Length - 1 Or desplazamiento > limiteConceptos)
                lineas = ContarLineas(indice)
                ' ContarLineas returns 0 when a concept's text cannot be read. That stops the
                ' table at this concept, and no further page is built afterwards.
                If lineas = 0 Then Exit Do

                ' Each column has its own size: code at 1 mm, quantity and unit at 1.2 mm, prices
                ' at 1.3 mm. The size then returns to 1.5 for the descriptions.
                fuenteNormal.rSizeMM = 1
                pagina.AddRightMM(18, 98 + desplazamiento, New RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("Conceptos").Rows(indice).Item("Codigo")), "", datos.Tables("Conceptos").Rows(indice).Item("Codigo")))))
                fuenteNormal.rSizeMM = 1.2
                pagina.AddRightMM(32, 98 + desplazamiento, New RepString(fuenteNormal, CStr(datos.Tables("Conceptos").Rows(indice).Item("Cantidad"))))
                ' A DBNull unit prints Pieza; any other unit is cut to 10 characters.
                pagina.AddRightMM(48, 98 + desplazamiento, New RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("Conceptos").Rows(indice).Item("Unidad")), "Pieza", Mid(CStr(datos.Tables("Conceptos").Rows(indice).Item("Unidad")), 1, 10)))))
                fuenteNormal.rSizeMM = 1.3
                ' The standard format adds group separators and two decimals.
                pagina.AddRightMM(180, 98 + desplazamiento, New RepString(fuenteNormal, Format(CDec(datos.Tables("Conceptos").Rows(indice).Item("PrecioU")), "standard")))
                pagina.AddRightMM(199, 98 + desplazamiento, New RepString(fuenteNormal, Format(CDec(datos.Tables("Conceptos").Rows(indice).Item("Importe")), "standard")))
                fuenteNormal.rSizeMM = 1.5

                ' On a continuation page, the first row repeats the concept's code, quantity, unit
                ' and prices but leaves out Descripcion, which the page before already printed.
                If Not continuacion Then
                    texto = CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion"))

                    ' Wraps at 75 characters, adding 3 mm per extra row. A 160-character text
                    ' prints 75, 75 and 10 characters and adds 6 mm.
                    Do While texto <> ""
                        linea = Left(texto, anchoDescripcion)
                        pagina.AddMM(50, 98 + desplazamiento, New RepString(fuenteNormal, linea))
                        If texto.Length >= anchoDescripcion Then
                            texto = Right(texto, texto.Length - anchoDescripcion)
                            desplazamiento = desplazamiento + 3
                        Else
                            texto = ""
                        End If
                    Loop
                End If

                ' Only a Descripcion2 cut at a line break below carries this concept to the next
                ' page.
                otraPagina = False
                ' Descripcion2 starts one row below the concept. It is read from posicion, which
                ' is 1 except on a continuation page.
                If datos.Tables("Conceptos").Rows(indice).Item("Descripcion2").ToString <> "" Then
                    desplazamiento = desplazamiento + 3
                    Dim saltoLinea As String = Chr(13) & Chr(10)
                    Dim inicio As Integer = posicion
                    Dim encontrado As Integer, longitud As Integer = Len(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"))
                    ' Each pass takes the text up to the next CR LF. For AB CR LF CD with posicion
                    ' 1, InStr finds 3 and AB is printed. actual is set to 4 and the For step
                    ' makes it 5, past the LF, so the next pass finds no break, prints CD and
                    ' leaves the loop.
                    For actual As Integer = inicio To longitud
                        encontrado = -1
                        encontrado = InStr(actual, CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), saltoLinea)
                        If Not encontrado <= 0 Then
                            texto = Mid(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"), actual, encontrado - actual)

                            ' An empty segment, which comes from two CR LF pairs in a row, still
                            ' advances one 3 mm row.
                            If texto = "" Then
                                desplazamiento = desplazamiento + 3
                            Else
                                Do While texto <> ""
                                    ' Descripcion2 rows hold 100 characters and start at x 10,
                                    ' under the code column.
                                    linea = Left(texto, anchoDescripcion + 25)
                                    pagina.AddMM(10, 98 + desplazamiento, New RepString(fuenteNormal, linea))
                                    If texto.Length >= (anchoDescripcion + 25) Then
                                        texto = Right(texto, texto.Length - anchoDescripcion - 25)
                                        desplazamiento = desplazamiento + 3
                                    Else
                                        texto = ""
                                        desplazamiento = desplazamiento + 3
                                    End If
                                Loop
                            End If

                            actual = encontrado + 1
                        Else
                            ' No break remains, so the rest of the text is printed and the scan
                            ' ends.
                            texto = Mid(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"), actual)
                            Do While texto <> ""
                                linea = Left(texto, anchoDescripcion + 25)
                                pagina.AddMM(10, 98 + desplazamiento, New RepString(fuenteNormal, linea))
                                If texto.Length >= (anchoDescripcion + 25) Then
                                    texto = Right(texto, texto.Length - anchoDescripcion - 25)
                                    desplazamiento = desplazamiento + 3
                                Else
                                    texto = ""
                                    desplazamiento = desplazamiento + 3
                                End If
                            Loop
                            Exit For
                        End If
                        ' Records where the next Descripcion2 segment starts, past the LF, so the
                        ' next page can start from there through posicion.
                        siguiente = actual + 1
                        ' The limit is checked only after a whole segment, so a long segment can
                        ' run several rows past 75 mm before the page changes.
                        If desplazamiento > limiteConceptos Then
                            otraPagina = True
                            Exit For
                        End If
                    Next
                End If

                ' When the concept was cut, the loop stops without advancing indice, so the next
                ' page starts at this same concept. It is flagged as a continuation and resumes
                ' Descripcion2 at siguiente. A concept printed whole moves indice on.
                If desplazamiento > limiteConceptos Then
                    desplazamiento = desplazamiento + 3
                    If Not otraPagina Then indice = indice + 1
                    Exit Do
                End If
                indice = indice + 1
                ' Later concepts on this page are not continuations.
                continuacion = False
                posicion = 1
                desplazamiento = desplazamiento + 3
            Loop
            desplazamiento = desplazamiento + 3
        Else
            ' inicio -1 skips every concept and leaves a 3 mm empty box under the headings.
            desplazamiento = desplazamiento + 3
        End If
        ' Example: three one-row concepts print at 98, 101 and 104 mm and leave the offset at 9.
        ' The step after the loop makes it 12, so the bottom rule sits at 105 mm, and 105 is
        ' returned when no further page is built.
        pagina.AddMM(9, desplazamiento + 93, New RepLineMM(plumaGris, 0, desplazamiento + 2))
        pagina.AddMM(200, desplazamiento + 93, New RepLineMM(plumaGris, 0, desplazamiento + 2))
        pagina.AddMM(9, desplazamiento + 93, New RepLineMM(plumaGris, 191, 0))

        ' A cut concept resumes on the next page at siguiente. Otherwise a next page is built only
        ' while concepts remain and the last concept counted rows. Resetting the offset makes this
        ' page report 93, which GenerarPagina then passes over because the deeper page has already
        ' set both flags.
        If otraPagina = True Then
            GenerarPagina(indice, True, siguiente)
            desplazamiento = 0
        ElseIf lineas > 0 And indice <= factura.Conceptos.Length - 1 Then
            GenerarPagina(indice, False, 1)
            desplazamiento = 0
        End If

        Return desplazamiento + 93
    End Function

    ''' <summary>
    ''' Draws the standard totals. The Total en letra box sits on the left. The right-hand column
    ''' holds SubTotal, then a discount, IVA, IEPS and retention rows, then Total, each 4 mm below
    ''' the last. Sets totalesAgregados.
    ''' </summary>
    Private Function ImprimirTotales(ByVal y As Integer) As Integer
        pagina.AddMM(9, 9 + y, New RepString(fuenteTitulo, "Total en letra:"))
        pagina.AddRightMM(200, 24 + y, New RepRectMM(plumaGris, brochaBlanca, 40, 24))

        pagina.AddMM(9, 24 + y, New RepRectMM(plumaGris, brochaBlanca, 149, 14))
        ' entero drops the last three characters of the standard-formatted total. With a period as
        ' the decimal separator, 1234.5 formats as 1,234.50, so entero is 1,234, and the row ends
        ' with PESOS 50/100 M.N. after the text conversorLetras.ack returns for 1234.
        Dim entero As String = Left(Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
        pagina.AddMM(10, 14 + y, New RepString(fuenteNormal, conversorLetras.ack(Format(CDec(entero), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        pagina.AddMM(10, 22 + y, New RepString(fuenteNormal, "EFECTOS FISCALES AL PAGO " & factura.formaDePago.ToString))

        pagina.AddRightMM(178, 6 + y, New RepString(fuenteNormal, "SubTotal:"))
        pagina.AddRightMM(199, 6 + y, New RepString(fuenteNormal, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        Dim fila As Integer = 6 + y + 4

        Try
            ' The discount row appears only when DescImporte is nonzero. A comparison that throws
            ' lands in the empty Catch and prints nothing.
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0 Then
                pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Desc.:"))
                fila = fila + 4
            End If
        Catch ex As Exception
        End Try

        Dim totalIeps As Double = 0
        Try
            If factura.Impuestos IsNot Nothing And factura.Impuestos.Traslados IsNot Nothing Then
                ' IVA is read only from the first Traslado, and only when that entry is IVA.
                If factura.Impuestos.Traslados(0).impuesto = ComprobanteImpuestosTrasladoImpuesto.IVA Then
                    pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "IVA:"))
                    pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(factura.Impuestos.Traslados(0).importe), "standard")))
                    fila = fila + 4
                End If

                If factura.Impuestos.Traslados IsNot Nothing Then
                    Dim numero As Integer = 1, nombreImpuesto As String = ""
                    For Each traslado As ComprobanteImpuestosTraslado In factura.Impuestos.Traslados
                        If traslado.impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS Then

                            ' numero counts IEPS entries from 2. The first IEPS takes its label
                            ' from Emisor.Imp2Nombre, the second from Imp3Nombre, and so on up to
                            ' Imp10Nombre for the ninth. The tenth and later ones use IEPS with
                            ' the rate. An empty name keeps the previous IEPS label, or an empty
                            ' label for the first one.
                            numero = numero + 1
                            totalIeps += traslado.importe
                            Select Case numero
                                Case 2
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp2Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp2Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp2Nombre")
                                Case 3
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp3Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp3Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp3Nombre")
                                Case 4
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp4Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp4Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp4Nombre")
                                Case 5
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp5Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp5Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp5Nombre")
                                Case 6
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp6Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp6Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp6Nombre")
                                Case 7
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp7Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp7Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp7Nombre")
                                Case 8
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp8Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp8Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp8Nombre")
                                Case 9
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp9Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp9Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp9Nombre")
                                Case 10
                                    If Not IsDBNull(datos.Tables("Emisor").Rows(0).Item("Imp10Nombre")) And datos.Tables("Emisor").Rows(0).Item("Imp10Nombre") <> "" Then nombreImpuesto = datos.Tables("Emisor").Rows(0).Item("Imp10Nombre")
                                Case Else
                                    nombreImpuesto = "IEPS " & Format(CDec(traslado.tasa), "standard") & "%"
                            End Select

                            pagina.AddRightMM(178, fila, New RepString(fuenteNormal, nombreImpuesto))
                            pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(traslado.importe), "standard")))
                            fila = fila + 4
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' An ISR retention row prints when its importe equals RetencionISRImp formatted with
            ' two to four decimals, so 150.5 becomes 150.50 and matches 150.50. The same row
            ' prints again as Otras retenciones if it equals RetencionOtrasImp. Every non-ISR
            ' retention prints as IVA.
            If factura.Impuestos.totalImpuestosRetenidos <> 0 Then
                For Each retencion As cfdv32.ComprobanteImpuestosRetencion In factura.Impuestos.Retenciones
                    If retencion.impuesto = ComprobanteImpuestosRetencionImpuesto.ISR Then
                        If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                            If datos.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 Then
                                If retencion.importe = Format(datos.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##") Then
                                    pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Retenciones de ISR:"))
                                    pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(retencion.importe), "standard")))
                                    fila = fila + 4
                                End If
                            End If
                        End If

                        If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then
                            If datos.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 Then
                                If retencion.importe = Format(datos.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##") Then
                                    pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Otras retenciones:"))
                                    pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(retencion.importe), "standard")))
                                    fila = fila + 4
                                End If
                            End If
                        End If
                    Else
                        pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Retenciones de IVA:"))
                        pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(retencion.importe), "standard")))
                        fila = fila + 4
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Total:"))
            pagina.AddRightMM(199, fila, New RepString(fuenteNormal, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
        Catch ex As Exception
        End Try

        totalesAgregados = True

        ' Reports 27 mm below y, or 5 mm below the Total row when the rows end lower.
        Return Math.Max(y + 27, fila + 5)
    End Function

    ''' <summary>
    ''' Totals layout for local retentions. It prints one row per Retenciones table entry, then the
    ''' discount, the withheld total from the XML, the summed IEPS and the Total. The Total en letra
    ''' box is placed from the last row rather than from y. Sets totalesAgregados and returns 5 mm
    ''' below the Total.
    ''' </summary>
    Private Function ImprimirTotalesRetenciones(ByVal y As Integer) As Integer
        Dim texto As String
        Dim renglon As Integer = 0
        Dim importe As Double = 0
        ' Rows sit 4 mm apart starting at y+5. Each shows up to 50 characters of descripcion and
        ' the sum of Estatal and Federal.
        For i As Integer = 0 To datos.Tables("Retenciones").Rows.Count - 1
            renglon = renglon + 4
            fuenteNormal.rSizeMM = 1.3
            Try
                texto = Left(datos.Tables("Retenciones").Rows(i).Item("descripcion").ToString, 50)
                pagina.AddRightMM(180, 1 + renglon + y, New RepString(fuenteNormal, texto))
            Catch ex As Exception
            End Try
            Try
                importe = datos.Tables("Retenciones").Rows(i).Item("Estatal") + datos.Tables("Retenciones").Rows(i).Item("Federal")
                pagina.AddRightMM(198, 1 + renglon + y, New RepString(fuenteNormal, Format(CDec(importe), "standard")))
            Catch ex As Exception
            End Try
            fuenteNormal.rSizeMM = 1.5
        Next
        ' Example: two retention rows with y at 105 leave renglon at 8, so the next row starts at
        ' 120.
        Dim fila As Integer = 6 + y + 1 + renglon
        Try
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0 Then
                pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Desc.:"))
                fila = fila + 4
            End If
        Catch ex As Exception
        End Try
        Dim totalIeps As Double = 0
        Try
            If factura.Impuestos IsNot Nothing And factura.Impuestos.Traslados IsNot Nothing Then
                If factura.Impuestos.Traslados(0).impuesto = ComprobanteImpuestosTrasladoImpuesto.IVA Then
                End If

                If factura.Impuestos.Traslados IsNot Nothing Then
                    ' IEPS is only summed here. It is printed as one combined row further down.
                    For Each traslado As ComprobanteImpuestosTraslado In factura.Impuestos.Traslados
                        If traslado.impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                            totalIeps += traslado.importe
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            If factura.Impuestos.totalImpuestosRetenidos <> 0 Then
                If factura.Impuestos.Retenciones IsNot Nothing Then
                    pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Retenciones:"))
                    ' The withheld total from the XML is printed under a single "Retenciones"
                    ' label.
                    pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(factura.Impuestos.totalImpuestosRetenidos), "standard")))
                    fila = fila + 4
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            If totalIeps > 0 Then
                pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "IEPS:"))
                pagina.AddRightMM(199, fila, New RepString(fuenteNormal, Format(CDec(totalIeps), "standard")))
                fila = fila + 4
            End If
        Catch ex As Exception
        End Try

        Try
            pagina.AddRightMM(178, fila, New RepString(fuenteNormal, "Total:"))
            pagina.AddRightMM(199, fila, New RepString(fuenteNormal, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
            ' The frame lines are anchored at fila+2 mm, with side lines fila−y+2 mm long at x 130
            ' and 200. The words box and its texts sit 13, 8 and 0 mm relative to fila, so the
            ' block moves down as rows are added.
            pagina.AddMM(130, fila + 2, New RepLineMM(plumaGris, 70, 0))
            pagina.AddMM(130, fila + 2, New RepLineMM(plumaGris, 0, fila - y + 2))
            pagina.AddMM(200, fila + 2, New RepLineMM(plumaGris, 0, fila - y + 2))
            pagina.AddMM(9, fila - 13, New RepString(fuenteTitulo, "Total en letra:"))
            texto = Left(Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
            pagina.AddMM(9, fila + 2, New RepRectMM(plumaGris, brochaBlanca, 119, 14))
            pagina.AddMM(10, fila - 8, New RepString(fuenteNormal, conversorLetras.ack(Format(CDec(texto), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
            pagina.AddMM(10, fila, New RepString(fuenteNormal, "EFECTOS FISCALES AL PAGO " & factura.formaDePago.ToString))
        Catch ex As Exception
        End Try

        totalesAgregados = True
        Return fila + 5
    End Function

    ''' <summary>
    ''' Draws the footer starting at y+3. It prints the fiscal regime, the original chain, the SAT
    ''' and CFDI seals, the QR image, the UUID, the payment details and the observations, then sets
    ''' pieAgregado. y grows 3 mm per chain row, so everything below the chain moves down with its
    ''' length.
    ''' </summary>
    Private Sub ImprimirPie(ByVal y As Integer)
        Dim cadena As String = cadenaOriginal.ToString 'La Cadena
        y = y + 3
        Dim linea As String, selloInicio As String, selloFin As String
        Dim punto As Long
        Dim rutaBase As String
        Try
            ' The table is named emisor here, and VentaFPAgo or ventafpago below. DataSet lookup
            ' by name falls back to a case-insensitive match when no table has the exact case.
            pagina.AddMM(10, 0 + y, New RepString(fuenteNormal, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try

        pagina.AddMM(10, 3 + y, New RepString(fuenteNormal, "Cadena original del complemento de certificación digital del SAT:"))
        Try
            ' Wraps at 90 characters and adds 3 mm per row, including the last. A 200-character
            ' chain prints 90, 90 and 20 characters and moves y down 9 mm.
            Do While cadena <> ""
                linea = Left(cadena, 90)
                pagina.AddMM(10, 6 + y, New RepString(fuenteNormal, linea))
                If cadena.Length >= 90 Then
                    cadena = Right(cadena, cadena.Length - 90)
                    y = y + 3
                Else
                    cadena = ""
                    y = y + 3
                End If
            Loop
        Catch ex As Exception
        End Try

        Try
            selloInicio = Left(timbre.selloSAT, Math.Max(90, (Len(timbre.selloSAT) + 1) \ 2))
            ' The first line takes 90 characters, or half of a longer seal, and the second line
            ' the rest. A 172-character seal prints 90 and 82.
            selloFin = Mid(timbre.selloSAT, Len(selloInicio) + 1)

        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            selloInicio = "#ERROR AL GENERAR EL SELLO DIGITAL"
            selloFin = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        pagina.AddMM(10, 7 + y, New RepString(fuenteNormal, "Sello del SAT:"))

        pagina.AddMM(10, 10 + y, New RepString(fuenteNormal, selloInicio))
        pagina.AddMM(10, 13 + y, New RepString(fuenteNormal, selloFin))

        'Sello Digital del CFD
        Try
            selloInicio = Left(timbre.selloCFD, Math.Max(90, (Len(timbre.selloCFD) + 1) \ 2))
            selloFin = Mid(timbre.selloCFD, Len(selloInicio) + 1)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            selloInicio = "#ERROR AL GENERAR EL SELLO DIGITAL"
            selloFin = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        pagina.AddMM(10, 16 + y, New RepString(fuenteNormal, "Sello Digital del CFDI:"))

        pagina.AddMM(10, 19 + y, New RepString(fuenteNormal, selloInicio))
        pagina.AddMM(10, 22 + y, New RepString(fuenteNormal, selloFin))

        punto = InStrRev(rutaArchivo, ".")
        rutaBase = Left(rutaArchivo, punto)

        ' The image named after the XML with a jpg extension must exist. This open is outside any
        ' Try, so a missing file throws through GenerarPagina to GenerarPdf and no PDF is saved.
        ' archivoImagen, which GenerarPdf closes after saving, keeps this stream.
        archivoImagen = New System.IO.FileStream(rutaBase & "jpg", IO.FileMode.Open)
        pagina.AddRightMM(196, 29 + y, New RepImageMM(archivoImagen, 32, 32))

        pagina.AddMM(10, 25 + y, New RepString(fuenteNormal, "Folio Fiscal:"))

        pagina.AddMM(10, 28 + y, New RepString(fuenteNormal, timbre.UUID.ToString))

        Try
            ' If there is no payment row, or IDFormaPago or IDVentaFPago is DBNull, the footer
            ' prints Otros. Otherwise it prints the code and name, then currency, exchange rate
            ' and amount in columns at 100, 120 and 150 mm.
            If datos.Tables("VentaFPAgo").Rows.Count > 0 Then
                pagina.AddMM(10, 31 + y, New RepString(fuenteNormal, "Metodo de pago"))
                If IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDFormaPago")) Or IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) Then
                    pagina.AddMM(10, 34 + y, New RepString(fuenteNormal, "Otros"))
                Else
                    pagina.AddMM(10, 34 + y, New RepString(fuenteNormal, datos.Tables("ventafpago").Rows(0).Item("codigo") & " " & datos.Tables("ventafpago").Rows(0).Item("FormaPago")))
                    pagina.AddMM(100, 31 + y, New RepString(fuenteNormal, "Moneda"))
                    pagina.AddMM(100, 34 + y, New RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("Moneda")), "", datos.Tables("ventafpago").Rows(0).Item("Moneda")))))
                    pagina.AddMM(120, 31 + y, New RepString(fuenteNormal, "Tipo de cambio"))
                    pagina.AddMM(120, 34 + y, New RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("tipocambio")), "", Format(datos.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00")))))
                    pagina.AddMM(150, 31 + y, New RepString(fuenteNormal, "Importe"))
                    pagina.AddMM(150, 34 + y, New RepString(fuenteNormal, CStr(If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("importe")), "", Format(datos.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00")))))
                End If
            Else
                pagina.AddMM(10, 31 + y, New RepString(fuenteNormal, "Metodo de pago"))
                pagina.AddMM(10, 34 + y, New RepString(fuenteNormal, "Otros"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try

        'Observaciones
        Try
            Dim resto As String = ""

            Dim renglon As Integer = 0
            Dim ancho As Integer = 120
            ' Observations wrap at 120 characters. The first row is at y+39 and the second at
            ' y+42, each further row sits 3 mm lower, and the remainder prints after the loop.
            If Not (datos.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(datos.Tables("Venta").Rows(0).Item("Observaciones"))) Then
                pagina.AddMM(10, 36 + y, New RepString(fuenteNormal, "Observaciones"))
                resto = datos.Tables("Venta").Rows(0).Item("Observaciones")
                linea = Left(resto, ancho)
                pagina.AddMM(10, 39 + y, New RepString(fuenteNormal, linea))
                resto = Right(resto, resto.Length - ancho)
                If resto.Length >= ancho Then
                    linea = Left(resto, ancho)
                    pagina.AddMM(10, 42 + y, New RepString(fuenteNormal, linea))
                    resto = Right(resto, resto.Length - ancho)
                    Do While resto.Length >= ancho
                        renglon += 3
                        linea = Left(resto, ancho)
                        pagina.AddMM(10, 42 + renglon + y, New RepString(fuenteNormal, linea))
                        resto = Right(resto, resto.Length - ancho)
                    Loop
                    renglon += 3
                    linea = Left(resto, ancho)
                    pagina.AddMM(10, 42 + renglon + y, New RepString(fuenteNormal, linea))
                ElseIf resto <> "" Then
                    pagina.AddMM(10, 42 + y, New RepString(fuenteNormal, resto))
                End If
            End If
        Catch ex As Exception
        End Try

        pieAgregado = True
    End Sub

    ''' <summary>
    ''' Counts the rows a concept needs, wrapping like ImprimirConceptos: 75 characters for
    ''' Descripcion and 100 per CR LF segment of Descripcion2. Unlike ImprimirConceptos, an empty
    ''' segment adds no row here. Its callers only test the result against zero, and a read error
    ''' shows a message and returns 0.
    ''' </summary>
    Private Function ContarLineas(ByVal indice As Integer) As Integer
        Dim texto As String
        Dim linea As String
        Dim lineas As Integer = 0

        texto = ""

        Try
            texto = datos.Tables("Conceptos").Rows(indice).Item("Descripcion")

            Do While texto <> ""
                linea = Left(texto, anchoDescripcion)
                lineas = lineas + 1
                If texto.Length >= anchoDescripcion Then
                    texto = Right(texto, texto.Length - anchoDescripcion)
                Else
                    texto = ""
                End If
            Loop

            If datos.Tables("Conceptos").Rows(indice).Item("Descripcion2").ToString <> "" Then
                Dim saltoLinea As String = Chr(13) & Chr(10)
                Dim encontrado As Integer, longitud As Integer = Len(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"))
                For i As Integer = 1 To longitud
                    encontrado = -1
                    encontrado = InStr(i, CStr(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2")), saltoLinea)
                    If encontrado > 0 Then
                        texto = Mid(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"), i, encontrado - i)

                        Do While texto <> ""
                            linea = Left(texto, anchoDescripcion + 25)
                            lineas = lineas + 1
                            If texto.Length >= (anchoDescripcion + 25) Then
                                texto = Right(texto, texto.Length - anchoDescripcion - 25)
                            Else
                                texto = ""
                            End If
                        Loop

                        ' Setting i to the LF position and the For step together skip the CR LF
                        ' pair, as in ImprimirConceptos.
                        i = encontrado + 1
                    Else
                        texto = Mid(datos.Tables("Conceptos").Rows(indice).Item("Descripcion2"), i)

                        Do While texto <> ""
                            linea = Left(texto, anchoDescripcion + 25)
                            lineas = lineas + 1
                            If texto.Length >= (anchoDescripcion + 25) Then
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

        Return lineas
    End Function

    ''' <summary>
    ''' Credit-note header, chosen by GenerarPagina when CondPago is D. Serie and folio move left to
    ''' make room for Serie Original and Folio Original from the first FacturaOriginal row, and
    ''' several labels use 1.3 mm. The rest of the layout follows EncabezadoFactura.
    ''' </summary>
    Public Sub EncabezadoNotaCredito()
        'Serie y Folio
        fuenteTitulo.rSizeMM = 1.3
        fuenteNormal.rSizeMM = 1.3
        Dim c As StringBuilder = New StringBuilder("")

        pagina.AddRightMM(95, 12, New RepString(fuenteTitulo, "Serie"))
        Try
            pagina.AddRightMM(95, 16, New RepString(fuenteNormal, factura.serie))
        Catch ex As Exception
        End Try
        pagina.AddRightMM(103, 12, New RepString(fuenteTitulo, "Folio"))
        pagina.AddRightMM(103, 16, New RepString(fuenteNormal, factura.folio))

        Try
            pagina.AddRightMM(125, 12, New RepString(fuenteTitulo, "Serie Original"))
            pagina.AddRightMM(145, 12, New RepString(fuenteTitulo, "Folio Original"))

            ' The original serie and number print only when a FacturaOriginal row exists and the
            ' value is neither DBNull nor empty. Errors here leave the two slots blank.
            If datos.Tables("FacturaOriginal").Rows.Count > 0 Then
                If (Not IsDBNull(datos.Tables("FacturaOriginal").Rows(0).Item("Serie"))) AndAlso (datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "") Then
                    pagina.AddRightMM(125, 16, New RepString(fuenteNormal, datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString))
                End If
                If (Not IsDBNull(datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc"))) AndAlso (datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "") Then
                    pagina.AddRightMM(145, 16, New RepString(fuenteNormal, datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                End If
            End If
        Catch ex As Exception
        End Try
        fuenteNormal.rSizeMM = 1.5

        'Numero de Serie del Certificado
        pagina.AddRightMM(200, 12, New RepString(fuenteTitulo, "No. de Serie del Certificado:"))
        pagina.AddRightMM(200, 16, New RepString(fuenteNormal, factura.noCertificado))

        'COMPROBANTE FISCAL DIGITAL

        pagina.AddMM(10, 12, New RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        fuenteEmisor.rSizeMM = 1.3
        pagina.AddMM(10, 16, New RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))
        fuenteEmisor.rSizeMM = 1.5

        'Cuadros de fechas
        pagina.AddMM(10, 21, New RepString(fuenteTitulo, "EMISOR"))
        ' The label sits at 100 mm in this header, while its two address rows stay at 120 mm as in
        ' the invoice header.
        pagina.AddMM(100, 21, New RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))

        pagina.AddMM(9, 55, New RepRectMM(plumaGris, brochaBlanca, 155, 33)) 'Recuadro completo
        pagina.AddMM(165, 30, New RepRectMM(plumaGris, brochaBlanca, 35, 8)) 'Recuadro fecha expedicion

        pagina.AddMM(166, 21, New RepString(fuenteTitulo, "Fecha de Expedición"))

        Dim fecha As String
        Try
            fuenteNormal.rSizeMM = 3
            pagina.AddMM(39, 27, New RepString(fuenteNormal, CStr(datos.Tables("Emisor").Rows(0).Item("NombreComercial"))))
            fuenteNormal.rSizeMM = 1.5
        Catch ex As Exception
            fuenteNormal.rSizeMM = 1.5
        End Try

        If Not archivoImagen Is Nothing Then
            Try
                pagina.AddMM(10, 48, New RepImageMM(archivoImagen, 26, 25))
            Catch ex As Exception
            End Try
        End If

        Try
            c.Append(factura.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" No. " & factura.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch ex As Exception
            c.Append(".")
        End Try

        Try
            c.Append(" Interior " & factura.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append(" Col. " & factura.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append(" C.P. " & factura.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(120, 30, New RepString(fuenteChica, c.ToString))

        c = New StringBuilder("")

        Try
            c.Append(factura.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Mpio.: " & factura.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append("Edo.: " & factura.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(factura.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(120, 32, New RepString(fuenteChica, c.ToString))

        pagina.AddMM(39, 32, New RepString(fuenteEmisor, Mid(factura.Emisor.nombre.ToString, 1, 34)))
        pagina.AddMM(39, 35, New RepString(fuenteEmisor, Mid(factura.Emisor.nombre.ToString, 35, factura.Emisor.nombre.ToString.Length)))
        pagina.AddMM(39, 39, New RepString(fuenteEmisor, factura.Emisor.rfc.ToString))

        c = New StringBuilder("")
        c.Append(factura.Emisor.DomicilioFiscal.calle.ToString)
        Try
            c.Append(" No. " & factura.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception
            c.Append(".")
        End Try
        Try
            c.Append(" Interior " & factura.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" Col. " & factura.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" C.P. " & factura.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        pagina.AddMM(10, 50, New RepString(fuenteNormal, c.ToString))

        c = New StringBuilder("")
        Try
            c.Append(factura.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Mpio.: " & factura.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Edo.: " & factura.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(factura.Emisor.DomicilioFiscal.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try
        pagina.AddMM(10, 54, New RepString(fuenteNormal, c.ToString))

        'Fecha de Expedicion 
        pagina.AddCB_MM(182.5, 27, New RepString(fuenteNormal, factura.fecha))

        'Fecha de Certificacion 
        pagina.AddMM(166, 34, New RepString(fuenteTitulo, "Fecha de Certificación"))
        pagina.AddMM(165, 43, New RepRectMM(plumaGris, brochaBlanca, 35, 8))
        fecha = Format(timbre.FechaTimbrado, "yyyy-MM-dd") + " " + Format(timbre.FechaTimbrado, "HH:mm:ss")
        pagina.AddCB_MM(182.5, 40, New RepString(fuenteNormal, fecha))
        pagina.AddMM(166, 46, New RepString(fuenteTitulo, "No. Serie Certificado SAT"))

        fuenteTitulo.rSizeMM = 1.5
        pagina.AddMM(165, 55, New RepRectMM(plumaGris, brochaBlanca, 35, 8))

        pagina.AddCB_MM(182.5, 52, New RepString(fuenteNormal, timbre.noCertificadoSAT.ToString))

        ' Called from GenerarPagina, CondPago is always D here, so this prints Credito..
        Try
            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                pagina.AddRightMM(163.5, 54, New RepString(fuenteNormal, "Contado."))
            Else
                If datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                    pagina.AddRightMM(163.5, 54, New RepString(fuenteNormal, "Contado."))
                Else
                    pagina.AddRightMM(163.5, 54, New RepString(fuenteNormal, "Credito."))
                End If
            End If
        Catch ex As Exception
        End Try

        'Aqui inicio del cliente
        pagina.AddMM(10, 60, New RepString(fuenteTitulo, "RECEPTOR"))
        pagina.AddMM(9, 85, New RepRectMM(plumaGris, brochaBlanca, 191, 23))
        pagina.AddMM(10, 66, New RepString(fuenteNormal, Mid(factura.Receptor.nombre, 1, 105)))
        pagina.AddMM(10, 69, New RepString(fuenteNormal, Mid(factura.Receptor.nombre, 106, Len(factura.Receptor.nombre))))
        pagina.AddMM(10, 72, New RepString(fuenteNormal, factura.Receptor.rfc.ToString))

        c = New StringBuilder("")
        Try
            c.Append(factura.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("No. " & factura.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Interior " & factura.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Col. " & factura.Receptor.Domicilio.colonia.ToString & ". ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("C.P. " & factura.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(10, 75, New RepString(fuenteNormal, c.ToString))

        c = New StringBuilder("")
        Try
            c.Append(factura.Receptor.Domicilio.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Mpio.: " & factura.Receptor.Domicilio.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append("Edo.: " & factura.Receptor.Domicilio.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(factura.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try

        pagina.AddMM(10, 78, New RepString(fuenteNormal, c.ToString))
    End Sub
End Module
End Namespace
