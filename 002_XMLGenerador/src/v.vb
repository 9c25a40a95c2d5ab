' Renders an XML comprobante of the cfdv22 schema, plus data from a DataSet, as a PDF built with
' Root.Reports. agu stores the inputs and calls agv, which deserializes the XML into agc, loads a
' logo, estimates the page count, then alternates ahc (new page with the issuer, folio and
' receiver header) and agw (as many concepts as fit on it) until every concept row is drawn. agy
' then prints the original chain, seal, payment data and remarks, adding continuation pages
' through ahc and agz, and places the totals block with aha or ahb. All routines share
' module-level state: the current page index, the concept cursor, posicionY marking where the
' concept table ends, agc and the DataSet. agu must run first, since the other routines expect
' agc, datos and at least one page to exist.
Imports ThoughtWorks.QRCode.Codec
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.ServiceModel
Imports System.Text
Imports System.Security.Cryptography
Imports Root
Imports Root.Reports
Imports System.Xml.Serialization

Module v

    ''' <summary>
    ''' Reader over the XML file opened by agu; agv hands it to the deserializer and closes it in
    ''' its Finally block.
    ''' </summary>
    Friend aft As System.IO.StreamReader 'archivo temporal
    ''' <summary>
    ''' Path of the XML file; agv later cuts it after the last dot to name the PDF that is written
    ''' beside it.
    ''' </summary>
    Private rutaArchivo As String ' arhivo temporal con nombre
    Friend afv As String 'ruta de base de datos
    Private lineaComando As String = System.Environment.CommandLine 'Linea de comando enviada de la invocación desde el valvoro
    ''' <summary>
    ''' Holds the original chain passed to agu; agv sizes its page estimate from its length and agy
    ''' prints it in lines of 100 characters.
    ''' </summary>
    Friend afw As System.Text.StringBuilder = New System.Text.StringBuilder("")
    Friend afx As String ' ruta del pdf
    ''' <summary>
    ''' Used by aha and ahb on the integer part of the total, ahead of the text 'PESOS'.
    ''' </summary>
    Private conversorLetras As New XMLGenerador.Letras
    ''' <summary>
    ''' Y position in millimetres of the concept table's frame; agw and agz set it, and agy and aha
    ''' use it as the base for everything drawn below the concepts.
    ''' </summary>
    Private posicionY As Integer = 0
    ''' <summary>
    ''' Upper bound of the page array after agv sizes it; agy starts from this value when it extends
    ''' the array for chain continuation pages.
    ''' </summary>
    Private limitePaginas As Integer = 0
    Friend afy As Integer
    ''' <summary>
    ''' agv replaces this initial empty instance with the deserialized XML; every page header and
    ''' totals block reads from it.
    ''' </summary>
    Public agc As New XMLGenerador.cfdv22.Comprobante
    ''' <summary>
    ''' Pages are indexed from 1: ahc increments paginaActual before it creates a page, so slot 0
    ''' never receives a Page.
    ''' </summary>
    Private paginas(0) As Page
    ''' <summary>
    ''' The single report that all pages and fonts attach to; agv writes it out once, after all
    ''' pages are drawn.
    ''' </summary>
    Private reporte As New Report(New PdfFormatter)
    'fuentes
    Private fuente As New FontDef(reporte, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' All these font properties derive from the one Helvetica definition above; the size argument
    ''' is in millimetres, 2 for body and titles and 1.5 for the small header text.
    ''' </summary>
    Private fuenteNormal As FontProp = New FontPropMM(fuente, 2, Color.Black)
    Private fuenteTexto As FontProp = New FontPropMM(fuente, 2, Color.Black)
    Private fuenteTitulo As FontProp = New FontPropMM(fuente, 2, Color.DarkBlue)
    Private fuenteRoja As FontProp = New FontPropMM(fuente, 2, Color.Red)
    Private fuentePequena As FontProp = New FontPropMM(fuente, 1.5, Color.Black)
    Private fuentePequena2 As FontProp = New FontPropMM(fuente, 1.5, Color.Black)
    ''' <summary>
    ''' White fill and thin gray outline shared by every framed box drawn with RepRectMM on all
    ''' pages.
    ''' </summary>
    Private brochaFondo As New BrushProp(reporte, Color.White)
    Private plumaBorde As New PenProp(reporte, 0.2, Color.Gray)
    ''' <summary>
    ''' Open stream to logo.jpg, shared by every page header; it stays Nothing when no logo could be
    ''' loaded, and agv closes it after the PDF step.
    ''' </summary>
    Private logo As FileStream
    ''' <summary>
    ''' Set to 41 by agw and agz; ahb adds it to its base coordinates.
    ''' </summary>
    Private margen As Integer
    ''' <summary>
    ''' Advanced only by agw's drawing loop; agv keeps calling ahc and agw until this reaches the
    ''' row count of the Conceptos table.
    ''' </summary>
    Private indiceConcepto As Integer = 0 'indexador de conceptos
    ''' <summary>
    ''' Every drawing call targets paginas(paginaActual); ahc increments it, and nothing in this
    ''' module resets it between calls to agu.
    ''' </summary>
    Private paginaActual As Integer = 0
    ''' <summary>
    ''' Estimated total shown as 'de n' in each page header; agv computes it once, before any page
    ''' exists.
    ''' </summary>
    Private numPaginas As Integer
    ''' <summary>
    ''' Caller's DataSet; the code reads the tables Conceptos, Venta, emisor, VentaFPago and
    ''' OtrosImpuestos from it.
    ''' </summary>
    Private datos As DataSet

    ''' <summary>
    ''' Entry point: stores the XML path, the original chain and the data, opens the XML for reading
    ''' and runs the whole rendering through agv.
    ''' </summary>
    Public Sub agu(ByVal ruta As String, ByVal cadenaOriginal As String, ByVal ds As DataSet)
        Try
            rutaArchivo = ruta
            ' Clearing the builder first keeps a previous call's chain from being prefixed to this
            ' one.
            afw.Length = 0
            afw.Append(cadenaOriginal)
            aft = New StreamReader(rutaArchivo)
            datos = ds
        Catch Ex As Exception
            MsgBox(Ex.ToString)
        End Try
        ' agv runs after the Try whether or not the reader opened; a failed open then shows up as
        ' an error in agv's deserialization, which reports it and returns.
        agv()
    End Sub

    ''' <summary>
    ''' Drives the rendering: deserializes the XML, finds the logo, estimates the page count, draws
    ''' header and concept pages until every concept row is placed, adds the chain and totals
    ''' through agy, and writes the PDF next to the XML file.
    ''' </summary>
    Public Sub agv()
        Try
            ' The serializer is built from the type of the current agc instance, so the XML must
            ' match the cfdv22 Comprobante layout; on any failure the routine returns before
            ' touching the report.
            Dim serializador As New XmlSerializer(agc.GetType)
            agc = serializador.Deserialize(aft)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            ' Closing in Finally releases the XML file on both success and failure.
            If aft IsNot Nothing Then aft.Close()
        End Try
        Dim carpeta As String = My.Application.Info.DirectoryPath.ToString
        Try
            ' Logo lookup order: logo.jpg in the application folder; otherwise logo.jpg, then
            ' logo.bmp, in the folder above it, copied into the application folder as logo.jpg so
            ' later runs find it directly.
            If File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                logo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", IO.FileMode.Open)
            Else
                ' Keeps the path up to and including its last backslash, which is the parent
                ' folder: for C:\App\bin this gives C:\App\.
                carpeta = Mid(carpeta, 1, InStrRev(carpeta, "\"))
                If File.Exists(carpeta & "\logo.jpg") Then
                    System.IO.File.Copy(carpeta & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' Waits until the copied file is visible before opening it.
                    Do Until File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")

                    Loop
                    logo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", IO.FileMode.Open)
                Else
                    ' The bitmap is copied under the .jpg name, so the same file name is opened
                    ' whatever the source format.
                    System.IO.File.Copy(carpeta & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do Until File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")

                    Loop
                    logo = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", IO.FileMode.Open)
                End If
            End If
        Catch ex As Exception
            ' Any failure here, including a missing logo.bmp in the last branch, leaves logo as
            ' Nothing, and ahc then draws no image.
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information, MsgBoxStyle.OkOnly)
        End Try
        Try
            Dim s As Integer = 0
            Dim tmp As String = afw.ToString
            ' This estimate only feeds the "Pág. x de n" header. The concept and chain loops below
            ' break pages by their own line limits. Example: 80 concepts give 80 \ 35 = 2 pages,
            ' plus 1 for the remainder. A 4000-character chain gives 44 lines of 90, so 1 + 1 more
            ' pages; a chain of up to 1500 characters (15 lines of 100) fits under the concepts and
            ' adds none. The total is 5.
            numPaginas = agc.Conceptos.Length \ 35
            ' The remainder test uses the DataSet row count while the quotient uses the XML
            ' concept count; this code expects both counts to be equal.
            If datos.Tables("Conceptos").Rows.Count Mod 35 > 0 Then
                numPaginas = numPaginas + 1
            End If
            s = tmp.Length \ 90
            numPaginas = numPaginas + (s \ 38)
            If (s) Mod 38 > 0 AndAlso tmp.Length > 15 * 100 Then
                numPaginas = numPaginas + 1
            End If
            ' ReDim without Preserve replaces the initial one-slot array; the extra slot beyond
            ' numPaginas allows for pages starting at index 1.
            ReDim paginas(numPaginas + 1)
            limitePaginas = numPaginas + 1
            ' Each pass starts a page with its header (ahc) and fills it with the next run of
            ' concepts (agw), which advances indiceConcepto. At least one concept row is needed so
            ' that agy finds a page to draw on.
            Do Until indiceConcepto = datos.Tables("Conceptos").Rows.Count

                ahc()
                agw()
            Loop
            ' agy draws on the last concept page, or on continuation pages it adds, using the
            ' posicionY left by the last agw.
            agy()
            Try
                ' The PDF name is the XML path up to and including its last dot plus 'pdf', so
                ' factura.xml becomes factura.pdf. A path with no dot gives posPunto 0 and a file
                ' named just 'pdf'.
                Dim posPunto As Long = InStrRev(rutaArchivo, ".")
                rutaArchivo = Left(rutaArchivo, posPunto)
                ' Any PDF left from an earlier run under that name is deleted before the report is
                ' written.
                If File.Exists(rutaArchivo & "pdf") Then
                    System.IO.File.Delete(rutaArchivo & "pdf")
                End If
                ' RT.ViewPDF from Root.Reports receives the whole report and the target file name.
                RT.ViewPDF(reporte, rutaArchivo & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        Catch Ex As Exception
            MsgBox(Ex.ToString)
        End Try
        ' The logo stream is closed only here, after every page and the PDF output step have used
        ' it.
        If logo IsNot Nothing Then logo.Close()
    End Sub

    ''' <summary>
    ''' Draws one page of concepts starting at indiceConcepto: a first pass measures how many text
    ''' lines the next concepts need, the frame and column headings are sized from that, and a
    ''' second pass prints the rows and advances indiceConcepto.
    ''' </summary>
    Public Sub agw()
        ' preparar el pdf de conceptos
        paginas(paginaActual).AddMM(10, 90, New RepString(fuenteTitulo, "Conceptos"))
        margen = 41
        Dim p As Integer = 0
        Dim i As Integer = 0 'lineas
        Dim ii As Integer = indiceConcepto
        Dim cuenta As Integer = 0
        ' The code width of the first concept on this page shifts the columns right by that many
        ' millimetres and shortens the wrap width to 75 minus it, for every row on the page.
        ' Example: code 'AB123' gives 5, so descriptions wrap at 70 characters and Cod. is
        ' right-aligned at 25 mm.
        Dim anchoCodigo As Integer = Len(If(IsDBNull(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Codigo")), "", datos.Tables("Conceptos").Rows(indiceConcepto).Item("Codigo")))
        Dim tmp As Integer
        Dim impresos As Integer = 0
        Dim ancho As Integer = 75
        Dim iii As Integer = 0
        Dim lineasDesc2 As Integer = 0
        Dim s As String
        Dim parte As String
        ' Measuring pass: i counts text lines, p counts concepts plus one more for each concept
        ' that has a Descripcion2. It stops once p passes 40, at the end of the concepts, or when
        ' i reaches 40.
        While Not (p > 40 Or ii = agc.Conceptos.Length)

            s = datos.Tables("Conceptos").Rows(ii).Item("Descripcion")

            ' Counts wrapped lines the same way the drawing pass cuts them: a 150-character
            ' description at width 70 is cut into 70, 70 and 10, so i grows by 3; exactly 70
            ' characters gives one line.
            While s <> ""
                parte = Left(s, ancho - anchoCodigo)
                i = i + 1
                If s.Length >= (ancho - anchoCodigo) Then
                    s = Right(s, s.Length - ancho + anchoCodigo)
                Else
                    s = ""
                End If
            End While
            ' A Descripcion2 with line breaks counts one line per segment; without breaks
            ' ContarLineas returns 0 and the text is measured by wrapping like the main
            ' description.
            If datos.Tables("Conceptos").Rows(ii).Item("Descripcion2").ToString <> "" Then
                p = p + 1
                lineasDesc2 = ContarLineas(datos.Tables("Conceptos").Rows(ii).Item("Descripcion2").ToString)
                If lineasDesc2 = 0 Then
                    s = datos.Tables("Conceptos").Rows(ii).Item("Descripcion2")
                    While s <> ""
                        parte = Left(s, ancho - anchoCodigo)
                        i = i + 1
                        If s.Length >= (ancho - anchoCodigo) Then
                            s = Right(s, s.Length - ancho + anchoCodigo)
                        Else
                            s = ""
                        End If
                    End While
                Else
                    i = i + lineasDesc2
                End If

            End If
            ii = ii + 1
            p = p + 1
            ' Leaving here skips the cuenta update below, so cuenta keeps the value from the
            ' previous concept.
            If i >= 40 Then
                Exit While
            End If
            ' Number of concepts measured so far; the drawing loop below uses it as its limit.
            cuenta = ii - indiceConcepto
        End While
        ' 96 + 3i minus the frame height 3i + 5 is always 91, so the frame keeps one edge fixed at
        ' 91 mm and grows 3 mm per line: 10 lines give posicionY 126 and height 35. posicionY is
        ' then the base for what agy draws below the table.
        posicionY = 96 + (i * 3)
        paginas(paginaActual).AddMM(9, posicionY, New RepRectMM(plumaBorde, brochaFondo, 191, (i * 3) + 5))
        'pdf
        paginas(paginaActual).AddRightMM(20 + anchoCodigo, 95, New RepString(fuenteTexto, "Cod."))
        paginas(paginaActual).AddRightMM(30 + anchoCodigo, 95, New RepString(fuenteTexto, "Cant."))
        paginas(paginaActual).AddRightMM(48 + anchoCodigo, 95, New RepString(fuenteTexto, "U. Medida"))
        paginas(paginaActual).AddMM(50 + anchoCodigo, 95, New RepString(fuenteTexto, "Descripción"))
        paginas(paginaActual).AddRightMM(199, 95, New RepString(fuenteTexto, "Importe"))
        paginas(paginaActual).AddRightMM(180, 95, New RepString(fuenteTexto, "P.U."))

        ' Drawing pass: rows are placed until impresos exceeds cuenta, which is cuenta + 1 rows,
        ' or until the last concept has been drawn. Each row starts at 98 + iii + tmp, where iii
        ' grows 3 mm per wrapped description line and tmp grows 3 mm per Descripcion2 line and per
        ' finished concept.
        Do Until impresos > cuenta Or indiceConcepto > (agc.Conceptos.Length - 1)
            paginas(paginaActual).AddRightMM(20 + anchoCodigo, 98 + iii + tmp, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Codigo")), "", datos.Tables("Conceptos").Rows(indiceConcepto).Item("Codigo"))))
            paginas(paginaActual).AddRightMM(30 + anchoCodigo, 98 + iii + tmp, New RepString(fuenteTexto, datos.Tables("Conceptos").Rows(indiceConcepto).Item("Cantidad")))
            ' A missing unit shows as 'Pieza'; otherwise only its first 10 characters are printed.
            paginas(paginaActual).AddRightMM(48 + anchoCodigo, 98 + iii + tmp, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Unidad")), "Pieza", Mid(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Unidad"), 1, 10))))
            ' The 'standard' format gives thousands separators and two decimals in the current
            ' culture.
            paginas(paginaActual).AddRightMM(180, 98 + iii + tmp, New RepString(fuenteTexto, Format(CDec(datos.Tables("Conceptos").Rows(indiceConcepto).Item("PrecioU")), "standard")))
            paginas(paginaActual).AddRightMM(199, 98 + iii + tmp, New RepString(fuenteTexto, Format(CDec(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Importe")), "standard")))
            s = datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion")
            ' Same cutting as the measuring pass; each cut that leaves further text, or exactly
            ' fills the width, moves iii down 3 mm, so the first line shares the row's y.
            While s <> ""
                parte = Left(s, ancho - anchoCodigo)
                paginas(paginaActual).AddMM(50 + anchoCodigo, 98 + iii + tmp, New RepString(fuenteTexto, parte))
                If s.Length >= (ancho - anchoCodigo) Then
                    s = Right(s, s.Length - ancho + anchoCodigo)
                    iii = iii + 3
                Else
                    s = ""
                End If
            End While

            ' Descripcion2 lines are placed 2.5 mm lower than the row's offset would put them,
            ' starting at x 26.
            If datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2").ToString <> "" Then
                Dim sa As String
                Dim lin As Integer
                Dim primer As Integer = 0
                sa = vbCrLf
                ' Splits Descripcion2 at CR LF: each segment is printed at x 26, cut (not wrapped)
                ' to 75 characters, and moves tmp down 3 mm; the text after the last break is
                ' printed once no further break is found. Example 'AB'+CRLF+'CD': k=1 finds the
                ' break at 3 and prints 'AB'; k becomes 4 and the loop step makes it 5, past CR
                ' and LF, where no break is found and 'CD' is printed.
                For k As Integer = 1 To Len(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2"))
                    lin = -1
                    lin = InStr(k, datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2"), sa)

                    If lin > 0 Then
                        paginas(paginaActual).AddMM(26, 100.5 + iii + tmp, New RepString(fuenteTexto, Mid(Mid(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2"), k, lin - k), 1, ancho)))
                        tmp = tmp + 3
                        k = lin + 1
                        primer = 1
                    Else
                        If primer = 1 Then
                            paginas(paginaActual).AddMM(26, 100.5 + iii + tmp, New RepString(fuenteTexto, Mid(Mid(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2"), k, Len(datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2")) - k + 1), 1, ancho)))
                            tmp = tmp + 3
                            Exit For
                        End If


                    End If
                Next
                ' No break was found, so the text is wrapped like the description, but indented by
                ' the code width.
                If primer = 0 Then
                    s = datos.Tables("Conceptos").Rows(indiceConcepto).Item("Descripcion2")
                    While s <> ""
                        parte = Left(s, ancho - anchoCodigo)
                        paginas(paginaActual).AddMM(26 + anchoCodigo, 100.5 + iii + tmp, New RepString(fuenteTexto, parte))
                        If s.Length >= (ancho - anchoCodigo) Then
                            s = Right(s, s.Length - ancho + anchoCodigo)
                            iii = iii + 3
                        Else
                            s = ""
                        End If
                    End While
                    tmp = tmp + 3
                End If
            End If

            ' Advancing the shared cursor here is what lets agv's loop stop and the next agw
            ' resume at the first undrawn concept.
            indiceConcepto += 1
            impresos = impresos + 1
            tmp = tmp + 3
        Loop
    End Sub

    ''' <summary>
    ''' Returns the number of CR LF separated lines in texto, or 0 when it holds no CR LF at all.
    ''' Example: 'A'+CRLF+'B'+CRLF+'C' gives 3; a trailing break, as in 'A'+CRLF, gives 2 because
    ''' the empty last line counts.
    ''' </summary>
    Private Function ContarLineas(ByVal texto As String) As Integer
        Dim separador As String
        Dim posicion As Integer
        Dim lineas As Integer
        Dim encontrado As Integer = 0
        lineas = 1
        separador = vbCrLf
        For i = 1 To Len(texto)
            posicion = 0
            posicion = InStr(i, texto, separador)
            If posicion > 0 Then
                lineas = lineas + 1
                ' The jump to posicion + 1, plus the loop's own step, resumes the search after the
                ' break.
                i = posicion + 1
                encontrado = 1
            End If
        Next
        ' Zero instead of one tells agw to wrap the text itself rather than count its segments.
        If encontrado = 0 Then
            lineas = 0
        End If
        Return lineas
    End Function

    ''' <summary>
    ''' Prints what follows the concept table on the current page: regimen fiscal, the original
    ''' chain in 100-character lines, the totals block, the seal, payment data and remarks. When the
    ''' chain runs past 15 lines it starts continuation pages with ahc and agz, and the totals are
    ''' then placed by ahb instead of aha.
    ''' </summary>
    Public Sub agy()
        Dim cadena As String
        cadena = afw.ToString
        Dim maxLineas As Integer = 0 'para lineas maximas
        Dim p As Integer = 0
        Dim i As Integer = 0
        Dim linea As String
        Dim ho As Integer = 0
        ' 15 chain lines fit under the concepts on the current page; later lines go onto
        ' continuation pages.
        maxLineas = 15

        ' Tracks the page array's upper bound as continuation pages are added.
        ho = limitePaginas

        Dim tct As Integer
        Dim fa As String
        Dim fb As String
        Try
            ' regimenfiscal comes from the first row of the emisor table; if it cannot be read, a
            ' message is shown and printing continues.
            paginas(paginaActual).AddMM(10, 27 + posicionY, New RepString(fuenteTexto, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try
        paginas(paginaActual).AddMM(10, 30 + posicionY, New RepString(fuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))
        p = 0
        tct = 0
        ' p is the vertical offset inside the chain block, 3 mm per line; tct counts the lines
        ' printed so far.
        While cadena <> ""
            If tct < maxLineas Then
                linea = Left(cadena, 100)
                paginas(paginaActual).AddMM(10, 33 + posicionY + p, New RepString(fuenteTexto, linea))
                If cadena.Length >= 100 Then
                    cadena = Right(cadena, cadena.Length - 100)
                    p = p + 3
                Else
                    cadena = ""

                End If
                tct = tct + 1
            Else
                ' Breaks happen when tct is 15 and then at 38, 76 and so on. Example: a
                ' 4000-character chain is 40 lines: 15 under the concepts, 23 on the first
                ' continuation page (tct 15 to 37), and 2 on a second one from tct 38.
                If tct = maxLineas Or tct Mod 38 = 0 Then
                    p = 0

                    ho = ho + 1
                    ' ReDim without Preserve replaces the array with a larger empty one; only
                    ' paginas(paginaActual) is read from here on, and ahc grows the array again if
                    ' its next index still does not fit.
                    ReDim paginas(ho)
                    ' The continuation page gets the usual header, then agz draws an empty
                    ' concepts frame and sets posicionY to 101, the base for every later chain
                    ' line on this page.
                    ahc()
                    agz()
                    ' 100 marks that a continuation page exists; ahb subtracts it from its base
                    ' coordinates.
                    i = 100
                    Try
                        paginas(paginaActual).AddMM(10, 27 + posicionY + p, New RepString(fuenteTexto, datos.Tables("emisor").Rows(0).Item("regimenfiscal")))
                    Catch ex As Exception
                        MsgBox("Error en regimen fiscal" & ex.Message)
                    End Try
                    paginas(paginaActual).AddMM(10, 30 + posicionY + p, New RepString(fuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))

                    ' The totals block is drawn on each continuation page before the remaining
                    ' chain lines, which start at 33 + 101 = 134 mm, below it.
                    ahb(i)


                End If
                ' After a possible page break the line is cut and placed the same way as in the
                ' first branch.
                linea = Left(cadena, 100)
                paginas(paginaActual).AddMM(10, 33 + posicionY + p, New RepString(fuenteTexto, linea))
                If cadena.Length >= 100 Then
                    cadena = Right(cadena, cadena.Length - 100)
                    p = p + 3
                Else
                    cadena = ""

                End If
                tct = tct + 1
            End If
        End While
        ' With no continuation pages the totals follow posicionY through aha; otherwise ahb(100)
        ' places them on the current continuation page, where ahb has already run once in the
        ' loop.
        If i = 0 Then
            aha()
        Else
            ahb(i)
        End If

        Try
            ' A 172-character seal splits exactly into the two printed lines of 100 and 72; for
            ' other lengths the two parts overlap or leave out the middle. A missing seal makes
            ' ToString throw and the placeholder text is printed.
            fa = Left(agc.sello.ToString, 100)
            fb = Right(agc.sello.ToString, 72)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            fa = "#ERROR AL GENERAR EL SELLO DIGITAL"
            fb = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try


        ' The seal lines follow the chain offset p, so their position depends on how many chain
        ' lines are on this page.
        paginas(paginaActual).AddMM(10, 37 + posicionY + p, New RepString(fuenteTexto, "Sello Digital del CFD:"))
        paginas(paginaActual).AddMM(10, 40 + posicionY + p, New RepString(fuenteTexto, fa))
        paginas(paginaActual).AddMM(10, 43 + posicionY + p, New RepString(fuenteTexto, fb))

        ' forma de pago
        Try
            ' DataTableCollection lookups ignore case when only one table matches, so 'VentaFPAgo'
            ' and 'ventafpago' reach the same table. Only its first row is printed.
            If datos.Tables("VentaFPAgo").Rows.Count > 0 Then
                paginas(paginaActual).AddMM(10, 49 + posicionY + p, New RepString(fuenteTexto, "Metodo de pago"))
                ' A null payment form id or payment row id prints 'Pago No Identificado' without
                ' the currency, exchange rate and amount columns.
                If IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDFormaPago")) = True Or IsDBNull(datos.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) = True Then
                    paginas(paginaActual).AddMM(10, 52 + posicionY + p, New RepString(fuenteTexto, "Pago No Identificado"))
                Else
                    paginas(paginaActual).AddMM(10, 52 + posicionY + p, New RepString(fuenteTexto, datos.Tables("ventafpago").Rows(0).Item("FormaPago")))

                    paginas(paginaActual).AddMM(60, 49 + posicionY + p, New RepString(fuenteTexto, "Moneda"))
                    paginas(paginaActual).AddMM(60, 52 + posicionY + p, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("Moneda")) = True, "", datos.Tables("ventafpago").Rows(0).Item("Moneda"))))

                    paginas(paginaActual).AddMM(90, 49 + posicionY + p, New RepString(fuenteTexto, "Tipo de cambio"))
                    ' Exchange rate and amount use the #,##0.00 format; a null value shows an
                    ' empty cell.
                    paginas(paginaActual).AddMM(90, 52 + posicionY + p, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("tipocambio")) = True, "", Format(datos.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))

                    paginas(paginaActual).AddMM(120, 49 + posicionY + p, New RepString(fuenteTexto, "Importe"))
                    paginas(paginaActual).AddMM(120, 52 + posicionY + p, New RepString(fuenteTexto, If(IsDBNull(datos.Tables("ventafpago").Rows(0).Item("importe")) = True, "", Format(datos.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))

                End If
            Else
                paginas(paginaActual).AddMM(10, 49 + posicionY + p, New RepString(fuenteTexto, "Metodo de pago"))
                paginas(paginaActual).AddMM(10, 52 + posicionY + p, New RepString(fuenteTexto, "Pago No Identificado"))
            End If


        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try

        'observasiones
        Try
            ' Remarks print as at most two lines: the first 150 characters, then everything after
            ' them unwrapped. Any error here, such as a missing Venta table, is swallowed and the
            ' section is left out.
            If Not (datos.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(datos.Tables("Venta").Rows(0).Item("Observaciones"))) Then

                paginas(paginaActual).AddMM(10, 55 + posicionY + p, New RepString(fuenteTexto, "Observaciones"))
                linea = Left(datos.Tables("Venta").Rows(0).Item("Observaciones"), 150)
                paginas(paginaActual).AddMM(10, 58 + posicionY + p, New RepString(fuenteTexto, linea))
                If datos.Tables("Venta").Rows(0).Item("Observaciones").Length >= 150 Then
                    linea = Right(datos.Tables("Venta").Rows(0).Item("Observaciones"), datos.Tables("Venta").Rows(0).Item("Observaciones").Length - 150)
                    paginas(paginaActual).AddMM(10, 61 + posicionY + p, New RepString(fuenteTexto, linea))
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Draws the concepts title, column headings and an empty 10 mm frame for a continuation page
    ''' that carries no concepts, and sets posicionY to 101 (60 + margen) so the chain and totals
    ''' land below it. Unlike agw, it has no Cod. or U. Medida heading and no code-width shift.
    ''' </summary>
    Public Sub agz()
        ' preparar el pdf de conceptos
        paginas(paginaActual).AddMM(10, 90, New RepString(fuenteTitulo, "Conceptos"))
        margen = 41
        posicionY = 60 + margen
        paginas(paginaActual).AddMM(9, 60 + margen, New RepRectMM(plumaBorde, brochaFondo, 191, 10))
        'pdf
        paginas(paginaActual).AddRightMM(20, 95, New RepString(fuenteTexto, "Cant."))
        paginas(paginaActual).AddMM(25, 95, New RepString(fuenteTexto, "Descripción"))
        paginas(paginaActual).AddRightMM(199, 95, New RepString(fuenteTexto, "Importe"))
        paginas(paginaActual).AddRightMM(180, 95, New RepString(fuenteTexto, "P.U."))

    End Sub

    ''' <summary>
    ''' Draws the totals block relative to posicionY: the amount in words with its frame, the
    ''' payment terms, and a right-hand column of SubTotal, discount, tax, retention and Total rows,
    ''' each 4 mm below the previous one.
    ''' </summary>
    Public Sub aha()


        'Para pdf total en letra
        Try
            paginas(paginaActual).AddMM(9, 9 + posicionY, New RepString(fuenteTitulo, "Total en letra:"))
            ' The right-aligned box ends at x 200 and is 40 mm wide and 24 mm high; the 149 mm box
            ' on the left holds the amount in words and the payment terms.
            paginas(paginaActual).AddRightMM(200, 24 + posicionY, New RepRectMM(plumaBorde, brochaFondo, 40, 24))
            paginas(paginaActual).AddMM(9, 24 + posicionY, New RepRectMM(plumaBorde, brochaFondo, 149, 14))

            Dim num As String
            ' The integer part is taken by cutting the last three characters from the 'standard'
            ' text: a total of 1234.5 gives '1,234.50', then '1,234', which CDec reads back as
            ' 1234 in a culture with that separator.
            num = Left(Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
            ' The integer part goes through conversorLetras.ack, followed by 'PESOS ', the last
            ' two digits of the formatted total as cents and '/100 M.N.'; for 1234.5 the text ends
            ' in '50/100 M.N.'.
            paginas(paginaActual).AddMM(10, 14 + posicionY, New RepString(fuenteTexto, conversorLetras.ack(Format(CDec(num), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
            paginas(paginaActual).AddMM(10, 22 + posicionY, New RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO "))
            ' Payment terms come from the comprobante's formaDePago; when it is absent, 'Contado.'
            ' is printed.
            If agc.formaDePago IsNot Nothing Then
                paginas(paginaActual).AddMM(56, 22 + posicionY, New RepString(fuenteTexto, agc.formaDePago.ToString & "."))
            Else
                paginas(paginaActual).AddMM(56, 22 + posicionY, New RepString(fuenteTexto, "Contado."))
            End If

            paginas(paginaActual).AddRightMM(178, 6 + posicionY, New RepString(fuenteTexto, "SubTotal:"))
            paginas(paginaActual).AddRightMM(199, 6 + posicionY, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))

            Dim desc As Integer
            ' desc is the y of the next row in the right-hand column, starting 4 mm under
            ' SubTotal.
            desc = 6 + posicionY + 4
            ' Any error while reading or comparing DescImporte is swallowed by the empty Catch and
            ' the row is left out; a zero discount is not shown either.
            Try

                'si hay descuento
                If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                    paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                    paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "Desc.:"))
                    desc = desc + 4
                End If
            Catch ex As Exception
            End Try

            'IMPUESTOS
            'Traslados
            Try
                ' And evaluates both sides, so a missing Impuestos raises an exception that the
                ' empty Catch swallows, and no tax row is printed. Only the first transfer is
                ' checked, and it prints as IVA when its impuesto value converts to 0.
                If agc.Impuestos IsNot Nothing And agc.Impuestos.Traslados IsNot Nothing Then
                    Select Case CInt(agc.Impuestos.Traslados(0).impuesto)
                        Case 0 'iva
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "IVA:"))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(CDec(agc.Impuestos.Traslados(0).importe), "standard")))
                            desc = desc + 4
                        Case Else

                    End Select
                    ' Taxes 2 to 10 come from the TImpuestoN columns of Venta, each shown only
                    ' when not null and above zero, labelled by the matching name column of the
                    ' first OtrosImpuestos row; an error in any of them skips the remaining ones
                    ' through the shared Catch.
                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto2")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp2Nombre")))
                            ' TImpuesto2 uses ##0.00, while the later taxes use ##0.00##, which
                            ' keeps up to four decimals.
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00")))
                            desc = desc + 4
                        End If
                    End If
                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto3")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp3Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If
                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto4")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then

                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp4Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If
                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto5")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp5Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If

                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto6")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto6Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If

                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto7")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto7Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If

                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto8")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto8Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If

                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto9")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto9Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If
                    If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto10")) Then
                        If datos.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto10Nombre")))
                            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")))
                            desc = desc + 4
                        End If
                    End If

                End If
            Catch
            End Try
            'Retenciones
            Try
                ' CDbl of the retained total serves as the condition, so any non-zero amount shows
                ' the row; a value that cannot be converted throws and the Catch leaves the row
                ' out.
                If CDbl(agc.Impuestos.totalImpuestosRetenidos) Then
                    paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "Retenciones:"))
                    paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(CDec(agc.Impuestos.totalImpuestosRetenidos), "standard")))
                    desc = desc + 4
                End If
            Catch
            End Try
            ' The Total row is drawn three times, shifted 0.1 mm right and 0.1 mm down, so the
            ' overlapping text prints heavier than the other rows.
            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "Total:"))
            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
            paginas(paginaActual).AddRightMM(178.1, desc, New RepString(fuenteTexto, "Total:"))
            paginas(paginaActual).AddRightMM(199.1, desc, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
            paginas(paginaActual).AddRightMM(178, desc + 0.1, New RepString(fuenteTexto, "Total:"))
            paginas(paginaActual).AddRightMM(199, desc + 0.1, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

        Catch ex As Exception
            MsgBox("Error en total")
        End Try

    End Sub

    ''' <summary>
    ''' Same totals block as aha, but anchored at 166 - i + margen instead of posicionY. With i =
    ''' 100 and margen 41 the SubTotal row lands at 107 mm, exactly where aha would put it after agz
    ''' sets posicionY to 101.
    ''' </summary>
    Public Sub ahb(ByVal i As Integer)

        paginas(paginaActual).AddMM(9, 169 - i + margen, New RepString(fuenteTitulo, "Total en letra:"))
        paginas(paginaActual).AddRightMM(200, 184 - i + margen, New RepRectMM(plumaBorde, brochaFondo, 40, 24))
        paginas(paginaActual).AddMM(9, 184 - i + margen, New RepRectMM(plumaBorde, brochaFondo, 149, 14))

        Dim num As String
        ' The integer part and the cents are derived as in aha.
        num = Left(Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)
        paginas(paginaActual).AddMM(10, 174 - i + margen, New RepString(fuenteTexto, conversorLetras.ack(Format(CDec(num), "############0")) & "PESOS " & Right(Format(datos.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        paginas(paginaActual).AddMM(10, 182 - i + margen, New RepString(fuenteTexto, "EFECTOS FISCALES AL PAGO "))
        If agc.formaDePago IsNot Nothing Then
            paginas(paginaActual).AddMM(56, 182 - i + margen, New RepString(fuenteTexto, agc.formaDePago.ToString & "."))
        Else
            paginas(paginaActual).AddMM(56, 182 - i + margen, New RepString(fuenteTexto, "Contado."))
        End If

        paginas(paginaActual).AddRightMM(178, 166 - i + margen, New RepString(fuenteTexto, "SubTotal:"))
        paginas(paginaActual).AddRightMM(199, 166 - i + margen, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))

        Dim desc As Integer
        desc = 166 - i + margen + 4
        ' Errors while reading DescImporte are swallowed and the discount row is omitted.
        Try
            'si hay descuento
            If datos.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(CDec(datos.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "Desc.:"))
                desc = desc + 4
            End If
        Catch ex As Exception

        End Try
        'IMPUESTOS
        'Traslados
        Try
            ' Same tax rows as in aha; an exception anywhere ends the remaining tax rows through
            ' the empty Catch.
            If agc.Impuestos IsNot Nothing And agc.Impuestos.Traslados IsNot Nothing Then
                Select Case CInt(agc.Impuestos.Traslados(0).impuesto)
                    Case 0 'iva
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "IVA:"))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(CDec(agc.Impuestos.Traslados(0).importe), "standard")))
                        desc = desc + 4
                    Case Else

                End Select
                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto2")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp2Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00")))
                        desc = desc + 4
                    End If
                End If
                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto3")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp3Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If
                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto4")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then

                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp4Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If
                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto5")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Imp5Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If

                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto6")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto6Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If

                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto7")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto7Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If

                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto8")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto8Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If

                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto9")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto9Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If
                If Not IsDBNull(datos.Tables("Venta").Rows(0).Item("TImpuesto10")) Then
                    If datos.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, datos.Tables("OtrosImpuestos").Rows(0).Item("Impuesto10Nombre")))
                        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(datos.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")))
                        desc = desc + 4
                    End If
                End If

            End If
        Catch
        End Try
        'Retenciones
        If CDbl(agc.Impuestos.totalImpuestosRetenidos) Then
            ' The If above has no Try, unlike the one in aha: if converting the retained total
            ' fails, the exception leaves ahb and agy and reaches agv's outer Catch, so the PDF
            ' step is not reached.
            paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "Retenciones:"))
            paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, Format(CDec(agc.Impuestos.totalImpuestosRetenidos), "standard")))
            desc = desc + 4
        End If
        ' The three overlapping draws make the Total row heavier, as in aha.
        paginas(paginaActual).AddRightMM(178, desc, New RepString(fuenteTexto, "Total:"))
        paginas(paginaActual).AddRightMM(199, desc, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
        paginas(paginaActual).AddRightMM(178.1, desc, New RepString(fuenteTexto, "Total:"))
        paginas(paginaActual).AddRightMM(199.1, desc, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))
        paginas(paginaActual).AddRightMM(178, desc + 0.1, New RepString(fuenteTexto, "Total:"))
        paginas(paginaActual).AddRightMM(199, desc + 0.1, New RepString(fuenteTexto, "$ " & Format(CDec(datos.Tables("Venta").Rows(0).Item("Total")), "standard")))

    End Sub

    ''' <summary>
    ''' Starts a new page and draws the header every page repeats: certificate number, title, page
    ''' count, logo, issuer name, RFC and addresses, place of issue, folio, date, approval number
    ''' and year, and the receiver block. agv and agy call it before filling a page with concepts or
    ''' chain lines.
    ''' </summary>
    Public Sub ahc()

        paginaActual = paginaActual + 1
        ' ReDim Preserve keeps the existing pages when agv's estimate left too few slots.
        If paginaActual > paginas.GetUpperBound(0) Then ReDim Preserve paginas(paginaActual)
        ' The page is created against reporte; this page's drawing calls then go through
        ' paginas(paginaActual).
        paginas(paginaActual) = New Page(reporte)
        Dim gj As StringBuilder
        gj = New System.Text.StringBuilder("")
        paginas(paginaActual).AddRightMM(200, 12, New RepString(fuenteTitulo, "No. de certificado de sello digital:"))
        paginas(paginaActual).AddRightMM(200, 16, New RepString(fuenteTexto, agc.noCertificado.ToString))
        paginas(paginaActual).AddMM(10, 12, New RepString(fuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        paginas(paginaActual).AddMM(10, 16, New RepString(fuenteNormal, "Este documento es una representación impresa de un CFD"))

        paginas(paginaActual).AddMM(10, 21, New RepString(fuenteTitulo, "EMISOR"))
        paginas(paginaActual).AddMM(100, 21, New RepString(fuenteTitulo, "LUGAR DE EXPEDICION"))
        paginas(paginaActual).AddMM(9, 55, New RepRectMM(plumaBorde, brochaFondo, 155, 33))
        paginas(paginaActual).AddMM(165, 30, New RepRectMM(plumaBorde, brochaFondo, 35, 8))
        paginas(paginaActual).AddMM(166, 21, New RepString(fuenteTitulo, "FOLIO"))
        ' The 'de n' part shows numPaginas, agv's estimate, not a count of the pages actually
        ' produced.
        paginas(paginaActual).AddRightMM(164, 21, New RepString(fuentePequena, "Pág. " & paginaActual.ToString & " de " & numPaginas.ToString & "."))

        If logo IsNot Nothing Then
            Try
                ' Every page adds an image from the same logo stream; a failure is ignored so the
                ' rest of the header still renders.
                paginas(paginaActual).AddMM(10, 48, New RepImageMM(logo, 26, 25))
            Catch

            End Try
        End If

        ' Each address part is read in its own Try because absent optional XML elements
        ' deserialize to Nothing and ToString on them throws; a missing part is left out, while a
        ' missing exterior number still appends '.'.
        Try
            gj.Append(agc.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            gj.Append("")
        End Try

        Try
            gj.Append(" No. " & agc.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch ex As Exception
            gj.Append(".")
        End Try
        Try
            gj.Append(" Interior " & agc.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(" Col. " & agc.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(" C.P. " & agc.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try
        ' The place of issue uses the small font in two lines at y 25 and 27, both starting at x
        ' 90.
        paginas(paginaActual).AddMM(90, 25, New RepString(fuentePequena, gj.ToString))
        gj = New System.Text.StringBuilder("")
        Try
            gj.Append(agc.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Mpio.: " & agc.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Edo.: " & agc.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(agc.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            gj.Append("")
        End Try
        paginas(paginaActual).AddMM(90, 27, New RepString(fuentePequena, gj.ToString))
        ' The issuer name is split after 30 characters onto a second line; a shorter name leaves
        ' the second line empty.
        paginas(paginaActual).AddMM(39, 27, New RepString(fuenteNormal, Mid(agc.Emisor.nombre.ToString, 1, 30)))
        paginas(paginaActual).AddMM(39, 31, New RepString(fuenteNormal, Mid(agc.Emisor.nombre.ToString, 31, agc.Emisor.nombre.ToString.Length)))
        paginas(paginaActual).AddMM(39, 35, New RepString(fuenteNormal, agc.Emisor.rfc.ToString))
        gj = New System.Text.StringBuilder("")
        Try
            gj.Append(agc.Emisor.DomicilioFiscal.calle.ToString)
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(" No. " & agc.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception
            gj.Append(".")
        End Try
        Try
            gj.Append(" Interior " & agc.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(" Col. " & agc.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(" C.P. " & agc.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try

        ' The issuer's fiscal address is drawn in two lines at y 50 and 54.
        paginas(paginaActual).AddMM(10, 50, New RepString(fuenteTexto, gj.ToString))
        gj = New System.Text.StringBuilder("")
        Try
            gj.Append(agc.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Mpio.: " & agc.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Edo.: " & agc.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(agc.Emisor.DomicilioFiscal.pais.ToString)
        Catch ex As Exception
            gj.Append("")
        End Try
        paginas(paginaActual).AddMM(10, 54, New RepString(fuenteTexto, gj.ToString))

        Try
            ' The folio is centred in its box as serie-folio; if serie is missing, ToString throws
            ' and only the folio is shown.
            paginas(paginaActual).AddCB_MM(182.5, 27, New RepString(fuenteRoja, agc.serie.ToString & "-" & agc.folio.ToString))
        Catch ex As Exception
            paginas(paginaActual).AddCB_MM(182.5, 27, New RepString(fuenteRoja, agc.folio.ToString))
        End Try
        paginas(paginaActual).AddMM(166, 34, New RepString(fuenteTitulo, "FECHA"))
        paginas(paginaActual).AddMM(165, 43, New RepRectMM(plumaBorde, brochaFondo, 35, 8))
        paginas(paginaActual).AddCB_MM(182.5, 40, New RepString(fuenteTexto, agc.fecha))
        paginas(paginaActual).AddMM(166, 46, New RepString(fuenteTitulo, "Aprobación"))
        paginas(paginaActual).AddMM(165, 55, New RepRectMM(plumaBorde, brochaFondo, 35, 8))
        paginas(paginaActual).AddCB_MM(175, 50, New RepString(fuenteNormal, "No."))
        paginas(paginaActual).AddCB_MM(190, 50, New RepString(fuenteNormal, "Año"))
        ' Approval number and year are optional; a missing value leaves its cell empty.
        Try
            paginas(paginaActual).AddCB_MM(175, 54, New RepString(fuenteTexto, agc.noAprobacion.ToString))
        Catch ex As Exception

        End Try
        Try
            paginas(paginaActual).AddCB_MM(190, 54, New RepString(fuenteTexto, agc.anoAprobacion.ToString))
        Catch
        End Try

        paginas(paginaActual).AddMM(10, 60, New RepString(fuenteTitulo, "RECEPTOR"))
        paginas(paginaActual).AddMM(9, 85, New RepRectMM(plumaBorde, brochaFondo, 191, 23))
        ' Receiver name and RFC, like the certificate number and issuer name above, are read
        ' without a Try, so the XML must contain them or ahc throws.
        paginas(paginaActual).AddMM(10, 66, New RepString(fuenteTexto, agc.Receptor.nombre.ToString))
        paginas(paginaActual).AddMM(10, 70, New RepString(fuenteTexto, agc.Receptor.rfc.ToString))


        gj = New System.Text.StringBuilder("")
        Try
            ' Receiver address parts end in spaces; each missing part, including the exterior
            ' number, is skipped entirely.
            gj.Append(agc.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            gj.Append("")
        End Try

        Try
            gj.Append("No. " & agc.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Interior " & agc.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Col. " & agc.Receptor.Domicilio.colonia.ToString & ". ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("C.P. " & agc.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            gj.Append("")
        End Try
        paginas(paginaActual).AddMM(10, 74, New RepString(fuenteTexto, gj.ToString))

        gj = New System.Text.StringBuilder("")
        Try
            gj.Append(agc.Receptor.Domicilio.localidad.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Mpio.: " & agc.Receptor.Domicilio.municipio.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append("Edo.: " & agc.Receptor.Domicilio.estado.ToString & ", ")
        Catch ex As Exception
            gj.Append("")
        End Try
        Try
            gj.Append(agc.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            gj.Append("")
        End Try
        paginas(paginaActual).AddMM(10, 78, New RepString(fuenteTexto, gj.ToString))

    End Sub

End Module
