' Reads a comprobante XML file into factura, lays it out as a PDF with Root.Reports, and saves the
' PDF beside the input with a .pdf extension. sacaXML stores the path, the original-chain text,
' the DataSet and the stamp in module fields, rebuilds the report, fonts and pen, opens the
' reader, and then hands off to generarXML. generarXML deserializes the file, opens the logo and
' estimates page counts. It then pairs PreparaPagina with AddDetalle until contHojas reaches the
' Conceptos row count, and ends with AddCadOriginalYDigital, which prints the chain, seals, totals
' (through AddTotales or AddSello), QR, folio, payment and notes. All drawing goes to
' pages(pagina), so PreparaPagina must run before anything is drawn on a page. Later sections are
' placed relative to the renglones value left by AddDetalle or AddCabezera.
Imports System.IO
Imports Root.Reports
Imports XMLGenerador


Module XMLGen

#Region "Declaraciones"

    Dim Commandline As String = System.Environment.CommandLine

    ''' <summary>
    ''' Opened on the input path in sacaXML and closed in generarXML's Finally once deserialization
    ''' has been tried, whether it succeeded or not.
    ''' </summary>
    Friend sw As StreamReader

    'entrada
    Dim archivo As String
    Friend sello As String
    Friend noserie As String
    Friend numero As Integer
    'Salida
    Friend sr2 As New System.Text.StringBuilder("")

    ''' <summary>
    ''' Its ack method gets the integer part of the total, and the result is followed by "PESOS" and
    ''' the cents in both totals blocks.
    ''' </summary>
    Dim letras As New XMLGenerador.Letras
    ''' <summary>
    ''' Vertical base in millimetres for everything drawn below the item box. AddDetalle sets it to
    ''' 96 plus 3 per counted description line, and AddCabezera sets it to 101. The chain, seals,
    ''' totals, folio and payment rows are all offsets from it.
    ''' </summary>
    Dim renglones As Integer = 0
    ''' <summary>
    ''' Set to the estimated page count plus one in generarXML. AddCadOriginalYDigital copies it and
    ''' raises the copy each time it adds a page, using it as the upper bound when resizing pages.
    ''' </summary>
    Dim sumatotales As Integer = 0
    ''' <summary>
    ''' The instance created here only supplies the runtime type for the XmlSerializer; generarXML
    ''' replaces it with the deserialized comprobante.
    ''' </summary>
    Public factura As New XMLGenerador.cfdv32.Comprobante
    ''' <summary>
    ''' Indexed by pagina. PreparaPagina increments pagina before creating a page, so index 0 is
    ''' never filled.
    ''' </summary>
    Dim pages As Root.Reports.Page() = New Root.Reports.Page(0) {}
    ''' <summary>
    ''' These initial objects are replaced in sacaXML before each run, so every PDF starts from a
    ''' new Report, with fonts, brush and pen created against that report.
    ''' </summary>
    Dim report As New Root.Reports.Report(New Root.Reports.PdfFormatter)
    Dim defFont As New Root.Reports.FontDef(report, Root.Reports.FontDef.StandardFont.Helvetica)
    Dim fontCabeza As Root.Reports.FontProp = New Root.Reports.FontPropMM(defFont, 2.0, Color.Black)
    Dim font3 As Root.Reports.FontProp = New Root.Reports.FontPropMM(defFont, 2.0, Color.Black)
    Dim font2 As Root.Reports.FontProp = New Root.Reports.FontPropMM(defFont, 2.0, Color.DarkBlue)
    Dim fontrojo As Root.Reports.FontProp = New Root.Reports.FontPropMM(defFont, 2.0, Color.Red)
    Dim font4 As Root.Reports.FontProp = New Root.Reports.FontPropMM(defFont, 1.0, Color.Black)
    Dim font5 As Root.Reports.FontProp = New Root.Reports.FontPropMM(defFont, 1.5, Color.Black)
    Dim brush As New Root.Reports.BrushProp(report, Color.White)
    Dim pen As New Root.Reports.PenProp(report, 0.2, Color.Gray)
    ''' <summary>
    ''' Opened once per run in generarXML and drawn by PreparaPagina on each page, so it stays open
    ''' until generarXML's Finally closes it.
    ''' </summary>
    Dim logo As FileStream
    ''' <summary>
    ''' Opened in AddCadOriginalYDigital when enXml is set, and closed and cleared in generarXML's
    ''' Finally.
    ''' </summary>
    Dim qr As FileStream
    Dim finpgal As Integer 'Indica que renglones le estan quedando por dibujar en la hoja para indicarle que continue en otra
    ''' <summary>
    ''' Index of the next Conceptos row to draw. AddDetalle advances it, and the page loop in
    ''' generarXML ends when it equals the row count.
    ''' </summary>
    Dim contHojas As Integer = 0
    ''' <summary>
    ''' Current page index, starting at 0 before the first PreparaPagina, so the first printed page
    ''' is "Pág. 1".
    ''' </summary>
    Dim pagina As Integer = 0
    ''' <summary>
    ''' The total printed in each page's "Pág. n de N" header, fixed in generarXML before any page
    ''' is drawn.
    ''' </summary>
    Dim paginas As Integer
    Dim ds As DataSet
    ''' <summary>
    ''' Enables the QR image block in AddCadOriginalYDigital; sacaXML only ever assigns it True.
    ''' </summary>
    Dim enXml As Boolean
    ''' <summary>
    ''' Source of the seals, folio UUID, stamp date and SAT certificate number printed on the PDF.
    ''' </summary>
    Dim tfd As TimbreFiscalDigital
#End Region

    ''' <summary>
    ''' Entry point. ruta is the XML path, adventencias becomes the original-chain text, and dts
    ''' must hold the Conceptos, emisor, Venta, VentaFPAgo and Retenciones tables read while
    ''' drawing. A failure while preparing is shown in a message box.
    ''' </summary>
    Sub sacaXML(ByVal ruta As String, ByVal adventencias As String, ByVal dts As DataSet, ByVal timbre As TimbreFiscalDigital, Optional ByVal xml As Boolean = False)
        Try
            ' Passing False leaves enXml as an earlier call left it.
            If (xml = True) Then
                enXml = True
            End If
            archivo = ruta
            ' sr2 is module-level and cleared here, so only this call's text is printed as the
            ' original chain.
            sr2.Length = 0
            ' This text is the whole original chain. Its length sets the chain page count, and
            ' AddCadOriginalYDigital prints it in 90-character lines.
            sr2.Append(adventencias)
            ' Page and row counters are reset so a second call in the same process starts again at
            ' page 1 and row 0.
            pagina = 0
            contHojas = 0
            report = New Root.Reports.Report(New Root.Reports.PdfFormatter)
            defFont = New Root.Reports.FontDef(report, Root.Reports.FontDef.StandardFont.Helvetica)
            fontCabeza = New Root.Reports.FontPropMM(defFont, 2.0, Color.Black)
            font3 = New Root.Reports.FontPropMM(defFont, 2.0, Color.Black)
            font2 = New Root.Reports.FontPropMM(defFont, 2.0, Color.DarkBlue)
            fontrojo = New Root.Reports.FontPropMM(defFont, 2.0, Color.Red)
            font4 = New Root.Reports.FontPropMM(defFont, 1.0, Color.Black)
            font5 = New Root.Reports.FontPropMM(defFont, 1.5, Color.Black)
            brush = New Root.Reports.BrushProp(report, Color.White)
            pen = New Root.Reports.PenProp(report, 0.2, Color.Gray)
            ' archivo is reused later to build the PDF and QR paths by cutting at its last dot, so
            ' the path should carry an extension.
            sw = New StreamReader(archivo)
            tfd = timbre

            ds = dts
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        ' Called outside the Try, so it runs even when a step above threw.
        generarXML()
    End Sub

    Sub generarXML()
        Try
            ' The serializer is built from factura's runtime type, which is why factura is created
            ' at module level before any XML is read.
            Dim mySerializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(factura.GetType)
            ' On a deserialization error the message is shown and Exit Sub leaves before any PDF
            ' work, while the Finally below still closes the reader.
            factura = CType(mySerializer.Deserialize(sw), XMLGenerador.cfdv32.Comprobante)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

        'DIRECTORIO DEL LOGO
        Dim ArchivoLogo As String
        ' Starts as the application directory. The fallback branch cuts it after the last
        ' backslash to reach the parent folder, e.g. C:\App\Bin becomes C:\App\.
        ArchivoLogo = My.Application.Info.DirectoryPath.ToString()

        Try
            'VERIFICAR QUE EXISTA EL ARCHIVO
            If File.Exists(My.Application.Info.DirectoryPath.ToString() & "\logo.jpg") Then
                ' Opened with FileMode.Open and kept open for the whole run, because each page
                ' header draws from this stream.
                logo = New FileStream(My.Application.Info.DirectoryPath.ToString() & "\logo.jpg", FileMode.Open)
            Else
                ' Si NO existe
                ArchivoLogo = Mid(ArchivoLogo, 1, InStrRev(ArchivoLogo, "\"))
                ' COPIA DE LA CARPETA PADRE A CARPETA HIJA
                If File.Exists(ArchivoLogo + "\logo.jpg") Then
                    ' Copies the parent folder's logo.jpg into the application folder; the empty
                    ' loop below waits until File.Exists sees the copy before it is opened.
                    File.Copy(ArchivoLogo + "\logo.jpg", My.Application.Info.DirectoryPath.ToString() & "\logo.jpg")

                    ' Verificamos se se completa la copia
                    Do
                    Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString() & "\logo.jpg")

                    logo = New FileStream(My.Application.Info.DirectoryPath.ToString() & "\logo.jpg", FileMode.Open)
                Else
                    ' With no logo.jpg in the parent folder, the parent's logo.bmp is copied under
                    ' the name logo.jpg. If that file is missing too, File.Copy throws, the Catch
                    ' shows a notice, and pages are drawn without a logo.
                    File.Copy(ArchivoLogo + "\logo.bmp", My.Application.Info.DirectoryPath.ToString() & "\logo.jpg")

                    ' Verificamos se se completa la copia
                    Do
                    Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString() & "\logo.jpg")

                    logo = New FileStream(My.Application.Info.DirectoryPath.ToString() & "\logo.jpg", FileMode.Open)
                End If

            End If

        Catch ex As Exception
            ' Only a notice is shown; the report is still built, and PreparaPagina skips the logo
            ' while logo is Nothing.
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)

        End Try

        '****************************************************************
        '******* C O M I E N Z A  L A  C R E A C I O N  D E L  R E P O R T E
        '****************************************************************
        Try
            'SACAR EL NUMERO DE PAGINAS
            'DETALLE
            Dim nCadenaOriginal As Integer = 0
            ' Snapshot of the chain text, used only to count lines for the page estimates below.
            Dim scadenaOrginal As String = sr2.ToString
            ' Page count for the item list is a ceiling of rows over 35 per page, e.g. 70 items
            ' give 2 pages and 71 give 3; it is the item part of the N printed as "Pág. n de N".
            paginas = factura.Conceptos.Length \ 35
            ' The whole division counts items from factura while this remainder test counts
            ' DataSet rows, so both sources are expected to list the same items.
            If (ds.Tables("Conceptos").Rows.Count() Mod 35) > 0 Then
                paginas += 1
            End If
            ' Keeps the item-page count alone, so the printed total can be rebuilt from it after
            ' the array-size estimate below.
            Dim paginasDetalle As Integer = paginas
            'DETERMINANDO PAGINAS OBTENIDAS POR CADENA ORIGINAL Y XML
            nCadenaOriginal = scadenaOrginal.Length \ 90

            ' nCadenaOriginal is the number of whole 90-character chain lines, which are added at
            ' 38 lines per page, rounded up. Example: 4000 characters give 44 lines, so 44 \ 38 =
            ' 1 page plus 1 for the remainder, 2 in all.
            paginas += nCadenaOriginal \ 38

            If (nCadenaOriginal Mod 38) > 0 Then
                paginas += 1
            End If

            ' pages is sized from the larger estimate plus a spare slot, so PreparaPagina can fill
            ' indices 1 up to paginas + 1 without going out of range.
            ReDim pages(paginas + 1)
            sumatotales = paginas + 1
            ' The printed total adds only the pages the chain needs past the 15 lines that fit
            ' on the last item page.
            Dim lineasCadena As Integer = (scadenaOrginal.Length + 89) \ 90
            ' paginas is reset to the item pages before adding the chain pages for the printed
            ' total.
            paginas = paginasDetalle
            ' Example: 4000 characters give (4000 + 89) \ 90 = 45 lines; 45 > 15, so 1 + 44 \ 38 =
            ' 2 pages are added. A chain of 1350 characters or fewer gives 15 lines or fewer and
            ' adds none.
            If lineasCadena > 15 Then
                paginas += 1 + (lineasCadena - 1) \ 38
            End If


            'CREAR CABECERA - DETALLE
            While (contHojas <> ds.Tables("Conceptos").Rows.Count)
                ' Each pass starts a page and draws as many items as fit. The loop relies on
                ' AddDetalle advancing contHojas; with no Conceptos rows the body never runs and
                ' no page is prepared before the chain is written.
                PreparaPagina()
                AddDetalle()
            End While
            'escritura de la cadena original y guardamos en la ultima hoja
            AddCadOriginalYDigital()
            ' The chain, seals and totals above go on the last item page, or on pages added from
            ' there, starting from the renglones left by the final AddDetalle.
            Try
                Dim pos As Long
                ' Keeps the path through its last dot so "pdf" can be appended; e.g.
                ' C:\out\F12.xml becomes C:\out\F12. and is saved as C:\out\F12.pdf. With no dot,
                ' pos is 0 and the name becomes just "pdf".
                pos = InStrRev(archivo, ".")
                archivo = Left(archivo, pos)
                If File.Exists(archivo & "pdf") Then
                    ' An existing PDF is deleted first; if it is locked, the Delete or Save error
                    ' is shown by the inner Catch and the run ends without a new file.
                    File.Delete(archivo & "pdf")
                End If
                report.Save(archivo & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try

        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        Finally
            ' Runs whether or not the report was saved, and clears both fields so the next run
            ' opens the files again.
            If logo IsNot Nothing Then
                logo.Close()
                logo = Nothing
            End If
            If qr IsNot Nothing Then
                qr.Close()
                qr = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Draws one page of items in two passes over the same rows. The first pass counts how many
    ''' items and wrapped lines fit. The box is then sized to that count, the column headings are
    ''' drawn, and the second pass draws the counted items while advancing contHojas and
    ''' pagina-relative positions.
    ''' </summary>
    Sub AddDetalle()
        'Segunda parte de la cabezera
        '************************************************************
        pages(pagina).AddMM(10, 90, New RepString(font2, "Conceptos"))
        finpgal = 41
        Dim nFilas As Integer = 0
        Dim nRenglones As Integer = 0
        Dim renglon As Integer = contHojas
        Dim espaPartida As Integer = 0
        ' Length of the first item's Codigo on this page. It shifts the code, quantity, unit and
        ' description columns right and narrows the wrap width to n minus this value for the whole
        ' page. Example: a 5-character code gives 70-character description lines, with columns 5
        ' mm further right.
        Dim nEncabezadol As Integer = Len(If(IsDBNull(ds.Tables("Conceptos").Rows(contHojas)("Codigo")), "", ds.Tables("Conceptos").Rows(contHojas)("Codigo")))
        Dim yaux As Integer
        Dim nRenglonss As Integer = 0
        ' Base number of description characters per printed line before the code-length
        ' adjustment.
        Dim n As Integer = 75
        Dim filas As Integer = 0

        'ciclo para contar el numero de renglones son saltos de linea
        While Not (nFilas > 40 Or renglon = factura.Conceptos.Length)
            Dim tempdes As String = ds.Tables("Conceptos").Rows(renglon)("Descripcion")
            ' Counts lines by slicing off one wrap width at a time. With a width of 70, a
            ' 150-character description counts 3 lines (70, 70, 10). One of exactly 70 counts 1,
            ' because Right with length 0 empties it.
            While (tempdes <> "")
                Dim unCadena As String = Left(tempdes, n - nEncabezadol)
                nRenglones += 1
                If (tempdes.Length >= n - nEncabezadol) Then
                    tempdes = Right(tempdes, tempdes.Length - n + nEncabezadol)
                Else
                    tempdes = ""
                End If
            End While

            ' A non-empty Descripcion2 adds one to the item count and is line-counted with the
            ' same wrap width as the main description.
            If ds.Tables("Conceptos").Rows(renglon)("Descripcion2").ToString() <> "" Then
                nFilas += 1
                'termInación de obtener descripcion 2
                Dim auxiliar1 As String = ds.Tables("Conceptos").Rows(renglon)("Descripcion2")
                While (auxiliar1 <> "")
                    Dim unCadena As String = Left(auxiliar1, n - nEncabezadol)
                    nRenglones += 1
                    If (auxiliar1.Length >= n - nEncabezadol) Then
                        auxiliar1 = Right(auxiliar1, auxiliar1.Length - n + nEncabezadol)
                    Else
                        auxiliar1 = ""
                    End If
                End While
            End If
            renglon += 1
            nFilas += 1
            ' espaPartida is the index of the last item measured, so the drawing loop below
            ' draws every item counted in the box, including the one that filled the page.
            espaPartida = renglon - contHojas - 1
            ' The check comes after the item has been counted, so the item that reaches 40 lines
            ' is still drawn on this page even if it goes past 40.
            If nRenglones >= 40 Then
                Exit While
            End If

        End While

        ' Example: 12 counted lines give renglones = 96 + 36 = 132, the base that the chain and
        ' totals below the box are drawn from.
        renglones = 96 + (nRenglones * 3)

        ' The box height grows 3 mm per counted line plus 5 mm for the heading row.
        pages(pagina).AddMM(9, renglones, New RepRectMM(pen, brush, 191, (nRenglones * 3) + 5))

        pages(pagina).AddRightMM(20 + nEncabezadol, 95, New RepString(font3, "Cod."))

        pages(pagina).AddRightMM(30 + nEncabezadol, 95, New RepString(font3, "Cant."))


        pages(pagina).AddRightMM(48 + nEncabezadol, 95, New RepString(font3, "U. Medida"))

        pages(pagina).AddMM(50 + nEncabezadol, 95, New RepString(font3, "Descripción"))

        pages(pagina).AddRightMM(199, 95, New RepString(font3, "Importe"))

        ' The loop after the headings draws from row contHojas until espaPartida + 1 items are
        ' done or the list ends, so it draws the same items the counting pass measured.
        pages(pagina).AddRightMM(180, 95, New RepString(font3, "P.U."))

        'Items COD - CANT - U.MEDIDA - DESCRIPCION - IMPORTE - P.U.
        While Not (nRenglonss > espaPartida Or contHojas > factura.Conceptos.Length - 1)
            'ESTO CORRESPONDE AL LLENADO DE COD - CANT - U.MEDIDA - DESCRIPCION - IMPORTE -P.U.
            pages(pagina).AddRightMM(20 + nEncabezadol, 98 + filas + yaux, New RepString(font3, If(IsDBNull(ds.Tables("Conceptos").Rows(contHojas)("Codigo")), "", ds.Tables("Conceptos").Rows(contHojas)("Codigo"))))

            ' Rows are placed at 98 + filas + yaux. filas grows 3 mm for each extra wrapped line
            ' and yaux 3 mm per item, so a one-line item at 98 is followed by the next at 101.
            pages(pagina).AddRightMM(30 + nEncabezadol, 98 + filas + yaux, New RepString(font3, ds.Tables("Conceptos").Rows(contHojas)("Cantidad")))

            ' A null Unidad prints "Pieza"; any other value is cut to its first 10 characters.
            pages(pagina).AddRightMM(48 + nEncabezadol, 98 + filas + yaux, New RepString(font3, If(IsDBNull(ds.Tables("Conceptos").Rows(contHojas)("Unidad")), "Pieza", Mid(ds.Tables("Conceptos").Rows(contHojas)("Unidad"), 1, 10))))

            ' CDec followed by the "standard" format prints the amount with group separators and
            ' two decimals.
            pages(pagina).AddRightMM(180, 98 + filas + yaux, New RepString(font3, Format(CDec(ds.Tables("Conceptos").Rows(contHojas)("PrecioU")), "standard")))

            pages(pagina).AddRightMM(199, 98 + filas + yaux, New RepString(font3, Format(CDec(ds.Tables("Conceptos").Rows(contHojas)("Importe")), "standard")))

            ' Wrapped with the same width as the counting pass, so the drawn lines match the ones
            ' that sized the box. filas is advanced only when text remains for another line.
            Dim auxiliar2 As String = ds.Tables("Conceptos").Rows(contHojas)("Descripcion")
            While (auxiliar2 <> "")
                Dim unCadena As String = Left(auxiliar2, n - nEncabezadol)
                pages(pagina).AddMM(50 + nEncabezadol, 98 + filas + yaux, New RepString(font3, unCadena))
                If (auxiliar2.Length >= n - nEncabezadol) Then
                    auxiliar2 = Right(auxiliar2, auxiliar2.Length - n + nEncabezadol)
                    filas = filas + 3
                Else
                    auxiliar2 = ""
                End If
            End While

            If ds.Tables("Conceptos").Rows(contHojas)("Descripcion2").ToString() <> "" Then

                'termInación de obtener descripcion 2
                Dim auxiliar1 As String = ds.Tables("Conceptos").Rows(contHojas)("Descripcion2")
                Do Until auxiliar1 = ""
                    Dim unCadena As String = Left(auxiliar1, n - nEncabezadol)
                    ' The second description is drawn 2.5 mm below the current line and starts at
                    ' 26 plus the code length, left of the main description column.
                    pages(pagina).AddMM(26 + nEncabezadol, 100.5 + filas + yaux, New RepString(font3, unCadena))
                    If (auxiliar1.Length >= n - nEncabezadol) Then
                        auxiliar1 = Right(auxiliar1, auxiliar1.Length - n + nEncabezadol)
                        filas = filas + 3
                    Else
                        auxiliar1 = ""
                    End If
                Loop
                ' Adds a 3 mm gap after an item that carried a second description, on top of the
                ' usual per-item step below.
                yaux += 3
            End If

            ' Advancing contHojas here is what lets the page loop in generarXML finish, and it
            ' marks where the next AddDetalle begins.
            contHojas = contHojas + 1
            nRenglonss = nRenglonss + 1
            yaux = yaux + 3
        End While
    End Sub

    'CALCULA EL NUMERO DE HOJAS POR LA DESCRIPCION
    Private Function maximoDescripcion(ByVal descripcion As String) As Integer
        ' Counts vbCrLf sequences: the result is 1 plus the number found, or 0 when none is found.
        ' Example: "a" & vbCrLf & "b" gives 2. After each match the index jumps past the pair, so
        ' the next search begins beyond it.
        Dim Max4, anterior As Integer
        Dim carac As String
        Dim banderamax As Integer = 0
        anterior = 1
        carac = vbCrLf
        For i As Integer = 1 To Len(descripcion)
            Max4 = 0
            Max4 = InStr(i, descripcion, (carac))
            If Max4 > 0 Then
                anterior = anterior + 1
                i = Max4 + 2
                banderamax = 1
            End If
        Next
        If banderamax = 0 Then
            anterior = 0
        End If
        maximoDescripcion = anterior
    End Function
    ''' <summary>
    ''' Returns the 1-based position of the first vbCrLf, or 0 when there is none. Example: "ab"
    ''' &amp; vbCrLf gives 3. The loop exits on the first hit, and a search from a later start
    ''' cannot find an earlier pair.
    ''' </summary>
    Private Function buscacrLf(ByVal descripcion As String) As Integer
        Dim anterior As Integer
        Dim carac As String
        Dim msa, banderamax As Integer
        anterior = 1
        carac = vbCrLf
        banderamax = 0
        msa = 0
        For i As Integer = 1 To Len(descripcion)
            msa = 0
            msa = InStr(i, descripcion, (carac))
            If msa > 0 Then
                Exit For
            End If
        Next
        If banderamax = 0 Then
            anterior = 0
        End If
        buscacrLf = msa
    End Function
    'TENGO QUE IMPRIMIR LA CADENA ORIGINAL Y EL SELLO DIGITAL
    'COMO NO SABEMOS CUANTAS VECES SALTA DE RENGLON LO VAMOS A REALIZAR CON 
    'EL TAMAÑO
    ' LA FORMULA QUE UTILCE FUE EL NUMERO DE CARACTERES QUE CABEN EN UNA LINEA
    ' DIVIDIDO ENTRE EL NUMERO DE CARACTERES DEL STRING
    Public Sub AddCadOriginalYDigital()
        ' Prints the chain from sr2 in 90-character lines: the first MaxFilas lines go below the
        ' item box, and the rest go on added pages headed by PreparaPagina and AddCabezera. It
        ' then draws totals, both seals, QR, folio, payment and notes. pasodato stays 0 when no
        ' page was added, which selects AddTotales; it becomes 100 otherwise, which selects
        ' AddSello.
        Dim cadenaOriginal As String = sr2.ToString
        Dim cant As Integer = 0 'CONTADOR DE LOS REGISTROS IMPRESOS
        Dim conti As Integer = 0 'CONTADOR QUE UTILIZAMOS PARA VER EN QUE LINEA VA AUMENTNADO 3 CADA VEZ QUE IMPRIMIMOS
        Dim pasodato As Integer = 0 ' PASODATO PARA DIVIDIS EL CODIGO EN DOS PARTES PARA SELLO DIGITAL Y SELLO DEL SAT
        Dim CadenaValor As String
        'DEFINIR LIMITE DE RENGLONES A DIBUJAR , BUSCA LA ALTURA DEL RENGLON EN QUE DEBE DIBUJARSE
        Dim sumapagina As Integer = 0

        ' Number of chain lines placed on the item page below the Conceptos box before a
        ' continuation page is started.
        Dim MaxFilas As Integer = 15
        ' Starts from generarXML's estimate and rises by one for each page added here, to size
        ' pages before PreparaPagina fills the next index.
        sumapagina = sumatotales
        'AGREGAR EL REGIMEN FISCAL 
        Try

            ' A missing emisor table or regimenfiscal column only shows a message; the chain is
            ' still printed.
            pages(pagina).AddMM(10, 27 + renglones, New RepString(font3, ds.Tables("emisor").Rows(0)("regimenfiscal")))
        Catch ex As Exception

            MsgBox("Error en regimen fiscal" + ex.Message())
        End Try
        pages(pagina).AddMM(10, 30 + renglones, New RepString(font3, "Cadena original del complemento de certificación digital del SAT:"))
        conti = 0
        Dim banderacont As Integer = 0
        Try
            'IMPRIMIR CADENA ORIGINAL
            While cadenaOriginal <> ""
                ' Lines on the item page start at 33 mm below the base and step 3 mm, so 15 lines
                ' span 33 to 75 mm below renglones.
                If banderacont < MaxFilas Then
                    CadenaValor = Left(cadenaOriginal, 90)
                    pages(pagina).AddMM(10, 33 + renglones + conti, New RepString(font3, CadenaValor))
                    If (cadenaOriginal.Length >= 90) Then
                        cadenaOriginal = Right(cadenaOriginal, cadenaOriginal.Length - 90)
                        conti += 3

                    Else
                        cadenaOriginal = ""
                    End If
                    banderacont += 1
                Else
                    If banderacont = MaxFilas Or banderacont Mod 38 = 0 Then
                        conti = 0
                        sumapagina = sumapagina + 1
                        ' ReDim without Preserve empties the array, and PreparaPagina then fills
                        ' only the new pages(pagina) slot. Nothing before this index is read from
                        ' pages again.
                        ReDim pages(sumapagina)
                        ' PreparaPagina draws the header and advances pagina; AddCabezera then
                        ' resets renglones to 101 so the chain restarts at 134 mm.
                        PreparaPagina()
                        AddCabezera()
                        ' Any nonzero value marks that continuation pages exist. The value 100 is
                        ' also the upward shift AddSello applies to its totals block.
                        pasodato = 100

                        ' Escribe la cadena original
                        Try
                            pages(pagina).AddMM(10, 27 + renglones + conti, New RepString(font3, ds.Tables("emisor").Rows(0)("regimenfiscal")))
                        Catch ex As Exception
                            MsgBox("Error en regimen fiscal" + ex.Message())
                        End Try
                        pages(pagina).AddMM(10, 30 + renglones + conti, New RepString(font3, "Cadena original del complemento de certificación digital del SAT:"))
                        ' The totals block is drawn on each continuation page as it is created,
                        ' and again on the last page after the loop.
                        AddSello(pasodato)
                    End If
                    CadenaValor = Left(cadenaOriginal, 90)
                    pages(pagina).AddMM(10, 33 + renglones + conti, New RepString(font3, CadenaValor))
                    If (cadenaOriginal.Length >= 90) Then
                        cadenaOriginal = Right(cadenaOriginal, cadenaOriginal.Length - 90)
                        conti += 3

                    Else
                        cadenaOriginal = ""
                    End If
                    banderacont += 1
                End If
            End While
        Catch ex As Exception

        End Try

        ' The empty Catch above means an error in the chain loop just stops printing the chain;
        ' this choice and the rest of the page still run.
        If pasodato = 0 Then
            AddTotales()
        Else
            ' With continuation pages, totals use AddSello's fixed positions rather than positions
            ' below the chain.
            AddSello(pasodato)
        End If

        Dim SelloDigital1 As String
        Dim SelloDigital2 As String
        Try
            ' The seal is split into its first 90 and last 82 characters, which together cover a
            ' 172-character seal. The Catch replaces both lines with an error text when tfd cannot
            ' be read.
            SelloDigital1 = Left(tfd.selloCFD, 90)
            SelloDigital2 = Right(tfd.selloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            SelloDigital1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            SelloDigital2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try
        ' The CFDI seal is drawn at 46 to 52 mm below the base, while the SAT seal below sits at
        ' 37 to 43, so on the page the SAT seal appears first.
        pages(pagina).AddMM(10, 46 + renglones + conti, New RepString(font3, "Sello Digital del CFDI:"))
        pages(pagina).AddMM(10, 49 + renglones + conti, New RepString(font3, SelloDigital1))
        pages(pagina).AddMM(10, 52 + renglones + conti, New RepString(font3, SelloDigital2))

        Dim selloSistemaSAT1 As String
        Dim selloSistemaSAT2 As String
        Try
            ' Same 90 and 82 character split as the CFDI seal above.
            selloSistemaSAT1 = Left(tfd.selloSAT, 90)
            selloSistemaSAT2 = Right(tfd.selloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " + ex.Message.ToString)
            selloSistemaSAT1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            selloSistemaSAT2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        ' Both seal blocks add conti, so they follow the last chain line when the chain stayed on
        ' one page. After a page break, conti is the offset within the last page.
        pages(pagina).AddMM(10, 37 + renglones + conti, New RepString(font3, "Sello del SAT:"))
        pages(pagina).AddMM(10, 40 + renglones + conti, New RepString(font3, selloSistemaSAT1))
        pages(pagina).AddMM(10, 43 + renglones + conti, New RepString(font3, (selloSistemaSAT2)))

        'CODIGO QR
        If enXml = True Then
            ' The QR image path is the input path with its extension replaced by jpg. Both
            ' branches place it at the same spot, 69 mm below the base without conti.
            Try

                Dim pos As Long
                Dim fileSS As String
                pos = InStrRev(archivo, ".")
                fileSS = Left(archivo, pos)
                ' Opens the QR image in its own stream; any failure opening or placing it is
                ' ignored and the PDF is still saved.
                qr = New FileStream(fileSS + "jpg", FileMode.Open)

                If (pasodato = 0) Then
                    pages(pagina).AddRightMM(196, 69 + renglones, New RepImageMM(qr, 32, 32))
                Else
                    pages(pagina).AddRightMM(196, 69 + renglones, New RepImageMM(qr, 32, 32))
                End If
            Catch ex As Exception
            End Try
        End If

        ' The folio UUID comes from tfd with no Try, so a missing tfd raises here and generarXML
        ' shows the error without saving the PDF.
        pages(pagina).AddMM(10, 55 + renglones + conti, New RepString(font3, "Folio Fiscal:"))
        pages(pagina).AddMM(10, 58 + renglones + conti, New RepString(font3, tfd.UUID.ToString()))

        'Agregar forma de pago
        Try
            ' DataSet table lookups by name ignore case when only one table matches, so
            ' "VentaFPAgo" and "ventafpago" refer to the same table.
            If (ds.Tables("VentaFPAgo").Rows.Count > 0) Then
                pages(pagina).AddMM(10, 62 + renglones + conti, New RepString(font3, "Forma de pago"))
                ' Either ID being null prints "Pago No Identificado" and skips the currency,
                ' exchange rate and amount columns at 60, 90 and 120 mm.
                If (IsDBNull(ds.Tables("ventafpago").Rows(0)("IDFormaPago")) Or IsDBNull(ds.Tables("ventafpago").Rows(0)("IDVentaFPago"))) Then
                    pages(pagina).AddMM(10, 65 + renglones + conti, New RepString(font3, "Pago No Identificado"))
                Else
                    pages(pagina).AddMM(10, 65 + renglones + conti, New RepString(font3, ds.Tables("ventafpago").Rows(0)("FormaPago")))
                    pages(pagina).AddMM(60, 62 + renglones + conti, New RepString(font3, "Moneda"))
                    pages(pagina).AddMM(60, 65 + renglones + conti, New RepString(font3, If(IsDBNull(ds.Tables("ventafpago").Rows(0)("Moneda")), "", ds.Tables("ventafpago").Rows(0)("Moneda"))))
                    pages(pagina).AddMM(90, 62 + renglones + conti, New RepString(font3, "Tipo de cambio"))
                    ' The "#,##0.00" pattern prints, for example, 17.5 as 17.50; a null value
                    ' prints empty.
                    pages(pagina).AddMM(90, 65 + renglones + conti, New RepString(font3, If(IsDBNull(ds.Tables("ventafpago").Rows(0)("tipocambio")), "", Format(ds.Tables("ventafpago").Rows(0)("tipocambio"), "#,##0.00"))))
                    pages(pagina).AddMM(120, 62 + renglones + conti, New RepString(font3, "Importe"))
                    pages(pagina).AddMM(120, 65 + renglones + conti, New RepString(font3, If(IsDBNull(ds.Tables("ventafpago").Rows(0)("importe")), "", Format(ds.Tables("ventafpago").Rows(0)("importe"), "#,##0.00"))))
                End If
            Else
                pages(pagina).AddMM(10, 62 + renglones + conti, New RepString(font3, "Forma de pago"))
                pages(pagina).AddMM(10, 65 + renglones + conti, New RepString(font3, "Pago No Identificado"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " + ex.Message())
        End Try


        'Observaciones
        'En ventas se debe de verificar que no venga vacio el campo
        Try
            ' Notes are printed only when Observaciones is filled; any exception here is swallowed
            ' and the notes are left out.
            If (Not (ds.Tables("Venta").Rows(0)("Observaciones") = "" Or IsDBNull(ds.Tables("Venta").Rows(0)("Observaciones")))) Then
                pages(pagina).AddMM(10, 68 + renglones + conti, New RepString(font3, "Observaciones"))
                ' The first 150 characters go on one line and everything after them on a second
                ' line. Example: a 200-character note prints 150 and then 50.
                CadenaValor = Left(ds.Tables("Venta").Rows(0)("Observaciones"), 150)
                pages(pagina).AddMM(10, 71 + renglones + conti, New RepString(font3, CadenaValor))
                If (ds.Tables("Venta").Rows(0)("Observaciones").Length >= 150) Then
                    CadenaValor = Right(ds.Tables("Venta").Rows(0)("Observaciones"), ds.Tables("Venta").Rows(0)("Observaciones").Length - 150)
                    pages(pagina).AddMM(10, 74 + renglones + conti, New RepString(font3, CadenaValor))
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ' Agrega la cabecera de conceptos en las hojas del sello
    '
    Public Sub AddCabezera()

        'AGREGAR CABECERA DE CONCEPTOS
        pages(pagina).AddMM(10, 90, New RepString(font2, "Conceptos"))
        ' Heading for continuation pages: the Conceptos label, a 10 mm box and the Cant.,
        ' Descripción, Importe and P.U. headings, with no item rows. finpgal must be 41 here
        ' because AddSello adds it to each of its positions.
        finpgal = 41
        ' Sets the base to 101, so the chain continuation on this page starts at 134 mm.
        renglones = 60 + finpgal
        pages(pagina).AddMM(9, 60 + finpgal, New RepRectMM(pen, brush, 191, 10))
        pages(pagina).AddRightMM(20, 95, New RepString(font3, "Cant."))
        pages(pagina).AddMM(25, 95, New RepString(font3, "Descripción"))
        pages(pagina).AddRightMM(199, 95, New RepString(font3, "Importe"))
        pages(pagina).AddRightMM(180, 95, New RepString(font3, "P.U."))


    End Sub


    ''' <summary>
    ''' Draws the totals block below the chain when it fit on the item page, all relative to
    ''' renglones: the amount in words, two boxes, one row per retention, the discount, retained
    ''' taxes, IEPS and the total. Each optional row pushes the following rows down 4 mm.
    ''' </summary>
    Public Sub AddTotales()


        Dim Cadp As String
        Dim ContP As String
        pages(pagina).AddMM(9, 9 + renglones, New RepString(font2, "Total en letra:"))
        pages(pagina).AddRightMM(200, 24 + renglones, New RepRectMM(pen, brush, 89, 24))
        pages(pagina).AddMM(9, 24 + renglones, New RepRectMM(pen, brush, 100, 14))
        ' Removes the last three characters of the "standard" text to keep the integer part.
        ' Example: 1234.5 is formatted as 1,234.50, cut to 1,234, and passed to ack as 1234 after
        ' CDec and the "############0" format.
        Cadp = Left(Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard").ToString(), Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard").ToString().Length() - 3)


        ' The cents are the last two characters of the formatted total, so 1234.5 ends in "50/100
        ' M.N.".
        ContP = letras.ack(Format(CDec(Cadp), "############0")) & "PESOS " & Right(Format(ds.Tables("Venta").Rows(0)("Total"), "standard"), 2) & "/100 M.N."
        ' The amount in words is split into two lines at 55 characters.
        pages(pagina).AddMM(10, 14 + renglones, New RepString(font3, (Mid(ContP, 1, 55))))
        pages(pagina).AddMM(10, 18 + renglones, New RepString(font3, (Mid(ContP, 56))))
        pages(pagina).AddMM(10, 22 + renglones, New RepString(font3, "EFECTOS FISCALES AL PAGO " & factura.formaDePago.ToString()))

        Dim contadorlinea As Integer = 0
        Dim contval As Double = 0
        ' Each retention row moves down 4 mm. Its description is cut to 50 characters, and the
        ' amount is Estatal plus Federal; each part has its own empty Catch, so a bad row only
        ' loses that cell.
        For i As Integer = 0 To ds.Tables("Retenciones").Rows.Count - 1 Step 1
            contadorlinea += 4

            Try
                Cadp = Left(ds.Tables("Retenciones").Rows(i)("descripcion").ToString(), 50)
                pages(pagina).AddRightMM(180, 1 + contadorlinea + renglones, New RepString(font3, Cadp))

            Catch ex As Exception
            End Try
            Try
                contval = ds.Tables("Retenciones").Rows(i)("Estatal") + ds.Tables("Retenciones").Rows(i)("Federal")
                pages(pagina).AddRightMM(198, 1 + contadorlinea + renglones, New RepString(font3, Format(CDec(contval), "standard")))
            Catch ex As Exception
            End Try
        Next

        ' The summary rows start 7 mm below the base plus 4 mm per retention. Example: two
        ' retentions with base 132 start at 147.
        Dim contadornfilas As Integer = 6 + renglones + 1 + contadorlinea

        Try

            ' The discount row is printed only for a nonzero DescImporte, and it pushes the later
            ' rows down 4 mm.
            If ds.Tables("Venta").Rows(0)("DescImporte") <> 0 Then
                pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, Format(CDec(ds.Tables("Venta").Rows(0)("DescImporte")), "standard")))
                pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "Desc.:"))
                contadornfilas = contadornfilas + 4
            End If

        Catch ex As Exception

        End Try
        Dim dIeps As Double = 0
        Try


            ' Adds the importe of each IEPS transfer. And evaluates both sides, so a missing
            ' Impuestos raises inside this Try and dIeps stays 0.
            If factura.Impuestos Is Nothing = False And factura.Impuestos.Traslados Is Nothing = False Then
                If factura.Impuestos.Traslados(0).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                End If
                If factura.Impuestos.Traslados Is Nothing = False Then
                    For Each ti As cfdv32.ComprobanteImpuestosTraslado In factura.Impuestos.Traslados
                        If ti.impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                            dIeps = dIeps + ti.importe
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try

        Try

            ' Retained taxes are printed only when Retenciones is present as well; a missing
            ' Impuestos is caught and the row is skipped.
            If factura.Impuestos.totalImpuestosRetenidos <> 0 Then
                If factura.Impuestos.Retenciones Is Nothing = False Then
                    pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "Retenciones:"))
                    ' The retained total is printed whenever it is nonzero.
                    pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, Format(CDec(factura.Impuestos.totalImpuestosRetenidos), "standard")))
                    contadornfilas = contadornfilas + 4
                End If

            End If

        Catch ex As Exception

        End Try


        Try

            If dIeps > 0 Then

                pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "IEPS:"))
                pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, Format(CDec(dIeps), "standard")))
                contadornfilas = contadornfilas + 4
            End If

        Catch ex As Exception

        End Try

        'Total
        Try
            ' The total is drawn three times, offset 0.1 mm right and 0.1 mm down, so the
            ' overlapping copies print heavier than the other rows.
            pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "Total:"))
            pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, "$ " & Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard")))
            pages(pagina).AddRightMM(178.1, contadornfilas, New RepString(font3, "Total:"))
            pages(pagina).AddRightMM(199.1, contadornfilas, New RepString(font3, "$ " & Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard")))
            pages(pagina).AddRightMM(178, contadornfilas + 0.1, New RepString(font3, "Total:"))
            pages(pagina).AddRightMM(199, contadornfilas + 0.1, New RepString(font3, "$ " & Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard")))
        Catch ex As Exception

        End Try

    End Sub

    'USAS LAS LInEAS DE FIN DE PAGINA
    Public Sub AddSello(ByVal dr As Integer)

        ' Same content as AddTotales, but at fixed page positions 169 - dr + finpgal and lower
        ' instead of positions relative to renglones. With dr = 100 and finpgal = 41, "Total en
        ' letra" sits at 110 mm and the boxes at 125 mm.
        Dim ContP As String

        ' Positions depend on finpgal, which AddDetalle and AddCabezera set to 41 before this
        ' runs.
        pages(pagina).AddMM(9, 169 - dr + finpgal, New RepString(font2, "Total en letra:"))
        pages(pagina).AddRightMM(200, 184 - dr + finpgal, New RepRectMM(pen, brush, 40, 24))
        pages(pagina).AddMM(9, 184 - dr + finpgal, New RepRectMM(pen, brush, 149, 14))
        ContP = Left(Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard").ToString(), Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard").ToString().Length() - 3)
        Dim latotal As String = letras.ack(Format(CDec(ContP), "############0")) & "PESOS " & Right(Format(ds.Tables("Venta").Rows(0)("Total"), "standard"), 2) & "/100 M.N."
        pages(pagina).AddMM(10, 174 - dr + finpgal, New RepString(font3, (Mid(latotal, 1, 55))))
        pages(pagina).AddMM(10, 178 - dr + finpgal, New RepString(font3, (Mid(latotal, 56))))
        pages(pagina).AddMM(10, 182 - dr + finpgal, New RepString(font3, "EFECTOS FISCALES AL PAGO " & factura.formaDePago.ToString()))


        ' Prints formaDePago again at 56 mm on the same line, or "Contado." when it is Nothing.
        If factura.formaDePago Is Nothing = False Then
            pages(pagina).AddMM(56, 182 - dr + finpgal, New RepString(font3, factura.formaDePago.ToString & "."))
        Else
            pages(pagina).AddMM(56, 182 - dr + finpgal, New RepString(font3, "Contado."))
        End If

        Dim contadorlinea As Integer = 0
        Dim contval As Double = 0
        ' Retention rows here step 1 mm instead of 4. The description is cut to 17 characters and
        ' right-aligned at 148 mm.
        For i As Integer = 0 To ds.Tables("Retenciones").Rows.Count - 1 Step 1
            contadorlinea += 1

            Try
                ContP = Left(ds.Tables("Retenciones").Rows(i)("descripcion").ToString(), 17)
                pages(pagina).AddRightMM(148, 166 + contadorlinea - dr + finpgal, New RepString(font3, ContP))

            Catch ex As Exception
            End Try
            Try
                contval = ds.Tables("Retenciones").Rows(i)("Estatal") + ds.Tables("Retenciones").Rows(i)("Federal")
                ' The amount printed comes from the row's total column rather than from Estatal
                ' plus Federal.
                pages(pagina).AddRightMM(198, 166 + contadorlinea - dr + finpgal, New RepString(font3, Format(CDec(ds.Tables("Retenciones").Rows(i)("total")), "standard")))
            Catch ex As Exception
            End Try
        Next


        ' Example: dr 100, finpgal 41 and two retentions give 166 - 100 + 41 + 1 + 2 = 110 mm for
        ' the first summary row.
        Dim contadornfilas As Integer = 166 - dr + finpgal + 1 + contadorlinea


        'Total
        'MOVER CONTADOR +4
        Try

            If ds.Tables("Venta").Rows(0)("DescImporte") <> 0 Then
                pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, Format(CDec(ds.Tables("Venta").Rows(0)("DescImporte")), "standard")))
                pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "Desc.:"))
                contadornfilas = contadornfilas + 4
            End If

        Catch ex As Exception

        End Try
        Dim dIeps As Double
        dIeps = 0

        ' Unlike AddTotales, there is no Try here, so a missing Impuestos raises out of AddSello
        ' and generarXML shows the error without saving the PDF.
        If factura.Impuestos Is Nothing = False And factura.Impuestos.Traslados Is Nothing = False Then
            If factura.Impuestos.Traslados(0).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
            End If
            If factura.Impuestos.Traslados Is Nothing = False Then
                For Each ti As cfdv32.ComprobanteImpuestosTraslado In factura.Impuestos.Traslados
                    If ti.impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        dIeps = dIeps + ti.importe
                    End If
                Next
            End If
        End If

        ' Printed only when the retained total is nonzero and Retenciones is present; the row then
        ' pushes later rows down 4 mm.
        If factura.Impuestos.totalImpuestosRetenidos <> 0 Then
            If factura.Impuestos.Retenciones Is Nothing = False Then
                pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "Retenciones:"))
                pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, Format(CDec(factura.Impuestos.totalImpuestosRetenidos), "standard")))
                contadornfilas = contadornfilas + 4
            End If
        End If

        If dIeps > 0 Then

            pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "IEPS:"))
            pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, Format(CDec(dIeps), "standard")))
            contadornfilas = contadornfilas + 4
        End If

        ' This total line sits after the discount, retention and IEPS rows that were printed, each
        ' 4 mm below the one before.
        pages(pagina).AddRightMM(178, contadornfilas, New RepString(font3, "Total:"))
        pages(pagina).AddRightMM(199, contadornfilas, New RepString(font3, "$ " & Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard")))
        'ESTAS SON COPIAS RECORRE ESTOS ES 0.1 PARA QUE ME SIRVA DE DEBILITACION
        pages(pagina).AddRightMM(178.1, contadornfilas, New RepString(font3, "Total:"))
        pages(pagina).AddRightMM(199.1, contadornfilas, New RepString(font3, "$ " & Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard")))
        pages(pagina).AddRightMM(178, contadornfilas + 0.1, New RepString(font3, "Total:"))
        pages(pagina).AddRightMM(199, contadornfilas + 0.1, New RepString(font3, "$ " & Format(CDec(ds.Tables("Venta").Rows(0)("Total")), "standard")))

    End Sub

    ' Prepara la hojas desde la segunda en adelante
    '
    Public Sub PreparaPagina()

        ' Incrementing first makes pagina point at the new slot; pages must already have room for
        ' it from generarXML's ReDim or the one in AddCadOriginalYDigital.
        pagina = pagina + 1

        '
        ' Crea una nueva página.

        pages(pagina) = New Root.Reports.Page(report)

        ' Reused for each address line, and replaced with a new builder before each one.
        Dim cadena As New System.Text.StringBuilder("")

        ' The top band holds series, folio and certificate number, right-aligned at 130, 150 and
        ' 200 mm.
        pages(pagina).AddRightMM(130, 12, New RepString(font2, "Serie"))
        pages(pagina).AddRightMM(130, 16, New RepString(font3, factura.serie))
        pages(pagina).AddRightMM(150, 12, New RepString(font2, "Folio"))
        pages(pagina).AddRightMM(150, 16, New RepString(font3, factura.folio))
        pages(pagina).AddRightMM(200, 12, New RepString(font2, "No. de Serie del Certificado:"))
        pages(pagina).AddRightMM(200, 16, New RepString(font3, factura.noCertificado))
        pages(pagina).AddMM(10, 12, New RepString(font2, "COMPROBANTE FISCAL DIGITAL"))

        pages(pagina).AddMM(10, 16, New RepString(fontCabeza, "Este documento es una representación impresa de un CFDI"))


        pages(pagina).AddMM(10, 21, New RepString(font2, "EMISOR"))


        pages(pagina).AddMM(100, 21, New RepString(font2, "LUGAR DE EXPEDICION"))

        'FACTURA - NOMBRE RFC

        pages(pagina).AddMM(9, 55, New RepRectMM(pen, brush, 155, 33)) 'CAJA IZQQ 1

        pages(pagina).AddMM(165, 30, New RepRectMM(pen, brush, 35, 8)) 'CAJA DERECHA 1
        pages(pagina).AddMM(166, 21, New RepString(font2, "Fecha de Expedición")) 'LeYENDA DE FECHA DE EXPEDICION


        ' paginas is fixed before drawing starts and counts the item pages and the chain's
        ' continuation pages.
        pages(pagina).AddRightMM(164, 21, New RepString(font4, "Pág. " & pagina & " de " & paginas & "."))

        'LOGO
        If logo Is Nothing = False Then
            ' The same open stream is passed to each page; an error while placing the image is
            ' ignored and the page continues without a logo.
            Try
                pages(pagina).AddMM(10, 48, New RepImageMM(logo, 26, 25))
            Catch ex As Exception

            End Try

        End If

        'Direccion del emisor
        Try
            ' Each address piece has its own Try, so a missing part (its ToString on Nothing
            ' raises) only drops that piece. A missing exterior number leaves just ".".
            cadena.Append(factura.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            cadena.Append("")
        End Try

        Try
            cadena.Append(" No. " & factura.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch

            cadena.Append(".")
        End Try

        Try
            cadena.Append(" Interior " & factura.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch
            cadena.Append("")
        End Try

        Try
            cadena.Append(" Col. " & factura.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch
            cadena.Append("")
        End Try

        Try
            cadena.Append(" C.P. " & factura.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            cadena.Append("")
        End Try


        pages(pagina).AddMM(100, 25, New RepString(font4, cadena.ToString)) 'actualizado 

        cadena = New System.Text.StringBuilder("")

        Try
            cadena.Append(factura.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            cadena.Append("")
        End Try

        Try
            cadena.Append("Mpio.: " & factura.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch

            cadena.Append("")
        End Try

        Try
            cadena.Append("Edo.: " & factura.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch

            cadena.Append("")
        End Try
        Try
            cadena.Append(factura.Emisor.ExpedidoEn.pais.ToString)
        Catch
            cadena.Append("")
        End Try

        pages(pagina).AddMM(100, 27, New RepString(font4, cadena.ToString))

        'NOMBRE RFC PROVEEDOR
        pages(pagina).AddMM(39, 27, New RepString(fontCabeza, (Mid(factura.Emisor.nombre.ToString(), 1, 34))))
        ' The issuer name is split after 34 characters, with the rest on a second line.
        pages(pagina).AddMM(39, 31, New RepString(fontCabeza, (Mid(factura.Emisor.nombre.ToString(), 35, factura.Emisor.nombre.ToString().Length()))))
        pages(pagina).AddMM(39, 35, New RepString(fontCabeza, factura.Emisor.rfc.ToString()))


        'Direccion del emisor pie de pagina factura
        cadena = New System.Text.StringBuilder("")
        ' This street value has no Try, so a missing fiscal address stops PreparaPagina, and
        ' generarXML reports the error without saving the PDF.
        cadena.Append(factura.Emisor.DomicilioFiscal.calle.ToString)
        Try
            cadena.Append(" No. " & factura.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch
            cadena.Append(".")
        End Try

        Try
            cadena.Append(" Interior " & factura.Emisor.DomicilioFiscal.noInterior.ToString & ".")

        Catch
            cadena.Append("")
        End Try

        Try
            cadena.Append(" Col. " & factura.Emisor.DomicilioFiscal.colonia.ToString & ".")

        Catch
            cadena.Append("")
        End Try

        Try
            cadena.Append(" C.P. " & factura.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            cadena.Append("")
        End Try


        pages(pagina).AddMM(10, 50, New RepString(font3, cadena.ToString))

        cadena = New System.Text.StringBuilder("")

        Try
            cadena.Append(factura.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch ex As Exception
            cadena.Append("")
        End Try

        Try
            cadena.Append("Mpio.: " & factura.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch

            cadena.Append("")
        End Try

        Try
            cadena.Append("Edo.: " & factura.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch

            cadena.Append("")
        End Try
        Try
            cadena.Append(factura.Emisor.DomicilioFiscal.pais.ToString)
        Catch
            cadena.Append("")
        End Try
        pages(pagina).AddMM(10, 54, New RepString(font3, cadena.ToString))


        ' Issue date and stamp date are centred at 182.5 mm inside the 35 mm boxes drawn at 165
        ' mm.
        pages(pagina).AddCB_MM(182.5, 27, New RepString(font3, factura.fecha))

        pages(pagina).AddMM(166, 34, New RepString(font2, "Fecha de Certificación"))

        pages(pagina).AddMM(165, 43, New RepRectMM(pen, brush, 35, 8))
        Dim d As String
        ' The stamp date is printed as year-month-day, a space, then 24-hour time with seconds.
        d = Format(tfd.FechaTimbrado, "yyyy-MM-dd") + " " + Format(tfd.FechaTimbrado, "HH:mm:ss")
        pages(pagina).AddCB_MM(182.5, 40, New RepString(font3, d))


        pages(pagina).AddMM(166, 46, New RepString(font2, "No. Serie Certificado SAT"))


        pages(pagina).AddMM(165, 55, New RepRectMM(pen, brush, 35, 8))


        pages(pagina).AddCB_MM(182.5, 52, New RepString(font3, tfd.noCertificadoSAT.ToString()))

        'Condicion de pago cabecera
        '*********************************************
        '*********************************************
        Try
            ' A null CondPago or "C" prints "Contado."; any other value prints "Credito.". Errors
            ' are swallowed and leave the cell blank.
            If (IsDBNull(ds.Tables("Venta").Rows(0)("CondPago"))) Then
                pages(pagina).AddRightMM(163.5, 54, New RepString(font3, "Contado."))
            Else
                If ds.Tables("Venta").Rows(0)("CondPago") = "C" Then
                    pages(pagina).AddRightMM(163.5, 54, New RepString(font3, "Contado."))
                Else
                    pages(pagina).AddRightMM(163.5, 54, New RepString(font3, "Credito."))
                End If
            End If
        Catch ex As Exception

        End Try


        '
        ' RECEPTOR
        '
        'NOMBRE RFC DATOS DE CLIENTE

        pages(pagina).AddMM(10, 60, New RepString(font2, "RECEPTOR"))
        pages(pagina).AddMM(9, 85, New RepRectMM(pen, brush, 191, 23))
        ' The receiver name wraps after 105 characters onto a second line at 69 mm.
        pages(pagina).AddMM(10, 66, New RepString(font3, (Mid(factura.Receptor.nombre.ToString(), 1, 105))))
        pages(pagina).AddMM(10, 69, New RepString(font3, (Mid(factura.Receptor.nombre.ToString(), 106, factura.Receptor.nombre.ToString().Length()))))

        pages(pagina).AddMM(10, 72, New RepString(font3, factura.Receptor.rfc.ToString))

        'Direccion del receptor
        cadena = New System.Text.StringBuilder("")
        Try
            cadena.Append(factura.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append("No. " & factura.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append("Interior " & factura.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append("Col. " & factura.Receptor.Domicilio.colonia.ToString & ". ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append("C.P. " & factura.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            cadena.Append("")
        End Try

        pages(pagina).AddMM(10, 75, New RepString(font3, cadena.ToString))

        cadena = New System.Text.StringBuilder("")
        Try
            cadena.Append(factura.Receptor.Domicilio.localidad.ToString & ", ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append("Mpio.: " & factura.Receptor.Domicilio.municipio.ToString & ", ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append("Edo.: " & factura.Receptor.Domicilio.estado.ToString & ", ")
        Catch ex As Exception
            cadena.Append("")
        End Try
        Try
            cadena.Append(factura.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            cadena.Append("")
        End Try

        pages(pagina).AddMM(10, 78, New RepString(font3, cadena.ToString))


    End Sub

End Module
