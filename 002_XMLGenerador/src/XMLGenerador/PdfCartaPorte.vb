' Builds a PDF printout of a stamped CFDI for a shipment, using Root.Reports. The printout carries
' sender, destination, packages, totals, seals and payment data. det stores the XML path, the
' original chain text, a DataSet of extra data and the digital stamp in module fields, then calls
' Gen_PDF_XMLComprobante, which deserializes the XML, opens a logo and drives the rest. Each pass
' of its loop opens a page with GenPdfEncabezado and fills it with concept rows through
' Gen_PDF_Detalle_Total, which advances conceptoActual until every row is placed. Gen_PDF_Sellos
' then writes the chain, adding continuation pages when it runs long, and ends with totals, seals,
' folio and payment data. Every method draws on paginas(paginaActual) and shares posicionTotales
' and desplazamiento as vertical anchors, so the call order decides where each block lands.
Imports System.IO
Imports System.Xml.Serialization
Imports Root.Reports
Imports System.Text
Imports XMLGenerador.utilerias
Imports System.Drawing.Color

Namespace XMLGenerador
Module PdfCartaPorte
    ''' <summary>
    ''' Replaced by the deserialized document in Gen_PDF_XMLComprobante; the initial instance exists
    ''' only so its GetType can build the XmlSerializer.
    ''' </summary>
    Public comprobante As New cfdv32.Comprobante

    Private lineaComandos As String = Environment.CommandLine
    ''' <summary>
    ''' Opened by det and consumed and closed by Gen_PDF_XMLComprobante; it must be set before that
    ''' method runs.
    ''' </summary>
    Friend lectorXml As StreamReader
    Private rutaXml As String
    Friend datoAuxiliar As String
    ''' <summary>
    ''' det appends to this builder without clearing it, and Gen_PDF_Sellos and the page-count
    ''' estimate both read its full text.
    ''' </summary>
    Friend cadenaOriginal As New StringBuilder("")
    Private imagenLogo As System.IO.FileStream
    Private imagenFactura As System.IO.FileStream
    ''' <summary>
    ''' desplazamiento is set to 41 wherever it is assigned and offsets the footer in
    ''' GenPdfPieEncabe; totalPaginas feeds only the "de N" text of each header.
    ''' </summary>
    Private desplazamiento, totalPaginas As Integer
    Friend datoAuxiliar2 As String
    Private convertidorLetras As New Letras
    ''' <summary>
    ''' Vertical anchor in mm for everything below the concept table. Gen_PDF_Detalle_Total sets it
    ''' from the lines it lays out, GenPdfDetalleEncabe resets it to 101, and the seal, chain and
    ''' totals blocks add fixed offsets to it.
    ''' </summary>
    Private posicionTotales As Integer = 0
    Friend numeroAuxiliar As Integer
    Private limiteCadena As Integer = 0

    ' PDF 
    Private paginas(0) As Page
    ''' <summary>
    ''' One report with a PDF formatter backs every page, font, pen and brush below, so they must
    ''' all be created from this same instance.
    ''' </summary>
    Private reporte As Report = New Report(New PdfFormatter)
    Private fuenteBase As FontDef = New FontDef(reporte, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' Sizes are in mm: 2 for normal text, 1.5 and 1 for smaller text, with colour only changing
    ''' between the variants.
    ''' </summary>
    Private fuenteEmisor As FontProp = New FontPropMM(fuenteBase, 2, Black)
    Private fuenteTexto As FontProp = New FontPropMM(fuenteBase, 2, Black)
    Private fuenteTitulo As FontProp = New FontPropMM(fuenteBase, 2, DarkBlue)
    Private fuenteRoja As FontProp = New FontPropMM(fuenteBase, 2, Red)
    Private fuenteChica As FontProp = New FontPropMM(fuenteBase, 1, Black)
    Private fuenteMediana As FontProp = New FontPropMM(fuenteBase, 1.5, Black)
    Private brochaBlanca As BrushProp = New BrushProp(reporte, White)
    Private plumaGris As PenProp = New PenProp(reporte, 0.2, Gray)
    ''' <summary>
    ''' Index of the next concept row to print; it persists across pages so each
    ''' Gen_PDF_Detalle_Total call resumes where the previous page stopped.
    ''' </summary>
    Private conceptoActual As Integer = 0
    ''' <summary>
    ''' GenPdfEncabezado increments this before creating a page, so the first page sits at index 1
    ''' and slot 0 of paginas stays empty.
    ''' </summary>
    Private paginaActual As Integer = 0


    ''' <summary>
    ''' Extra data keyed by table name: Conceptos, Venta, Emisor, CartaPorte and VentaFPago are
    ''' read, always from row 0 except Conceptos.
    ''' </summary>
    Private datos As DataSet
    ''' <summary>
    ''' Set only when det receives devfol = True; then Gen_PDF_Sellos places a JPG named after the
    ''' XML file.
    ''' </summary>
    Private imprimirImagen As Boolean
    ''' <summary>
    ''' Supplies the certification date, SAT certificate number, both seals and the UUID printed on
    ''' the pages.
    ''' </summary>
    Private timbreDigital As TFDv11.TimbreFiscalDigital

    ''' <summary>
    ''' Entry point: copies the arguments into module fields and then always calls
    ''' Gen_PDF_XMLComprobante, even if opening the file failed. In that case the deserialization
    ''' step reports the error and stops.
    ''' </summary>
    Public Sub det(ByVal rutaArchivo As String, ByVal cadena As String, ByVal moddev As DataSet, ByVal timbre As TFDv11.TimbreFiscalDigital, Optional ByVal devfol As Boolean = False)
        'moddev dataset con datos extras
        Try

            If devfol Then
                imprimirImagen = True
            End If

            rutaXml = rutaArchivo
            cadenaOriginal.Append(cadena)
            ' The reader stays open until Gen_PDF_XMLComprobante deserializes from it and closes
            ' it in its Finally block.
            lectorXml = New StreamReader(rutaXml)
            timbreDigital = timbre
            datos = moddev

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ' Outside the Try, so generation is attempted whatever happened above.
        Gen_PDF_XMLComprobante()
    End Sub

    ''' <summary>
    ''' Runs the whole build: deserialize, find the logo, estimate pages, print concept pages, print
    ''' seals and chain, then save and open the PDF.
    ''' </summary>
    Public Sub Gen_PDF_XMLComprobante()
        Dim rutaApp As String

        Try
            Dim x As XmlSerializer
            ' A failure here shows the exception and leaves the method before any page is built;
            ' the Finally still closes the reader.
            x = New XmlSerializer(comprobante.GetType)
            comprobante = x.Deserialize(lectorXml)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            If lectorXml IsNot Nothing Then lectorXml.Close()
        End Try

        rutaApp = My.Application.Info.DirectoryPath.ToString
        Try
            ' The logo is searched first in the application folder, then in its parent folder. A
            ' parent logo.bmp is copied under the name logo.jpg, so the stream always opens a file
            ' called logo.jpg.
            If System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = True Then
                imagenLogo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open)
            Else
                ' Keeps the path up to and including the last backslash, which gives the parent
                ' folder when the application path has no trailing backslash.
                rutaApp = Mid(rutaApp, 1, InStrRev(rutaApp, "\"))
                If System.IO.File.Exists(rutaApp & "\logo.jpg") Then
                    System.IO.File.Copy(rutaApp & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' Waits until the copied file is visible before opening it.
                    Do
                    Loop Until System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = True
                    imagenLogo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open)
                Else
                    ' When neither parent file exists, Copy throws and the message below is shown;
                    ' imagenLogo stays Nothing and the headers skip the logo.
                    System.IO.File.Copy(rutaApp & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do
                    Loop Until System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = True
                    imagenLogo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open)
                End If
            End If
        Catch ex As Exception
            ' A missing logo is reported but does not stop the PDF; the stream opened here is
            ' shared by every page and closed in the Finally at the end.
            MsgBox("No se encontro el archivo 'logo.jpg'", vbInformation, vbOKOnly)
        End Try

        Try
            Dim cont_conce2 As Integer = 0
            Dim str_sincuerde As String = cadenaOriginal.ToString

            ' The page total is only the "de N" figure in the header. It is 21 concepts per page
            ' (as Gen_PDF_Detalle_Total lays them out) plus, when the chain has more than the 15
            ' lines that fit on the last concept page, 90-character chain lines at 38 per page.
            ' Example: 40 concepts and a 4000-character chain give 40\21=1 plus 1 for the
            ' remainder, then 4000\90=44 lines, 44\38=1 plus 1, so 4 pages.
            totalPaginas = comprobante.Conceptos.Length \ 21
            If datos.Tables("Conceptos").Rows.Count Mod 21 > 0 Then
                totalPaginas = totalPaginas + 1
            End If
            cont_conce2 = str_sincuerde.Length \ 90
            totalPaginas = totalPaginas + (cont_conce2 \ 38)
            If cont_conce2 Mod 38 > 0 AndAlso cont_conce2 > 15 Then
                totalPaginas = totalPaginas + 1
            End If

            ' ReDim gives upper bound totalPaginas + 1, leaving room for slot 0 plus pages 1 to
            ' totalPaginas+1, since numbering starts at 1.
            ReDim paginas(totalPaginas + 1)

            limiteCadena = totalPaginas + 1
            ' Each pass prints one page of concepts; it ends only when conceptoActual equals the
            ' row count, so the concept loop must advance it at least once per page.
            Do Until conceptoActual = datos.Tables("Conceptos").Rows.Count
                GenPdfEncabezado()
                Gen_PDF_Detalle_Total()
            Loop

            ' The seals and chain go on the last concept page, starting at the posicionTotales
            ' that page left behind.
            Gen_PDF_Sellos()

            Try
                Dim pos As Long
                ' The output name keeps the XML path up to and including its last dot and appends
                ' "pdf". For C:\x\f.xml this gives C:\x\f.pdf; a path without a dot gives just
                ' "pdf".
                pos = (InStrRev(rutaXml, ".", -1, vbBinaryCompare))
                rutaXml = Left(rutaXml, pos)

                ' An existing PDF of the same name is removed before saving.
                If System.IO.File.Exists(rutaXml & "pdf") = True Then
                    System.IO.File.Delete(rutaXml & "pdf")
                End If

                ' Save and display errors are shown as critical messages without reaching the
                ' outer handler.
                reporte.Save(rutaXml & "pdf")
                RT.ViewPDF(rutaXml & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        Finally
            ' Both image streams are released here whatever happened, so later runs can reopen the
            ' same files.
            If imagenLogo IsNot Nothing Then imagenLogo.Close()
            imagenLogo = Nothing
            If imagenFactura IsNot Nothing Then imagenFactura.Close()
            imagenFactura = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Lays out one page of concepts starting at conceptoActual. A first pass measures which rows
    ''' fit; a second pass draws the table and prints them, advancing conceptoActual.
    ''' </summary>
    Public Sub Gen_PDF_Detalle_Total()
        Dim st, st2 As String
        Dim cont_conceptos As Integer = 0
        Dim MarcaLinea As Integer = 0
        Dim i As Integer = conceptoActual
        Dim ultimo_concepto As Integer = conceptoActual
        Dim conce_desc As Integer = 0
        Dim cont_lineas2 As Integer
        Dim conceptos_impresos As Integer = 0
        ' Width in characters of one wrapped description line. conce_desc stays 0 throughout, so
        ' every wrap is at 75 characters and every x offset that adds it is fixed.
        Dim conceptos_por_hoja As Integer = 75
        Dim cont_lineas1 As Integer = 0
        Dim lineas_conce2 As Integer = 0

        paginas(paginaActual).AddMM(10, 90, New RepString(fuenteTitulo, "Se recogera en"))
        paginas(paginaActual).AddMM(110, 90, New RepString(fuenteTitulo, "Se entregara en"))

        ' Measuring pass: stops after 21 counted concepts, at the end of the array, or once the
        ' wrapped lines reach 32.
        desplazamiento = 41
        ' A concept with a second description counts twice toward the cap of 21, since
        ' cont_conceptos rises once at 189 and once at 212.
        Do Until cont_conceptos > 20 Or i = comprobante.Conceptos.Length

            st = datos.Tables("Conceptos").Rows(i).Item("Descripcion")

            ' Counts the 75-character lines of the description without drawing them. A
            ' 160-character text adds 3 to MarcaLinea: 75, 75 and 10.
            Do Until st = ""
                st2 = Left(st, conceptos_por_hoja - conce_desc)
                MarcaLinea += 1
                If st.Length >= conceptos_por_hoja - conce_desc Then
                    st = Right(st, st.Length - conceptos_por_hoja + conce_desc)
                Else
                    st = ""
                End If
            Loop
            If datos.Tables("Conceptos").Rows(i).Item("Descripcion2").ToString <> "" Then
                'agregado descripcion 2
                cont_conceptos += 1
                lineas_conce2 = Contador_lineas_desc2(datos.Tables("Conceptos").Rows(i).Item("Descripcion2").ToString)

                ' With no CR LF the second description is measured by 75-character wrapping like
                ' the first. Otherwise its line count comes from Contador_lineas_desc2.
                If lineas_conce2 = 0 Then
                    st = datos.Tables("Conceptos").Rows(i).Item("Descripcion2")
                    Do Until st = ""
                        st2 = Left(st, conceptos_por_hoja - conce_desc)

                        MarcaLinea += 1
                        If st.Length >= conceptos_por_hoja - conce_desc Then
                            st = Right(st, st.Length - conceptos_por_hoja + conce_desc)
                        Else
                            st = ""
                        End If
                    Loop
                Else
                    MarcaLinea += lineas_conce2
                End If

            End If
            ' The concept that pushes the total to 32 lines or more is not recorded in
            ' ultimo_concepto, so it is left for the next page.
            If MarcaLinea >= 32 Then Exit Do
            ultimo_concepto = i
            i += 1
            cont_conceptos += 1
        Loop
        ' ultimo_concepto becomes an index relative to this page, plus one. The print loop below
        ' compares it with a count that starts at 0 on each page.
        ultimo_concepto = ultimo_concepto - conceptoActual + 1
        ' The table bottom grows 3 mm per measured line. With 10 lines it sits at 96 + 30 + 8 =
        ' 134 mm, and the seal and totals blocks are placed from there.
        posicionTotales = 96 + (MarcaLinea * 3) + 8
        paginas(paginaActual).AddMM(9, posicionTotales, New RepRectMM(plumaGris, brochaBlanca, 191, (MarcaLinea * 3) + 5 + 8))

        ' posicionTotales - MarcaLinea*3 + 3 - 8 always reduces to 99, so these heading boxes stay
        ' put whatever the line count.
        paginas(paginaActual).AddMM(9, posicionTotales - (MarcaLinea * 3) + 3 - 8, New RepRectMM(plumaGris, brochaBlanca, 72, 8))

        paginas(paginaActual).AddMM(10, 95, New RepString(fuenteTexto, "VALOR UNITARIO"))
        paginas(paginaActual).AddMM(10, 98, New RepString(fuenteTexto, "CUOTA CONVENIDA POR TON."))

        paginas(paginaActual).AddMM(72, posicionTotales - (MarcaLinea * 3) + 3 - 8, New RepRectMM(plumaGris, brochaBlanca, 64, 8))
        paginas(paginaActual).AddMM(73, 95, New RepString(fuenteTexto, "VALOR DECLARADO"))
        paginas(paginaActual).AddMM(73, 98, New RepString(fuenteTexto, "VOLUMEN"))

        paginas(paginaActual).AddMM(136, posicionTotales - (MarcaLinea * 3) + 3 - 8, New RepRectMM(plumaGris, brochaBlanca, 64, 8))
        paginas(paginaActual).AddMM(137, 95, New RepString(fuenteTexto, "CONDICIONES DE PAGO"))

        ' This expression always reduces to 107, the row of column-heading boxes under the label
        ' row.
        paginas(paginaActual).AddMM(9, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 26, 8))

        paginas(paginaActual).AddMM(9, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 10, 4))

        paginas(paginaActual).AddMM(19, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 18, 4))

        paginas(paginaActual).AddMM(35, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 72, 8))
        paginas(paginaActual).AddMM(107, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 10, 8))
        paginas(paginaActual).AddMM(117, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 10, 8))
        paginas(paginaActual).AddMM(127, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 18, 8))
        paginas(paginaActual).AddMM(145, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 30, 8))

        paginas(paginaActual).AddMM(175, posicionTotales - (MarcaLinea * 3) + 3, New RepRectMM(plumaGris, brochaBlanca, 25, 8))

        ' Column headings at fixed heights; the same x positions are used by the printed values
        ' below.
        paginas(paginaActual).AddMM(15 + conce_desc, 102, New RepString(fuenteTexto, "BULTOS"))
        paginas(paginaActual).AddMM(10 + conce_desc, 106, New RepString(fuenteTexto, "CANT."))

        paginas(paginaActual).AddMM(20 + conce_desc, 106, New RepString(fuenteTexto, "EMBALAJE"))

        paginas(paginaActual).AddMM(36 + conce_desc, 102, New RepString(fuenteTexto, "QUE EL REMITENTE DICE CONTIENEN"))

        paginas(paginaActual).AddMM(108 + conce_desc, 102, New RepString(fuenteTexto, "PESO"))
        paginas(paginaActual).AddMM(118 + conce_desc, 102, New RepString(fuenteTexto, "M3"))
        paginas(paginaActual).AddMM(118 + conce_desc, 106, New RepString(fuenteTexto, "ESTIM"))

        paginas(paginaActual).AddMM(128 + conce_desc, 102, New RepString(fuenteTexto, "PESO"))
        paginas(paginaActual).AddMM(128 + conce_desc, 106, New RepString(fuenteTexto, "ESTIMADO"))

        paginas(paginaActual).AddMM(146 + conce_desc, 102, New RepString(fuenteTexto, "CONCEPTO"))

        paginas(paginaActual).AddMM(187, 102, New RepString(fuenteTexto, "IMPORTE"))

        ' Drawing pass: also stops when conceptoActual reaches the end of the array, which ends
        ' the page when the data runs out.
        Do Until conceptos_impresos > ultimo_concepto Or conceptoActual = comprobante.Conceptos.Length
            ' Row y = 110 + wrapped-line offsets; every concept adds 3 mm at 338 and every extra
            ' wrapped line adds 3 mm more.
            paginas(paginaActual).AddMM(10 + conce_desc, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, datos.Tables("Conceptos").Rows(conceptoActual).Item("Cantidad")))

            ' A DBNull unit prints as "Pieza"; otherwise only its first 10 characters fit the
            ' packing column.
            paginas(paginaActual).AddMM(20 + conce_desc, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("Conceptos").Rows(conceptoActual).Item("Unidad")), "Pieza", Mid(datos.Tables("Conceptos").Rows(conceptoActual).Item("Unidad"), 1, 10))))

            paginas(paginaActual).AddRightMM(199, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, Format(CDec(datos.Tables("Conceptos").Rows(conceptoActual).Item("Importe")), "standard")))

            ' The description is printed at x 146 in 75-character pieces. cont_lineas1 grows only
            ' when another piece follows, so a single-line text adds no extra space.
            st = datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion")
            Do Until st = ""
                st2 = Left(st, conceptos_por_hoja - conce_desc)
                paginas(paginaActual).AddMM(146 + conce_desc, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, st2))
                If st.Length >= conceptos_por_hoja - conce_desc Then
                    st = Right(st, st.Length - conceptos_por_hoja + conce_desc)
                    ' A text of exactly 75 characters still takes this branch, so it adds 3 mm
                    ' with no second line drawn.
                    cont_lineas1 += 3
                Else
                    st = ""
                End If
            Loop
            ' The second description goes in the wide contents column at x 36, either split at CR
            ' LF breaks or wrapped like the first.
            If datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2").ToString <> "" Then

                'inicio descripcion 2
                Dim lin_desc2 As Integer
                Dim s As String
                Dim busca As String
                Dim procesa_regreso_carro As Integer = 0

                busca = vbCrLf

                ' Each match prints the text up to the CR LF, capped at 75 characters. Jumping
                ' posicion to lin_desc2 + 1 makes the Next step land just after the LF.
                For posicion As Integer = 1 To Len(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2")) Step 1

                    lin_desc2 = -1
                    lin_desc2 = InStr(posicion, datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"), busca)

                    If lin_desc2 > 0 Then
                        s = Mid(Mid(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"), posicion, lin_desc2 - posicion), 1, conceptos_por_hoja)

                        paginas(paginaActual).AddMM(36, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, s))
                        cont_lineas2 += 3
                        posicion = lin_desc2 + 1

                        procesa_regreso_carro = 1

                    Else
                        ' After at least one break, the remaining tail is printed once and the
                        ' loop ends. Text that ends with CR LF leaves no tail, so the loop just
                        ' runs out.
                        If procesa_regreso_carro = 1 Then
                            s = Mid(Mid(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"), posicion, Len(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2")) - posicion + 1), 1, conceptos_por_hoja)
                            paginas(paginaActual).AddMM(36, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, s))
                            cont_lineas2 += 3
                            Exit For
                        End If
                    End If
                Next


                ' No break was found, so the whole second description is wrapped at 75 characters
                ' and one 3 mm gap is added after it.
                If procesa_regreso_carro = 0 Then


                    st = datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2")
                    Do Until st = ""
                        st2 = Left(st, conceptos_por_hoja - conce_desc)
                        paginas(paginaActual).AddMM(36 + conce_desc, 110 + cont_lineas1 + cont_lineas2, New RepString(fuenteTexto, st2))
                        If st.Length >= conceptos_por_hoja - conce_desc Then
                            st = Right(st, st.Length - conceptos_por_hoja + conce_desc)
                            cont_lineas1 += 3
                        Else
                            st = ""
                        End If
                    Loop
                    cont_lineas2 += 3

                End If

            End If
            ' Advancing the shared index here is what lets the caller's page loop finish and lets
            ' the next page resume with the following row.
            conceptoActual += 1
            conceptos_impresos += 1
            cont_lineas2 += 3

        Loop

    End Sub

    ''' <summary>
    ''' Returns 0 when the text has no CR LF, otherwise one more than the breaks found. Example: "a"
    ''' CR LF "b" CR LF "c" gives 3. The step after a match lands right after the LF, so
    ''' directly adjacent CR LF pairs each count.
    ''' </summary>
    Private Function Contador_lineas_desc2(ByVal descripcion As String) As Integer
        Dim busca As String
        Dim posicion, lineas As Integer
        Dim encontro As Integer = 0
        lineas = 1
        busca = vbCrLf
        For caracter As Integer = 1 To Len(descripcion)
            posicion = 0
            posicion = InStr(caracter, descripcion, busca)
            If posicion > 0 Then
                lineas += 1
                caracter = posicion + 1
                encontro = 1
            End If
        Next
        If encontro = 0 Then
            lineas = 0
        End If
        Return lineas
    End Function

    ''' <summary>
    ''' Writes the fiscal regime line, the original chain in 90-character lines, the totals or
    ''' footer block, both seals, the optional image, the folio and the payment data. It starts on
    ''' the current page and adds pages when the chain is long.
    ''' </summary>
    Public Sub Gen_PDF_Sellos()
        Dim st As String = cadenaOriginal.ToString
        Dim i As Integer = 0
        Dim salta_pagina As Integer = 0
        Dim s2 As String
        Dim f As String
        Dim st2 As String
        Dim st6 As String
        ' The first 15 chain lines fit under the concept table; from the 16th line on, text moves
        ' to new pages.
        i = 15
        Dim ff As Integer = limiteCadena

        f = "Cadena original del complemento de certificación digital del SAT:"

        Try
            ' A missing Emisor table or regimenfiscal value only produces a message; the rest of
            ' the block still prints.
            paginas(paginaActual).AddMM(10, 27 + posicionTotales, New RepString(fuenteTexto, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try

        paginas(paginaActual).AddMM(10, 30 + posicionTotales, New RepString(fuenteTexto, f))

        Dim marcalinea As Integer = 0
        Dim x As Integer = 0
        Try
            ' Each pass prints 90 characters and removes them; marcalinea advances 3 mm only when
            ' more text follows.
            Do Until st = ""
                If x < i Then
                    s2 = Left(st, 90)
                    paginas(paginaActual).AddMM(10, 33 + posicionTotales + marcalinea, New RepString(fuenteTexto, s2))

                    If st.Length >= 90 Then
                        st = Right(st, st.Length - 90)
                        marcalinea += 3
                    Else
                        st = ""
                    End If
                    x += 1
                Else
                    If x = i Or x Mod 38 = 0 Then
                        marcalinea = 0
                        GenPdfEncabezado()
                        GenPdfDetalleEncabe()
                        ' The footer offset of 100 pulls GenPdfPieEncabe from its usual heights to
                        ' about 110 mm, with desplazamiento 41, on the continuation pages.
                        salta_pagina = 100
                        Try
                            paginas(paginaActual).AddMM(10, 27 + posicionTotales + marcalinea, New RepString(fuenteTexto, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))

                        Catch ex As Exception
                            MsgBox("Error en regimen fiscal" & ex.Message)
                        End Try

                        paginas(paginaActual).AddMM(10, 30 + posicionTotales + marcalinea, New RepString(fuenteTexto, f))


                        ' GenPdfPieEncabe has no handler for missing Venta or Impuestos data. Its
                        ' exceptions pass through the Throw below to the outer catch in
                        ' Gen_PDF_XMLComprobante, and the PDF is then not saved.
                        GenPdfPieEncabe(salta_pagina)
                    End If

                    s2 = Left(st, 90)
                    paginas(paginaActual).AddMM(10, 33 + posicionTotales + marcalinea, New RepString(fuenteTexto, s2))
                    If st.Length >= 90 Then
                        st = Right(st, st.Length - 90)
                        marcalinea += 3
                    Else
                        st = ""
                    End If
                    x += 1
                End If

            Loop
        Catch ex As Exception
            Throw
        End Try

        ' salta_pagina stays 0 only when the chain fit on the concept page; then totals use the
        ' posicionTotales-based layout, and otherwise the footer layout is drawn on the final
        ' page.
        If salta_pagina = 0 Then
            GenPdfTotales()
        Else
            GenPdfPieEncabe(salta_pagina)
        End If
        Try
            'Procedemos a graficar el sello y el certificado por pagina
            st6 = Left(timbreDigital.SelloCFD, 90)
            st2 = Right(timbreDigital.SelloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            st6 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            st2 = "#ERROR AL GENERAR EL SELLO DIGITAL"

        End Try

        ' The seals, folio and payment lines below sit at fixed offsets from posicionTotales plus
        ' the last chain line offset, so they follow the chain down the page.
        paginas(paginaActual).AddMM(10, 46 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Sello Digital del CFDI:"))
        paginas(paginaActual).AddMM(10, 49 + posicionTotales + marcalinea, New RepString(fuenteTexto, st6))
        paginas(paginaActual).AddMM(10, 52 + posicionTotales + marcalinea, New RepString(fuenteTexto, st2))

        Try
            'Procedemos a graficar el sello y el certificado por pagina
            st6 = Left(timbreDigital.SelloSAT, 90)
            st2 = Right(timbreDigital.SelloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            st6 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            st2 = "#ERROR AL GENERAR EL SELLO DIGITAL"

        End Try
        paginas(paginaActual).AddMM(10, 37 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Sello del SAT:"))
        paginas(paginaActual).AddMM(10, 40 + posicionTotales + marcalinea, New RepString(fuenteTexto, st6))
        paginas(paginaActual).AddMM(10, 43 + posicionTotales + marcalinea, New RepString(fuenteTexto, st2))

        ' The image path reuses the XML stem, so invoice f.xml needs f.jpg beside it; a missing
        ' file throws out of this method to the outer handler.
        If imprimirImagen = True Then

            Dim pos_punto As Long = InStrRev(rutaXml, ".", -1, vbBinaryCompare)
            Dim nombre_imagen As String = Left(rutaXml, pos_punto)
            imagenFactura = New FileStream(nombre_imagen & "jpg", FileMode.Open)
            If salta_pagina = 0 Then
                paginas(paginaActual).AddRightMM(196, 60 + 2 + posicionTotales, New RepImageMM(imagenFactura, 32, 32))
            Else
                paginas(paginaActual).AddRightMM(196, 60 + 2 + posicionTotales, New RepImageMM(imagenFactura, 32, 32))
            End If

        End If

        paginas(paginaActual).AddMM(10, 55 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Folio Fiscal:"))

        Try
            ' A stamp without a UUID leaves the folio value blank.
            paginas(paginaActual).AddMM(10, 58 + posicionTotales + marcalinea, New RepString(fuenteTexto, timbreDigital.UUID))
        Catch ex As Exception
            'no hay folio
        End Try

        Try
            ' DataTableCollection falls back to a case-insensitive name match, so "VentaFPAgo" and
            ' "ventafpago" reach the same table when it is the only one with that name.
            If datos.Tables("VentaFPAgo").Rows.Count > 0 Then
                paginas(paginaActual).AddMM(10, 62 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Forma de pago"))

                ' A null form-of-payment id or payment-row id prints "Pago No Identificado" and
                ' skips the currency, exchange rate and amount.
                If IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDFormaPago")) Or IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) Then

                    paginas(paginaActual).AddMM(10, 65 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Pago No Identificado"))

                Else
                    paginas(paginaActual).AddMM(10, 65 + posicionTotales + marcalinea, New RepString(fuenteTexto, datos.Tables("ventafpago").Rows(0).Item("FormaPago").ToString))

                    'moneda tipo de cambio y monto
                    paginas(paginaActual).AddMM(60, 62 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Moneda"))
                    paginas(paginaActual).AddMM(60, 65 + posicionTotales + marcalinea, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("Moneda")), "", datos.Tables("ventafpago").Rows(0).Item("Moneda"))))

                    'tipocambio
                    paginas(paginaActual).AddMM(90, 62 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Tipo de cambio"))
                    'en caso de que no haya tipo de cambio lo vaciamos
                    paginas(paginaActual).AddMM(90, 65 + posicionTotales + marcalinea, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("tipocambio")) = True, "", Format(datos.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))

                    'importe
                    paginas(paginaActual).AddMM(120, 62 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Importe"))
                    ' Exchange rate and amount use two decimals with thousands separators; DBNull
                    ' prints as empty.
                    paginas(paginaActual).AddMM(120, 65 + posicionTotales + marcalinea, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("importe")) = True, "", Format(datos.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))

                End If
            Else
                'no hay forma de pago
                paginas(paginaActual).AddMM(10, 62 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Forma de pago"))
                paginas(paginaActual).AddMM(10, 65 + posicionTotales + marcalinea, New RepString(fuenteTexto, "Pago No Identificado"))
            End If
            'fin ventafpago

        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Column headings for the chain continuation pages. Setting posicionTotales to 101 places the
    ''' regime line at 128, the chain label at 131 and chain text from 134 mm.
    ''' </summary>
    Public Sub GenPdfDetalleEncabe()

        paginas(paginaActual).AddMM(10, 90, New RepString(fuenteTitulo, "Se recogera en"))
        paginas(paginaActual).AddMM(110, 90, New RepString(fuenteTitulo, "Se entregara en"))

        desplazamiento = 41
        posicionTotales = desplazamiento + 60
        paginas(paginaActual).AddMM(9, desplazamiento + 60, New RepRectMM(plumaGris, brochaBlanca, 191, 10))
        paginas(paginaActual).AddRightMM(20, 95, New RepString(fuenteTexto, "Cant."))
        paginas(paginaActual).AddMM(25, 95, New RepString(fuenteTexto, "Descripción"))
        paginas(paginaActual).AddRightMM(199, 95, New RepString(fuenteTexto, "Importe"))
        paginas(paginaActual).AddRightMM(180, 95, New RepString(fuenteTexto, "P.U."))
    End Sub

    ''' <summary>
    ''' Totals block used when the chain fit on the concept page; each optional line moves the next
    ''' one down 4 mm via types.
    ''' </summary>
    Public Sub GenPdfTotales()

        '//////////// Total en letra ///////////////
        paginas(paginaActual).AddMM(9, 9 + posicionTotales, New RepString(fuenteTitulo, "Total en letra:"))
        paginas(paginaActual).AddRightMM(200, 24 + posicionTotales, New RepRectMM(plumaGris, brochaBlanca, 40, 24))
        paginas(paginaActual).AddMM(9, 24 + posicionTotales, New RepRectMM(plumaGris, brochaBlanca, 149, 14))
        ' Drops the last five characters of Total's text. A value rendered "1234.5600" keeps
        ' "1234", so the integer part depends on ToString giving four decimals.
        Dim st As String = Left(datos.Tables("Venta").Rows(0).Item("Total").ToString, datos.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        ' Text from ack for the whole pesos, then "PESOS ", then the two cents digits from the
        ' standard format, then "/100 M.N.". For 1234.56 the tail reads "PESOS 56/100 M.N.".
        paginas(paginaActual).AddMM(10, 14 + posicionTotales, New RepString(fuenteTexto, convertidorLetras.ack(Format(CDec(st), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        paginas(paginaActual).AddMM(10, 22 + posicionTotales, New RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO " & comprobante.formaDePago.ToString))

        '//////////// Impuestos ///////////////
        paginas(paginaActual).AddRightMM(178, 6 + posicionTotales, New RepString(fuenteTexto, "SubTotal:"))
        paginas(paginaActual).AddRightMM(199, 6 + posicionTotales, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        ' types starts 4 mm below the subtotal; each printed discount, VAT, withholding or IEPS
        ' line adds 4, so Total always lands below the last one.
        Dim types As Integer = 6 + posicionTotales + 4
        Try
            ' A missing or non-numeric DescImporte is swallowed, and no discount line is printed.
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0 Then
                paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "Desc.:"))
                types += 4
            End If
        Catch ex As Exception

        End Try


        Dim ieps As Double = 0.0F
        Try
            ' The first transfer is labelled IVA when its impuesto enum value is 0. IEPS is then
            ' summed over all transfers and printed after any withholding line.
            If comprobante.Impuestos IsNot Nothing And comprobante.Impuestos.Traslados IsNot Nothing Then
                If (comprobante.Impuestos.Traslados(0).impuesto) = 0 Then
                    paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "IVA:"))
                    paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(comprobante.Impuestos.Traslados(0).importe), "standard")))
                    types += 4
                End If
                If comprobante.Impuestos.Traslados IsNot Nothing Then

                    For Each impTras As cfdv32.ComprobanteImpuestosTraslado In comprobante.Impuestos.Traslados
                        If impTras.impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                            ieps = ieps + impTras.importe
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' The line shows the total withheld when it is nonzero.
            If comprobante.Impuestos.totalImpuestosRetenidos <> 0 Then
                paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "Retenciones:"))
                paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
                types += 4
            End If
        Catch ex As Exception
        End Try


        Try
            If ieps > 0 Then
                paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "IEPS:"))
                paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(ieps), "standard")))
                types += 4
            End If
        Catch ex As Exception
        End Try
        Try

            ' Each total is drawn three times, shifted 0.1 mm right and 0.1 mm down, which
            ' thickens the strokes into a bold look.
            paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "Total:"))
            paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

            paginas(paginaActual).AddRightMM(178.1, types, New RepString(fuenteTexto, "Total:"))
            paginas(paginaActual).AddRightMM(199.1, types, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

            paginas(paginaActual).AddRightMM(178, types + 0.1, New RepString(fuenteTexto, "Total:"))
            paginas(paginaActual).AddRightMM(199, types + 0.1, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Footer totals for continuation pages: every height is base - salta_pagina + desplazamiento.
    ''' With 100 and 41, SubTotal sits at 107 and the amount-in-text line at 115 mm.
    ''' </summary>
    Public Sub GenPdfPieEncabe(ByVal salta_pagina As Integer)

        ' Apart from the discount, nothing here is wrapped in a handler, so missing Venta or
        ' Impuestos data ends generation through the caller.
        paginas(paginaActual).AddMM(9, 169 - salta_pagina + desplazamiento, New RepString(fuenteTitulo, "Total en letra:"))
        paginas(paginaActual).AddRightMM(200, 184 - salta_pagina + desplazamiento, New RepRectMM(plumaGris, brochaBlanca, 40, 24))
        paginas(paginaActual).AddMM(9, 184 - salta_pagina + desplazamiento, New RepRectMM(plumaGris, brochaBlanca, 149, 14))
        ' Same five-character trim as in GenPdfTotales, so it carries the same assumption about
        ' four decimals in Total's text.
        Dim st As String = Left(datos.Tables("Venta").Rows(0).Item("Total").ToString, datos.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        paginas(paginaActual).AddMM(10, 174 - salta_pagina + desplazamiento, New RepString(fuenteTexto, convertidorLetras.ack(Format(CDec(st), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        paginas(paginaActual).AddMM(10, 182 - salta_pagina + desplazamiento, New RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO "))
        ' Without a formaDePago the text shows "Contado."; unlike GenPdfTotales, the value is
        ' printed at x 56 with a trailing dot.
        If comprobante.formaDePago IsNot Nothing Then
            paginas(paginaActual).AddMM(56, 182 - salta_pagina + desplazamiento, New RepString(fuenteTexto, comprobante.formaDePago.ToString + "."))
        Else
            paginas(paginaActual).AddMM(56, 182 - salta_pagina + desplazamiento, New RepString(fuenteTexto, "Contado."))
        End If

        paginas(paginaActual).AddRightMM(178, 166 - salta_pagina + desplazamiento, New RepString(fuenteTexto, "SubTotal:"))
        paginas(paginaActual).AddRightMM(199, 166 - salta_pagina + desplazamiento, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))

        'DESCUENTO
        Dim types As Integer = 166 - salta_pagina + desplazamiento + 4

        Try
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0 Then

                paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "Desc.:"))
                types += 4

            End If
        Catch ex As Exception

        End Try

        'IMPUESTOS
        Dim total_ieps As Double = 0.0F
        ' Same tax rules as GenPdfTotales: the first transfer is shown as IVA when its enum value
        ' is 0, and IEPS is summed over all transfers.
        If comprobante.Impuestos IsNot Nothing And comprobante.Impuestos.Traslados IsNot Nothing Then
            If (comprobante.Impuestos.Traslados(0).impuesto) = 0 Then
                paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "IVA:"))
                paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(comprobante.Impuestos.Traslados(0).importe), "standard")))
                types += 4
            End If
            If comprobante.Impuestos.Traslados IsNot Nothing Then

                For Each impTras As cfdv32.ComprobanteImpuestosTraslado In comprobante.Impuestos.Traslados
                    If impTras.impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        total_ieps = total_ieps + impTras.importe
                    End If
                Next

            End If
        End If

        'RETENIDOS
        If comprobante.Impuestos.totalImpuestosRetenidos <> 0 Then
            paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "Retenciones:"))
            paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
            types += 4
        End If

        If total_ieps > 0 Then
            paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "IEPS:"))
            paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, Format(CDec(total_ieps), "standard")))

            types += 4
        End If

        'TOTAL
        paginas(paginaActual).AddRightMM(178, types, New RepString(fuenteTexto, "Total:"))
        paginas(paginaActual).AddRightMM(199, types, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
        ' Triple drawing at 0.1 mm shifts gives the bold total, as in GenPdfTotales.
        paginas(paginaActual).AddRightMM(178.1, types, New RepString(fuenteTexto, "Total:"))
        paginas(paginaActual).AddRightMM(199.1, types, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
        paginas(paginaActual).AddRightMM(178, types + 0.1, New RepString(fuenteTexto, "Total:"))
        paginas(paginaActual).AddRightMM(199, types + 0.1, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

    End Sub

    ''' <summary>
    ''' Starts a new page and fills the shared header: series, folio, certificate, page count, logo,
    ''' issuing place, issuer, dates, payment terms and the sender and destination block.
    ''' </summary>
    Public Sub GenPdfEncabezado()

        ' Incrementing first keeps paginaActual pointing at the page every later Add call targets,
        ' so drawing and page creation must follow this order.
        paginaActual = paginaActual + 1
        paginas(paginaActual) = New Page(reporte)

        Dim st As New StringBuilder("")

        paginas(paginaActual).AddRightMM(130, 12, New RepString(fuenteTitulo, "Serie"))
        paginas(paginaActual).AddRightMM(130, 16, New RepString(fuenteTexto, comprobante.serie))
        paginas(paginaActual).AddRightMM(150, 12, New RepString(fuenteTitulo, "Folio"))
        paginas(paginaActual).AddRightMM(150, 16, New RepString(fuenteTexto, comprobante.folio))
        paginas(paginaActual).AddRightMM(200, 12, New RepString(fuenteTitulo, "No. de Serie del Certificado:"))
        paginas(paginaActual).AddRightMM(200, 16, New RepString(fuenteTexto, comprobante.noCertificado))
        paginas(paginaActual).AddMM(10, 12, New RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        paginas(paginaActual).AddMM(10, 16, New RepString(fuenteEmisor, "Este documento es una representación impresa de un CFDI"))

        paginas(paginaActual).AddMM(10, 21, New RepString(fuenteTitulo, "EMISOR"))
        paginas(paginaActual).AddMM(100, 21, New RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))

        paginas(paginaActual).AddMM(9, 55, New RepRectMM(plumaGris, brochaBlanca, 155, 33))

        paginas(paginaActual).AddMM(165, 30, New RepRectMM(plumaGris, brochaBlanca, 35, 8))
        paginas(paginaActual).AddMM(166, 21, New RepString(fuenteTitulo, "Fecha de Expedición"))

        ' Shows "Pág. n de N" with N from the estimate in Gen_PDF_XMLComprobante; a page created
        ' beyond that estimate shows a number above N.
        paginas(paginaActual).AddRightMM(164, 21, New RepString(fuenteChica, "Pág. " & paginaActual.ToString & " de " & totalPaginas.ToString & "."))

        ' The same logo stream is reused on every page; a failure to place it is ignored so the
        ' header still prints.
        If Not imagenLogo Is Nothing Then
            Try
                paginas(paginaActual).AddMM(10, 48, New RepImageMM(imagenLogo, 26, 25))
            Catch
            End Try
        End If

        Dim fecha_timbrado As String

        ' Each address part has its own Try, so a missing part (Nothing) is skipped instead of
        ' stopping the header; a missing exterior number still leaves a ".".
        Try
            st.Append((comprobante.Emisor.ExpedidoEn.calle.ToString))
        Catch ex As Exception
            st.Append("")
        End Try
        Try
            st.Append(" No. " & comprobante.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch
            st.Append(".")
        End Try
        Try
            st.Append(" Interior " & comprobante.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch
            st.Append("")
        End Try

        Try
            st.Append(" Col. " & comprobante.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch
            st.Append("")
        End Try
        Try
            st.Append(" C.P. " & comprobante.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            st.Append("")
        End Try


        paginas(paginaActual).AddMM(100, 25, New RepString(fuenteChica, st.ToString))

        st = New StringBuilder("")

        Try
            st.Append((comprobante.Emisor.ExpedidoEn.localidad.ToString & ", "))
        Catch
            st.Append("")
        End Try
        Try
            st.Append("Mpio.: " & (comprobante.Emisor.ExpedidoEn.municipio.ToString & ", "))
        Catch ex As Exception
            st.Append("")
        End Try
        Try
            st.Append("Edo.: " & (comprobante.Emisor.ExpedidoEn.estado.ToString & ", "))
        Catch
            st.Append("")
        End Try
        Try
            st.Append(comprobante.Emisor.ExpedidoEn.pais.ToString)
        Catch
            st.Append("")
        End Try
        paginas(paginaActual).AddMM(100, 27, New RepString(fuenteChica, st.ToString))


        ' The issuer name is split at 34 characters, with the remainder on the next line, to stay
        ' inside the issuer box.
        paginas(paginaActual).AddMM(39, 27, New RepString(fuenteEmisor, Mid(comprobante.Emisor.nombre.ToString, 1, 34)))
        paginas(paginaActual).AddMM(39, 31, New RepString(fuenteEmisor, Mid(comprobante.Emisor.nombre.ToString, 35, comprobante.Emisor.nombre.ToString.Length)))
        paginas(paginaActual).AddMM(39, 35, New RepString(fuenteEmisor, comprobante.Emisor.rfc.ToString))


        st = New StringBuilder("")
        ' Unlike the other parts, the fiscal street is not guarded, so a missing street ends the
        ' whole run through the caller's handler.
        st.Append((comprobante.Emisor.DomicilioFiscal.calle.ToString))
        Try
            st.Append(" No. " & comprobante.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch
            st.Append(".")
        End Try
        Try
            st.Append(" Interior " & comprobante.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch
            st.Append("")
        End Try
        Try
            st.Append(" Col. " & comprobante.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch
            st.Append("")
        End Try
        Try
            st.Append(" C.P. " & comprobante.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            st.Append("")
        End Try


        paginas(paginaActual).AddMM(10, 50, New RepString(fuenteTexto, st.ToString))


        st = New StringBuilder("")
        Try
            st.Append((comprobante.Emisor.DomicilioFiscal.localidad.ToString & ", "))
        Catch
            st.Append("")
        End Try

        Try
            st.Append("Mpio.: " & (comprobante.Emisor.DomicilioFiscal.municipio.ToString & ", "))
        Catch
            st.Append("")
        End Try
        Try
            st.Append("Edo.: " & (comprobante.Emisor.DomicilioFiscal.estado.ToString & ", "))
        Catch
            st.Append("")
        End Try
        Try

            st.Append(comprobante.Emisor.DomicilioFiscal.pais.ToString)

        Catch
            st.Append("")
        End Try
        paginas(paginaActual).AddMM(10, 54, New RepString(fuenteTexto, st.ToString))


        ' AddCB_MM is used for the date values, centred on x 182.5, inside the 35 mm boxes that
        ' start at 165.
        paginas(paginaActual).AddCB_MM(182.5, 27, New RepString(fuenteTexto, comprobante.fecha))

        'se imprime fecha hora de certificacion
        paginas(paginaActual).AddMM(166, 34, New RepString(fuenteTitulo, "Fecha de Certificación"))
        paginas(paginaActual).AddMM(165, 43, New RepRectMM(plumaGris, brochaBlanca, 35, 8))
        ' The certification time prints as yyyy-MM-dd HH:mm:ss, joining two separate Format calls
        ' with a space.
        fecha_timbrado = Format(timbreDigital.FechaTimbrado, "yyyy-MM-dd") & " " & Format(timbreDigital.FechaTimbrado, "HH:mm:ss")

        paginas(paginaActual).AddCB_MM(182.5, 40, New RepString(fuenteTexto, fecha_timbrado))

        paginas(paginaActual).AddMM(166, 46, New RepString(fuenteTitulo, "No. Serie Certificado SAT"))
        paginas(paginaActual).AddMM(165, 55, New RepRectMM(plumaGris, brochaBlanca, 35, 8))
        Try
            paginas(paginaActual).AddCB_MM(182.5, 52, New RepString(fuenteTexto, timbreDigital.NoCertificadoSAT))
        Catch ex As Exception
            'por ahora no se hace nada'
        End Try

        Try
            ' A DBNull or "C" condition prints "Contado."; any other value prints "Credito."; a
            ' missing Venta table prints nothing.
            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                paginas(paginaActual).AddRightMM(163.5, 54, New RepString(fuenteTexto, "Contado."))
            ElseIf datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                paginas(paginaActual).AddRightMM(163.5, 54, New RepString(fuenteTexto, "Contado."))
            Else
                paginas(paginaActual).AddRightMM(163.5, 54, New RepString(fuenteTexto, "Credito."))
            End If
        Catch ex As Exception
            'nada pasa
        End Try

        'nuevo formato facturas
        If datos.Tables("Emisor").Rows(0).Item("FormatoFactura").ToString = "2" Then

            ' With FormatoFactura "2", the sender comes from the CartaPorte row and the
            ' destination from the CFDI receiver. The other branch swaps these two sources.
            paginas(paginaActual).AddMM(10, 60, New RepString(fuenteTitulo, "RECEPTOR"))
            paginas(paginaActual).AddMM(9, 85, New RepRectMM(plumaGris, brochaBlanca, 191, 23))
            paginas(paginaActual).AddMM(109, 85, New RepRectMM(plumaGris, brochaBlanca, 91, 23))
            ' These CartaPorte reads are not guarded, so a missing table or row ends generation
            ' through the caller.
            paginas(paginaActual).AddMM(10, 85 - 16, New RepString(fuenteTexto, "REMITENTE  " & datos.Tables("CartaPorte").Rows(0).Item("EnviarNombre")))
            paginas(paginaActual).AddMM(10, 85 - 10, New RepString(fuenteTexto, "RFC  " & datos.Tables("CartaPorte").Rows(0).Item("EnviarRFC")))

            st = New StringBuilder("Domicilio  ")


            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarDom") & ".")
            Catch ex As Exception
                st.Append("")
            End Try
            paginas(paginaActual).AddMM(10, 85 - 7, New RepString(fuenteTexto, st.ToString))

            st = New StringBuilder("ORIGEN   ")


            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarContacto") & ", ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarPob") & ". ")
            Catch ex As Exception
                st.Append("")
            End Try

            paginas(paginaActual).AddMM(10, 85 - 19, New RepString(fuenteTexto, st.ToString))


            'Destino
            st = New StringBuilder("Destino  ")
            Try
                st.Append(comprobante.Receptor.Domicilio.referencia.ToString & ", ")

            Catch ex As Exception
                st.Append("")

            End Try
            Try
                st.Append(comprobante.Receptor.Domicilio.localidad.ToString & ", ")

            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append(comprobante.Receptor.Domicilio.municipio.ToString & ", ")

            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append(comprobante.Receptor.Domicilio.estado.ToString & ", ")

            Catch ex As Exception
                st.Append("")
            End Try
            Try
                st.Append(comprobante.Receptor.Domicilio.pais.ToString)

            Catch ex As Exception
                st.Append("")
            End Try
            paginas(paginaActual).AddMM(110, 85 - 19, New RepString(fuenteTexto, st.ToString))


            st = New StringBuilder("Destinatario  ")
            Try
                st.Append(Mid(comprobante.Receptor.nombre.ToString, 1, 105))

            Catch ex As Exception
                st.Append("")
            End Try

            paginas(paginaActual).AddMM(110, 85 - 16, New RepString(fuenteTexto, st.ToString))

            st = New StringBuilder("RFC  ")
            Try
                st.Append(comprobante.Receptor.rfc.ToString)
            Catch ex As Exception
                st.Append("")
            End Try
            paginas(paginaActual).AddMM(110, 85 - 13, New RepString(fuenteTexto, st.ToString))

            st = New StringBuilder("Domicilio  ")
            Try
                st.Append(comprobante.Receptor.Domicilio.calle.ToString & " ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append("No. " & comprobante.Receptor.Domicilio.noExterior.ToString & ". ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append("Interior " & comprobante.Receptor.Domicilio.noInterior.ToString & ". ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append("Col. " & comprobante.Receptor.Domicilio.colonia.ToString & ". ")
            Catch ex As Exception
                st.Append("")
            End Try
            Try
                st.Append("C.P. " & comprobante.Receptor.Domicilio.codigoPostal.ToString & ".")
            Catch ex As Exception
                st.Append("")
            End Try
            paginas(paginaActual).AddMM(110, 85 - 10, New RepString(fuenteTexto, st.ToString))

        Else

            paginas(paginaActual).AddMM(10, 60, New RepString(fuenteTitulo, "RECEPTOR"))

            paginas(paginaActual).AddMM(9, 85, New RepRectMM(plumaGris, brochaBlanca, 191, 23))
            paginas(paginaActual).AddMM(109, 85, New RepRectMM(plumaGris, brochaBlanca, 91, 23))

            ' In this layout the receiver's name is the sender, split at 105 characters over two
            ' lines.
            paginas(paginaActual).AddMM(10, 85 - 16, New RepString(fuenteTexto, "REMITENTE  " & Mid(comprobante.Receptor.nombre.ToString, 1, 105)))
            paginas(paginaActual).AddMM(10, 85 - 13, New RepString(fuenteTexto, Mid(comprobante.Receptor.nombre.ToString, 106, comprobante.Receptor.nombre.ToString.Length)))
            paginas(paginaActual).AddMM(10, 85 - 10, New RepString(fuenteTexto, "RFC  " & comprobante.Receptor.rfc.ToString))


            st = New StringBuilder("Domicilio  ")
            Try
                st.Append(comprobante.Receptor.Domicilio.calle.ToString & " ")
            Catch ex As Exception
                st.Append("")

            End Try

            Try
                st.Append("No. " & comprobante.Receptor.Domicilio.noExterior.ToString & ". ")
            Catch
                st.Append("")
            End Try

            Try
                st.Append("Interior " & comprobante.Receptor.Domicilio.noInterior.ToString & ". ")

            Catch
                st.Append("")
            End Try


            Try
                st.Append("Col. " & comprobante.Receptor.Domicilio.colonia.ToString & ". ")

            Catch
                st.Append("")
            End Try

            Try
                st.Append("C.P. " & comprobante.Receptor.Domicilio.codigoPostal.ToString & ".")
            Catch ex As Exception
                st.Append("")
            End Try
            paginas(paginaActual).AddMM(10, 85 - 7, New RepString(fuenteTexto, st.ToString))

            st = New StringBuilder("ORIGEN   ")


            Try
                st.Append(comprobante.Receptor.Domicilio.referencia.ToString & ", ")
            Catch ex As Exception
                st.Append("")
            End Try


            Try
                st.Append(comprobante.Receptor.Domicilio.localidad.ToString & ", ")
            Catch ex As Exception
                st.Append("")
            End Try
            Try
                st.Append(comprobante.Receptor.Domicilio.municipio.ToString & ", ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append(comprobante.Receptor.Domicilio.estado.ToString & ", ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append(comprobante.Receptor.Domicilio.pais.ToString)
            Catch ex As Exception
                st.Append("")
            End Try

            paginas(paginaActual).AddMM(10, 85 - 19, New RepString(fuenteTexto, st.ToString))

            'Destino
            st = New StringBuilder("Destino  ")
            Try

                ' Destination data comes from the first CartaPorte row; each field is guarded, so
                ' a missing value only leaves its part out.
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarContacto") & ", ")
            Catch ex As Exception
                st.Append("")
            End Try

            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarPob"))
            Catch ex As Exception
                st.Append("")
            End Try
            paginas(paginaActual).AddMM(110, 85 - 19, New RepString(fuenteTexto, st.ToString))


            st = New StringBuilder("Destinatario  ")
            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarNombre"))

            Catch ex As Exception
                st.Append("")
            End Try

            paginas(paginaActual).AddMM(110, 85 - 16, New RepString(fuenteTexto, st.ToString))


            st = New StringBuilder("RFC  ")
            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarRFC"))
            Catch ex As Exception
                st.Append("")
            End Try

            paginas(paginaActual).AddMM(110, 85 - 13, New RepString(fuenteTexto, st.ToString))

            st = New StringBuilder("Domicilio  ")
            Try
                st.Append(datos.Tables("CartaPorte").Rows(0).Item("EnviarDom"))
            Catch ex As Exception
                st.Append("")
            End Try


            paginas(paginaActual).AddMM(110, 85 - 10, New RepString(fuenteTexto, st.ToString))

        End If
    End Sub


End Module
End Namespace
