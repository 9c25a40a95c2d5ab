' Builds a printed PDF of a CFDI 3.2 invoice from its XML file, a DataSet holding the invoice
' rows, and a stamp object. cargarXML stores the inputs in module-level fields and calls
' cargarcomprobante, which deserializes the XML, loads the logo, estimates the page count, saves
' the PDF next to the XML and opens it. Each page starts with nuevapage, which draws the shared
' header and advances cuentaPaginas. ConceptosDes fills the page with concept rows and sets
' columnas, the vertical offset that CadenaSellos and the totals boxes use to place the chain,
' seals, payment data and amount in words. All of this state is shared, so one document must
' finish before the next starts.
Imports System.IO
Imports Root.Reports
Module XMLGeneradorDLL
    Dim ArchivoXML As String
    Friend ArchivoSTAR As String
    Friend XMLData As StreamReader

    Dim Actual As System.String = System.Environment.CommandLine
    ''' <summary>
    ''' Holds the certification chain text passed to cargarXML; cargarcomprobante reads it for the
    ''' page estimate and CadenaSellos prints it 90 characters per line.
    ''' </summary>
    Friend texto1cfd As New System.Text.StringBuilder("")
    Dim NumeroLetra As New XMLGenerador.Letras
    Friend psal As String
    ''' <summary>
    ''' Vertical offset in mm just below the last concept row on the current page; the chain, seals
    ''' and totals are all placed relative to it.
    ''' </summary>
    Dim columnas As Integer = 0
    ''' <summary>
    ''' Index of the next Conceptos row to print. ConceptosDes advances it, and cargarcomprobante
    ''' keeps adding pages until it reaches the table's row count.
    ''' </summary>
    Dim f As Integer = 0
    Friend i As Integer
    ''Variable para saber cuantas páginas son por el importe en letra
    Dim NumPaginas As Integer = 0
    ''' <summary>
    ''' Replaced on each run by the object deserialized from the XML; header and totals read serie,
    ''' folio, issuer, receiver and taxes from it.
    ''' </summary>
    Public comprobante As XMLGenerador.cfdv32.Comprobante = New XMLGenerador.cfdv32.Comprobante
    ''' <summary>
    ''' Pages are stored from index 1, because nuevapage increments cuentaPaginas before it creates
    ''' the page.
    ''' </summary>
    Dim Pages(0) As Page
    ''' <summary>
    ''' The report and every font, pen and brush below are rebuilt in cargarcomprobante, so these
    ''' first instances are replaced before any page is drawn.
    ''' </summary>
    Dim Rep As New Report(New PdfFormatter)
    Dim Font As New FontDef(Rep, FontDef.StandardFont.Helvetica)
    Dim Fp As FontProp = New FontPropMM(Font, 2, System.Drawing.Color.Black)
    Dim Fp2 As FontProp = New FontPropMM(Font, 2, System.Drawing.Color.Black)
    Dim Fp3 As FontProp = New FontPropMM(Font, 2, System.Drawing.Color.DarkBlue)
    Dim Fp4 As FontProp = New FontPropMM(Font, 2, System.Drawing.Color.Red)

    Dim Fp5 As FontProp = New FontPropMM(Font, 1.2, System.Drawing.Color.Black)
    Dim Fp6 As FontProp = New FontPropMM(Font, 1.5, System.Drawing.Color.Black)
    ''' <summary>
    ''' The white fill makes every RepRectMM box show only its gray 0.2 outline.
    ''' </summary>
    Dim BrushGris As New BrushProp(Rep, System.Drawing.Color.White)
    Dim PenGris As New PenProp(Rep, 0.2, System.Drawing.Color.Gray)
    Dim bexento As Boolean
    Dim ds As DataSet
    Dim TimbreFiscal As XMLGenerador.TimbreFiscalDigital

    ''' <summary>
    ''' A single logo stream, opened once per run and drawn on every page header; it is closed and
    ''' set to Nothing when cargarcomprobante finishes.
    ''' </summary>
    Dim ImgStream As FileStream
    ''' <summary>
    ''' Number of the page being drawn; it starts at 0 and nuevapage raises it before adding a page.
    ''' </summary>
    Dim cuentaPaginas As Integer = 0
    ''' <summary>
    ''' Fixed at 41 by ConceptosDes and cuadroDescripcion; cuadroDescripcion2 adds it to its y
    ''' positions.
    ''' </summary>
    Dim AltoBoxD As Integer
    ''' <summary>
    ''' Estimated page total shown in every header as "Pág. N de totalHojas."
    ''' </summary>
    Dim totalHojas As Integer

    ''' <summary>
    ''' Entry point. It records the XML path, the chain text, the DataSet and the stamp, then
    ''' generates the PDF. The DataSet must contain the tables Conceptos, emisor, Venta, VentaFPAgo
    ''' and FacturaOriginal that the drawing methods read.
    ''' </summary>
    Sub cargarXML(ByVal RutaArchivoXML As String, ByVal RutaArchivoSTAR As String, ByVal dataset As DataSet, _
                  ByVal timbre As XMLGenerador.TimbreFiscalDigital, Optional ByVal booPDF As Boolean = False)
        Try
            ' The flag is set from booPDF on each call. When set, CadenaSellos also draws a 32 x 32 mm image
            ' read from the file with the XML's name and a .jpg extension.
            If booPDF = True Then
                bexento = True
            Else
                bexento = False
            End If

            ArchivoXML = RutaArchivoXML
            ' The second argument is stored as text, not opened as a file. Its content is printed
            ' line by line as the certification chain in CadenaSellos. The builder is module-level
            ' and is emptied before each append.
            texto1cfd.Length = 0
            texto1cfd.Append(RutaArchivoSTAR)
            ' The reader is consumed and closed by cargarcomprobante. If opening it fails, the
            ' message is shown and cargarcomprobante still runs, and deserialization then fails
            ' there.
            XMLData = New StreamReader(ArchivoXML)
            TimbreFiscal = timbre
            ds = dataset
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ' This call is outside the Try, so generation is attempted even when storing the inputs
        ' raised an exception.
        cargarcomprobante()
    End Sub

    ''' <summary>
    ''' Runs the whole generation. It resets counters and drawing objects, deserializes the XML,
    ''' finds the logo, sizes the page array, draws concept pages until every row is printed, adds
    ''' the chain and totals, saves the file and opens it.
    ''' </summary>
    Sub cargarcomprobante()
        f = 0
        cuentaPaginas = 0
        ' A new Report is created for each invoice. The fonts, pens and brushes are bound to a
        ' report, so all of them are recreated against it.
        Rep = New Report(New PdfFormatter)
        Font = New FontDef(Rep, FontDef.StandardFont.Helvetica)
        Fp = New FontPropMM(Font, 2, System.Drawing.Color.Black)
        Fp2 = New FontPropMM(Font, 2, System.Drawing.Color.Black)
        Fp3 = New FontPropMM(Font, 2, System.Drawing.Color.DarkBlue)
        Fp4 = New FontPropMM(Font, 2, System.Drawing.Color.Red)
        Fp5 = New FontPropMM(Font, 1.2, System.Drawing.Color.Black)
        Fp6 = New FontPropMM(Font, 1.5, System.Drawing.Color.Black)
        BrushGris = New BrushProp(Rep, System.Drawing.Color.White)
        PenGris = New PenProp(Rep, 0.2, System.Drawing.Color.Gray)
        Try

            ' The serializer is built from the runtime type of comprobante, the cfdv32.Comprobante
            ' class, so the XML must match that schema. On failure the message is shown and no PDF
            ' is produced.
            Dim sr As New System.Xml.Serialization.XmlSerializer(comprobante.GetType)
            comprobante = CType(sr.Deserialize(XMLData), XMLGenerador.cfdv32.Comprobante)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            ' The reader is closed whether or not deserialization succeeded, so cargarXML must
            ' open a new one for each call.
            If Not XMLData Is Nothing Then XMLData.Close()
        End Try

        Dim TempPath As String = My.Application.Info.DirectoryPath.ToString()
        Try
            ' Logo lookup order: logo.jpg in the application folder. Otherwise it takes logo.jpg
            ' from the parent folder, and failing that logo.bmp from the parent folder, copying
            ' the file into the application folder as logo.jpg before opening it.
            If File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                ImgStream = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
            Else
                ' Mid keeps the text up to and including the last backslash, so TempPath becomes
                ' the parent of the application folder.
                TempPath = Mid(TempPath, 1, InStrRev(TempPath, "\"))
                If File.Exists(TempPath & "\logo.jpg") Then

                    File.Copy(TempPath & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' Polls until the copied file is visible, then opens it.
                    While Not File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")

                    End While
                    ImgStream = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                Else
                    ' The bitmap is copied under the name logo.jpg, so the next run finds it in
                    ' the first check.
                    File.Copy(TempPath & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    While Not File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")

                    End While
                    ImgStream = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                End If
            End If
        Catch ex As Exception
            ' Any failure here (missing file, failed copy or open) leaves ImgStream empty, and
            ' headers are drawn without a logo.
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information, MsgBoxStyle.OkOnly)

        End Try
        Try
            Dim NumPaginasSTAR As Integer = 0


            Dim texto = texto1cfd.ToString
            ' Page estimate: 35 concept rows per page, plus the chain text split into 90-character
            ' lines at 38 lines per page; a chain of up to 15 lines fits under the concepts and
            ' adds no page. Example: 70 rows and a 4,000-character chain give 2 + 1
            ' + 1 = 4 pages, since 4,000 \ 90 = 44 lines and 44 \ 38 = 1 with a remainder of 6.
            ' Every page header prints this total as "de N".
            totalHojas = comprobante.Conceptos.Length \ 35

            If ds.Tables("Conceptos").Rows.Count Mod 35 > 0 Then
                totalHojas = totalHojas + 1
            End If
            NumPaginasSTAR = texto.Length \ 90
            totalHojas = totalHojas + (NumPaginasSTAR \ 38)
            If NumPaginasSTAR > 15 AndAlso NumPaginasSTAR Mod 38 > 0 Then
                totalHojas = totalHojas + 1
            End If


            'En el arreglo donde se van guardando las hojas para el pdf se deben agregar dos más paginas para la cadena original y timbre.
            ReDim Pages(totalHojas + 1)
            ' CadenaSellos starts counting overflow pages for the chain from this value.
            NumPaginas = totalHojas + 1

            ' Each pass draws one page: nuevapage adds the header, and ConceptosDes prints as many
            ' rows as fit and moves f forward. The loop ends when f equals the number of Conceptos
            ' rows.
            While f <> ds.Tables("Conceptos").Rows.Count
                Call nuevapage()
                ConceptosDes()
            End While
            ' Runs after the last concept page, so the chain, seals and totals start under the
            ' rows on that page, at columnas.
            CadenaSellos()

            Try
                'Se asigna el titulo del archivo.
                Dim PosPunt As Long = InStrRev(ArchivoXML, ".")
                ' Left keeps the text up to and including the last dot, so "pdf" replaces the
                ' extension. For example, C:\x\a.xml becomes C:\x\a.pdf.
                ArchivoXML = Left(ArchivoXML, PosPunt)
                ' An existing PDF with the same name is deleted and replaced on every run.
                If File.Exists(ArchivoXML & "pdf") Then  'Si el archivo existe
                    File.Delete(ArchivoXML & "pdf") 'Elimina el archivo
                End If
                'Aqui se guarda el pdf
                Rep.Save(ArchivoXML & "pdf")
                'Podemos ver el PDF generado usando alguno de los métodos "RT.View". 
                'Este método creará un archivo PDF temporal y lo visualiza en el programa lector de PDF
                'instalado en el equipo.
                RT.ViewPDF(ArchivoXML & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)

            End Try

        Catch ex As Exception
            ' Errors from page estimation and drawing end generation with only the message shown;
            ' the Finally below still closes the logo stream.
            MsgBox(ex.Message.ToString)
            Exit Sub
        Finally
            ' The logo stream stays open through all nuevapage calls and is released only here,
            ' after saving.
            If Not ImgStream Is Nothing Then
                ImgStream.Close()
                ImgStream = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fills the current page with concept rows in two passes. The first pass measures how many
    ''' wrapped lines the next rows need, stopping at 40 lines or about 40 rows. The second pass
    ''' prints those rows and their descriptions. It leaves f at the first row not printed and
    ''' columnas under the box.
    ''' </summary>
    Sub ConceptosDes()
        Pages(cuentaPaginas).AddMM(10, 90, New RepString(Fp3, "Conceptos"))
        AltoBoxD = 41
        Dim cont As Integer = 0
        Dim lin As Integer = 0
        Dim auxf As Integer = f
        Dim flag1 As Integer = 0
        ' Length of the first row's code, taken on each page. The description column moves right
        ' by that many mm and the wrap width shrinks by that many characters, so a long code
        ' pushes and narrows the description.
        Dim QuitaPtos As Integer = Len(If(IsDBNull(ds.Tables("Conceptos").Rows(f).Item("Codigo")) = True, "", ds.Tables("Conceptos").Rows(f).Item("Codigo")))
        Dim Acum2 As Integer
        Dim Conta As Integer = 0
        ' The base wrap width in characters; the effective width is alto - QuitaPtos. For example,
        ' with a 5-character code each line holds 70 characters.
        Dim alto As Integer = 75
        Dim desctotal As Integer = 0
        Dim elSalto As Integer = 0
        'Variables utilizadas para leer la descripcion del xml 
        Dim Desc As String
        Dim ParteDesc As String
        ' Measuring pass. lin counts the text lines that the rows from f onward will take. cont
        ' counts rows, plus one more for each row that has Descripcion2.
        Do While Not (cont > 40 Or auxf = comprobante.Conceptos.Length)

            Desc = ds.Tables("Conceptos").Rows(auxf).Item("Descripcion")

            Do While Desc <> ""
                ' Same wrapping as in the printing pass. With a width of 70, a 150-character
                ' description yields pieces of 70, 70 and 10 characters, adding 3 to lin.
                ParteDesc = Strings.Left(Desc, alto - QuitaPtos)
                lin = lin + 1
                If Desc.Length >= alto - QuitaPtos Then
                    Desc = Strings.Right(Desc, Desc.Length - alto + QuitaPtos)
                Else
                    Desc = ""
                End If

            Loop
            ' A second description with CRLF breaks counts one line per segment, as given by
            ' saltodeLinea. Without breaks it is wrapped like the first description.
            If ds.Tables("Conceptos").Rows(auxf).Item("Descripcion2").ToString() <> "" Then
                cont = cont + 1
                elSalto = saltodeLinea(ds.Tables("Conceptos").Rows(auxf).Item("Descripcion2").ToString())
                If elSalto = 0 Then
                    Desc = ds.Tables("Conceptos").Rows(auxf).Item("Descripcion2")
                    Do While Desc <> ""
                        ParteDesc = Strings.Left(Desc, alto - QuitaPtos)
                        lin = lin + 1
                        If Desc.Length >= alto - QuitaPtos Then
                            Desc = Strings.Right(Desc, Desc.Length - alto + QuitaPtos)
                        Else
                            Desc = ""
                        End If

                    Loop
                Else
                    lin = lin + elSalto
                End If
            End If
            auxf = auxf + 1
            cont = cont + 1

            ' Stops once 40 lines are reached. flag1 is not updated on this exit, so it keeps the
            ' row count from before the row that crossed the limit.
            If lin >= 40 Then
                Exit Do
            End If
            ' Number of rows measured so far. The printing loop runs Conta from 0 to flag1, and it
            ' also stops after the last concept.
            flag1 = auxf - f
        Loop

        ' Each measured line is 3 mm, starting from 96. For example, 10 lines give columnas = 126.
        columnas = 96 + (lin * 3)

        ' Gray-outlined box around the rows, 3 mm per measured line plus 5 mm.
        Pages(cuentaPaginas).AddMM(9, columnas, New RepRectMM(PenGris, BrushGris, 191, 3 * lin + 5))
        ' Column headings sit at y 95 and shift right by QuitaPtos, like the rows under them.
        Pages(cuentaPaginas).AddRightMM(20 + QuitaPtos, 95, New RepString(Fp2, "Cod."))
        Pages(cuentaPaginas).AddRightMM(30 + QuitaPtos, 95, New RepString(Fp2, "Cant."))
        Pages(cuentaPaginas).AddRightMM(48 + QuitaPtos, 95, New RepString(Fp2, "U. Medida"))
        Pages(cuentaPaginas).AddMM(50 + QuitaPtos, 95, New RepString(Fp2, "Descripción"))
        Pages(cuentaPaginas).AddRightMM(199, 95, New RepString(Fp2, "Importe"))
        Pages(cuentaPaginas).AddRightMM(180, 95, New RepString(Fp2, "P.U."))
        ' Printing pass. It draws code, quantity, unit, unit price and amount, then the wrapped
        ' descriptions, for each row counted in the first pass.
        Do While Not (Conta > flag1 Or f > comprobante.Conceptos.Length - 1)
            ' Row y = 98 + desctotal + Acum2. desctotal grows 3 mm for each extra wrapped
            ' description line. Acum2 grows 3 mm per row and for each Descripcion2 line.
            Pages(cuentaPaginas).AddRightMM(20 + QuitaPtos, 98 + desctotal + Acum2, New RepString(Fp2, If(IsDBNull(ds.Tables("Conceptos").Rows(f).Item("Codigo")) = True, "", ds.Tables("Conceptos").Rows(f).Item("Codigo"))))
            Pages(cuentaPaginas).AddRightMM(30 + QuitaPtos, 98 + desctotal + Acum2, New RepString(Fp2, ds.Tables("Conceptos").Rows(f).Item("Cantidad")))
            ' A null unit prints "Pieza"; other units are cut to their first 10 characters.
            Pages(cuentaPaginas).AddRightMM(48 + QuitaPtos, 98 + desctotal + Acum2, New RepString(Fp2, If(IsDBNull(ds.Tables("Conceptos").Rows(f).Item("Unidad")) = True, "Pieza", Mid(ds.Tables("Conceptos").Rows(f).Item("Unidad"), 1, 10))))
            ' "standard" formatting shows the price with thousands separators and two decimals.
            Pages(cuentaPaginas).AddRightMM(180, 98 + desctotal + Acum2, New RepString(Fp2, Format(CDec(ds.Tables("Conceptos").Rows(f).Item("PrecioU")), "standard")))
            Pages(cuentaPaginas).AddRightMM(199, 98 + desctotal + Acum2, New RepString(Fp2, Format(CDec(ds.Tables("Conceptos").Rows(f).Item("Importe")), "standard")))
            Desc = ds.Tables("Conceptos").Rows(f).Item("Descripcion")
            ' Wraps Descripcion at the same width as the measuring pass. Only a break that leaves
            ' text behind adds 3 mm, so a single-line description leaves desctotal unchanged.
            Do While Desc <> ""
                ParteDesc = Strings.Left(Desc, alto - QuitaPtos)

                Pages(cuentaPaginas).AddMM(50 + QuitaPtos, 98 + desctotal + Acum2, New RepString(Fp2, ParteDesc))
                If Desc.Length >= alto - QuitaPtos Then
                    Desc = Strings.Right(Desc, Desc.Length - alto + QuitaPtos)
                    desctotal = desctotal + 3
                Else
                    Desc = ""
                End If

            Loop
            If ds.Tables("Conceptos").Rows(f).Item("Descripcion2").ToString() <> "" Then
                Dim flag2a As Integer = 0
                Dim Salto2 As String = vbCrLf
                Dim PosSalto As Integer
                ' Splits Descripcion2 at each CRLF. Each segment, cut to alto characters, is
                ' printed at x 26, one 3 mm line below the previous one.
                For d = 1 To Len(ds.Tables("Conceptos").Rows(f).Item("Descripcion2"))
                    PosSalto = -1
                    PosSalto = Strings.InStr(d, ds.Tables("Conceptos").Rows(f).Item("Descripcion2"), Salto2)

                    If PosSalto > 0 Then
                        Pages(cuentaPaginas).AddMM(26, 100.5 + desctotal + Acum2, New RepString(Fp2, Strings.Mid(Strings.Mid(ds.Tables("Conceptos").Rows(f).Item("Descripcion2"), d, PosSalto - d), 1, alto)))
                        Acum2 = Acum2 + 3

                        ' Setting d to the CR position plus one makes Next resume just past the
                        ' CRLF pair.
                        d = PosSalto + 1
                        flag2a = 1
                    ElseIf flag2a = 1 Then
                        Pages(cuentaPaginas).AddMM(26, 100.5 + desctotal + Acum2, New RepString(Fp2, Strings.Mid(Strings.Mid(ds.Tables("Conceptos").Rows(f).Item("Descripcion2"), d, Len(ds.Tables("Conceptos").Rows(f).Item("Descripcion2")) - d + 1), 1, alto)))
                        Acum2 = Acum2 + 3
                        Exit For
                    End If
                Next
                ' Without any CRLF, Descripcion2 is wrapped like Descripcion but starts at 26 +
                ' QuitaPtos, and one more 3 mm step follows it.
                If flag2a = 0 Then


                    Desc = ds.Tables("Conceptos").Rows(f).Item("Descripcion2")
                    Do While Desc <> ""
                        ParteDesc = Strings.Left(Desc, alto - QuitaPtos)

                        Pages(cuentaPaginas).AddMM(26 + QuitaPtos, 100.5 + desctotal + Acum2, New RepString(Fp2, ParteDesc))
                        If Desc.Length >= alto - QuitaPtos Then
                            Desc = Strings.Right(Desc, Desc.Length - alto + QuitaPtos)
                            desctotal = desctotal + 3
                        Else
                            Desc = ""
                        End If

                    Loop
                    Acum2 = Acum2 + 3
                End If
            End If
            ' f moves to the next row here. This is the only place in the document that advances f
            ' during printing.
            f = f + 1

            Conta = Conta + 1
            Acum2 = Acum2 + 3
        Loop

    End Sub
    ''' <summary>
    ''' Returns the number of CRLF-separated segments in dato, or 0 when there is no CRLF. For
    ''' example, "A" CRLF "B" CRLF "C" gives 3. ConceptosDes adds this value to its line count.
    ''' </summary>
    Private Function saltodeLinea(ByVal dato As String) As Integer
        Dim salto As String = vbCrLf
        Dim numerosaltos As Integer = 1
        Dim flag As Integer = 0
        Dim stl As Integer
        For d = 1 To Len(dato)
            stl = False
            ' Searches from position d; when a break is found, d jumps past the CRLF pair so that
            ' each break is counted once.
            stl = Strings.InStr(d, dato, salto)
            If stl > 0 Then
                numerosaltos = numerosaltos + 1
                d = stl + 1
                flag = 1
            End If
        Next
        'Si no hay ningun salto es parte de la descripcion
        If flag = 0 Then
            numerosaltos = 0
        End If

        Return numerosaltos
    End Function
    ''' <summary>
    ''' Draws everything below the concepts on the last page: fiscal regime, certification chain,
    ''' seals, optional stamp image, folio fiscal, payment data and observations. It then adds the
    ''' amount-in-words and totals box. A chain that does not fit continues on new pages, which have
    ''' only the concept header and their own totals box.
    ''' </summary>
    Sub CadenaSellos()
        Dim cad As String = texto1cfd.ToString
        'Este flag sirve para controlar el cambio de pagina cuando se necesite,el numlin es un condicional
        Dim numlin As Integer = 0
        'Asigna una posicion de inicio en la pagina donde se van diferentes elementos del PDF, si un elemento
        'se movio ese numero en MM se incrementa a su valor en esta variable.
        Dim posy As Integer = 0
        Dim altoCuadro As Integer = 0
        Dim StrImp As String
        Dim newPagCad As Integer = 0
        ' The first 15 chain lines go under the concepts on the current page; later lines go on
        ' new pages.
        numlin = 15
        ' Starts from NumPaginas and grows by one for each overflow page, so the page array is
        ' resized to hold the next page.
        newPagCad = NumPaginas
        Try
            ' A missing emisor table or regimenfiscal value shows a message, and drawing
            ' continues.
            Pages(cuentaPaginas).AddMM(10, 27 + columnas, New RepString(Fp2, ds.Tables("emisor").Rows(0).Item("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try

        Pages(cuentaPaginas).AddMM(10, 30 + columnas, New RepString(Fp2, "Cadena original del complemento de certificación digital del SAT:"))
        posy = 0
        Dim flag4 As Integer = 0
        ' Prints the chain in 90-character lines, 3 mm apart, starting at 33 + columnas. posy
        ' grows only when text remains, so after the loop it is the offset of the last line
        ' printed.
        Do While cad <> "" 'Se cierra hasta el final del ciclo
            If flag4 < numlin Then
                StrImp = Strings.Left(cad, 90)
                Pages(cuentaPaginas).AddMM(10, 33 + columnas + posy, New RepString(Fp2, StrImp))

                If cad.Length >= 90 Then
                    cad = Strings.Right(cad, cad.Length - 90)
                    posy = posy + 3
                Else
                    cad = ""
                End If
                flag4 = flag4 + 1
            Else
                If flag4 = numlin Or flag4 Mod 38 = 0 Then
                    posy = 0
                    newPagCad = newPagCad + 1
                    ' The array is resized to index newPagCad without Preserve, then nuevapage
                    ' creates the next page in it.
                    ReDim Pages(newPagCad)
                    Call nuevapage()
                    ' cuadroDescripcion resets columnas to 101, so the chain on the overflow page
                    ' restarts at y 134 with posy at 0.
                    cuadroDescripcion()
                    ' A non-zero altoCuadro records that an overflow page was used; after the loop
                    ' it selects cuadroDescripcion2 instead of cuadroImporteenLetra.
                    altoCuadro = 100
                    Try
                        Pages(cuentaPaginas).AddMM(10, 27 + columnas + posy, New RepString(Fp2, ds.Tables("emisor").Rows(0).Item("regimenfiscal")))
                    Catch ex As Exception
                        MsgBox("Error en regimen fiscal" & ex.Message)
                    End Try

                    Pages(cuentaPaginas).AddMM(10, 30 + columnas + posy, New RepString(Fp2, "Cadena original del complemento de certificación digital del SAT:"))

                    ' With icol 100 and AltoBoxD 41, this box starts at y 107 to 110, so the
                    ' totals print above the chain on the overflow page.
                    cuadroDescripcion2(altoCuadro)
                End If

                StrImp = Strings.Left(cad, 90)
                Pages(cuentaPaginas).AddMM(10, 33 + columnas + posy, New RepString(Fp2, StrImp))

                If cad.Length >= 90 Then
                    cad = Strings.Right(cad, cad.Length - 90)
                    posy = posy + 3
                Else
                    cad = ""
                End If
                flag4 = flag4 + 1
            End If
        Loop
        ' Without overflow, the totals box goes right under the concepts, at columnas. With
        ' overflow, it is drawn on the last page at the fixed positions of cuadroDescripcion2.
        If altoCuadro = 0 Then
            cuadroImporteenLetra()
        Else
            cuadroDescripcion2(altoCuadro)
        End If

        Dim SelloIni As String
        Dim SelloFin As String
        Try
            ' Each seal is shown as two lines: its first 90 characters and its last 82. If the
            ' stamp object fails, both lines show an error text.
            SelloIni = Strings.Left(TimbreFiscal.selloCFD, 90)
            SelloFin = Strings.Right(TimbreFiscal.selloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            SelloIni = "#ERROR AL GENERAR EL SELLO DIGITAL"
            SelloFin = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        ' The CFDI seal goes 9 to 15 mm below the last chain line; the SAT seal, drawn next, goes
        ' 4 to 10 mm below it, above the CFDI seal.
        Pages(cuentaPaginas).AddMM(10, 46 + columnas + posy, New RepString(Fp2, "Sello Digital del CFDI:"))
        Pages(cuentaPaginas).AddMM(10, 49 + columnas + posy, New RepString(Fp2, SelloIni))
        Pages(cuentaPaginas).AddMM(10, 52 + columnas + posy, New RepString(Fp2, SelloFin))
        Try
            SelloIni = Strings.Left(TimbreFiscal.selloSAT, 90)
            SelloFin = Strings.Right(TimbreFiscal.selloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            SelloIni = "#ERROR AL GENERAR EL SELLO DIGITAL"
            SelloFin = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        Pages(cuentaPaginas).AddMM(10, 37 + columnas + posy, New RepString(Fp2, "Sello del SAT:"))
        Pages(cuentaPaginas).AddMM(10, 40 + columnas + posy, New RepString(Fp2, SelloIni))
        Pages(cuentaPaginas).AddMM(10, 43 + columnas + posy, New RepString(Fp2, SelloFin))

        ' The image is read from the file with the XML's name and a .jpg extension. If it is
        ' missing, ReadAllBytes throws, and the exception goes to cargarcomprobante's handler.
        If bexento = True Then
            Dim PosPunt As Long = InStrRev(ArchivoXML, ".")
            Dim Temp As String = Left(ArchivoXML, PosPunt)
            Dim ImgSello As New MemoryStream(File.ReadAllBytes(Temp & "jpg"))
            If altoCuadro = 0 Then
                Pages(cuentaPaginas).AddRightMM(196, 62 + columnas, New RepImageMM(ImgSello, 32, 32))
            Else
                Pages(cuentaPaginas).AddRightMM(196, 62 + columnas, New RepImageMM(ImgSello, 32, 32))


            End If
        End If
        ' The folio fiscal label and UUID go 22 to 25 mm below the last chain line.
        Pages(cuentaPaginas).AddMM(10, 55 + columnas + posy, New RepString(Fp2, "Folio Fiscal:"))
        Pages(cuentaPaginas).AddMM(10, 58 + columnas + posy, New RepString(Fp2, TimbreFiscal.UUID.ToString))

        Try
            ' "VentaFPAgo" and "ventafpago" resolve to the same table because DataSet lookup falls
            ' back to a case-insensitive match. Only the first row is printed.
            If ds.Tables("VentaFPAgo").Rows.Count > 0 Then
                Pages(cuentaPaginas).AddMM(10, 62 + columnas + posy, New RepString(Fp2, "Forma de pago"))
                If IsDBNull(ds.Tables("ventafpago").Rows(0).Item("IDFormaPago")) Or IsDBNull(ds.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) Then
                    Pages(cuentaPaginas).AddMM(10, 65 + columnas + posy, New RepString(Fp2, "No Identificado"))
                Else
                    Pages(cuentaPaginas).AddMM(10, 65 + columnas + posy, New RepString(Fp2, ds.Tables("ventafpago").Rows(0).Item("FormaPago")))
                    Pages(cuentaPaginas).AddMM(60, 62 + columnas + posy, New RepString(Fp2, "Moneda"))
                    Pages(cuentaPaginas).AddMM(60, 65 + columnas + posy, New RepString(Fp2, If(IsDBNull(ds.Tables("ventafpago").Rows(0).Item("Moneda")) = True, "", ds.Tables("ventafpago").Rows(0).Item("Moneda"))))
                    Pages(cuentaPaginas).AddMM(90, 62 + columnas + posy, New RepString(Fp2, "Tipo de cambio"))
                    ' Exchange rate and amount use "#,##0.00"; a null prints empty.
                    Pages(cuentaPaginas).AddMM(90, 65 + columnas + posy, New RepString(Fp2, If(IsDBNull(ds.Tables("ventafpago").Rows(0).Item("tipocambio")) = True, "", Format(ds.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))
                    Pages(cuentaPaginas).AddMM(120, 62 + columnas + posy, New RepString(Fp2, "Importe"))
                    Pages(cuentaPaginas).AddMM(120, 65 + columnas + posy, New RepString(Fp2, If(IsDBNull(ds.Tables("ventafpago").Rows(0).Item("importe")) = True, "", Format(ds.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
                End If
            Else
                Pages(cuentaPaginas).AddMM(10, 62 + columnas + posy, New RepString(Fp2, "Forma de pago"))
                Pages(cuentaPaginas).AddMM(10, 65 + columnas + posy, New RepString(Fp2, "No Identificado"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try
        Try
            ' Observations print as their first 150 characters, plus the rest on a second line
            ' when there are 150 or more. Any error, such as a null value, silently skips this
            ' block.
            If Not (ds.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(ds.Tables("Venta").Rows(0).Item("Observaciones"))) Then
                Pages(cuentaPaginas).AddMM(10, 68 + columnas + posy, New RepString(Fp2, "Observaciones"))
                StrImp = Strings.Left(ds.Tables("Venta").Rows(0).Item("Observaciones"), 150)
                Pages(cuentaPaginas).AddMM(10, 71 + columnas + posy, New RepString(Fp2, StrImp))
                If ds.Tables("Venta").Rows(0).Item("Observaciones").Length >= 150 Then
                    StrImp = Strings.Right(ds.Tables("Venta").Rows(0).Item("Observaciones"), (ds.Tables("Venta").Rows(0).Item("Observaciones").Length - 150))
                    Pages(cuentaPaginas).AddMM(10, 74 + columnas + posy, New RepString(Fp2, StrImp))
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Header for an overflow page: the concept title, a 10 mm box and the column labels, with
    ''' columnas fixed at 101 instead of being derived from rows.
    ''' </summary>
    Sub cuadroDescripcion()
        Pages(cuentaPaginas).AddMM(10, 90, New RepString(Fp3, "Conceptos"))
        AltoBoxD = 41
        columnas = 60 + AltoBoxD
        Pages(cuentaPaginas).AddMM(9, 60 + AltoBoxD, New RepRectMM(PenGris, BrushGris, 191, 10))
        Pages(cuentaPaginas).AddRightMM(20, 95, New RepString(Fp2, "Cant."))
        Pages(cuentaPaginas).AddMM(25, 95, New RepString(Fp2, "Descripción"))
        Pages(cuentaPaginas).AddRightMM(199, 95, New RepString(Fp2, "Importe"))
        Pages(cuentaPaginas).AddRightMM(180, 95, New RepString(Fp2, "P.U."))
    End Sub
    ''' <summary>
    ''' Draws the amount in words and the totals column below the concepts, all relative to
    ''' columnas. Each optional line (discount, IVA, withholdings, IEPS) is added only when present,
    ''' and each moves the next line down 4 mm.
    ''' </summary>
    Sub cuadroImporteenLetra()
        Pages(cuentaPaginas).AddMM(9, 9 + columnas, New RepString(Fp3, "Total en letra:"))
        ' Two boxes share the same y: a 40 mm wide totals box on the right and a 149 mm wide box
        ' for the amount in words.
        Pages(cuentaPaginas).AddRightMM(200, 24 + columnas, New RepRectMM(PenGris, BrushGris, 40, 24))
        Pages(cuentaPaginas).AddMM(9, 24 + columnas, New RepRectMM(PenGris, BrushGris, 149, 14))

        ' Formats Total with two decimals and drops the last three characters to keep the integer
        ' part. For example, 1234.5 gives "1,234.50" and then "1,234".
        Dim n1 As String = Strings.Left(Strings.Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Strings.Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)

        ' The integer part, without separators, goes to NumeroLetra.ack. The cents are the last
        ' two characters of the formatted total, so 1234.50 ends in "PESOS 50/100 M.N.".
        Pages(cuentaPaginas).AddMM(10, 14 + columnas, New RepString(Fp2, NumeroLetra.ack(Format(CDec(n1), "############0")) & "PESOS " & Right(Format(ds.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        Pages(cuentaPaginas).AddMM(10, 22 + columnas, New RepString(Fp2, "EFECTOS FISCALES AL PAGO"))
        ' Uses the XML payment form when present, otherwise "Contado."
        If Not comprobante.formaDePago Is Nothing Then
            Pages(cuentaPaginas).AddMM(56, 22 + columnas, New RepString(Fp2, comprobante.formaDePago.ToString & "."))
        Else
            Pages(cuentaPaginas).AddMM(56, 22 + columnas, New RepString(Fp2, "Contado."))
        End If
        '------Totales-----
        Pages(cuentaPaginas).AddRightMM(178, 6 + columnas, New RepString(Fp2, "SubTotal:"))
        Pages(cuentaPaginas).AddRightMM(199, 6 + columnas, New RepString(Fp2, Format(CDec(ds.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        ' Totals lines start 4 mm below the SubTotal. For example, with columnas 126, SubTotal is
        ' at 132 and a discount at 136; with IVA and no other taxes, IVA is at 140 and Total at
        ' 144.
        Dim dex As Integer = 6 + columnas + 4 'Posicion de salto de línea en la hoja.
        Try
            ' A zero discount is skipped. A null or non-numeric value throws, and the empty Catch
            ' skips the line.
            If ds.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(ds.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "Desc.:"))
                dex = dex + 4
            End If
        Catch ex As Exception
        End Try
        ' IEPS is summed over all transferred taxes, while IVA is shown only when it is the first
        ' transferred tax.
        Dim impSTAR As Double = 0
        If comprobante.Impuestos Is Nothing = False And comprobante.Impuestos.Traslados Is Nothing = False Then
            If comprobante.Impuestos.Traslados(0).impuesto = XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto.IVA Then
                Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "IVA:"))
                Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(comprobante.Impuestos.Traslados(0).importe), "standard")))
                dex = dex + 4
            End If
            If (Not comprobante.Impuestos.Traslados Is Nothing) Then
                For Each traslado As XMLGenerador.cfdv32.ComprobanteImpuestosTraslado In comprobante.Impuestos.Traslados
                    If traslado.impuesto = XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        impSTAR += traslado.importe
                    End If
                Next
            End If
        End If
        ' Retained taxes show the retained total, only when it is non-zero.
        If Not (comprobante.Impuestos.totalImpuestosRetenidos = 0) Then
            Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "Retenciones:"))
            Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
            dex = dex + 4
        End If
        If impSTAR > 0 Then
            Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "IEPS:"))
            Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(impSTAR), "standard")))
            dex = dex + 4
        End If

        Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "Total:"))
        Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, "$ " & Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard")))
        ' Three copies of the Total line, offset by 0.1 mm, overlap so that the total looks
        ' heavier than the other lines.
        Pages(cuentaPaginas).AddRightMM(178.1, dex, New RepString(Fp2, "Total:"))
        Pages(cuentaPaginas).AddRightMM(199.1, dex, New RepString(Fp2, "$ " & Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard")))
        Pages(cuentaPaginas).AddRightMM(178, dex + 0.1, New RepString(Fp2, "Total:"))
        Pages(cuentaPaginas).AddRightMM(199, dex + 0.1, New RepString(Fp2, "$ " & Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard")))

    End Sub
    ''' <summary>
    ''' Same content as cuadroImporteenLetra, but positioned from fixed values minus icol plus
    ''' AltoBoxD instead of from columnas. With icol 100 and AltoBoxD 41, the title is at 110, the
    ''' SubTotal at 107 and the first extra line at 111.
    ''' </summary>
    Sub cuadroDescripcion2(ByVal icol As Integer)

        Pages(cuentaPaginas).AddMM(9, 169 - icol + AltoBoxD, New RepString(Fp3, "Total en letra:"))
        Pages(cuentaPaginas).AddRightMM(200, 184 - icol + AltoBoxD, New RepRectMM(PenGris, BrushGris, 40, 24))
        Pages(cuentaPaginas).AddMM(9, 184 - icol + AltoBoxD, New RepRectMM(PenGris, BrushGris, 149, 14))

        Dim n1 As String = Strings.Left(Strings.Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard").ToString, Strings.Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard").ToString.Length - 3)

        Pages(cuentaPaginas).AddMM(10, 174 - icol + AltoBoxD, New RepString(Fp2, NumeroLetra.ack(Format(CDec(n1), "############0")) & "PESOS " & Right(Format(ds.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))
        Pages(cuentaPaginas).AddMM(10, 182 - icol + AltoBoxD, New RepString(Fp2, "EFECTOS FISCALES AL PAGO"))
        If Not comprobante.formaDePago Is Nothing Then
            Pages(cuentaPaginas).AddMM(56, 182 - icol + AltoBoxD, New RepString(Fp2, comprobante.formaDePago.ToString & "."))
        Else
            Pages(cuentaPaginas).AddMM(56, 182 - icol + AltoBoxD, New RepString(Fp2, "Contado."))
        End If
        '------Totales-----
        Pages(cuentaPaginas).AddRightMM(178, 166 - icol + AltoBoxD, New RepString(Fp2, "SubTotal:"))
        Pages(cuentaPaginas).AddRightMM(199, 166 - icol + AltoBoxD, New RepString(Fp2, Format(CDec(ds.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))

        ' Optional lines step 4 mm from here, as in cuadroImporteenLetra.
        Dim dex As Integer = 166 - icol + AltoBoxD + 4 'Posicion de salto de línea en la hoja.
        Try
            If ds.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(ds.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "Desc.:"))
                dex = dex + 4
            End If
        Catch ex As Exception
        End Try
        Dim impSTAR As Double = 0
        If comprobante.Impuestos Is Nothing = False And comprobante.Impuestos.Traslados Is Nothing = False Then
            If comprobante.Impuestos.Traslados(0).impuesto = XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto.IVA Then
                Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "IVA:"))
                Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(comprobante.Impuestos.Traslados(0).importe), "standard")))
                dex = dex + 4
            End If
            If (Not comprobante.Impuestos.Traslados Is Nothing) Then
                For Each traslado As XMLGenerador.cfdv32.ComprobanteImpuestosTraslado In comprobante.Impuestos.Traslados
                    If traslado.impuesto = XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        impSTAR += traslado.importe
                    End If
                Next
            End If
        End If
        If Not (comprobante.Impuestos.totalImpuestosRetenidos = 0) Then
            Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "Retenciones:"))
            Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
            dex = dex + 4
        End If
        If impSTAR > 0 Then
            Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "IEPS:"))
            Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, Format(CDec(impSTAR), "standard")))
            dex = dex + 4
        End If

        Pages(cuentaPaginas).AddRightMM(178, dex, New RepString(Fp2, "Total:"))
        Pages(cuentaPaginas).AddRightMM(199, dex, New RepString(Fp2, "$ " & Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard")))
        Pages(cuentaPaginas).AddRightMM(178.1, dex, New RepString(Fp2, "Total:"))
        Pages(cuentaPaginas).AddRightMM(199.1, dex, New RepString(Fp2, "$ " & Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard")))
        Pages(cuentaPaginas).AddRightMM(178, dex + 0.1, New RepString(Fp2, "Total:"))
        Pages(cuentaPaginas).AddRightMM(199, dex + 0.1, New RepString(Fp2, "$ " & Format(CDec(ds.Tables("Venta").Rows(0).Item("Total")), "standard")))


    End Sub

    ''' <summary>
    ''' Adds a page and draws the header: serie and folio, original invoice, certificate numbers,
    ''' issue and stamp dates, issuer, place of issue, payment terms, receiver and logo. Every page,
    ''' including chain overflow pages, gets this header.
    ''' </summary>
    Sub nuevapage()
        cuentaPaginas = cuentaPaginas + 1
        ' The array grows, keeping its contents, only when the new page number passes its upper
        ' bound.
        If cuentaPaginas > Pages.GetUpperBound(0) Then ReDim Preserve Pages(cuentaPaginas)
        Pages(cuentaPaginas) = New Page(Rep)
        Dim x4 As System.Text.StringBuilder = New System.Text.StringBuilder("")

        Pages(cuentaPaginas).AddRightMM(95, 12, New RepString(Fp3, "Serie"))
        Try
            Pages(cuentaPaginas).AddRightMM(95, 16, New RepString(Fp2, comprobante.serie))
        Catch ex As Exception

        End Try

        Pages(cuentaPaginas).AddRightMM(103, 12, New RepString(Fp3, "Folio"))
        Pages(cuentaPaginas).AddRightMM(103, 16, New RepString(Fp2, comprobante.folio))

        Try
            Pages(cuentaPaginas).AddRightMM(125, 12, New RepString(Fp3, "Serie Original"))
            Pages(cuentaPaginas).AddRightMM(145, 12, New RepString(Fp3, "Folio Original"))
            If ds.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                    If ds.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                        Pages(cuentaPaginas).AddRightMM(125, 16, New RepString(Fp2, ds.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString))
                    End If
                End If
                If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                    If ds.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                        Pages(cuentaPaginas).AddRightMM(145, 16, New RepString(Fp2, ds.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        Pages(cuentaPaginas).AddRightMM(200, 12, New RepString(Fp3, "No. de Serie del Certificado:"))
        Pages(cuentaPaginas).AddRightMM(200, 16, New RepString(Fp2, comprobante.noCertificado))

        Pages(cuentaPaginas).AddMM(10, 12, New RepString(Fp3, "COMPROBANTE FISCAL DIGITAL"))
        Pages(cuentaPaginas).AddMM(10, 16, New RepString(Fp, "Este documento es una representación impresa de un CFDI"))
        Pages(cuentaPaginas).AddMM(10, 21, New RepString(Fp3, "EMISOR"))
        Pages(cuentaPaginas).AddMM(100, 21, New RepString(Fp3, "LUGAR DE EXPEDICION"))
        Pages(cuentaPaginas).AddMM(9, 55, New RepRectMM(PenGris, BrushGris, 155, 33)) 'Recuadro Emisor y dir expedicion
        Pages(cuentaPaginas).AddMM(165, 30, New RepRectMM(PenGris, BrushGris, 35, 8)) 'Recuadro fecha y hora.

        Pages(cuentaPaginas).AddMM(166, 21, New RepString(Fp3, "Fecha de Expedición"))

        ' The total comes from the estimate made in cargarcomprobante, not from pages actually
        ' created.
        Pages(cuentaPaginas).AddRightMM(164, 21, New RepString(Fp5, "Pág. " & cuentaPaginas.ToString & " de " & totalHojas.ToString & "."))
        'AGREGAR LOGO
        If Not ImgStream Is Nothing Then
            Try
                Pages(cuentaPaginas).AddMM(10, 48, New RepImageMM(ImgStream, 26, 25))
            Catch ex As Exception

            End Try
        End If
        'fin de agregar logo


        Try
            ' Each address part is in its own Try. A missing element makes ToString throw
            ' NullReferenceException, and the part is replaced by its fallback, so the rest of the
            ' address still prints.
            x4.Append(comprobante.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            ' When the exterior number is missing, a lone "." is appended so the street text still
            ' ends with a period.
            x4.Append(" No. " & comprobante.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch ex As Exception
            x4.Append(".")
        End Try
        Try
            x4.Append(" Interior " & comprobante.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(" Col. " & comprobante.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(" C.P. " & comprobante.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            x4.Append("")
        End Try
        Pages(cuentaPaginas).AddMM(100, 25, New RepString(Fp5, x4.ToString))

        x4 = New System.Text.StringBuilder("")
        Try
            x4.Append(comprobante.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Mpio.: " & comprobante.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Edo.: " & comprobante.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(comprobante.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            x4.Append("")
        End Try
        Pages(cuentaPaginas).AddMM(100, 27, New RepString(Fp5, x4.ToString))

        ' The issuer name is split over two lines: characters 1 to 34, then the remainder (empty
        ' for shorter names).
        Pages(cuentaPaginas).AddMM(39, 27, New RepString(Fp, Mid(comprobante.Emisor.nombre.ToString, 1, 34)))
        Pages(cuentaPaginas).AddMM(39, 31, New RepString(Fp, Mid(comprobante.Emisor.nombre.ToString, 35, comprobante.Emisor.nombre.ToString.Length)))
        Pages(cuentaPaginas).AddMM(39, 35, New RepString(Fp, comprobante.Emisor.rfc.ToString))
        x4 = New System.Text.StringBuilder("")
        Try
            x4.Append(comprobante.Emisor.DomicilioFiscal.calle.ToString)
        Catch ex As Exception
            x4.Append("")
        End Try

        Try
            x4.Append(" No. " & comprobante.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception : x4.Append(".")
        End Try
        Try
            x4.Append(" Interior " & comprobante.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(" Col. " & comprobante.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(" C.P. " & comprobante.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception

            x4.Append("")
        End Try

        Pages(cuentaPaginas).AddMM(10, 50, New RepString(Fp2, x4.ToString))


        x4 = New System.Text.StringBuilder("")

        Try
            x4.Append(comprobante.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Mpio.: " & comprobante.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Edo.: " & comprobante.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(comprobante.Emisor.DomicilioFiscal.pais.ToString)
        Catch ex As Exception
            x4.Append("")
        End Try

        Pages(cuentaPaginas).AddMM(10, 54, New RepString(Fp2, x4.ToString))

        Pages(cuentaPaginas).AddCB_MM(182.5, 27, New RepString(Fp2, comprobante.fecha))

        Pages(cuentaPaginas).AddMM(166, 34, New RepString(Fp3, "Fecha de Certificación"))
        Pages(cuentaPaginas).AddMM(165, 43, New RepRectMM(PenGris, BrushGris, 35, 8)) ' Recuadro Fecha Certificacion
        ' Stamp date shown as "yyyy-MM-dd HH:mm:ss".
        Dim fcer As String = Strings.Format(TimbreFiscal.FechaTimbrado, "yyyy-MM-dd") & " " & Strings.Format(TimbreFiscal.FechaTimbrado, "HH:mm:ss")
        Pages(cuentaPaginas).AddCB_MM(182.5, 40, New RepString(Fp2, fcer))

        Pages(cuentaPaginas).AddMM(166, 46, New RepString(Fp3, "No. Serie Certificado SAT"))
        Pages(cuentaPaginas).AddMM(165, 55, New RepRectMM(PenGris, BrushGris, 35, 8)) ' Recuadro serie_cer
        Pages(cuentaPaginas).AddCB_MM(182.5, 52, New RepString(Fp2, TimbreFiscal.noCertificadoSAT.ToString))
        Try
            ' A null condition or "C" prints "Contado."; any other value prints "Credito."; errors
            ' leave the field empty.
            If IsDBNull(ds.Tables("Venta").Rows(0).Item("CondPago")) Then
                Pages(cuentaPaginas).AddRightMM(163.5, 54, New RepString(Fp2, "Contado."))
            ElseIf ds.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                Pages(cuentaPaginas).AddRightMM(163.5, 54, New RepString(Fp2, "Contado."))
            Else
                Pages(cuentaPaginas).AddRightMM(163.5, 54, New RepString(Fp2, "Credito."))
            End If
        Catch ex As Exception

        End Try


        Pages(cuentaPaginas).AddMM(10, 60, New RepString(Fp3, "RECEPTOR"))
        Pages(cuentaPaginas).AddMM(9, 85, New RepRectMM(PenGris, BrushGris, 191, 23))

        ' The receiver name wraps at 105 characters onto a second line.
        Pages(cuentaPaginas).AddMM(10, 66, New RepString(Fp2, Mid(comprobante.Receptor.nombre.ToString, 1, 105)))
        Pages(cuentaPaginas).AddMM(10, 69, New RepString(Fp2, Mid(comprobante.Receptor.nombre.ToString, 106, comprobante.Receptor.nombre.ToString.Length)))
        Pages(cuentaPaginas).AddMM(10, 72, New RepString(Fp2, comprobante.Receptor.rfc.ToString))
        x4 = New System.Text.StringBuilder("")
        ' The receiver address follows the same part-by-part pattern as the issuer's, with a space
        ' after each part instead of a leading one.
        Try
            x4.Append(comprobante.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("No. " & comprobante.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Interior " & comprobante.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Col. " & comprobante.Receptor.Domicilio.colonia.ToString & ". ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("C.P. " & comprobante.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            x4.Append("")
        End Try

        Pages(cuentaPaginas).AddMM(10, 75, New RepString(Fp2, x4.ToString))

        x4 = New System.Text.StringBuilder("")
        Try
            x4.Append(comprobante.Receptor.Domicilio.localidad.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Mpio.: " & comprobante.Receptor.Domicilio.municipio.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append("Edo.: " & comprobante.Receptor.Domicilio.estado.ToString & ", ")
        Catch ex As Exception
            x4.Append("")
        End Try
        Try
            x4.Append(comprobante.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            x4.Append("")
        End Try

        Pages(cuentaPaginas).AddMM(10, 78, New RepString(Fp2, x4.ToString))
    End Sub
End Module
