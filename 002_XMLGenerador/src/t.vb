' Builds a PDF printout of an electronic invoice from two sources: the XML file, deserialized into
' a cfdv22.Comprobante, and a DataSet of sale tables. xmltools stores the inputs and calls
' ReadFileData. ReadFileData loads the logo, estimates the page count, and calls InitPage then
' ConfigurePrintPage until every concept row is placed. It then calls InitPage2 and writes the PDF
' beside the XML. The routines share module state: Paginas and pageactive for the current page,
' PrintRowPosition0 for the next concept row, and PrintPosition and RowPosition as vertical bases,
' in millimetres, for later blocks. These counters start at zero when the module loads, and
' nothing shown resets them.
Imports System.Text
Imports Root.Reports
Imports System.IO
Imports System.Xml.Serialization
Imports XMLGenerador


Module t

    Dim path As String = System.Environment.CommandLine

    ''' <summary>
    ''' Full path of the XML being printed. ReadFileData later cuts it back to everything up to and
    ''' including the last dot, so that "pdf" can be appended.
    ''' </summary>
    Dim _pathXML As String
    Friend _pathPDF As String
    Friend _pathImpresion As String
    Friend _Autorizados As Integer
    ''' <summary>
    ''' Holds the text passed to xmltools. InitPage2 prints it in 100-character lines under the
    ''' chain heading, and ReadFileData's page estimate measures its length.
    ''' </summary>
    Friend GeneradorDeXML As New Text.StringBuilder("")
    ''' <summary>
    ''' Reader opened by xmltools on the XML file and consumed by the deserializer. ReadFileData
    ''' closes it in its Finally block, whether or not deserialization succeeds.
    ''' </summary>
    Friend lector As System.IO.StreamReader
    ''' <summary>
    ''' Its ack method receives the integer part of the total as a digit string. The footers print
    ''' its result followed by "PESOS", the cents and "/100 M.N.".
    ''' </summary>
    Dim NumberString As New Letras
    ''' <summary>
    ''' Index of the next Conceptos row to print. ConfigurePrintPage advances it, and ReadFileData's
    ''' page loop ends when it equals the row count.
    ''' </summary>
    Dim PrintRowPosition0 As Integer = 0
    ''' <summary>
    ''' Set to the estimated page count plus one. InitPage2 starts its page bound yuck from this
    ''' value when the chain overflows onto new pages.
    ''' </summary>
    Dim PrintRowPosition1 As Integer = 0
    ''' <summary>
    ''' Invoice deserialized from the XML. Certificate, folio, seal, tax and retention values, and
    ''' the addresses, are read from it.
    ''' </summary>
    Public oComprobante As New cfdv22.Comprobante
    ''' <summary>
    ''' Index into Paginas of the page being drawn. InitPage increments it before creating a page,
    ''' so the first page is Paginas(1) and Paginas(0) stays empty. It is also the n in each page's
    ''' label.
    ''' </summary>
    Dim pageactive As Integer = 0
    ''' <summary>
    ''' Both configure routines set it to 41. The NoTimbre footer adds it to fixed offsets, and
    ''' ConfigurePrintPage2 derives PrintPosition from it.
    ''' </summary>
    Dim RowPosition As Integer
    ''' <summary>
    ''' Sale tables read by name: Conceptos, Venta, emisor, ventafpago, OtrosImpuestos and
    ''' FacturaOriginal. The layout expects the Conceptos rows to match oComprobante.Conceptos one
    ''' to one, in the same order and count.
    ''' </summary>
    Dim DS As DataSet
    ''' <summary>
    ''' Estimated total number of pages, printed as N in each page's "Pág. n de N." label.
    ''' </summary>
    Dim rowcloss As Integer
    'logo emisor
    Dim LogoEmisor As FileStream
    ''' <summary>
    ''' Vertical base for everything below the concept table. ConfigurePrintPage sets it to 96 plus
    ''' 3 mm per counted line, and ConfigurePrintPage2 sets it to 101. InitPage2 and the
    ''' parameterless footer place their text at fixed offsets from it.
    ''' </summary>
    Dim PrintPosition As Integer = 0

    ''' <summary>
    ''' Pages of the report, indexed by pageactive. ReadFileData sizes it from the estimate and
    ''' grows it when more pages are needed.
    ''' </summary>
    Dim Paginas(0) As Page
    ''' <summary>
    ''' Single report shared by every page. ReadFileData passes it to ViewPDF with the target path.
    ''' </summary>
    Dim Reporte As New Report(New PdfFormatter())
    Dim FuenteDef As New FontDef(Reporte, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' FontPropMM sizes are in millimetres: 2 mm for the normal, text, title and folio fonts, and
    ''' 1.5 mm for the small ones. Among the 2 mm fonts only the colour differs.
    ''' </summary>
    Dim FuenteNormal As FontProp = New FontPropMM(FuenteDef, 2, System.Drawing.Color.Black)
    Dim FuenteTexto As FontProp = New FontPropMM(FuenteDef, 2, System.Drawing.Color.Black)
    Dim FuenteTitulo As FontProp = New FontPropMM(FuenteDef, 2, System.Drawing.Color.DarkBlue)
    Dim FuenteFolio As FontProp = New FontPropMM(FuenteDef, 2, System.Drawing.Color.Red)
    Dim FuenteChica As FontProp = New FontPropMM(FuenteDef, 1.5, System.Drawing.Color.Black)
    Dim FuenteChica2 As FontProp = New FontPropMM(FuenteDef, 1.5, System.Drawing.Color.Black)
    ''' <summary>
    ''' Frames are drawn with this white fill and the 0.2 mm gray pen below.
    ''' </summary>
    Dim BrochaBlanca As New BrushProp(Reporte, System.Drawing.Color.White)
    Dim PlumaGris As New PenProp(Reporte, 0.2, System.Drawing.Color.Gray)


    ''' <summary>
    ''' Entry point. oDataBase is the XML file path, xPath is the text printed as the chain by
    ''' InitPage2, and xDS holds the sale tables. ReadFileData is called even when opening the file
    ''' fails.
    ''' </summary>
    Public Sub xmltools(ByVal oDataBase As String, ByVal xPath As String, ByVal xDS As DataSet)
        Try
            _pathXML = oDataBase
            ' Clearing the builder first keeps text from an earlier call out of this run's chain.
            GeneradorDeXML.Length = 0
            GeneradorDeXML.Append(xPath)
            lector = New StreamReader(_pathXML)
            DS = xDS
        Catch es As Exception
            MsgBox(es.ToString)
        End Try
        'cargar el objeto virtualmente
        ReadFileData()
    End Sub

    ''' <summary>
    ''' Runs the whole print in this order: deserialize, find the logo, lay out concept pages, add
    ''' the closing blocks, write the PDF. It relies on xmltools having set lector, DS,
    ''' GeneradorDeXML and _pathXML. A failed deserialization returns at once. An error during
    ''' layout shows a message and skips the PDF write. In both later cases the logo stream is
    ''' closed at the end.
    ''' </summary>
    Public Sub ReadFileData()
        Dim xmlx As String
        Try

            Dim ser As XmlSerializer = New XmlSerializer(GetType(cfdv22.Comprobante))
            ' XmlSerializer maps the XML onto the cfdv22 types. Every later routine reads its
            ' invoice fields through oComprobante.
            oComprobante = CType(ser.Deserialize(lector), cfdv22.Comprobante)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ' The Finally below still runs on this early exit, so the reader is closed on both
            ' paths.
            Exit Sub
        Finally
            If lector IsNot Nothing Then lector.Close()
        End Try

        'leer datos y cargar estructuras de linea
        xmlx = My.Application.Info.DirectoryPath.ToString()

        Try
            ' Logo lookup order: first logo.jpg in the application directory. Otherwise logo.jpg
            ' in its parent directory, copied in. Otherwise logo.bmp from the parent, copied in
            ' under the name logo.jpg. If none exists, the copy throws and the Catch shows a
            ' notice. LogoEmisor then stays Nothing, and pages print without the image.
            If System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg") Then
                LogoEmisor = New FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", FileMode.Open)
            Else
                ' Keeps the directory path up to and including its last backslash, which is the
                ' parent of the application directory.
                xmlx = Mid(xmlx, 1, InStrRev(xmlx, "\"))


                If System.IO.File.Exists(xmlx + "\logo.jpg") Then
                    System.IO.File.Copy(xmlx + "\logo.jpg", My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    ' Spins until File.Exists reports the copied file, then opens it.
                    Do
                    Loop Until System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    LogoEmisor = New FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", FileMode.Open)
                Else
                    ' The bitmap is copied under the .jpg name, so later runs find it at the first
                    ' check.
                    System.IO.File.Copy(xmlx + "\logo.bmp", My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    Do
                    Loop Until System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    LogoEmisor = New FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", FileMode.Open)
                End If
            End If

        Catch ex As Exception
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information, MsgBoxStyle.OkOnly)
        End Try

        Try

            Dim cantiD As Integer = 0
            Dim texto As String = GeneradorDeXML.ToString
            ' Page-count estimate used for the "Pág. n de N" label. It allows 35 concepts per page
            ' plus one page for a remainder, then adds pages for the chain at 90 characters per
            ' line and 38 lines per page; a chain of up to 1500 characters (15 lines of 100) fits
            ' under the concepts and adds none. For example, 80 concepts and a 1000-character chain
            ' give 2 + 1 pages for the concepts and no more, for 3 in all.
            rowcloss = oComprobante.Conceptos.Length \ 35
            ' The remainder test uses the DataSet row count, while the division above uses the XML
            ' concept count. Both counts are taken to be equal.
            If DS.Tables("Conceptos").Rows.Count Mod 35 > 0 Then
                rowcloss = rowcloss + 1
            End If
            cantiD = texto.Length \ 90
            rowcloss += cantiD \ 38
            If (cantiD Mod 38) > 0 AndAlso texto.Length > 15 * 100 Then rowcloss += 1

            ' The bound is one slot beyond the estimate, besides the unused index 0. For rowcloss
            ' = 3 the bounds are 0..4, so pages 1..4 fit.
            ReDim t.Paginas(rowcloss + 1)

            ' InitPage2 continues the page bound from here if the chain needs extra pages.
            PrintRowPosition1 = rowcloss + 1

            ' Each pass draws one page: InitPage adds the header, and ConfigurePrintPage places as
            ' many concept rows as fit, advancing PrintRowPosition0. The loop ends only when that
            ' index equals the row count exactly.
            Do While PrintRowPosition0 <> DS.Tables("Conceptos").Rows.Count
                ' Grows the array one slot ahead of need when the estimate was too low, keeping
                ' the pages already made. PrintRowPosition1 follows, so InitPage2's bound starts
                ' after the last slot.
                If t.pageactive >= UBound(t.Paginas) Then
                    ReDim Preserve t.Paginas(t.pageactive + 1)
                    PrintRowPosition1 = t.pageactive + 1
                End If
                InitPage()
                ConfigurePrintPage()
            Loop

            ' Runs once, after all concept pages, and writes onto the last page drawn.
            InitPage2()


            Try
                ' InStrRev gives the position of the last dot, and Left keeps the dot. So
                ' factura.xml becomes "factura." and the PDF is factura.pdf. With no dot the
                ' position is 0 and the target becomes just "pdf".
                Dim posi As Long = InStrRev(_pathXML, ".")
                _pathXML = Left(_pathXML, CInt(posi))
                If System.IO.File.Exists(_pathXML + "pdf") Then
                    System.IO.File.Delete(_pathXML + "pdf")
                End If
                ' The report and the target path go to ViewPDF. Any existing file at that path has
                ' just been deleted.
                Root.Reports.RT.ViewPDF(t.Reporte, _pathXML + "pdf")

            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical, Nothing)
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ' Closes the logo and clears the field, so the next run opens the file again.
        If LogoEmisor IsNot Nothing Then LogoEmisor.Close() : LogoEmisor = Nothing
    End Sub

    ''' <summary>
    ''' Fills the current page with concept rows starting at PrintRowPosition0, in two passes over
    ''' the same rows. The first pass counts printed lines until about 40 fit; the second draws
    ''' them. Wrap width is litdep, 75 characters, less the length of the first row's Codigo. That
    ''' length also shifts the code, quantity, unit and description columns right by as many
    ''' millimetres. On return PrintRowPosition0 is at the first unprinted row and PrintPosition is
    ''' below the table.
    ''' </summary>
    Public Sub ConfigurePrintPage()

        t.Paginas(t.pageactive).AddMM(10, 90, New RepString(t.FuenteTitulo, "Conceptos"))
        RowPosition = 41
        Dim acc As Integer = 0 'conteo de lineas escritas
        Dim cc As Integer = 0
        Dim i As Integer = PrintRowPosition0
        Dim lf As Integer = 0
        ' Only the Codigo of the page's first row is used, and a DBNull code counts as length 0.
        ' With a 5-character code, descriptions wrap at 70 characters and the columns move 5 mm
        ' right.
        Dim largoDevenido As Integer = Len(If(IsDBNull(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Codigo")), "", DS.Tables("Conceptos").Rows(PrintRowPosition0)("Codigo")))
        Dim min As Integer
        Dim row As Integer = 0
        Dim litdep As Integer = 75
        Dim result As Integer = 0
        Dim lineas As Integer = 0
        Dim textoEvaluar As String
        Dim texto_Str As String
        ' Counting pass: cc counts wrapped description lines and acc counts rows. It stops after
        ' 41 rows, at the end of the concepts, or, through the Exit Do below, once cc reaches 40.
        Do While Not (acc > 40 Or i = oComprobante.Conceptos.Length)
            textoEvaluar = DS.Tables("Conceptos").Rows(i)("Descripcion")
            Do While textoEvaluar <> ""
                texto_Str = Left(textoEvaluar, litdep - largoDevenido)
                cc += 1
                ' Each step removes litdep - largoDevenido characters. At width 75, a
                ' 160-character description counts as 75 + 75 + 10, three lines.
                If textoEvaluar.Length >= litdep - largoDevenido Then
                    textoEvaluar = Right(textoEvaluar, textoEvaluar.Length - litdep + largoDevenido)
                Else
                    textoEvaluar = ""
                End If
            Loop
            If Not DS.Tables("Conceptos").Rows(i)("Descripcion2").ToString = "" Then
                ' Text with CR LF breaks is counted by its segments. Text without breaks gets 0
                ' here and is then wrapped by width like the main description.
                lineas = Obtener_Lineas_Descripcion(DS.Tables("Conceptos").Rows(i)("Descripcion2").ToString)
                If lineas = 0 Then
                    textoEvaluar = DS.Tables("Conceptos").Rows(i)("Descripcion2")
                    Do While textoEvaluar <> ""
                        texto_Str = Left(textoEvaluar, litdep - largoDevenido)
                        cc += 1
                        If textoEvaluar.Length >= litdep - largoDevenido Then
                            textoEvaluar = Right(textoEvaluar, textoEvaluar.Length - litdep + largoDevenido)

                        Else
                            textoEvaluar = ""
                        End If
                    Loop
                Else
                    cc += lineas
                End If
            End If
            i += 1
            acc += 1
            ' When the row that brings cc to 40 exits here, lf stays at the number of rows before
            ' it. The drawing pass runs row from 0 to lf inclusive, so that row is still drawn.
            ' For example, rows of 2 lines each reach 40 on the 20th row; lf is then 19, and rows
            ' 0 through 19 are drawn.
            If cc >= 40 Then
                Exit Do
            Else
                lf = acc
            End If
        Loop
        ' The frame height grows 3 mm per counted line plus 5 mm. With cc = 10 the frame is 35 mm
        ' tall and placed at 126 mm, and PrintPosition 126 becomes the base for the blocks that
        ' follow.
        PrintPosition = 96 + (cc * 3)
        t.Paginas(t.pageactive).AddMM(9, PrintPosition, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 191, (cc * 3) + 5))
        ' Headers sit at 95 mm. The first four follow largoDevenido, while P.U. and Importe stay
        ' at fixed right edges.
        t.Paginas(t.pageactive).AddRightMM(20 + largoDevenido, 95, New RepString(t.FuenteTexto, "Cod."))
        t.Paginas(t.pageactive).AddRightMM(30 + largoDevenido, 95, New RepString(t.FuenteTexto, "Cant."))
        t.Paginas(t.pageactive).AddRightMM(48 + largoDevenido, 95, New RepString(t.FuenteTexto, "U. Medida"))
        t.Paginas(t.pageactive).AddMM(50 + largoDevenido, 95, New RepString(t.FuenteTexto, "Descripción"))
        t.Paginas(t.pageactive).AddRightMM(199, 95, New RepString(t.FuenteTexto, "Importe"))
        t.Paginas(t.pageactive).AddRightMM(180, 95, New RepString(t.FuenteTexto, "P.U."))
        ' Drawing pass: each row's y is 98 + result + min. result grows 3 mm for each extra
        ' wrapped line, and min grows 3 mm for each Descripcion2 line and for the gap after each
        ' row. The pass also stops once PrintRowPosition0 passes the last concept.
        Do While Not (row > lf Or PrintRowPosition0 > t.oComprobante.Conceptos.Length - 1)
            t.Paginas(t.pageactive).AddRightMM(20 + largoDevenido, 98 + result + min, New RepString(t.FuenteTexto, CStr(If(IsDBNull(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Codigo")), "", DS.Tables("Conceptos").Rows(PrintRowPosition0)("Codigo")))))
            t.Paginas(t.pageactive).AddRightMM(30 + largoDevenido, 98 + result + min, New RepString(t.FuenteTexto, CStr(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Cantidad"))))
            ' A DBNull unit prints as "Pieza"; otherwise only the unit's first 10 characters are
            ' printed.
            t.Paginas(t.pageactive).AddRightMM(48 + largoDevenido, 98 + result + min, New RepString(t.FuenteTexto, If(IsDBNull(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Unidad")), "Pieza", Mid(CStr(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Unidad")), 1, 10))))
            ' The "standard" format gives grouped thousands and two decimals, so 1234.5 prints as
            ' 1,234.50 under a culture using those separators.
            t.Paginas(t.pageactive).AddRightMM(180, 98 + result + min, New RepString(t.FuenteTexto, Format(CDec(DS.Tables("Conceptos").Rows(PrintRowPosition0)("PrecioU")), "standard")))
            t.Paginas(t.pageactive).AddRightMM(199, 98 + result + min, New RepString(t.FuenteTexto, Format(CDec(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Importe")), "standard")))

            textoEvaluar = DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion")
            Do While textoEvaluar <> ""
                texto_Str = Left(textoEvaluar, litdep - largoDevenido)
                ' Each segment is drawn at the current y. result is raised only when more text
                ' remains, so the next segment lands 3 mm lower and the row's last line sets where
                ' Descripcion2 begins.
                t.Paginas(t.pageactive).AddMM(50 + largoDevenido, 98 + result + min, New RepString(t.FuenteTexto, texto_Str))
                If textoEvaluar.Length >= litdep - largoDevenido Then
                    textoEvaluar = Right(textoEvaluar, textoEvaluar.Length - litdep + largoDevenido)
                    result += 3
                Else
                    textoEvaluar = ""
                End If
            Loop

            If Not DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2").ToString = "" Then
                Dim sepkey As String
                sepkey = vbCrLf

                Dim saltoo, retur As Integer
                retur = 0
                ' Splits Descripcion2 at CR LF and draws each segment at x 26, 3 mm apart, cut to
                ' litdep characters. Setting j to the break position plus one lets Next land on
                ' the first character after the LF. For A, CR LF, B, CR LF, C this draws A, B and
                ' C and adds 9 to min.
                For j = 1 To Len(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2"))
                    saltoo = -1
                    saltoo = InStr(j, DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2"), sepkey)
                    If saltoo > 0 Then
                        t.Paginas(t.pageactive).AddMM(26, 100.5 + result + min, New RepString(t.FuenteTexto, Mid(Mid(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2"), j, saltoo - j), 1, litdep)))
                        min += 3
                        j = saltoo + 1
                        retur = 1
                    ElseIf retur = 1 Then

                        t.Paginas(t.pageactive).AddMM(26, 100.5 + result + min, New RepString(t.FuenteTexto, Mid(Mid(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2"), j, Len(DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2")) - j + 1), 1, litdep)))
                        min += 3
                        Exit For
                    End If
                Next
                ' No break was found, so Descripcion2 is wrapped by width like Descripcion, at x
                ' 26 shifted by largoDevenido.
                If retur = 0 Then
                    textoEvaluar = DS.Tables("Conceptos").Rows(PrintRowPosition0)("Descripcion2")
                    Do While textoEvaluar <> ""
                        texto_Str = Left(textoEvaluar, litdep - largoDevenido)
                        t.Paginas(t.pageactive).AddMM(26 + largoDevenido, 100.5 + result + min, New RepString(t.FuenteTexto, texto_Str))
                        If textoEvaluar.Length >= litdep - largoDevenido Then
                            textoEvaluar = Right(textoEvaluar, textoEvaluar.Length - litdep + largoDevenido)
                            result += 3
                        Else
                            textoEvaluar = ""
                        End If
                    Loop
                    min += 3
                End If
            End If

            ' Moves to the next row. The extra 3 mm added to min separates rows.
            PrintRowPosition0 += 1
            row += 1
            min += 3

        Loop

    End Sub

    ''' <summary>
    ''' Counts the CR LF separated segments in the text: one more than the number of breaks, or 0
    ''' when there is no break. A 0 tells ConfigurePrintPage to fall back to width wrapping. For A,
    ''' CR LF, B it returns 2.
    ''' </summary>
    Private Function Obtener_Lineas_Descripcion(ByVal TextoDescripcion As String) As Integer
        Dim lf As Integer
        Dim flag As Integer = 0
        Dim acc As Integer = 1
        Dim sepkey As String = vbCrLf
        For j = 1 To Len(TextoDescripcion)
            lf = 0
            lf = InStr(j, TextoDescripcion, sepkey)
            If lf > 0 Then
                acc = acc + 1
                ' Jumping to the LF position means Next resumes right after the two-character
                ' break, so each break is counted once.
                j = lf + 1
                flag = 1
            End If

        Next
        If flag = 0 Then
            acc = 0
        End If
        Return acc
    End Function

    ''' <summary>
    ''' Draws the closing blocks after the concepts: regimen fiscal, the chain from GeneradorDeXML,
    ''' the totals footer, the seal, the payment method and the observations. All are placed at
    ''' PrintPosition plus PR, and PR grows 3 mm per chain line. If the chain is longer than fits,
    ''' continuation pages are opened, each with header, column titles and a fixed-position footer,
    ''' and the chain carries on there.
    ''' </summary>
    Public Sub InitPage2()


        Dim examen As String = GeneradorDeXML.ToString()
        Dim output_id As Integer = 0
        Dim yuck As Integer
        Dim PR As Integer = 0
        Dim notimbre1pag As Integer = 0
        Dim parte As String
        ' Number of chain lines that fit on the page below the concepts; later pages take up to
        ' 38.
        output_id = 15
        ' Page-array bound for continuation pages, starting from the value left by ReadFileData.
        yuck = t.PrintRowPosition1

        'REGIMEN FISCAL
        '------------------------------------------------------------------

        Try


            t.Paginas(t.pageactive).AddMM(10, 27 + t.PrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("emisor").Rows(0)("regimenfiscal"))))
        Catch Ex As Exception
            MsgBox("Error en regimen fiscal" + Ex.Message)
        End Try

        t.Paginas(t.pageactive).AddMM(10, 30 + t.PrintPosition, New RepString(t.FuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))

        Dim acc As Integer = 0
        ' Prints the chain at 100 characters per line, 3 mm apart, with acc counting the lines.
        Do While examen <> ""
            If acc < output_id Then 'Sub renglon 1 = renglon 34
                parte = Left(examen, 100)
                t.Paginas(t.pageactive).AddMM(10, 33 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, parte))
                If examen.Length >= 100 Then
                    examen = Right(examen, examen.Length - 100)
                    PR = PR + 3
                Else
                    examen = ""
                End If
                acc += 1
            Else

                If acc = output_id Or acc Mod 38 = 0 Then
                    PR = 0
                    yuck = yuck + 1
                    ' ReDim without Preserve replaces the array with empty slots up to yuck. Only
                    ' Paginas(pageactive) is used from here on.
                    ReDim t.Paginas(yuck)

                    InitPage()
                    ' Sets PrintPosition to 101, so with PR back at 0 the chain lines on this page
                    ' start at 134 mm.
                    ConfigurePrintPage2()

                    ' Marks that continuation pages exist. The footer subtracts 100 from its fixed
                    ' offsets, so with RowPosition 41 it lines up with PrintPosition 101: 166 -
                    ' 100 + 41 = 107 = 101 + 6.
                    notimbre1pag = 100

                    Try

                        t.Paginas(t.pageactive).AddMM(10, 27 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, CStr(DS.Tables("emisor").Rows(0)("regimenfiscal"))))
                    Catch Ex As Exception
                        MsgBox("Error en regimen fiscal" + Ex.Message)
                    End Try

                    t.Paginas(t.pageactive).AddMM(10, 30 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Cadena original del complemento de certificación digital del SAT:"))


                    ' The footer goes on each continuation page as soon as the page is created,
                    ' before its chain lines.
                    PrintFinalReportFooter(notimbre1pag)
                End If

                parte = Left(examen, 100)
                t.Paginas(t.pageactive).AddMM(10, 33 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, parte))
                If examen.Length >= 100 Then
                    examen = Right(examen, examen.Length - 100)
                    PR = PR + 3
                Else
                    examen = ""
                End If

                acc += 1
            End If
        Loop


        ' Without overflow, the footer follows PrintPosition on the same page. With overflow, the
        ' fixed-position footer is drawn again on the last page, over the copy placed when that
        ' page was created.
        If notimbre1pag = 0 Then
            PrintFinalReportFooter()
        Else
            PrintFinalReportFooter(notimbre1pag)
        End If

        Dim se As String
        Dim terc As String
        Try
            ' The seal is shown as its first 100 and last 72 characters. A 172-character seal
            ' splits exactly into characters 1-100 and 101-172; a shorter one repeats characters
            ' across both lines. A missing seal makes ToString throw, and the error text is
            ' printed instead.
            se = Left(oComprobante.sello.ToString, 100)
            terc = Right(oComprobante.sello.ToString, 72)
        Catch es As Exception
            MsgBox("Error: " + es.Message.ToString())
            se = "#ERROR AL GENERAR EL SELLO DIGITAL"
            terc = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        t.Paginas(t.pageactive).AddMM(10, 37 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Sello Digital del CFD:"))
        t.Paginas(t.pageactive).AddMM(10, 40 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, se))
        t.Paginas(t.pageactive).AddMM(10, 43 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, terc))


        'Forma de pago PR0003

        Try
            ' The DataSet finds tables by name ignoring case when only one matches, so VentaFPAgo
            ' and ventafpago reach the same table. Only its first row is printed. With no rows,
            ' "Pago No Identificado" is shown.
            If DS.Tables("VentaFPAgo").Rows.Count > 0 Then
                t.Paginas(t.pageactive).AddMM(10, 49 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Metodo de pago"))
                'FormaPago

                If IsDBNull(DS.Tables("ventafpago").Rows(0)("IDFormaPago")) Or IsDBNull(DS.Tables("ventafpago").Rows(0)("IDVentaFPago")) Then
                    ' A DBNull form or payment id prints the fallback text and omits currency,
                    ' rate and amount.
                    t.Paginas(t.pageactive).AddMM(10, 52 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Pago No Identificado"))
                Else
                    t.Paginas(t.pageactive).AddMM(10, 52 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, CStr(DS.Tables("ventafpago").Rows(0)("FormaPago"))))

                    t.Paginas(t.pageactive).AddMM(60, 49 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Moneda"))
                    t.Paginas(t.pageactive).AddMM(60, 52 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, CStr(If(IsDBNull(DS.Tables("ventafpago").Rows(0)("Moneda")), "", DS.Tables("ventafpago").Rows(0)("Moneda")))))

                    t.Paginas(t.pageactive).AddMM(90, 49 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Tipo de cambio"))
                    ' Rate and amount use "#,##0.00", so 18.5 prints as 18.50, and DBNull prints
                    ' as empty.
                    t.Paginas(t.pageactive).AddMM(90, 52 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, If(IsDBNull(DS.Tables("ventafpago").Rows(0)("tipocambio")), "", Format(DS.Tables("ventafpago").Rows(0)("tipocambio"), "#,##0.00"))))

                    t.Paginas(t.pageactive).AddMM(120, 49 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Importe"))
                    t.Paginas(t.pageactive).AddMM(120, 52 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, If(IsDBNull(DS.Tables("ventafpago").Rows(0)("importe")), "", Format(DS.Tables("ventafpago").Rows(0)("importe"), "#,##0.00"))))

                End If
            Else
                t.Paginas(t.pageactive).AddMM(10, 49 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Metodo de pago"))
                t.Paginas(t.pageactive).AddMM(10, 52 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Pago No Identificado"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " + ex.Message)
        End Try

        'Forma de pago end

        'Observaciones
        '------------------------------------------------------------------

        Try
            ' Observations print as a first line of up to 150 characters at 58 mm, with all
            ' remaining text on one line at 61 mm. Text of exactly 150 characters leaves the
            ' second line empty. Any exception ends the block without output.
            If Not (DS.Tables("Venta").Rows(0)("Observaciones") = "" Or IsDBNull(DS.Tables("Venta").Rows(0)("Observaciones"))) Then
                t.Paginas(t.pageactive).AddMM(10, 55 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, "Observaciones"))
                parte = Left(DS.Tables("Venta").Rows(0)("Observaciones"), 150)
                t.Paginas(t.pageactive).AddMM(10, 58 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, parte))
                If DS.Tables("Venta").Rows(0)("Observaciones").Length >= 150 Then
                    parte = Right(DS.Tables("Venta").Rows(0)("Observaciones"), DS.Tables("Venta").Rows(0)("Observaciones").Length - 150)
                    t.Paginas(t.pageactive).AddMM(10, 61 + t.PrintPosition + ((PR)), New RepString(t.FuenteTexto, parte))
                End If
            End If
        Catch es As Exception
            'There are no OBSERVATIONS
        End Try
        'Observaciones end


    End Sub

    ''' <summary>
    ''' Column titles for continuation pages, which carry no concept rows. Sets PrintPosition to 60
    ''' + 41 = 101, so InitPage2 places the chain and seal below a 10 mm frame.
    ''' </summary>
    Public Sub ConfigurePrintPage2()

        t.Paginas(t.pageactive).AddMM(10, 90, New RepString(t.FuenteTitulo, "Conceptos"))
        RowPosition = 41


        'Calcular la posicion de inicio
        t.PrintPosition = 60 + t.RowPosition
        'Imprimir ENCABEZADOS
        t.Paginas(t.pageactive).AddMM(9, 60 + t.RowPosition, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 191, 10))
        t.Paginas(t.pageactive).AddRightMM(20, 95, New RepString(t.FuenteTexto, "Cant."))
        t.Paginas(t.pageactive).AddMM(25, 95, New RepString(t.FuenteTexto, "Descripción"))
        t.Paginas(t.pageactive).AddRightMM(199, 95, New RepString(t.FuenteTexto, "Importe"))
        t.Paginas(t.pageactive).AddRightMM(180, 95, New RepString(t.FuenteTexto, "P.U."))

    End Sub


    ''' <summary>
    ''' Totals footer placed relative to PrintPosition: subtotal at +6, amount in words at +14,
    ''' payment note at +22, frames at +24. Right-hand amounts start at +10 and move down 4 mm for
    ''' each line actually printed: discount, IVA, up to nine other taxes, retentions, then the
    ''' total.
    ''' </summary>
    Public Sub PrintFinalReportFooter()

        'TOTAL EN LETRAS
        Try

            t.Paginas(t.pageactive).AddMM(9, 9 + t.PrintPosition, New RepString(t.FuenteTitulo, "Total en letra:"))
            t.Paginas(t.pageactive).AddRightMM(200, 24 + t.PrintPosition, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 40, 24))
            t.Paginas(t.pageactive).AddMM(9, 24 + t.PrintPosition, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 149, 14))
            ' Drops the last three characters of the formatted total, the decimal separator and
            ' cents. For example, 1234.5 formats as 1,234.50 and leaves 1,234, which CDec and the
            ' "############0" format turn into 1234 for ack. The cents come from the last two
            ' characters, giving 50/100 M.N.
            Dim Tlet As String = Left(Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard").ToString, Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard").ToString.Length - 3)

            t.Paginas(t.pageactive).AddMM(10, 14 + t.PrintPosition, New RepString(t.FuenteTexto, t.NumberString.ack(Format(CDec(Tlet), "############0")) + "PESOS " + Right(Format(DS.Tables("Venta").Rows(0)("Total"), "standard"), 2) + "/100 M.N."))

            t.Paginas(t.pageactive).AddMM(10, 22 + t.PrintPosition, New RepString(t.FuenteTexto, "EFECTOS FISCALES AL PAGO "))
            ' formaDePago from the XML is printed after the note; when it is absent, "Contado." is
            ' used.
            If t.oComprobante.formaDePago IsNot Nothing Then
                t.Paginas(t.pageactive).AddMM(56, 22 + t.PrintPosition, New RepString(t.FuenteTexto, t.oComprobante.formaDePago.ToString() + "."))
            Else
                t.Paginas(t.pageactive).AddMM(56, 22 + t.PrintPosition, New RepString(t.FuenteTexto, "Contado."))
            End If

            t.Paginas(t.pageactive).AddRightMM(178, 6 + t.PrintPosition, New RepString(t.FuenteTexto, "SubTotal:"))
            t.Paginas(t.pageactive).AddRightMM(199, 6 + t.PrintPosition, New RepString(t.FuenteTexto, Format(CDec(DS.Tables("Venta").Rows(0)("SubTotal")), "standard")))
            '
            Dim totalPrintPosition As Integer = 6 + t.PrintPosition + 4
            '
            Try
                ' Any error in this check is swallowed, and no discount line is printed.
                If DS.Tables("Venta").Rows(0)("DescImporte") <> 0.0 Then
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(CDec(t.DS.Tables("Venta").Rows(0)("DescImporte")), "standard")))
                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "Desc.:"))
                    totalPrintPosition = totalPrintPosition + 4

                End If
            Catch es As Exception

            End Try


            Try

                'IVA
                If t.oComprobante.Impuestos IsNot Nothing And t.oComprobante.Impuestos.Traslados IsNot Nothing Then
                    ' Only the first transfer entry is checked, and it is printed as IVA when its
                    ' impuesto equals 0.
                    If t.oComprobante.Impuestos.Traslados(0).impuesto = 0 Then
                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "IVA:"))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(CDec(t.oComprobante.Impuestos.Traslados(0).importe), "standard")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    'Other impuestos table PR0288 and PR0387
                    '----------------------------------------------------------2
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto2")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto2") > 0 Then

                        'ISH = 0.00


                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp2Nombre"))))
                        ' Each extra tax prints only when its Venta total is not DBNull and is
                        ' positive. Its label is the matching name from the first OtrosImpuestos
                        ' row. Tax 2 shows exactly two decimals. Taxes 3 to 10 use "##0.00##",
                        ' showing two to four decimals, so 1.23456 prints as 1.2346.
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto2"), "##0.00")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------4
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto3")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto3") > 0 Then

                        'IEPS = 0.00

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp3Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto3"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------6
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto4")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto4") > 0 Then

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp4Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto4"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------8
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto5")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto5") > 0 Then

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp5Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto5"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------10
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto6")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto6") > 0 Then

                        ' From tax 6 on, the name columns are Impuesto6Nombre and so on rather
                        ' than Imp6Nombre.
                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto6Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto6"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------12
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto7")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto7") > 0 Then

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto7Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto7"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------14
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto8")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto8") > 0 Then

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto8Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto8"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------16
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto9")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto9") > 0 Then

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto9Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto9"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If
                    '----------------------------------------------------------18
                    If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto10")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto10") > 0 Then

                        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto10Nombre"))))
                        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto10"), "##0.00##")))
                        totalPrintPosition = totalPrintPosition + 4
                    End If

                End If
            Catch es As Exception

            End Try


            'Aqui se imprimiran los impuestos retendidos
            '------------------------------------------------------------------

            Try
                ' Prints the retained total, only when it is not zero.
                If Not t.oComprobante.Impuestos.totalImpuestosRetenidos = 0.0 Then
                    ' Drawn below the last tax line that printed, and skipped silently on any
                    ' error.
                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "Retenciones:"))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(CDec(t.oComprobante.Impuestos.totalImpuestosRetenidos), "standard")))
                    totalPrintPosition = totalPrintPosition + 4
                End If

            Catch es As Exception

            End Try

            'Pintado al final
            t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "Total:"))
            ' The total is drawn three times, offset by 0.1 mm across and down, so the strokes
            ' overlap and it prints heavier than the other amounts.
            t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, "$ " + Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard")))

            t.Paginas(t.pageactive).AddRightMM(178.1, totalPrintPosition, New RepString(t.FuenteTexto, "Total:"))
            t.Paginas(t.pageactive).AddRightMM(199.1, totalPrintPosition, New RepString(t.FuenteTexto, "$ " + Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard")))

            t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition + 0.1, New RepString(t.FuenteTexto, "Total:"))
            t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition + 0.1, New RepString(t.FuenteTexto, "$ " + Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard")))

        Catch es As Exception
            ' Any other error in the footer shows one message and leaves the remaining footer
            ' lines undrawn.
            MsgBox("Error en total")
        End Try
    End Sub

    ''' <summary>
    ''' Same footer for continuation pages, placed at fixed offsets (166 to 184) less NoTimbre plus
    ''' RowPosition, instead of at PrintPosition. With NoTimbre 100 and RowPosition 41 the subtotal
    ''' sits at 107 mm. It prints no formaDePago after the fiscal note. The retention check has no
    ''' Try here, so an error there goes back to the caller.
    ''' </summary>
    Public Sub PrintFinalReportFooter(ByVal NoTimbre As Integer)

        t.Paginas(t.pageactive).AddMM(9, 169 - NoTimbre + t.RowPosition, New RepString(t.FuenteTitulo, "Total en letra:"))
        t.Paginas(t.pageactive).AddRightMM(200, 184 - NoTimbre + t.RowPosition, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 40, 24))
        t.Paginas(t.pageactive).AddMM(9, 184 - NoTimbre + t.RowPosition, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 149, 14))
        Dim Tlet As String = Left(Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard").ToString, Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard").ToString.Length - 3)
        t.Paginas(t.pageactive).AddMM(10, 174 - NoTimbre + t.RowPosition, New RepString(t.FuenteTexto, t.NumberString.ack(Format(CDec(Tlet), "############0")) + "PESOS " + Right(Format(DS.Tables("Venta").Rows(0)("Total"), "standard"), 2) + "/100 M.N."))
        t.Paginas(t.pageactive).AddMM(10, 182 - NoTimbre + t.RowPosition, New RepString(t.FuenteTexto, "EFECTOS FISCALES AL PAGO"))
        t.Paginas(t.pageactive).AddRightMM(178, 166 - NoTimbre + t.RowPosition, New RepString(t.FuenteTexto, "SubTotal:"))
        t.Paginas(t.pageactive).AddRightMM(199, 166 - NoTimbre + t.RowPosition, New RepString(t.FuenteTexto, Format(CDec(t.DS.Tables("Venta").Rows(0)("SubTotal")), "standard")))


        ' The amounts column starts 4 mm under the subtotal and advances 4 mm per printed line, as
        ' in the other overload.
        Dim totalPrintPosition As Integer = 166 - NoTimbre + t.RowPosition + 4
        '
        Try
            If DS.Tables("Venta").Rows(0)("DescImporte") <> 0.0 Then
                t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(CDec(t.DS.Tables("Venta").Rows(0)("DescImporte")), "standard")))
                t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "Desc.:"))
                totalPrintPosition = totalPrintPosition + 4

            End If
        Catch es As Exception

        End Try


        Try

            'IVA
            If t.oComprobante.Impuestos IsNot Nothing And t.oComprobante.Impuestos.Traslados IsNot Nothing Then
                If t.oComprobante.Impuestos.Traslados(0).impuesto = 0 Then
                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "IVA:"))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(CDec(t.oComprobante.Impuestos.Traslados(0).importe), "standard")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                'Other impuestos table PR0288 and PR0387
                '----------------------------------------------------------2
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto2")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto2") > 0 Then

                    'ISH = 0.00


                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp2Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto2"), "##0.00")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------4
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto3")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto3") > 0 Then

                    'IEPS = 0.00

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp3Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto3"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------6
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto4")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto4") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp4Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto4"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------8
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto5")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto5") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Imp5Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto5"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------10
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto6")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto6") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto6Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto6"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------12
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto7")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto7") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto7Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto7"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------14
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto8")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto8") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto8Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto8"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------16
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto9")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto9") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto9Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto9"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If
                '----------------------------------------------------------18
                If Not IsDBNull(DS.Tables("Venta").Rows(0)("TImpuesto10")) AndAlso DS.Tables("Venta").Rows(0)("TImpuesto10") > 0 Then

                    t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, CStr(DS.Tables("OtrosImpuestos").Rows(0)("Impuesto10Nombre"))))
                    t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(DS.Tables("Venta").Rows(0)("TImpuesto10"), "##0.00##")))
                    totalPrintPosition = totalPrintPosition + 4
                End If

            End If
        Catch

        End Try


        'Aqui se imprimiran los impuestos retendidos
        '------------------------------------------------------------------


        If Not t.oComprobante.Impuestos.totalImpuestosRetenidos = 0.0 Then
            t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "Retenciones:"))
            t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, Format(CDec(t.oComprobante.Impuestos.totalImpuestosRetenidos), "standard")))
            totalPrintPosition = totalPrintPosition + 4
        End If

        'pintado al final

        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition, New RepString(t.FuenteTexto, "Total:"))
        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition, New RepString(t.FuenteTexto, "$ " + Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard")))
        t.Paginas(t.pageactive).AddRightMM(178.1, totalPrintPosition, New RepString(t.FuenteTexto, "Total:"))
        t.Paginas(t.pageactive).AddRightMM(199.1, totalPrintPosition, New RepString(t.FuenteTexto, "$ " + Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard")))
        t.Paginas(t.pageactive).AddRightMM(178, totalPrintPosition + 0.1, New RepString(t.FuenteTexto, "Total:"))
        t.Paginas(t.pageactive).AddRightMM(199, totalPrintPosition + 0.1, New RepString(t.FuenteTexto, "$ " + Format(CDec(DS.Tables("Venta").Rows(0)("Total")), "standard")))

    End Sub


    ''' <summary>
    ''' Opens the next page and draws the header that every page repeats: certificate number,
    ''' titles, logo, page label, issuer name, RFC and addresses, folio and original folio, date,
    ''' approval number and year, receiver data and payment condition. Each optional XML field is
    ''' read inside its own Try. A missing value, whose ToString throws, is left out instead of
    ''' stopping the page.
    ''' </summary>
    Public Sub InitPage()
        Dim CadenaCompletaSoloSelloDigitalEmisor As StringBuilder

        ' Incrementing first means pages occupy indexes 1 upward. The caller must have made
        ' Paginas large enough for the new index.
        t.pageactive += 1
        t.Paginas(t.pageactive) = New Page(t.Reporte)


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        CadenaCompletaSoloSelloDigitalEmisor = New StringBuilder("")

        t.Paginas(t.pageactive).AddRightMM(200, 12, New RepString(t.FuenteTitulo, "No. de certificado de sello digital:"))
        t.Paginas(t.pageactive).AddRightMM(200, 16, New RepString(t.FuenteTexto, t.oComprobante.noCertificado.ToString()))
        t.Paginas(t.pageactive).AddMM(10, 12, New RepString(t.FuenteTitulo, "COMPROBANTE FISCAL DIGITAL"))
        t.Paginas(t.pageactive).AddMM(10, 16, New RepString(t.FuenteNormal, "Este documento es una representación impresa de un CFD"))
        t.Paginas(t.pageactive).AddMM(10, 21, New RepString(t.FuenteTitulo, "EMISOR"))
        t.Paginas(t.pageactive).AddMM(100, 21, New RepString(t.FuenteTitulo, "LUGAR DE EXPEDICION"))

        t.Paginas(t.pageactive).AddMM(9, 55, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 155, 33))
        t.Paginas(t.pageactive).AddMM(165, 30, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 35, 8))

        t.Paginas(t.pageactive).AddMM(166, 21, New RepString(t.FuenteTitulo, "FOLIO"))
        ' N here is rowcloss, the estimate made in ReadFileData; n is the page index.
        t.Paginas(t.pageactive).AddRightMM(164, 21, New RepString(t.FuenteChica, "Pág. " + t.pageactive.ToString() + " de " + t.rowcloss.ToString() + "."))
        If Not (t.LogoEmisor Is Nothing) Then
            Try
                ' The same logo stream is handed to each page, and any failure drawing it is
                ' ignored.
                t.Paginas(t.pageactive).AddMM(10, 48, New RepImageMM(t.LogoEmisor, 25 + 1, 25))
            Catch es As Exception
            End Try
        End If

        Try
            ' Expedition place, built on two small lines at x 90: street, numbers, colony and
            ' postal code, then locality, municipality, state and country. A missing exterior
            ' number still appends a period.
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Emisor.ExpedidoEn.calle.ToString())
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" No. " + t.oComprobante.Emisor.ExpedidoEn.noExterior.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append(".")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" Interior " + t.oComprobante.Emisor.ExpedidoEn.noInterior.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" Col. " + t.oComprobante.Emisor.ExpedidoEn.colonia.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" C.P. " + t.oComprobante.Emisor.ExpedidoEn.codigoPostal.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        t.Paginas(t.pageactive).AddMM(90, 25, New RepString(t.FuenteChica, CadenaCompletaSoloSelloDigitalEmisor.ToString()))


        CadenaCompletaSoloSelloDigitalEmisor = New StringBuilder("")
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Emisor.ExpedidoEn.localidad.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Mpio.: " + t.oComprobante.Emisor.ExpedidoEn.municipio.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Edo.: " + t.oComprobante.Emisor.ExpedidoEn.estado.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Emisor.ExpedidoEn.pais.ToString())
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        t.Paginas(t.pageactive).AddMM(90, 27, New RepString(t.FuenteChica, CadenaCompletaSoloSelloDigitalEmisor.ToString))

        ' The issuer name wraps at 30 characters: the first 30 at 27 mm and the rest at 31 mm.
        ' Names of 30 or fewer characters leave the second line empty.
        t.Paginas(t.pageactive).AddMM(39, 27, New RepString(t.FuenteNormal, Mid(t.oComprobante.Emisor.nombre.ToString(), 1, 30)))
        t.Paginas(t.pageactive).AddMM(39, 31, New RepString(t.FuenteNormal, Mid(t.oComprobante.Emisor.nombre.ToString(), 31, t.oComprobante.Emisor.nombre.ToString().Length)))
        t.Paginas(t.pageactive).AddMM(39, 35, New RepString(t.FuenteNormal, t.oComprobante.Emisor.rfc.ToString()))

        'Se cambió la forma de muestra del domicilio fiscal del emisor en la impresión
        'en un solo renglón para que se ajuste al ancho de la página
        CadenaCompletaSoloSelloDigitalEmisor = New StringBuilder("")
        Try
            ' Fiscal address of the issuer, built the same way as the expedition place and printed
            ' in the regular font at 50 and 54 mm.
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Emisor.DomicilioFiscal.calle.ToString())
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" No. " + t.oComprobante.Emisor.DomicilioFiscal.noExterior.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append(".")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" Interior " + t.oComprobante.Emisor.DomicilioFiscal.noInterior.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" Col. " + t.oComprobante.Emisor.DomicilioFiscal.colonia.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(" C.P. " + t.oComprobante.Emisor.DomicilioFiscal.codigoPostal.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        t.Paginas(t.pageactive).AddMM(10, 50, New RepString(t.FuenteTexto, CadenaCompletaSoloSelloDigitalEmisor.ToString()))

        'Se cambió la forma de muestra del domicilio fiscal del emisor en la impresión
        'en un solo renglón para que se ajuste al ancho de la página
        CadenaCompletaSoloSelloDigitalEmisor = New StringBuilder("")
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Emisor.DomicilioFiscal.localidad.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Mpio.: " + t.oComprobante.Emisor.DomicilioFiscal.municipio.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Edo.: " + t.oComprobante.Emisor.DomicilioFiscal.estado.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Emisor.DomicilioFiscal.pais.ToString())
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        t.Paginas(t.pageactive).AddMM(10, 54, New RepString(t.FuenteTexto, CadenaCompletaSoloSelloDigitalEmisor.ToString))

        Try
            ' Folio printed as serie-folio. When serie is missing, its ToString throws and the
            ' Catch prints the folio alone.
            t.Paginas(t.pageactive).AddCB_MM(182.5, 27, New RepString(t.FuenteFolio, t.oComprobante.serie.ToString() + "-" + t.oComprobante.folio.ToString()))
        Catch es As Exception
            t.Paginas(t.pageactive).AddCB_MM(182.5, 27, New RepString(t.FuenteFolio, t.oComprobante.folio.ToString()))
        End Try


        t.Paginas(t.pageactive).AddMM(166, 34, New RepString(t.FuenteTitulo, "FOLIO ORIGINAL"))
        t.Paginas(t.pageactive).AddMM(165, 43, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 35, 8))

        Try
            ' Original-invoice box: prints Serie-NoDoc when Serie is not empty, otherwise NoDoc
            ' alone. Nothing is printed when both are DBNull or the table has no rows.
            If t.DS.Tables("FacturaOriginal").Rows.Count > 0 AndAlso (Not IsDBNull(t.DS.Tables("FacturaOriginal").Rows(0)("Serie")) Or Not IsDBNull(t.DS.Tables("FacturaOriginal").Rows(0)("NoDoc"))) Then
                If t.DS.Tables("FacturaOriginal").Rows(0)("Serie").ToString <> "" Then
                    t.Paginas(t.pageactive).AddCB_MM(182.5, 40, New RepString(t.FuenteFolio, t.DS.Tables("FacturaOriginal").Rows(0)("Serie").ToString() + "-" + t.DS.Tables("FacturaOriginal").Rows(0)("NoDoc").ToString()))
                ElseIf t.DS.Tables("FacturaOriginal").Rows(0)("NoDoc").ToString <> "" Then
                    t.Paginas(t.pageactive).AddCB_MM(182.5, 40, New RepString(t.FuenteFolio, t.DS.Tables("FacturaOriginal").Rows(0)("NoDoc").ToString()))
                End If

            End If
        Catch es As Exception

        End Try


        t.Paginas(t.pageactive).AddMM(166, 46, New RepString(t.FuenteTitulo, "FECHA"))
        t.Paginas(t.pageactive).AddMM(165, 55, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 35, 8))
        t.Paginas(t.pageactive).AddCB_MM(182.5, 52, New RepString(t.FuenteTexto, t.oComprobante.fecha))

        t.Paginas(t.pageactive).AddMM(100, 12, New RepString(t.FuenteTitulo, "Aprobación"))
        t.Paginas(t.pageactive).AddCB_MM(120, 12, New RepString(t.FuenteNormal, "No."))
        t.Paginas(t.pageactive).AddCB_MM(130, 12, New RepString(t.FuenteNormal, "Año"))
        'Numero de Aprovacion, no.AprobacionAnoAprobacion

        Try

            ' Approval number and year print only when present; a failure leaves the spot blank.
            t.Paginas(t.pageactive).AddCB_MM(120, 16, New RepString(t.FuenteTexto, t.oComprobante.noAprobacion.ToString()))
        Catch es As Exception

        End Try

        Try
            t.Paginas(t.pageactive).AddCB_MM(130, 16, New RepString(t.FuenteTexto, t.oComprobante.anoAprobacion.ToString()))
        Catch es As Exception

        End Try

        t.Paginas(t.pageactive).AddMM(10, 60, New RepString(t.FuenteTitulo, "RECEPTOR"))
        t.Paginas(t.pageactive).AddMM(9, 85, New RepRectMM(t.PlumaGris, t.BrochaBlanca, 191, 23))

        t.Paginas(t.pageactive).AddMM(10, 66, New RepString(t.FuenteTexto, t.oComprobante.Receptor.nombre.ToString()))

        t.Paginas(t.pageactive).AddMM(10, 70, New RepString(t.FuenteTexto, t.oComprobante.Receptor.rfc.ToString()))

        Try
            ' Payment condition: DBNull or "C" prints "Contado.", and any other value prints
            ' "Credito.". Errors print nothing.
            If IsDBNull(t.DS.Tables("Venta").Rows(0)("CondPago")) Then
                t.Paginas(t.pageactive).AddRightMM(163.5, 54, New RepString(t.FuenteTexto, "Contado."))
            Else
                If t.DS.Tables("Venta").Rows(0)("CondPago") = "C" Then
                    t.Paginas(t.pageactive).AddRightMM(163.5, 54, New RepString(t.FuenteTexto, "Contado."))
                Else
                    t.Paginas(t.pageactive).AddRightMM(163.5, 54, New RepString(t.FuenteTexto, "Credito."))
                End If

            End If
        Catch

        End Try


        CadenaCompletaSoloSelloDigitalEmisor = New StringBuilder("")
        Try
            ' Receiver address, on two lines at 74 and 78 mm. Unlike the issuer's address, a
            ' missing part adds no text at all.
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Receptor.Domicilio.calle.ToString() + " ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("No. " + t.oComprobante.Receptor.Domicilio.noExterior.ToString() + ". ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Interior " + t.oComprobante.Receptor.Domicilio.noInterior.ToString() + ". ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Col. " + t.oComprobante.Receptor.Domicilio.colonia.ToString() + ". ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("C.P. " + t.oComprobante.Receptor.Domicilio.codigoPostal.ToString() + ".")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        t.Paginas(t.pageactive).AddMM(10, 74, New RepString(t.FuenteTexto, CadenaCompletaSoloSelloDigitalEmisor.ToString()))


        CadenaCompletaSoloSelloDigitalEmisor = New StringBuilder("")
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Receptor.Domicilio.localidad.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Mpio.: " + t.oComprobante.Receptor.Domicilio.municipio.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append("Edo.: " + t.oComprobante.Receptor.Domicilio.estado.ToString() + ", ")
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        Try
            CadenaCompletaSoloSelloDigitalEmisor.Append(t.oComprobante.Receptor.Domicilio.pais.ToString())
        Catch es As Exception
            CadenaCompletaSoloSelloDigitalEmisor.Append("")
        End Try
        t.Paginas(t.pageactive).AddMM(10, 78, New RepString(t.FuenteTexto, CadenaCompletaSoloSelloDigitalEmisor.ToString()))

    End Sub

End Module
