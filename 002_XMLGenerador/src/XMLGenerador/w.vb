' Builds a PDF printout of a CFD invoice with Root.Reports, combining the invoice deserialized
' from an XML file with a DataSet of concept rows, sale totals, taxes and payment data, and with
' the supplied original-chain text. aif stores the inputs and calls aig. aig deserializes the XML
' into ahn, opens a logo file and predicts the page count. It then alternates ain (page header)
' and aih (one page of concepts) until every concept row is placed. aij writes the chain, totals,
' seal and payment details, opening extra pages through ain, aik and aim when the chain overflows,
' and aig finally writes the PDF beside the XML. All layout state lives in module fields shared by
' these methods and is never reset, so the calls must run in this order and a second run continues
' from the values the first left.
Imports Root.Reports

Namespace XMLGenerador
Module w
    Dim nombreprueba As String = System.Environment.CommandLine

    ''' <summary>
    ''' Reader over the XML file; aif opens it and aig consumes it during deserialization and then
    ''' closes it.
    ''' </summary>
    Friend ahe As System.IO.StreamReader
    Dim rutaArchivo As String
    Friend ahg As String

    Friend ahi As String
    ''' <summary>
    ''' Original-chain text printed by aij. aif appends to it and nothing here clears it, so text
    ''' from an earlier aif call would stay in front of the next one.
    ''' </summary>
    Friend ahh As New System.Text.StringBuilder("")
    Dim letras As New XMLGenerador.Letras
    ''' <summary>
    ''' Vertical offset in mm under the concepts block. aih sets it to 96 plus 3 per counted line
    ''' and aik sets it to 101; aij and ail place their blocks from it.
    ''' </summary>
    Dim posY As Integer = 0
    ''' <summary>
    ''' Total shown in every header's page label; aig sets it before the first page is built.
    ''' </summary>
    Dim totalHojas As Integer = 0

    Friend ahj As Integer
    Dim logo As System.IO.FileStream
    ''' <summary>
    ''' Set to 41 by aih and aik; aim adds it to every y coordinate it uses.
    ''' </summary>
    Dim margen As Integer
    ''' <summary>
    ''' Index of the next Conceptos row to print. aih advances it, and aig's page loop stops when it
    ''' equals the table's row count.
    ''' </summary>
    Dim conceptoActual As Integer = 0
    ''' <summary>
    ''' Index into hojas of the page being drawn. ain increments it before creating a page, so the
    ''' first page is hojas(1) and hojas(0) stays empty.
    ''' </summary>
    Dim paginaActual As Integer = 0
    ''' <summary>
    ''' Number of page breaks predicted by aig, starting at zero; the document is sized for
    ''' numPaginas + 1 pages.
    ''' </summary>
    Dim numPaginas As Integer
    ''' <summary>
    ''' Tables read by name: Conceptos, Venta, OtrosImpuestos, emisor, VentaFPago and
    ''' FacturaOriginal.
    ''' </summary>
    Dim datos As System.Data.DataSet

    ''' <summary>
    ''' Invoice deserialized from the XML; every drawing method reads emisor, receptor, seal, tax
    ''' and header data from it.
    ''' </summary>
    Public ahn As cfdv22.Comprobante = New cfdv22.Comprobante
    ''' <summary>
    ''' Resized in aig to numPaginas + 1 as upper bound, which leaves slot 0 unused and one slot for
    ''' each predicted page.
    ''' </summary>
    Dim hojas(0) As Page
    ''' <summary>
    ''' Single report that every Page is created on; aig passes it to RT.ViewPDF at the end.
    ''' </summary>
    Dim reporte As New Root.Reports.Report(New PdfFormatter())
    Dim fuenteBase As New FontDef(reporte, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' Sizes are in mm: 2.0 for body text and titles, 1.5 for the small address and page-label
    ''' text.
    ''' </summary>
    Dim fuenteNegra As FontProp = New FontPropMM(fuenteBase, 2.0, System.Drawing.Color.Black)
    Dim fuenteTexto As FontProp = New FontPropMM(fuenteBase, 2.0, System.Drawing.Color.Black)
    Dim fuenteTitulo As FontProp = New FontPropMM(fuenteBase, 2.0, System.Drawing.Color.DarkBlue)
    Dim fuenteRoja As FontProp = New FontPropMM(fuenteBase, 2.0, System.Drawing.Color.Red)
    Dim fuenteChica As FontProp = New FontPropMM(fuenteBase, 1.5, System.Drawing.Color.Black)
    Dim fuenteChica2 As FontProp = New FontPropMM(fuenteBase, 1.5, System.Drawing.Color.Black)
    Dim brochaFondo As BrushProp = New BrushProp(reporte, System.Drawing.Color.White)
    ''' <summary>
    ''' Gray 0.2 pen and white brush shared by every frame drawn on the pages.
    ''' </summary>
    Dim plumaBorde As PenProp = New PenProp(reporte, 0.2, System.Drawing.Color.Gray)

    ''' <summary>
    ''' Stores the path and DataSet, appends the chain text and opens a reader on the XML, then
    ''' calls aig whether or not opening succeeded; a failure here is only shown in a message box.
    ''' </summary>
    Public Sub aif(ByVal archivoXml As String, ByVal cadenaOriginal As String, ByVal ds As DataSet)
        Try
            rutaArchivo = archivoXml
            ahh.Append(cadenaOriginal)

            ahe = New System.IO.StreamReader(rutaArchivo)
            datos = ds

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        aig()
    End Sub

    ''' <summary>
    ''' Runs the whole document: deserialize, open the logo, predict the page count, draw every
    ''' concept page, add the closing blocks through aij and write the PDF.
    ''' </summary>
    Public Sub aig()
        Try
            Dim ObjDeserializeXML As New System.Xml.Serialization.XmlSerializer(ahn.GetType)
            ' A deserialization failure ends the run before any page exists; the Finally still
            ' closes the reader.
            ahn = CType(ObjDeserializeXML.Deserialize(ahe), cfdv22.Comprobante)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            If ahe IsNot Nothing Then ahe.Close()
        End Try
        Dim LogoJpG As String
        LogoJpG = My.Application.Info.DirectoryPath.ToString
        Try
            ' The logo is looked for first in the application folder. Otherwise the folder path is
            ' cut back to its last backslash (C:\App\bin becomes C:\App\) and logo.jpg from there,
            ' failing that logo.bmp, is copied into the application folder under the name logo.jpg
            ' and opened.
            If (System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")) Then
                logo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open)
            Else
                LogoJpG = Mid(LogoJpG, 1, InStrRev(LogoJpG, "\"))
                If (System.IO.File.Exists(LogoJpG & "\logo.jpg")) Then
                    System.IO.File.Copy(LogoJpG & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' Spins until the copied file is visible, then opens it.
                    Do
                    Loop Until System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    logo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open)
                Else
                    System.IO.File.Copy(LogoJpG & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do
                    Loop Until System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    logo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", System.IO.FileMode.Open)
                End If
            End If
        Catch ex As Exception
            ' Any failure in the logo steps leaves logo as Nothing, and ain then draws pages
            ' without the image.
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
        End Try
        Try
            ahh.ToString()
            Dim conceptos As Integer = 0
            Dim renglones As Integer = 0
            ' The code width is taken from row conceptoActual, which is 0 here, and applied to
            ' every row; a null code counts as 0. Descriptions wrap at 75 minus that many
            ' characters: with a 5-character code, a 150-character description splits into 70, 70
            ' and 10, counting 3 lines.
            Dim largoCodigo As Integer = Len(If(IsDBNull(datos.Tables("Conceptos").Rows(conceptoActual).Item("Codigo")), "", datos.Tables("Conceptos").Rows(conceptoActual).Item("Codigo")))
            Dim ancho As Integer = 75
            Dim saltos As Integer = 0
            Dim i As Integer = 0
            Dim texto As String = ""
            ' Predicts page breaks with the same limits aih uses when filling pages: conceptos
            ' counts rows, plus one more for each row with a Descripcion2, and renglones counts
            ' wrapped lines.
            For i = 0 To ahn.Conceptos.Length - 1
                Dim renglonesPrevios As Integer = renglones
                Dim conceptosPrevios As Integer = conceptos
                    ' Row i of the table is paired with the XML concept of the same index, so the
                    ' table rows are expected to line up with ahn.Conceptos in order and count.
                    texto = datos.Tables("Conceptos").Rows(i).Item("Descripcion")
                    While texto <> ""
                        Dim trozo As String = Left(texto, ancho - largoCodigo)
                        renglones = renglones + 1

                        If texto.Length >= (ancho - largoCodigo) Then
                            texto = Right(texto, texto.Length - ancho + largoCodigo)
                        Else
                            texto = ""
                        End If
                    End While
                    ' A non-empty Descripcion2 counts as a second concept. Without CRLF breaks it
                    ' wraps like the description; with breaks, ContarSaltos supplies its line
                    ' count directly.
                    If datos.Tables("Conceptos").Rows(i).Item("Descripcion2").ToString <> "" Then
                        conceptos = conceptos + 1
                        saltos = ContarSaltos(datos.Tables("Conceptos").Rows(i).Item("Descripcion2").ToString)
                        If saltos = 0 Then
                            texto = datos.Tables("Conceptos").Rows(i).Item("Descripcion2")
                            While texto <> ""
                                Dim trozo As String = Left(texto, ancho - largoCodigo)
                                renglones = renglones + 1
                                If texto.Length >= (ancho - largoCodigo) Then
                                    texto = Right(texto, texto.Length - ancho + largoCodigo)

                                Else
                                    texto = ""
                                End If
                            End While
                        Else
                            renglones = renglones + saltos
                        End If
                    End If

                    conceptos = conceptos + 1
                ' The check runs after this row is counted, so the row itself can open the new
                ' page. A break is counted when earlier rows already exceed 20 concepts, or when
                ' lines reach 32 with at least one earlier row; the counters then restart with
                ' only this row's share. Example: 30 lines before plus a 4-line row gives 34, so
                ' numPaginas rises and renglones becomes 4.
                If conceptosPrevios > 20 Or (renglones >= 32 And conceptosPrevios > 0) Then
                    conceptos = conceptos - conceptosPrevios
                    renglones = renglones - renglonesPrevios
                    numPaginas = numPaginas + 1
                End If
            Next
            ' aij puts 15 chain lines of 100 characters under the concepts, then starts a page at
            ' its 15th line and at every 38th line after that.
            Dim lineasCadena As Integer = (ahh.Length + 99) \ 100
            If lineasCadena > 15 Then
                numPaginas = numPaginas + 1 + (lineasCadena - 1) \ 38
            End If
            ' Upper bound numPaginas + 1 gives slots 0 to numPaginas + 1; pages are stored from
            ' slot 1 on.
            ReDim hojas(numPaginas + 1)
            totalHojas = numPaginas + 1

            ' Each pass opens a page with ain and fills it with aih, which advances
            ' conceptoActual. This loop compares against the table's row count while aih stops at
            ' ahn.Conceptos.Length, so the two counts are expected to be equal.
            Do Until conceptoActual = datos.Tables("Conceptos").Rows.Count
                ain()
                aih()

            Loop
            ' aij continues on the last concept page, using the posY that aih left there.
            aij()

            Try
                Dim posPunto As Long
                ' Keeps the path up to and including its last dot, so C:\Facturas\A1.xml becomes
                ' C:\Facturas\A1.pdf. Any earlier PDF of that name is deleted before RT.ViewPDF is
                ' given the report and the path.
                posPunto = InStrRev(rutaArchivo, ".")
                rutaArchivo = Left(rutaArchivo, posPunto)
                If System.IO.File.Exists(rutaArchivo & "pdf") Then System.IO.File.Delete(rutaArchivo & "pdf")
                Root.Reports.RT.ViewPDF(reporte, rutaArchivo & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try


        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ' Reached after success or after a handled failure of the drawing steps, closing the logo
        ' stream opened above.
        If logo IsNot Nothing Then
            logo.Close()
            logo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Fills the current page with concept rows starting at conceptoActual. A first pass measures
    ''' rows as aig does and finds the offset of the last row that fits; a second pass draws the
    ''' frame, headers and those rows and moves conceptoActual past them.
    ''' </summary>
    Public Sub aih()
        hojas(paginaActual).AddMM(10.0, 90, New Root.Reports.RepString(fuenteTitulo, "Conceptos"))
        margen = 41
        Dim numConcepto As Integer = 0
        Dim renglones As Integer = 0
        ' fila walks ahead only while measuring; conceptoActual stays put until the drawing pass.
        Dim fila As Integer = conceptoActual
        Dim ultimoConcepto As Integer = 0
        ' Column positions and wrap width depend on this row's code length, measured once per
        ' page.
        Dim largoCodigo As Integer = Len(If(IsDBNull(datos.Tables("Conceptos").Rows(conceptoActual).Item("Codigo")), "", datos.Tables("Conceptos").Rows(conceptoActual).Item("Codigo")))
        Dim despDesc2 As Integer
        Dim impresos As Integer = 0
        Dim ancho As Integer = 75
        Dim despDesc As Integer = 0
        Dim saltos As Integer = 0

        Dim texto As String
        Dim trozo As String
        Try
            'inicio de ciclo
            While numConcepto <= 20 And fila <> ahn.Conceptos.Length

                ' The loop stops before a row once the page holds more than 20 concepts, and a row
                ' with Descripcion2 counts as two, so a page takes at most 21 plain rows, or 11
                ' rows that all have Descripcion2, before the 32-line limit is even considered.
                texto = datos.Tables("Conceptos").Rows(fila).Item("Descripcion")
                'verificar si la longitud del concepto es mayor que el ancho de la celda
                While texto <> ""
                    trozo = Left(texto, ancho - largoCodigo)
                    renglones = renglones + 1

                    If texto.Length >= (ancho - largoCodigo) Then
                        texto = Right(texto, texto.Length - ancho + largoCodigo)
                    Else
                        texto = ""
                    End If
                End While
                'verificar descripcion2
                If datos.Tables("Conceptos").Rows(fila).Item("Descripcion2").ToString <> "" Then
                    ' A non-empty Descripcion2 adds one to the concept count and its own lines:
                    ' ContarSaltos' count when it has CRLF breaks, otherwise its wrapped length.
                    numConcepto = numConcepto + 1
                    saltos = ContarSaltos(datos.Tables("Conceptos").Rows(fila).Item("Descripcion2").ToString)
                    If saltos = 0 Then
                        texto = datos.Tables("Conceptos").Rows(fila).Item("Descripcion2")
                        While texto <> ""
                            trozo = Left(texto, ancho - largoCodigo)
                            renglones = renglones + 1
                            If texto.Length >= (ancho - largoCodigo) Then
                                texto = Right(texto, texto.Length - ancho + largoCodigo)

                            Else
                                texto = ""
                            End If
                        End While

                    Else
                        renglones = renglones + saltos
                    End If


                End If
                'verificar si los renglones de las descripciones llegan a 32
                If renglones < 32 Or fila = conceptoActual Then
                    ' If the 32-line limit is reached, the row that crossed it is left for the
                    ' next page, unless it is the first row on the page.
                    ultimoConcepto = fila - conceptoActual
                Else : ultimoConcepto = fila - conceptoActual - 1
                    ' When the loop exits here, the lines of the row left for the next page stay
                    ' in renglones, which posY below also uses.
                    Exit While
                End If

                numConcepto += 1
                fila += 1
            End While

        Catch ex As Exception
            ' The message includes both counters to show where measuring stopped.
            MsgBox(ex.Message & "  " & numConcepto & "    " & ultimoConcepto)
        End Try

        ' posY is 96 plus 3 mm per counted line; for 10 lines it is 126, and ail and aij place
        ' their blocks below it.
        posY = 96 + (renglones * 3)
        ' The y passed (posY + 3, that is 99 + 3 per line) minus the height (3 per line + 8) is
        ' always 91, so the frame keeps one edge at 91 mm, just above the header row at 95, and
        ' grows by 3 mm per line.
        hojas(paginaActual).AddMM(1.0, posY + 3, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 199.0, renglones * 3 + 8))
        ' Headers shift right by one mm per code character: with a 5-character code, Cod. ends at
        ' 17 mm and Descripción starts at 49 mm.
        hojas(paginaActual).AddRightMM(12 + largoCodigo, 95, New Root.Reports.RepString(fuenteTexto, "Cod."))
        hojas(paginaActual).AddRightMM(22 + largoCodigo, 95, New Root.Reports.RepString(fuenteTexto, "Cant."))
        hojas(paginaActual).AddRightMM(42 + largoCodigo, 95, New Root.Reports.RepString(fuenteTexto, "U. Medida"))
        hojas(paginaActual).AddMM(44 + largoCodigo, 95, New Root.Reports.RepString(fuenteTexto, "Descripción"))

        hojas(paginaActual).AddRightMM(199.0, 95, New Root.Reports.RepString(fuenteTexto, "Importe"))
        hojas(paginaActual).AddRightMM(180.0, 95, New Root.Reports.RepString(fuenteTexto, "P.U."))

        Try
            ' Draws ultimoConcepto + 1 rows, since ultimoConcepto is an offset from the page's
            ' first row. Each row's y is 98 plus despDesc (3 mm per wrapped continuation line)
            ' plus despDesc2 (Descripcion2 lines and a 3 mm gap after each row).
            While impresos <= ultimoConcepto And conceptoActual <> ahn.Conceptos.Length
                hojas(paginaActual).AddRightMM(12 + largoCodigo, 98 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, CStr(If(IsDBNull(datos.Tables("Conceptos").Rows(conceptoActual).Item("Codigo")), "", datos.Tables("Conceptos").Rows(conceptoActual).Item("Codigo")))))
                hojas(paginaActual).AddRightMM(22 + largoCodigo, 98 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, CStr(datos.Tables("Conceptos").Rows(conceptoActual).Item("Cantidad"))))
                ' A null unit prints as Pieza; other units are cut to 10 characters.
                hojas(paginaActual).AddRightMM(42 + largoCodigo, 98 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datos.Tables("Conceptos").Rows(conceptoActual).Item("Unidad")), "Pieza", Mid$(CStr(datos.Tables("Conceptos").Rows(conceptoActual).Item("Unidad")), 1, 10))))
                ' The standard format adds thousands separators and two decimals in the current
                ' culture, so 1234.5 prints as 1,234.50 under a US culture.
                hojas(paginaActual).AddRightMM(180.0, 98 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, Format(CDec(datos.Tables("Conceptos").Rows(conceptoActual).Item("PrecioU")), "standard")))
                hojas(paginaActual).AddRightMM(199.0, 98 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, Format(CDec(datos.Tables("Conceptos").Rows(conceptoActual).Item("Importe")), "standard")))
                'verificar si la longitud del concepto es mayor que el ancho de la celda
                texto = datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion")
                While texto <> ""
                    trozo = Left(texto, ancho - largoCodigo)
                    ' Each chunk is drawn at the current y; the offset grows only when more text
                    ' remains, so a wrapped description moves every later item on the page down 3
                    ' mm per extra line.
                    hojas(paginaActual).AddMM(44 + largoCodigo, 98 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, trozo))

                    If texto.Length >= (ancho - largoCodigo) Then
                        texto = Right(texto, texto.Length - ancho + largoCodigo)
                        despDesc = despDesc + 3
                    Else
                        texto = ""
                    End If
                End While
                'verificar descripcion2
                If datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2").ToString <> "" Then
                    ' With CRLF breaks, each line is drawn at x 26 and cut to 75 characters with
                    ' no wrapping. After a match pos becomes the CR's position + 1 and the For
                    ' step adds one more, so the scan resumes right after the LF: for A, CR, LF,
                    ' B, B the lines drawn are A and BB.
                    Dim separador As String = vbCrLf
                    Dim hayPartes As Integer = 0
                    For pos As Integer = 1 To Len(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"))
                        Dim finLinea As Integer = -1
                        finLinea = InStr(pos, datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"), separador)
                        If finLinea > 0 Then
                            hojas(paginaActual).AddMM(26, 100.5 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, Mid$(Mid$(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"), pos, finLinea - pos), 1, ancho)))
                            despDesc2 = despDesc2 + 3
                            pos = finLinea + 1
                            hayPartes = 1
                        Else
                            ' The text after the last break is drawn only when at least one break
                            ' was found; with none, the wrapping branch below handles the whole
                            ' text.
                            If hayPartes = 1 Then
                                hojas(paginaActual).AddMM(26, 100.5 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, Mid$(Mid$(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2"), pos, Len(datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2")) - pos + 1), 1, ancho)))
                                despDesc2 = despDesc2 + 3
                            End If
                            Exit For
                        End If
                    Next pos
                    ' Without breaks, Descripcion2 wraps like the description but at x 26 +
                    ' largoCodigo and 2.5 mm lower, then adds 3 mm after its last line.
                    If hayPartes = 0 Then
                        texto = datos.Tables("Conceptos").Rows(conceptoActual).Item("Descripcion2")
                        While texto <> ""
                            trozo = Left(texto, ancho - largoCodigo)
                            hojas(paginaActual).AddMM(26 + largoCodigo, 100.5 + despDesc + despDesc2, New Root.Reports.RepString(fuenteTexto, trozo))
                            If texto.Length >= (ancho - largoCodigo) Then
                                texto = Right(texto, texto.Length - ancho + largoCodigo)
                                ' Wrapped Descripcion2 lines advance despDesc, so they push later
                                ' rows down the same way description lines do.
                                despDesc = despDesc + 3
                            Else
                                texto = ""
                            End If
                        End While
                        despDesc2 = despDesc2 + 3
                    End If
                End If
                ' Advancing conceptoActual per drawn row is what lets aig's loop and the next aih
                ' call resume where this page stopped.
                conceptoActual += 1
                impresos += 1
                ' Adds the 3 mm gap between rows.
                despDesc2 += 3
            End While
        Catch ex As Exception
            MsgBox(ex.Message & "  " & impresos & "    " & ultimoConcepto)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of lines a text splits into at CRLF, or 0 when it has no CRLF, so callers
    ''' read 0 as wrap by width instead. Example: uno, CRLF, dos, CRLF, tres gives 3; uno alone
    ''' gives 0, not 1.
    ''' </summary>
    Private Function ContarSaltos(ByVal texto As String) As Integer
        Dim hubo As Integer = 0
        Dim separador As String = vbCrLf
        Dim finLinea As Integer
        Dim lineas As Integer
        lineas = 1
        For pos As Integer = 1 To Len(texto)

            finLinea = 0
            finLinea = InStr(pos, texto, separador)
            If finLinea > 0 Then
                lineas = lineas + 1
                ' After a match the scan resumes at the match position + 2 plus the For step.
                pos = finLinea + 2
                hubo = 1
            End If
        Next pos

        If hubo = 0 Then
            lineas = 0
        End If
        ContarSaltos = lineas
        Exit Function
    End Function

    ''' <summary>
    ''' Draws the totals block on a page opened for the chain. Every y is its base minus
    ''' desplazamiento plus margen, so with desplazamiento 100 and margen 41 the block moves 59 mm
    ''' up: Total en letra lands at 110 mm and the totals box at 125 mm. It prints the same items as
    ''' ail.
    ''' </summary>
    Public Sub aim(ByVal desplazamiento As Integer)
        hojas(paginaActual).AddMM(1.0, 169 - desplazamiento + margen, New Root.Reports.RepString(fuenteTitulo, "Total en letra:"))
        hojas(paginaActual).AddRightMM(200.0, 184 - desplazamiento + margen, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 40.0, 24.0))
        hojas(paginaActual).AddMM(1.0, 184 - desplazamiento + margen, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 159.0, 14.0))
        ' Drops the last five characters of the total's text, leaving the integer part when the
        ' value is stored with four decimals: 1234.5600 gives 1234. The cents come separately from
        ' the last two characters of the standard format, for example 56 from 1,234.56.
        Dim enteros As String = Left(datos.Tables("Venta").Rows(0).Item("Total").ToString, datos.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        hojas(paginaActual).AddMM(1.0, 174 - desplazamiento + margen, New Root.Reports.RepString(fuenteTexto, letras.ack(Format(CDec(enteros), "############0")) & "PESOS " & Right$(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        hojas(paginaActual).AddMM(1.0, 182 - desplazamiento + margen, New Root.Reports.RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO"))
        If ahn.formaDePago IsNot Nothing Then
            hojas(paginaActual).AddMM(56.0, 182 - desplazamiento + margen, New Root.Reports.RepString(fuenteTexto, ahn.formaDePago.ToString + "."))
        Else
            hojas(paginaActual).AddMM(56.0, 182 - desplazamiento + margen, New Root.Reports.RepString(fuenteTexto, "Contado."))
        End If
        hojas(paginaActual).AddRightMM(178.0, 166 - desplazamiento + margen, New Root.Reports.RepString(fuenteTexto, "SubTotal:"))
        hojas(paginaActual).AddRightMM(199.0, 166 - desplazamiento + margen, New Root.Reports.RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        ' renglonY starts 4 mm below SubTotal and moves 4 mm down for each optional line printed,
        ' so Total lands right after the last one.
        Dim renglonY As Integer = 166 - desplazamiento + margen + 4
        Try
            ' Any error while reading or comparing the discount leaves the discount line out
            ' without a message.
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))

                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "Desc.:"))
                renglonY = renglonY + 4
            End If
        Catch ex As Exception

        End Try

        ' Only the first transfer is checked, and only for IVA. The other tax lines come from
        ' TImpuesto2 to TImpuesto10 in Venta, labelled from row 0 of OtrosImpuestos in columns
        ' Imp2Nombre to Imp5Nombre and Impuesto6Nombre to Impuesto10Nombre.
        If ahn.Impuestos IsNot Nothing And ahn.Impuestos.Traslados IsNot Nothing Then
            If ahn.Impuestos.Traslados(0).impuesto = cfdv22.c_impuesto.IVA Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "IVA:"))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(CDec(ahn.Impuestos.Traslados(0).importe), "standard")))
                renglonY = renglonY + 4
            End If
            ' Each extra tax prints only when it is non-null and positive.
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto2")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then

                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp2Nombre")))

                ' TImpuesto2 uses exactly two decimals; the others use two to four, so 1.125
                ' prints as 1.125 and 1.5 as 1.50.
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto3")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then

                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp3Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto4")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp4Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto5")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp5Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto6")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto6Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto7")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto7Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto8")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto8Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto9")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto9Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto10")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto10Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")))
                renglonY = renglonY + 4
            End If
        End If

        ' Retentions print only when non-zero.
        If ahn.Impuestos.totalImpuestosRetenidos <> 0 Then
            hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "Retenciones:"))
            hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(CDec(ahn.Impuestos.totalImpuestosRetenidos), "standard")))
            renglonY = renglonY + 4
        End If

        ' Total is drawn three times, the copies shifted 0.1 mm right and 0.1 mm down, which
        ' thickens its strokes.
        hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "Total:"))
        hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

        hojas(paginaActual).AddRightMM(178.1, renglonY, New Root.Reports.RepString(fuenteTexto, "Total:"))
        hojas(paginaActual).AddRightMM(199.1, renglonY, New Root.Reports.RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

        hojas(paginaActual).AddRightMM(178.0, renglonY + 0.1, New Root.Reports.RepString(fuenteTexto, "Total:"))
        hojas(paginaActual).AddRightMM(199.0, renglonY + 0.1, New Root.Reports.RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

    End Sub

    ''' <summary>
    ''' Writes the closing part of the invoice from posY on the current page: regimen fiscal, the
    ''' original chain in 100-character lines, the totals, the seal, payment details and
    ''' observations. When the chain passes 15 lines, it opens pages with ain and aik and redraws
    ''' the regimen, chain title and totals there.
    ''' </summary>
    Public Sub aij()
        Dim cadena As String = ahh.ToString
        Dim maxRenglones As Integer = 0
        Dim despY As Integer = 0
        Dim desplazamiento As Integer = 0
        ' 1.5 * 10 converts to 15, the number of chain lines kept on the first page.
        maxRenglones = 1.5 * 10
        Dim hojasTotales As Integer = totalHojas
        Dim linea As String
        Dim renglon As Integer = 0
        Dim selloInicio As String
        Dim selloFin As String
        Try
            ' A missing emisor table or column only shows a message; the rest still prints.
            hojas(paginaActual).AddMM(1.0, 27 + posY, New Root.Reports.RepString(fuenteTexto, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))

        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try

        hojas(paginaActual).AddMM(1.0, 30 + posY, New Root.Reports.RepString(fuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))
        despY = 0
        renglon = 0
        ' Each pass prints the next 100 characters 3 mm lower; text shorter than 100 characters
        ' ends the loop once printed.
        While cadena <> ""
            If renglon < maxRenglones Then
                linea = Left(cadena, 100)
                hojas(paginaActual).AddMM(1.0, 33 + posY + despY, New Root.Reports.RepString(fuenteTexto, linea))
                If cadena.Length >= 100 Then
                    cadena = Right(cadena, cadena.Length - 100)
                    despY = despY + 3
                Else
                    cadena = ""
                End If
                renglon = renglon + 1
            Else
                If renglon = maxRenglones Or renglon Mod 38 = 0 Then
                    despY = 0
                    ain()
                    aik()
                    ' A non-zero desplazamiento records that at least one chain page exists, which
                    ' decides between aim and ail after the loop.
                    desplazamiento = 100
                    Try
                        hojas(paginaActual).AddMM(1.0, 27 + posY + despY, New Root.Reports.RepString(fuenteTexto, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))

                    Catch ex As Exception
                        MsgBox("Error en regimen fiscal" & ex.Message)
                    End Try
                    hojas(paginaActual).AddMM(1.0, 30 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))
                    aim(desplazamiento)
                End If
                linea = Left(cadena, 100)
                hojas(paginaActual).AddMM(1.0, 33 + posY + despY, New Root.Reports.RepString(fuenteTexto, linea))
                If cadena.Length >= 100 Then
                    cadena = Right(cadena, cadena.Length - 100)
                    despY = despY + 3
                Else
                    cadena = ""
                End If
                renglon = renglon + 1
            End If

        End While
        ' With no chain page, ail places the totals right under the concepts using posY; otherwise
        ' aim places them on the current, last page.
        If desplazamiento = 0 Then

            ail()
        Else : aim(desplazamiento)
        End If

        Try
            ' Shows the first 100 and last 72 characters of the seal: for a 172-character seal the
            ' two lines are the whole seal, and a longer one has its middle left out. If sello is
            ' missing, ToString fails and both lines show the error text.
            selloInicio = Left(ahn.sello.ToString, 100)
            selloFin = Right(ahn.sello.ToString, 72)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            selloInicio = "#ERROR AL GENERAR EL SELLO DIGITAL"
            selloFin = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        ' The seal and payment blocks follow the chain at the despY where it ended.
        hojas(paginaActual).AddMM(1.0, 37 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Sello Digital del CFD:"))
        hojas(paginaActual).AddMM(1.0, 40 + posY + despY, New Root.Reports.RepString(fuenteTexto, selloInicio))
        hojas(paginaActual).AddMM(1.0, 43 + posY + despY, New Root.Reports.RepString(fuenteTexto, selloFin))


        Try
            ' DataSet table lookup ignores case when only one table matches, so VentaFPAgo and
            ' ventafpago name the same table. With no rows, or with a null IDFormaPago or
            ' IDVentaFPago, the block reads Pago No Identificado; otherwise row 0 prints in four
            ' columns at 1, 51, 81 and 111 mm.
            If datos.Tables("VentaFPAgo").Rows.Count > 0 Then
                hojas(paginaActual).AddMM(1.0, 49 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Forma de pago"))
                If IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDFormaPago")) Or IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) Then
                    hojas(paginaActual).AddMM(1.0, 52 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Pago No Identificado"))
                Else
                    hojas(paginaActual).AddMM(1.0, 52 + posY + despY, New Root.Reports.RepString(fuenteTexto, datos.Tables("ventafpago").Rows(0).Item("FormaPago")))
                    hojas(paginaActual).AddMM(51.0, 49 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Moneda"))
                    hojas(paginaActual).AddMM(51.0, 52 + posY + despY, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("Moneda")), "", datos.Tables("ventafpago").Rows(0).Item("Moneda"))))
                    hojas(paginaActual).AddMM(81.0, 49 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Tipo de cambio"))
                    ' A null exchange rate or amount prints empty; other values get two decimals
                    ' with thousands separators.
                    hojas(paginaActual).AddMM(81.0, 52 + posY + despY, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("tipocambio")), "", Format(datos.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))
                    hojas(paginaActual).AddMM(111.0, 49 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Importe"))
                    hojas(paginaActual).AddMM(111.0, 52 + posY + despY, New Root.Reports.RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("importe")), "", Format(datos.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
                End If
            Else
                hojas(paginaActual).AddMM(1.0, 49 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Forma de pago"))
                hojas(paginaActual).AddMM(1.0, 52 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Pago No Identificado"))
            End If

        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try

        Try
            ' Observations print in at most two lines: the first 150 characters, then everything
            ' after them, uncut. Any error in this block is ignored.
            If Not (datos.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(datos.Tables("Venta").Rows(0).Item("Observaciones"))) Then
                hojas(paginaActual).AddMM(10.0, 55 + posY + despY, New Root.Reports.RepString(fuenteTexto, "Observaciones"))
                linea = Left(CStr(datos.Tables("Venta").Rows(0).Item("Observaciones")), 150)

                hojas(paginaActual).AddMM(10.0, 58 + posY + despY, New Root.Reports.RepString(fuenteTexto, linea))
                If datos.Tables("Venta").Rows(0).Item("Observaciones").Length >= 150 Then
                    linea = Right(CStr(datos.Tables("Venta").Rows(0).Item("Observaciones")), datos.Tables("Venta").Rows(0).Item("Observaciones").Length - 150)
                    hojas(paginaActual).AddMM(10.0, 61 + posY + despY, New Root.Reports.RepString(fuenteTexto, linea))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws the concepts header on a chain page: a 10 mm frame at 101 mm and column titles at
    ''' fixed x, not shifted by code length.
    ''' </summary>
    Public Sub aik()
        hojas(paginaActual).AddMM(1.0, 90, New Root.Reports.RepString(fuenteTitulo, "Conceptos"))
        margen = 41
        ' posY 101 is where the chain lines and seal that follow on this page are placed from;
        ' margen 41 feeds aim.
        posY = 60 + margen
        hojas(paginaActual).AddMM(1.0, 60 + margen, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 199.0, 10.0))
        hojas(paginaActual).AddRightMM(11.0, 95, New Root.Reports.RepString(fuenteTexto, "Cod."))
        hojas(paginaActual).AddRightMM(21.0, 95, New Root.Reports.RepString(fuenteTexto, "Cant."))
        hojas(paginaActual).AddMM(26.0, 95, New Root.Reports.RepString(fuenteTexto, "Descripción"))

        hojas(paginaActual).AddRightMM(199.0, 95, New Root.Reports.RepString(fuenteTexto, "Importe"))
        hojas(paginaActual).AddRightMM(180.0, 95, New Root.Reports.RepString(fuenteTexto, "P.U."))

    End Sub

    ''' <summary>
    ''' Draws the totals block right under the concepts of the last concept page, every y relative
    ''' to posY: with posY 126, Total en letra is at 138 mm and SubTotal at 135 mm. It prints the
    ''' same items as aim.
    ''' </summary>
    Public Sub ail()
        hojas(paginaActual).AddMM(1.0, 12 + posY, New Root.Reports.RepString(fuenteTitulo, "Total en letra:"))
        hojas(paginaActual).AddRightMM(200.0, 27 + posY, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 40.0, 24.0))
        hojas(paginaActual).AddMM(1.0, 27 + posY, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 159.0, 14.0))
        Dim enteros As String = Left(datos.Tables("Venta").Rows(0).Item("Total").ToString, datos.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        hojas(paginaActual).AddMM(1.0, 17 + posY, New Root.Reports.RepString(fuenteTexto, letras.ack(Format(CDec(enteros), "############0")) & "PESOS " & Right$(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))

        hojas(paginaActual).AddMM(1.0, 25 + posY, New Root.Reports.RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO"))
        If ahn.formaDePago IsNot Nothing Then
            hojas(paginaActual).AddMM(56.0, 25 + posY, New Root.Reports.RepString(fuenteTexto, ahn.formaDePago.ToString + "."))
        Else
            hojas(paginaActual).AddMM(56.0, 25 + posY, New Root.Reports.RepString(fuenteTexto, "Contado."))
        End If

        hojas(paginaActual).AddRightMM(178.0, 9 + posY, New Root.Reports.RepString(fuenteTexto, "SubTotal:"))
        hojas(paginaActual).AddRightMM(199.0, 9 + posY, New Root.Reports.RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        Dim renglonY As Integer = 9 + posY + 4
        Try
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "Desc.:"))
                renglonY = renglonY + 4
            End If
        Catch ex As Exception

        End Try

        If ahn.Impuestos IsNot Nothing And ahn.Impuestos.Traslados IsNot Nothing Then
            If ahn.Impuestos.Traslados(0).impuesto = cfdv22.c_impuesto.IVA Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "IVA:"))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(CDec(ahn.Impuestos.Traslados(0).importe), "standard")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto2")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp2Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto3")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp3Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto4")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp4Nombre")))

                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto5")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp5Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto6")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto6Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto7")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto7Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto8")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto8Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto9")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto9Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")))
                renglonY = renglonY + 4
            End If
            If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto10")) AndAlso datos.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto10Nombre")))
                hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")))
                renglonY = renglonY + 4
            End If
        End If
        If ahn.Impuestos.totalImpuestosRetenidos <> 0 Then
            hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "Retenciones:"))
            hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, Format(CDec(ahn.Impuestos.totalImpuestosRetenidos), "standard")))
            renglonY = renglonY + 4
        End If

        hojas(paginaActual).AddRightMM(178.0, renglonY, New Root.Reports.RepString(fuenteTexto, "Total:"))
        hojas(paginaActual).AddRightMM(199.0, renglonY, New Root.Reports.RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

        hojas(paginaActual).AddRightMM(178.1, renglonY, New Root.Reports.RepString(fuenteTexto, "Total:"))
        hojas(paginaActual).AddRightMM(199.1, renglonY, New Root.Reports.RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

        hojas(paginaActual).AddRightMM(178.0, renglonY + 0.1, New Root.Reports.RepString(fuenteTexto, "Total:"))
        hojas(paginaActual).AddRightMM(199.0, renglonY + 0.1, New Root.Reports.RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
    End Sub

    ''' <summary>
    ''' Opens the next page and draws the header every page shares: certificate number, title,
    ''' emisor and expedition addresses, folio, original folio, date, approval, payment condition
    ''' and receptor. Optional fields are read inside their own Try blocks, so one missing part
    ''' leaves the rest of the header intact.
    ''' </summary>
    Public Sub ain()
        ' Incrementing first means the first call fills slot 1.
        paginaActual = paginaActual + 1
        hojas(paginaActual) = New Page(reporte)
        hojas(paginaActual).AddRightMM(200.0, 12, New Root.Reports.RepString(fuenteTitulo, "No. de certificado de sello digital:"))
        hojas(paginaActual).AddRightMM(200.0, 16, New Root.Reports.RepString(fuenteTexto, ahn.noCertificado.ToString))
        hojas(paginaActual).AddMM(60.0, 12, New Root.Reports.RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        hojas(paginaActual).AddMM(60.0, 16, New Root.Reports.RepString(fuenteNegra, "Este documento es una representación impresa de un CFD"))
        hojas(paginaActual).AddMM(60.0, 21, New Root.Reports.RepString(fuenteTitulo, "EMISOR"))
        hojas(paginaActual).AddMM(100.0, 21, New Root.Reports.RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))
        ' Frames: 105 × 35 mm around the emisor block and 35 × 8 mm around the folio.
        hojas(paginaActual).AddMM(60.0 - 1, 21 + 36, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 105, 35))
        hojas(paginaActual).AddMM(165, 21 + 9, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 35.0, 8.0))
        hojas(paginaActual).AddMM(165, 0.0 + 21, New Root.Reports.RepString(fuenteTitulo, "FOLIO"))
        ' The page label uses totalHojas as the total.
        hojas(paginaActual).AddRightMM(164, 0.0 + 21, New Root.Reports.RepString(fuenteChica, "Pág. " & paginaActual.ToString & " de " & CStr(totalHojas) & "."))
        If logo IsNot Nothing Then
            Try

                ' The same logo stream is passed to the image on every page; any failure drawing
                ' it is ignored and the page goes on without it.
                hojas(paginaActual).AddMM(1, 56, New Root.Reports.RepImageMM(logo, 57, 50))
            Catch ex As Exception
            End Try

        End If

        ' A missing address part throws on ToString and is left out, except a missing exterior
        ' number, which still adds a period.
        Dim domicilio As New System.Text.StringBuilder("")
        Try
            domicilio.Append(ahn.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(" No. " & ahn.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch ex As Exception
            domicilio.Append(".")
        End Try
        Try
            domicilio.Append(" Interior " & ahn.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(" Col. " & ahn.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(" C.P. " & ahn.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        ' The expedition address goes in two small-font lines at 25 and 27 mm.
        hojas(paginaActual).AddMM(90, 21 + 4, New Root.Reports.RepString(fuenteChica, domicilio.ToString))
        domicilio = New System.Text.StringBuilder("")
        Try
            domicilio.Append(ahn.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Mpio.: " & ahn.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Edo.: " & ahn.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(ahn.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            domicilio.Append("")
        End Try

        hojas(paginaActual).AddMM(90, 21 + 6, New Root.Reports.RepString(fuenteChica, domicilio.ToString))

        ' The emisor name is split at 60 characters; Mid$ returns an empty string when the name is
        ' shorter, so the second line is then blank.
        hojas(paginaActual).AddMM(60.0, 35, New Root.Reports.RepString(fuenteNegra, Mid$(ahn.Emisor.nombre.ToString, 1, 60)))
        hojas(paginaActual).AddMM(60.0, 38, New Root.Reports.RepString(fuenteNegra, Mid$(ahn.Emisor.nombre.ToString, 61, ahn.Emisor.nombre.ToString.Length)))
        hojas(paginaActual).AddMM(60.0, 41, New Root.Reports.RepString(fuenteNegra, ahn.Emisor.rfc.ToString))

        domicilio = New System.Text.StringBuilder("")
        ' The fiscal street is appended with no handler, so a missing DomicilioFiscal or calle
        ' ends ain and passes the error to its caller.
        domicilio.Append(ahn.Emisor.DomicilioFiscal.calle.ToString)
        Try
            domicilio.Append(" No. " & ahn.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception
            domicilio.Append(".")
        End Try
        Try
            domicilio.Append(" Interior " & ahn.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(" Col. " & ahn.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(" C.P. " & ahn.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        hojas(paginaActual).AddMM(60.0, 42 + 3, New Root.Reports.RepString(fuenteTexto, domicilio.ToString))

        domicilio = New System.Text.StringBuilder("")
        Try
            domicilio.Append(ahn.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Mpio.: " & ahn.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Edo.: " & ahn.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(ahn.Emisor.DomicilioFiscal.pais.ToString)
        Catch ex As Exception
            domicilio.Append("")
        End Try
        hojas(paginaActual).AddMM(60.0, 42 + 7, New Root.Reports.RepString(fuenteTexto, domicilio.ToString))
        Try

            ' Prints serie-folio centred at 169 mm; when serie is missing, its ToString throws and
            ' the folio alone is printed.
            hojas(paginaActual).AddCB_MM(169, 27, New Root.Reports.RepString(fuenteRoja, ahn.serie.ToString + "-" + ahn.folio.ToString))
        Catch ex As Exception
            hojas(paginaActual).AddCB_MM(169, 27, New Root.Reports.RepString(fuenteRoja, ahn.folio.ToString))
        End Try
        hojas(paginaActual).AddMM(171.5 + 6, 0.0 + 21, New Root.Reports.RepString(fuenteTitulo, "FOLIO ORIGINAL"))
        Try
            ' The original folio prints as Serie-NoDoc, or NoDoc alone when Serie is empty; errors
            ' such as a missing FacturaOriginal table are ignored and the field stays blank.
            If datos.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(datos.Tables("FacturaOriginal").Rows(0).Item("Serie")) Or Not IsDBNull(datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                    If datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then

                        hojas(paginaActual).AddCB_MM(184, 27, New Root.Reports.RepString(fuenteRoja, datos.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString + "-" + datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                    ElseIf datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                        hojas(paginaActual).AddCB_MM(184, 27, New Root.Reports.RepString(fuenteRoja, datos.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        hojas(paginaActual).AddMM(160 + 6, 34 + 0, New Root.Reports.RepString(fuenteTitulo, "FECHA"))
        hojas(paginaActual).AddMM(160 + 5, 43 + 0, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 35.0, 8.0))
        hojas(paginaActual).AddCB_MM(182.5, 40 + 0, New Root.Reports.RepString(fuenteTexto, ahn.fecha))
        hojas(paginaActual).AddMM(160 + 6, 46 + 0, New Root.Reports.RepString(fuenteTitulo, "Aprobación"))
        hojas(paginaActual).AddMM(160 + 5, 43 + 14, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 35.0, 10.0))
        hojas(paginaActual).AddCB_MM(175, 50, New Root.Reports.RepString(fuenteNegra, "No."))
        hojas(paginaActual).AddCB_MM(190, 50, New Root.Reports.RepString(fuenteNegra, "Año"))
        hojas(paginaActual).AddCB_MM(175, 50 + 6, New Root.Reports.RepString(fuenteTexto, ahn.noAprobacion.ToString))
        hojas(paginaActual).AddCB_MM(190, 50 + 6, New Root.Reports.RepString(fuenteTexto, ahn.anoAprobacion.ToString))
        Try
            ' A null CondPago or the value C prints Contado.; any other value prints Credito.
            If IsDBNull(datos.Tables("Venta").Rows(0).Item("CondPago")) Then
                hojas(paginaActual).AddRightMM(163.5, 56, New Root.Reports.RepString(fuenteTexto, "Contado."))
            ElseIf datos.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                hojas(paginaActual).AddRightMM(163.5, 56, New Root.Reports.RepString(fuenteTexto, "Contado."))
            Else
                hojas(paginaActual).AddRightMM(163.5, 56, New Root.Reports.RepString(fuenteTexto, "Credito."))
            End If
        Catch ex As Exception

        End Try
        hojas(paginaActual).AddMM(1.0, 60, New Root.Reports.RepString(fuenteTitulo, "RECEPTOR"))

        hojas(paginaActual).AddMM(1.0, 60 + 5 + 20, New Root.Reports.RepRectMM(plumaBorde, brochaFondo, 199.0, 23.0))
        ' The receptor name is split at 105 characters across two lines, 3 mm apart.
        hojas(paginaActual).AddMM(1.0, 60 + 6, New Root.Reports.RepString(fuenteTexto, Mid$(ahn.Receptor.nombre.ToString, 1, 105)))
        hojas(paginaActual).AddMM(1.0, 60 + 6 + 3, New Root.Reports.RepString(fuenteTexto, Mid$(ahn.Receptor.nombre.ToString, 106, ahn.Receptor.nombre.ToString.Length)))
        hojas(paginaActual).AddMM(1.0, 60 + 11 + 1, New Root.Reports.RepString(fuenteTexto, ahn.Receptor.rfc.ToString))
        domicilio = New System.Text.StringBuilder("")
        Try
            ' The receptor address is built like the emisor ones, with a trailing space after each
            ' part, and printed in two lines at 75 and 78 mm inside the 199 × 23 mm frame.
            domicilio.Append(ahn.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try

            domicilio.Append("No. " & ahn.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Interior " & ahn.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Col. " & ahn.Receptor.Domicilio.colonia.ToString & ". ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("C.P. " & ahn.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        hojas(paginaActual).AddMM(1, 60 + 5 + 10, New Root.Reports.RepString(fuenteTexto, domicilio.ToString))
        domicilio = New System.Text.StringBuilder("")

        Try
            domicilio.Append(ahn.Receptor.Domicilio.localidad.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Mpio.: " & ahn.Receptor.Domicilio.municipio.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append("Edo.: " & ahn.Receptor.Domicilio.estado.ToString & ", ")
        Catch ex As Exception
            domicilio.Append("")
        End Try
        Try
            domicilio.Append(ahn.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            domicilio.Append("")
        End Try
        hojas(paginaActual).AddMM(1, 60 + 5 + 13, New Root.Reports.RepString(fuenteTexto, domicilio.ToString))

    End Sub

End Module
End Namespace
