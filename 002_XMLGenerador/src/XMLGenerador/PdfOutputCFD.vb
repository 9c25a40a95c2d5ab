' Renders a PDF copy of a CFD invoice from two sources: the XML file, deserialized into a
' cfdv22.Comprobante, and a DataSet with tables such as Conceptos, Venta, emisor, ventafpago and
' OtrosImpuestos. InitVar stores the file path, the original chain text and the DataSet, then
' calls Deserializa, which loads the XML, opens a logo, estimates the page count and drives the
' layout. Each concept page comes from InicioPagina (header, issuer, receiver) followed by
' DatosConceptos, repeated until every concept row is placed. DatosTextFoot then adds the chain,
' seal, payment data and totals (through DatosFirmas, or through ImprimirConceptos and
' DatosTextFoot2 on extra pages). All of these share module-level state, namely the page array,
' the current page number, the next concept index and the vertical base conceptosprevios, so they
' only work in this order; the report is written beside the XML file with a .pdf extension.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text
Imports Root.Reports

Namespace XMLGenerador
Module PdfOutputCFD

    Private strcmd As String = System.Environment.CommandLine
    ''' <summary>
    ''' Reader over the XML file; InitVar opens it and the Finally block in Deserializa closes it
    ''' after the deserialization attempt.
    ''' </summary>
    Friend ar As System.IO.StreamReader
    Private archivo As String
    Friend Version As String
    ''' <summary>
    ''' InitVar appends the chain text here; DatosTextFoot prints it in 100-character lines, and
    ''' Deserializa uses its length to count extra pages.
    ''' </summary>
    Friend cadenaoriginal As StringBuilder = New StringBuilder("")
    Friend engine As String
    Friend tipoprblema As Integer
    ''' <summary>
    ''' Its ack result is printed under "Total en letra:" in DatosFirmas and DatosTextFoot2.
    ''' </summary>
    Private os As New Letras
    ''' <summary>
    ''' Vertical base in millimetres for everything below the concept table. DatosConceptos sets it
    ''' to 96 plus 3 per measured text line (10 lines give 126), ImprimirConceptos sets it to 101,
    ''' and the footer and totals methods add fixed offsets to it.
    ''' </summary>
    Private conceptosprevios As Integer = 0
    Private noConceptos3 As Integer = 0
    ''' <summary>
    ''' Replaced by the deserialized XML in Deserializa; before that, the empty instance only
    ''' supplies the type for the XmlSerializer.
    ''' </summary>
    Public Comprobante As New cfdv22.Comprobante

    ''' <summary>
    ''' Deserializa resizes this to NoPaginas + 2 slots; InicioPagina increments NoPage before
    ''' storing a page, so slot 0 is never filled and pages start at index 1.
    ''' </summary>
    Private PageArray(0) As Root.Reports.Page
    ''' <summary>
    ''' Single report that every page joins; Deserializa passes it to RT.ViewPDF once all pages are
    ''' drawn.
    ''' </summary>
    Private sourcereport As Root.Reports.Report = New Report(New PdfFormatter)
    Private sourcefont As FontDef = New FontDef(sourcereport, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' All fonts are Helvetica. The textpr10 variants are 2.0 mm high and differ only in colour
    ''' (black, dark blue for headings, red for the folio). textpr6 is 1.5 mm and is used for the
    ''' page counter and the place-of-issue lines.
    ''' </summary>
    Private textpr10bc As FontProp = New FontPropMM(sourcefont, 2.0, System.Drawing.Color.Black)
    Private textpr10bd As FontProp = New FontPropMM(sourcefont, 2.0, System.Drawing.Color.Black)
    Private textpr10bg As FontProp = New FontPropMM(sourcefont, 2.0, System.Drawing.Color.DarkBlue)
    Private textpr10br As FontProp = New FontPropMM(sourcefont, 2.0, System.Drawing.Color.Red)
    Private textpr6 As FontProp = New FontPropMM(sourcefont, 1.5, System.Drawing.Color.Black)
    Private textpr6n As FontProp = New FontPropMM(sourcefont, 1.5, System.Drawing.Color.Black)
    ''' <summary>
    ''' White fill and 0.2-wide gray outline, used for every box on the pages.
    ''' </summary>
    Private brushp0 As BrushProp = New BrushProp(sourcereport, System.Drawing.Color.White)
    Private penp0 As PenProp = New PenProp(sourcereport, 0.2, System.Drawing.Color.Gray)
    ''' <summary>
    ''' Logo stream opened in Deserializa, reused by every page header and closed at the end of
    ''' Deserializa; it stays Nothing when no logo is found, and pages are then drawn without an
    ''' image.
    ''' </summary>
    Private ImgFile As System.IO.FileStream
    ''' <summary>
    ''' Set to 41 by DatosConceptos and ImprimirConceptos, and read by DatosTextFoot2 as part of its
    ''' vertical offset.
    ''' </summary>
    Private inicial As Integer
    ''' <summary>
    ''' Index of the next concept row to draw. DatosConceptos advances it, and the page loop in
    ''' Deserializa stops when it equals the Conceptos row count.
    ''' </summary>
    Private NoConceptos As Integer = 0
    ''' <summary>
    ''' Number of the page being filled; it becomes 1 after the first InicioPagina.
    ''' </summary>
    Private NoPage As Integer = 0
    ''' <summary>
    ''' Estimated page total printed as "de N" in each header; Deserializa computes it before any
    ''' page is created.
    ''' </summary>
    Private NoPaginas As Integer
    Private ds_Cfd As DataSet

    ''' <summary>
    ''' Entry point. Deserializa is called outside the Try, so it runs even when the reader could
    ''' not be opened, and its own handler then reports the failure.
    ''' </summary>
    Public Sub InitVar(ByVal archivocadenaoriginal As String, ByVal cadena As String, ByVal ds As DataSet)
        Try
            archivo = archivocadenaoriginal

            cadenaoriginal.Append(cadena)

            ar = New System.IO.StreamReader(archivo)

            ds_Cfd = ds

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Deserializa()
    End Sub

    ''' <summary>
    ''' Does the whole job after InitVar: loads the comprobante, locates the logo, estimates the
    ''' page count, lays out concept pages until every row is placed, adds the footer through
    ''' DatosTextFoot and writes the PDF. Most stages catch their own errors and show a message box;
    ''' a failed deserialization ends the run before any page is made.
    ''' </summary>
    Public Sub Deserializa()

        Try
            Dim serializer As New XmlSerializer(Comprobante.GetType())

            ' The returned Object is assigned without a cast, which compiles only with Option
            ' Strict Off. A document that does not match the type throws and is handled below.
            Comprobante = serializer.Deserialize(ar)


        Catch ex As Exception
            MsgBox(ex.ToString)
            ' No PDF is produced without a deserialized comprobante; the Finally block still
            ' closes the reader.
            Exit Sub
        Finally
            If ar IsNot Nothing Then ar.Close()
        End Try

        ' Looks for logo.jpg in the application folder first. Otherwise it copies logo.jpg, or
        ' failing that logo.bmp, from the folder above into the application folder under the name
        ' logo.jpg, and then opens that copy.
        Dim ruta = My.Application.Info.DirectoryPath.ToString
        Try
            If File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg") = True Then
                ImgFile = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", IO.FileMode.Open)
            Else
                ' Keeps the path up to and including its last backslash; for an application folder
                ' C:\App\bin this gives C:\App\, so the parent folder is searched.
                ruta = Mid(ruta, 1, InStrRev(ruta, "\"))
                If File.Exists(ruta + "\logo.jpg") = True Then
                    System.IO.File.Copy(ruta + "\logo.jpg", My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    ' Waits until the copied file exists before opening it.
                    Do
                    Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg") = True
                    ImgFile = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", IO.FileMode.Open)
                Else
                    ' The bitmap is copied under the .jpg name. A missing logo.bmp makes Copy
                    ' throw, which is handled below.
                    System.IO.File.Copy(ruta + "\logo.bmp", My.Application.Info.DirectoryPath.ToString + "\logo.jpg")
                    Do
                    Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString + "\logo.jpg") = True
                    ImgFile = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString + "\logo.jpg", IO.FileMode.Open)
                End If

            End If
        Catch ex As Exception
            ' Any failure during the search leaves ImgFile as Nothing, so the headers are drawn
            ' without a logo.
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information, MsgBoxStyle.OkOnly)
        End Try

        Try

            cadenaoriginal.ToString()

            ' Estimates NoPaginas before drawing, because every header prints the total. The
            ' measuring mirrors the first pass of DatosConceptos: each concept adds its wrapped
            ' description lines to Letrasrec, and a concept with Descripcion2 adds one to lineas
            ' plus the lines of that text.
            Dim lineas As Integer = 0
            Dim Letrasrec As Integer = 0
            ' Line width is 75 characters minus the code length read from row NoConceptos, and
            ' that one width is used for every concept; a 3-character code leaves 72 characters
            ' per line.
            Dim Letrasdesc As Integer = Len(If(IsDBNull(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Codigo")), "", ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Codigo")))
            Dim noCaracteresxRenglon As Integer = 75
            Dim totlines As Integer = 0
            Dim Letras As String
            Dim TotConceptos As Integer = Comprobante.Conceptos.Length - 1
            ' Walks Comprobante.Conceptos by index while reading the same index from the Conceptos
            ' table, so both must hold the same concepts in the same order.
            For z As Integer = 0 To TotConceptos
                Do
                    Letras = ds_Cfd.Tables("Conceptos").Rows(z).Item("Descripcion")
                    ' Counts wrapped lines. At 72 characters per line, a 150-character description
                    ' leaves 78, then 6, then nothing, giving 3 lines; exactly 72 characters gives
                    ' 1 line.
                    Do While Letras <> ""
                        Dim lea As String = Left(Letras, noCaracteresxRenglon - Letrasdesc)
                        Letrasrec = Letrasrec + 1
                        If Letras.Length >= noCaracteresxRenglon - Letrasdesc Then
                            Letras = Right(Letras, Letras.Length - noCaracteresxRenglon + Letrasdesc)
                        Else
                            Letras = ""
                        End If
                    Loop

                    If ds_Cfd.Tables("Conceptos").Rows(z).Item("Descripcion2").ToString <> "" Then
                        lineas = lineas + 1
                        ' RenglonDesc returns the number of CRLF-separated lines, or 0 when there
                        ' is no CRLF; in that case the text is wrapped by width like the main
                        ' description.
                        totlines = RenglonDesc(ds_Cfd.Tables("Conceptos").Rows(z).Item("Descripcion2").ToString)
                        If totlines = 0 Then
                            Letras = ds_Cfd.Tables("Conceptos").Rows(z).Item("Descripcion2")
                            Do While Letras <> ""
                                Dim lea As String = Left(Letras, noCaracteresxRenglon - Letrasdesc)
                                Letrasrec = Letrasrec + 1
                                If Letras.Length >= noCaracteresxRenglon - Letrasdesc Then
                                    Letras = Right(Letras, Letras.Length - noCaracteresxRenglon + Letrasdesc)
                                Else
                                    Letras = ""
                                End If
                            Loop
                        Else
                            Letrasrec = Letrasrec + totlines
                        End If
                    End If

                    ' Reaching 32 lines leaves the block early, without adding this concept to
                    ' lineas.
                    If Letrasrec >= 32 Then
                        Exit Do
                    End If

                    lineas = lineas + 1
                Loop While False

                ' A page is counted once more than 20 rows or more than 32 text lines have built
                ' up, and both counters then restart; the remainder after the loop counts as one
                ' more page.
                If lineas > 20 Or Letrasrec > 32 Then
                    lineas = 0
                    Letrasrec = 0
                    NoPaginas = NoPaginas + 1
                End If
            Next
            If lineas > 0 Or Letrasrec > 0 Then
                NoPaginas = NoPaginas + 1
            End If
            ' DatosTextFoot starts a page at chain line 15 and at every multiple of 38 after it,
            ' at 100 characters per line.
            Dim lineasCadena As Integer = (cadenaoriginal.Length + 99) \ 100
            If lineasCadena > 15 Then NoPaginas = NoPaginas + 1 + (lineasCadena - 1) \ 38


            ' Two slots beyond the estimate: slot 0 stays empty and the highest index is NoPaginas
            ' + 1.
            ReDim PageArray(NoPaginas + 1)

            noConceptos3 = NoPaginas + 1

            ' Each pass opens a page with its header and fills it with as many concepts as fit.
            ' DatosConceptos advances NoConceptos, and an exception inside it is shown without
            ' leaving the loop.
            Do While NoConceptos <> ds_Cfd.Tables("Conceptos").Rows.Count
                InicioPagina()
                Try
                    DatosConceptos()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            Loop

            ' The footer goes on the last concept page, or onto further pages when the chain is
            ' long.
            DatosTextFoot()

            Dim b As Long

            Try
                ' Keeps the path up to and including the last dot, so C:\x\factura.xml becomes
                ' C:\x\factura. and the output is C:\x\factura.pdf; an existing file with that
                ' name is deleted first.
                b = InStrRev(archivo, ".")
                archivo = Left(archivo, b)
                If File.Exists(archivo + "pdf") Then
                    File.Delete(archivo + "pdf")
                End If
                ' Writes the report to that path and shows it.
                Root.Reports.RT.ViewPDF(sourcereport, archivo + "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try

        ' Closed only after every page, including the footer pages, has drawn the logo from it.
        If ImgFile IsNot Nothing Then
            ImgFile.Close()
            ImgFile = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Fills the current page with concepts starting at NoConceptos, in two passes. The first pass
    ''' measures how many concepts fit, stopping once the row counter passes 20 or the text lines
    ''' reach 32. The second pass draws those concepts and advances NoConceptos. It also sets
    ''' conceptosprevios, which DatosTextFoot and DatosFirmas use to place the sections below the
    ''' table.
    ''' </summary>
    Public Sub DatosConceptos()
        Dim LineasxCadena As Integer = 0
        ' Heading at 90 mm and column headers at 95 mm; rows start at 98 mm.
        PageArray(NoPage).AddMM(10, 90, New RepString(textpr10bg, "Conceptos"))
        inicial = 41
        Dim iniciallinea As Integer = 0
        Dim NoConceptosPrevios As Integer = NoConceptos

        Dim reng As Integer = 0

        Dim Letrasrec As Integer = 0
        ' Code length of the first concept on this page. It shifts the code, quantity and unit
        ' columns right and narrows every description line to 75 - abc characters.
        Dim abc As Integer = Len(If(IsDBNull(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Codigo")), "", ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Codigo")))
        Dim reng2 As Integer = 0
        Dim noCaracteresxRenglon As Integer = 75
        Dim totuno As Integer
        Dim Letras As String
        Dim lea As String
        Dim Redondea As Integer = 0

        Try
            ' reng counts one per concept plus one per Descripcion2, like lineas in Deserializa's
            ' estimate.
            Do Until reng > 20 Or NoConceptosPrevios = Comprobante.Conceptos.Length
                Letras = ds_Cfd.Tables("Conceptos").Rows(NoConceptosPrevios).Item("Descripcion")
                Do While Letras <> ""
                    lea = Left(Letras, noCaracteresxRenglon - abc)
                    Letrasrec = Letrasrec + 1
                    If Letras.Length >= noCaracteresxRenglon - abc Then
                        Letras = Right(Letras, Letras.Length - noCaracteresxRenglon + abc)
                    Else
                        Letras = ""
                    End If
                Loop

                If ds_Cfd.Tables("Conceptos").Rows(NoConceptosPrevios).Item("Descripcion2").ToString <> "" Then
                    reng = reng + 1
                    Redondea = RenglonDesc(ds_Cfd.Tables("Conceptos").Rows(NoConceptosPrevios).Item("Descripcion2").ToString)
                    If Redondea = 0 Then
                        Letras = ds_Cfd.Tables("Conceptos").Rows(NoConceptosPrevios).Item("Descripcion2")
                        Do While Letras <> ""
                            lea = Left(Letras, noCaracteresxRenglon - abc)
                            Letrasrec = Letrasrec + 1
                            If Letras.Length >= noCaracteresxRenglon - abc Then
                                Letras = Right(Letras, Letras.Length - noCaracteresxRenglon + abc)
                            Else
                                Letras = ""
                            End If
                        Loop
                    Else
                        Letrasrec = Letrasrec + Redondea
                    End If
                End If

                ' LineasxCadena holds the offset from NoConceptos of the last concept that fits;
                ' the drawing loop runs for offsets 0 through it.
                If Letrasrec < 32 Then
                    LineasxCadena = NoConceptosPrevios - NoConceptos
                Else
                    ' The concept that reached 32 lines is left for the next page.
                    LineasxCadena = NoConceptosPrevios - NoConceptos - 1
                    Exit Do
                End If
                NoConceptosPrevios = NoConceptosPrevios + 1
                reng = reng + 1
            Loop
        Catch ex As Exception
            MsgBox(ex.Message & "  " & reng & "    " & LineasxCadena)
        End Try


        ' Each text line takes 3 mm, so 10 lines put the sections below the table at 96 + 30 = 126
        ' mm.
        conceptosprevios = 96 + (Letrasrec * 3)

        ' The box's lower edge is at conceptosprevios + 3 = 99 + 3 * Letrasrec and its height is 3
        ' * Letrasrec + 8, so its top stays at 91 mm, just above the headers at 95, whatever the
        ' line count.
        PageArray(NoPage).AddMM(1, conceptosprevios + 3, New RepRectMM(penp0, brushp0, 199, Letrasrec * 3 + 8))

        ' Header cells move right by abc, so the code column grows with the code length.
        PageArray(NoPage).AddRightMM(12 + abc, 95, New RepString(textpr10bd, "Cod."))
        PageArray(NoPage).AddRightMM(22 + abc, 95, New RepString(textpr10bd, "Cant."))
        PageArray(NoPage).AddRightMM(42 + abc, 95, New RepString(textpr10bd, "U. Medida"))
        PageArray(NoPage).AddMM(44 + abc, 95, New RepString(textpr10bd, "Descripción"))
        PageArray(NoPage).AddRightMM(199, 95, New RepString(textpr10bd, "Importe"))
        PageArray(NoPage).AddRightMM(180, 95, New RepString(textpr10bd, "P.U."))


        Try
            ' Each row is placed at 98 mm plus iniciallinea (3 mm per extra wrapped description
            ' line) plus totuno (3 mm per concept and per Descripcion2 line).
            Do Until reng2 > LineasxCadena Or NoConceptos = Comprobante.Conceptos.Length
                PageArray(NoPage).AddRightMM(12 + abc, 98 + iniciallinea + totuno, New RepString(textpr10bd, If(IsDBNull(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Codigo")), "", ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Codigo"))))
                PageArray(NoPage).AddRightMM(22 + abc, 98 + iniciallinea + totuno, New RepString(textpr10bd, ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Cantidad")))
                ' A null unit prints as Pieza; otherwise only its first 10 characters are shown.
                PageArray(NoPage).AddRightMM(42 + abc, 98 + iniciallinea + totuno, New RepString(textpr10bd, If(IsDBNull(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Unidad")), "Pieza", Mid(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Unidad"), 1, 10))))
                ' Prices and amounts use the standard numeric format, with group separators and
                ' two decimals.
                PageArray(NoPage).AddRightMM(180, 98 + iniciallinea + totuno, New RepString(textpr10bd, Format(CDec(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("PrecioU")), "standard")))
                PageArray(NoPage).AddRightMM(199, 98 + iniciallinea + totuno, New RepString(textpr10bd, Format(CDec(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Importe")), "standard")))
                Letras = ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion")
                Do While Letras <> ""
                    lea = Left(Letras, noCaracteresxRenglon - abc)
                    ' Each wrapped piece goes on its own line; only pieces that fill the full
                    ' width push iniciallinea down.
                    PageArray(NoPage).AddMM(44 + abc, 98 + iniciallinea + totuno, New RepString(textpr10bd, lea))
                    If Letras.Length >= noCaracteresxRenglon - abc Then
                        Letras = Right(Letras, Letras.Length - noCaracteresxRenglon + abc)
                        iniciallinea = iniciallinea + 3
                    Else
                        Letras = ""
                    End If
                Loop

                If ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2").ToString <> "" Then

                    Dim PosicionEnter As Integer
                    Dim bandera As Integer = 0
                    Dim Enter As String
                    Enter = Chr(13) & Chr(10)
                    ' When the secondary description holds CRLF, each segment is drawn on its own
                    ' line at x = 26, cut to 75 characters. For AB CRLF CD, the first search finds
                    ' the break at 3 and draws AB; o is set to 4, the Next moves it to 5, no
                    ' further break is found, and the remainder CD is drawn.
                    For o As Integer = 1 To Len(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2"))
                        PosicionEnter = -1
                        PosicionEnter = InStr(o, ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2"), Enter)
                        If PosicionEnter > 0 Then
                            PageArray(NoPage).AddMM(26, 100.5 + iniciallinea + totuno, New RepString(textpr10bd, Mid(Mid(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2"), o, PosicionEnter - o), 1, noCaracteresxRenglon)))
                            totuno = totuno + 3
                            o = PosicionEnter + 1
                            bandera = 1
                        Else
                            If bandera = 1 Then
                                PageArray(NoPage).AddMM(26, 100.5 + iniciallinea + totuno, New RepString(textpr10bd, Mid(Mid(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2"), o, Len(ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2")) - o + 1), 1, noCaracteresxRenglon)))
                                totuno = totuno + 3
                                Exit For

                            End If
                        End If

                    Next
                    ' Without any CRLF, the text is wrapped by width like the main description and
                    ' indented by abc.
                    If bandera = 0 Then
                        Letras = ds_Cfd.Tables("Conceptos").Rows(NoConceptos).Item("Descripcion2")
                        Do While Letras <> ""

                            lea = Left(Letras, noCaracteresxRenglon - abc)

                            PageArray(NoPage).AddMM(26 + abc, 100.5 + iniciallinea + totuno, New RepString(textpr10bd, lea))

                            If Letras.Length >= noCaracteresxRenglon - abc Then
                                Letras = Right(Letras, Letras.Length - noCaracteresxRenglon + abc)
                                iniciallinea = iniciallinea + 3
                            Else
                                Letras = ""
                            End If
                        Loop

                        ' One extra line for the Descripcion2 block.
                        totuno = totuno + 3
                    End If
                End If
                NoConceptos = NoConceptos + 1
                reng2 = reng2 + 1
                ' One line for the concept row itself.
                totuno = totuno + 3
            Loop
        Catch ex As Exception
            MsgBox(ex.Message & "  " & reng2 & "    " & LineasxCadena)
            ' Skips the concept that failed, so the page loop in Deserializa can move on.
            NoConceptos = NoConceptos + 1
        End Try


    End Sub

    ''' <summary>
    ''' Counts CRLF-separated lines in a secondary description and returns 0 when there is no CRLF,
    ''' so the caller wraps the text by width instead. For A CRLF B CRLF C, the breaks at 2 and 5
    ''' are found, giving 3.
    ''' </summary>
    Private Function RenglonDesc(ByVal Letras As String) As Integer
        Dim PosicionEnter As Integer
        Dim bandera As Integer = 0
        Dim Enter As String
        Dim Rows As Integer = 1

        Enter = Chr(13) & Chr(10)
        For o As Integer = 1 To Len(Letras)
            PosicionEnter = 0
            PosicionEnter = InStr(o, Letras, Enter)
            If PosicionEnter > 0 Then
                Rows = Rows + 1
                ' Moves past the CR LF pair; with the For step, the next search starts three
                ' characters after the break.
                o = PosicionEnter + 2
                bandera = 1
            End If
        Next

        If bandera = 0 Then
            Rows = 0
        End If
        Return Rows
    End Function

    ''' <summary>
    ''' Prints, below the concept table, the tax regime, the original chain in 100-character lines,
    ''' the totals, the seal, the payment data and the remarks. The first 15 chain lines go on the
    ''' current page. After that, new pages are opened, each with a header, an empty concept table
    ''' and a DatosTextFoot2 totals block, and the chain continues on them.
    ''' </summary>
    Public Sub DatosTextFoot()
        ' Holds the part of the chain still to print; it shrinks by 100 characters per line.
        Dim Letras As String = cadenaoriginal.ToString()
        Dim lineasIniciales As Integer = 0
        Dim iniciallinea As Integer = 0
        Dim noConceptosextra As Integer = 0

        lineasIniciales = 15

        Dim Linea2 As String
        Dim Letrasrec As Integer
        Dim bloque1 As String
        Dim bloque2 As String

        Try
            ' Regime, heading and chain start 27, 30 and 33 mm below conceptosprevios.
            PageArray(NoPage).AddMM(1, 27 + conceptosprevios, New RepString(textpr10bd, ds_Cfd.Tables("emisor").Rows(0).Item("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" + ex.Message)
        End Try

        PageArray(NoPage).AddMM(1, 30 + conceptosprevios, New RepString(textpr10bd, "Cadena original del complemento de certificación digital del SAT:"))

        iniciallinea = 0
        Letrasrec = 0
        ' Each line sits 3 mm below the previous one; Letrasrec counts the lines printed so far.
        Do While Letras <> ""
            If Letrasrec < lineasIniciales Then
                Linea2 = Left(Letras, 100)
                PageArray(NoPage).AddMM(1, 33 + conceptosprevios + iniciallinea, New RepString(textpr10bd, Linea2))
                If Letras.Length >= 100 Then
                    Letras = Right(Letras, Letras.Length - 100)
                    iniciallinea = iniciallinea + 3
                Else
                    Letras = ""
                End If
                Letrasrec = Letrasrec + 1
            Else

                If Letrasrec = lineasIniciales Or Letrasrec Mod 38 = 0 Then
                    iniciallinea = 0
                    InicioPagina()
                    ' ImprimirConceptos resets conceptosprevios to 101, so on the new page the
                    ' chain starts at 134 mm.
                    ImprimirConceptos()
                    ' Marks that footer pages were opened; the same 100 is the offset passed to
                    ' DatosTextFoot2.
                    noConceptosextra = 100

                    Try
                        PageArray(NoPage).AddMM(1, 27 + conceptosprevios + iniciallinea, New RepString(textpr10bd, ds_Cfd.Tables("emisor").Rows(0).Item("regimenfiscal")))
                    Catch ex As Exception
                        MsgBox("Error en regimen fiscal" + ex.Message)
                    End Try

                    PageArray(NoPage).AddMM(1, 30 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Cadena original del complemento de certificación digital del SAT:"))
                    DatosTextFoot2(noConceptosextra)
                End If
                Linea2 = Left(Letras, 100)
                PageArray(NoPage).AddMM(1, 33 + conceptosprevios + iniciallinea, New RepString(textpr10bd, Linea2))
                If Letras.Length >= 100 Then
                    Letras = Right(Letras, Letras.Length - 100)
                    iniciallinea = iniciallinea + 3
                Else
                    Letras = ""
                End If
                Letrasrec = Letrasrec + 1
            End If
        Loop

        ' Without new pages, the totals go under the concept table through DatosFirmas; otherwise
        ' the last page also gets the DatosTextFoot2 block.
        If noConceptosextra = 0 Then
            DatosFirmas()
        Else
            DatosTextFoot2(noConceptosextra)
        End If
        Try
            ' The seal is shown as its first 100 and its last 72 characters, so a 172-character
            ' seal splits with no overlap. A missing seal throws on ToString, and the placeholder
            ' text is printed instead.
            bloque1 = Left(Comprobante.sello.ToString(), 100)
            bloque2 = Right(Comprobante.sello.ToString(), 72)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            bloque1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            bloque2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try


        ' Seal lines follow the chain with the same iniciallinea, so a longer chain pushes them
        ' down.
        PageArray(NoPage).AddMM(1, 37 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Sello Digital del CFD:"))
        PageArray(NoPage).AddMM(1, 40 + conceptosprevios + iniciallinea, New RepString(textpr10bd, bloque1))
        PageArray(NoPage).AddMM(1, 43 + conceptosprevios + iniciallinea, New RepString(textpr10bd, bloque2))

        Try

            ' Only the first payment row is shown. DataSet table lookups by name ignore case when
            ' only one table matches, so VentaFPAgo and ventafpago reach the same table.
            If ds_Cfd.Tables("VentaFPAgo").Rows.Count > 0 Then
                PageArray(NoPage).AddMM(1, 49 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Forma de pago"))
                ' A null payment method or payment id prints Pago No Identificado and leaves out
                ' currency, rate and amount.
                If IsDBNull(ds_Cfd.Tables("ventafpago").Rows(0).Item("IDFormaPago")) = True Or IsDBNull(ds_Cfd.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) = True Then
                    PageArray(NoPage).AddMM(1, 52 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Pago No Identificado"))
                Else
                    PageArray(NoPage).AddMM(1, 52 + conceptosprevios + iniciallinea, New RepString(textpr10bd, ds_Cfd.Tables("ventafpago").Rows(0).Item("FormaPago")))
                    PageArray(NoPage).AddMM(51, 49 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Moneda"))
                    PageArray(NoPage).AddMM(51, 52 + conceptosprevios + iniciallinea, New RepString(textpr10bd, If(IsDBNull(ds_Cfd.Tables("ventafpago").Rows(0).Item("Moneda")), "", ds_Cfd.Tables("ventafpago").Rows(0).Item("Moneda"))))
                    PageArray(NoPage).AddMM(81, 49 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Tipo de cambio"))
                    ' Exchange rate and amount use #,##0.00, so 1234.5 prints as 1,234.50 in a
                    ' culture with comma grouping.
                    PageArray(NoPage).AddMM(81, 52 + conceptosprevios + iniciallinea, New RepString(textpr10bd, If(IsDBNull(ds_Cfd.Tables("ventafpago").Rows(0).Item("tipocambio")), "", Format(ds_Cfd.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))
                    PageArray(NoPage).AddMM(111, 49 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Importe"))
                    PageArray(NoPage).AddMM(111, 52 + conceptosprevios + iniciallinea, New RepString(textpr10bd, If(IsDBNull(ds_Cfd.Tables("ventafpago").Rows(0).Item("importe")), "", Format(ds_Cfd.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
                End If
            Else
                PageArray(NoPage).AddMM(1, 49 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Forma de pago"))
                PageArray(NoPage).AddMM(1, 52 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Pago No Identificado"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try


        Try
            ' Remarks are printed in up to two lines: the first 150 characters, then everything
            ' after them. Any error in this block is swallowed, and the remarks are then left out.
            If Not (ds_Cfd.Tables("Venta").Rows(0).Item("Observaciones") = "" Or IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("Observaciones")) = True) Then
                PageArray(NoPage).AddMM(10, 55 + conceptosprevios + iniciallinea, New RepString(textpr10bd, "Observaciones"))
                Linea2 = Left(ds_Cfd.Tables("Venta").Rows(0).Item("Observaciones"), 150)
                PageArray(NoPage).AddMM(10, 58 + conceptosprevios + iniciallinea, New RepString(textpr10bd, Linea2))
                If ds_Cfd.Tables("Venta").Rows(0).Item("Observaciones").Length >= 150 Then
                    Linea2 = Right(ds_Cfd.Tables("Venta").Rows(0).Item("Observaciones"), ds_Cfd.Tables("Venta").Rows(0).Item("Observaciones").Length - 150)
                    PageArray(NoPage).AddMM(10, 61 + conceptosprevios + iniciallinea, New RepString(textpr10bd, Linea2))
                End If
            End If
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Draws an empty concept table on chain overflow pages and sets inicial to 41 and
    ''' conceptosprevios to 101, the bases that DatosTextFoot and DatosTextFoot2 then use. Its
    ''' headers are not shifted by a code length.
    ''' </summary>
    Public Sub ImprimirConceptos()
        PageArray(NoPage).AddMM(1, 90, New RepString(textpr10bg, "Conceptos"))
        inicial = 41

        conceptosprevios = 60 + inicial


        ' The box's lower edge is at 101 mm and it is 10 mm tall, so it spans 91 to 101 mm like
        ' the concept box on regular pages.
        PageArray(NoPage).AddMM(1, 60 + inicial, New RepRectMM(penp0, brushp0, 199, 10))

        PageArray(NoPage).AddRightMM(12, 95, New RepString(textpr10bd, "Cod."))
        PageArray(NoPage).AddRightMM(22, 95, New RepString(textpr10bd, "Cant."))
        PageArray(NoPage).AddRightMM(42, 95, New RepString(textpr10bd, "U. Medida"))
        PageArray(NoPage).AddMM(44, 95, New RepString(textpr10bd, "Descripción"))
        PageArray(NoPage).AddRightMM(199, 95, New RepString(textpr10bd, "Importe"))
        PageArray(NoPage).AddRightMM(180, 95, New RepString(textpr10bd, "P.U."))
    End Sub

    ''' <summary>
    ''' Draws the Total en letra line, the payment terms and the column of totals relative to
    ''' conceptosprevios; it is used when the chain fits on the last concept page. Totals lines are
    ''' 4 mm apart, and only amounts that are present take a line.
    ''' </summary>
    Public Sub DatosFirmas()
        PageArray(NoPage).AddMM(1, 12 + conceptosprevios, New RepString(textpr10bg, "Total en letra:"))
        PageArray(NoPage).AddRightMM(200, 27 + conceptosprevios, New RepRectMM(penp0, brushp0, 40, 24))
        PageArray(NoPage).AddMM(1, 27 + conceptosprevios, New RepRectMM(penp0, brushp0, 159, 14))

        ' Drops the last five characters of the total's text, so a total whose text is 1234.5600
        ' gives 1234. The cents come from the standard-formatted total (here 1,234.56 gives 56),
        ' producing PESOS 56/100 M.N. after the ack text.
        Dim importeTotal As String = Left(ds_Cfd.Tables("Venta").Rows(0).Item("Total").ToString, ds_Cfd.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        PageArray(NoPage).AddMM(1, 17 + conceptosprevios, New RepString(textpr10bd, os.ack(Format(CDec(importeTotal), "############0")) + "PESOS " + Right(Format(ds_Cfd.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) + "/100 M.N."))

        PageArray(NoPage).AddMM(1, 25 + conceptosprevios, New RepString(textpr10bd, "EFECTOS FISCALES AL PAGO"))

        ' formaDePago from the XML is printed after EFECTOS FISCALES AL PAGO, with Contado. when
        ' it is absent.
        If Comprobante.formaDePago IsNot Nothing Then
            PageArray(NoPage).AddMM(56, 25 + conceptosprevios, New RepString(textpr10bd, Comprobante.formaDePago.ToString + "."))
        Else
            PageArray(NoPage).AddMM(56, 25 + conceptosprevios, New RepString(textpr10bd, "Contado."))
        End If


        PageArray(NoPage).AddRightMM(178, 9 + conceptosprevios, New RepString(textpr10bd, "SubTotal:"))
        PageArray(NoPage).AddRightMM(199, 9 + conceptosprevios, New RepString(textpr10bd, Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))

        ' acumula is the y of the next totals line. With conceptosprevios = 126, SubTotal sits at
        ' 135; a discount and IVA would take 139 and 143, leaving Total at 147.
        Dim acumula = 9 + conceptosprevios + 4

        Try
            ' Any error while reading or comparing the discount is swallowed, and the line is then
            ' left out.
            If (ds_Cfd.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0) Then
                PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "Desc.:"))
                acumula = acumula + 4
            End If

        Catch ex As Exception

        End Try

        ' IVA is printed only when the first transferred tax is IVA. Each of TImpuesto2 to
        ' TImpuesto10 prints when it is not null and above zero, with its label taken from the
        ' first OtrosImpuestos row: columns Imp2Nombre to Imp5Nombre, then Impuesto6Nombre to
        ' Impuesto10Nombre.
        If Comprobante.Impuestos IsNot Nothing And Comprobante.Impuestos.Traslados IsNot Nothing Then
            If Comprobante.Impuestos.Traslados(0).impuesto = cfdv22.c_Impuesto.IVA Then
                PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "IVA:"))
                PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(CDec(Comprobante.Impuestos.Traslados(0).importe), "standard")))
                acumula = acumula + 4
            End If

            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto2")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp2Nombre")))
                    ' Only this tax uses ##0.00; the following ones use ##0.00##, which shows up
                    ' to four decimals.
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto3")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp3Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto4")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp4Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto5")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp5Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto6")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto6Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto7")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto7Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto8")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto8Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto9")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto9Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto10")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto10Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
        End If

        ' The total withheld is printed only when it is non-zero.
        If CDbl(Comprobante.Impuestos.totalImpuestosRetenidos) <> 0 Then
            PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "Retenciones:"))
            PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(CDec(Comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
            acumula = acumula + 4
        End If

        ' The label and amount are drawn three times, shifted 0.1 mm right and then 0.1 mm down,
        ' which thickens the strokes so the total stands out as bold.
        PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "Total:"))
        PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, "$ " + Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("Total")), "standard")))

        PageArray(NoPage).AddRightMM(178.1, acumula, New RepString(textpr10bd, "Total:"))
        PageArray(NoPage).AddRightMM(199.1, acumula, New RepString(textpr10bd, "$ " + Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("Total")), "standard")))

        PageArray(NoPage).AddRightMM(178, acumula + 0.1, New RepString(textpr10bd, "Total:"))
        PageArray(NoPage).AddRightMM(199, acumula + 0.1, New RepString(textpr10bd, "$ " + Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("Total")), "standard")))
    End Sub

    ''' <summary>
    ''' Draws the same Total en letra line, payment terms and totals as DatosFirmas, but at fixed
    ''' positions from 166 - numpag + inicial instead of relative to conceptosprevios; the layout
    ''' equals DatosFirmas with conceptosprevios = 157 - numpag + inicial. DatosTextFoot passes 100,
    ''' so with inicial at 41 the SubTotal line lands at 107 mm and Total en letra at 110 mm.
    ''' </summary>
    Public Sub DatosTextFoot2(ByVal numpag As Integer)
        PageArray(NoPage).AddMM(1, 169 - numpag + inicial, New RepString(textpr10bg, "Total en letra:"))
        PageArray(NoPage).AddRightMM(200, 184 - numpag + inicial, New RepRectMM(penp0, brushp0, 40, 24))
        PageArray(NoPage).AddMM(1, 184 - numpag + inicial, New RepRectMM(penp0, brushp0, 159, 14))

        Dim importeTotal As String = Left(ds_Cfd.Tables("Venta").Rows(0).Item("Total").ToString, ds_Cfd.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        PageArray(NoPage).AddMM(1, 174 - numpag + inicial, New RepString(textpr10bd, os.ack(Format(CDec(importeTotal), "############0")) + "PESOS " + Right(Format(ds_Cfd.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) + "/100 M.N."))

        PageArray(NoPage).AddMM(1, 182 - numpag + inicial, New RepString(textpr10bd, "EFECTOS FISCALES AL PAGO"))

        If Comprobante.formaDePago IsNot Nothing Then
            PageArray(NoPage).AddMM(56, 182 - numpag + inicial, New RepString(textpr10bd, Comprobante.formaDePago.ToString + "."))
        Else
            PageArray(NoPage).AddMM(56, 182 - numpag + inicial, New RepString(textpr10bd, "Contado."))
        End If


        PageArray(NoPage).AddRightMM(178, 166 - numpag + inicial, New RepString(textpr10bd, "SubTotal:"))
        PageArray(NoPage).AddRightMM(199, 166 - numpag + inicial, New RepString(textpr10bd, Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))

        ' The totals column starts 4 mm below SubTotal, and each amount present adds 4 mm.
        Dim acumula = 166 - numpag + inicial + 4

        Try
            If (ds_Cfd.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0) Then
                PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "Desc.:"))
                acumula = acumula + 4
            End If

        Catch ex As Exception

        End Try

        If Comprobante.Impuestos IsNot Nothing And Comprobante.Impuestos.Traslados IsNot Nothing Then
            If Comprobante.Impuestos.Traslados(0).impuesto = cfdv22.c_Impuesto.IVA Then
                PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "IVA:"))
                PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(CDec(Comprobante.Impuestos.Traslados(0).importe), "standard")))
                acumula = acumula + 4
            End If

            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto2")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp2Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto3")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp3Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto4")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp4Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto5")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Imp5Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto6")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto6Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto7")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto7Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto8")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto8Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto9")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto9Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto10")) = False Then
                If ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                    PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, ds_Cfd.Tables("OtrosImpuestos").Rows(0).Item("Impuesto10Nombre")))
                    PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(ds_Cfd.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")))
                    acumula = acumula + 4
                End If
            End If
        End If

        If CDbl(Comprobante.Impuestos.totalImpuestosRetenidos) <> 0 Then
            PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "Retenciones:"))
            PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, Format(CDec(Comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
            acumula = acumula + 4
        End If

        PageArray(NoPage).AddRightMM(178, acumula, New RepString(textpr10bd, "Total:"))
        PageArray(NoPage).AddRightMM(199, acumula, New RepString(textpr10bd, "$ " + Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("Total")), "standard")))

        PageArray(NoPage).AddRightMM(178.1, acumula, New RepString(textpr10bd, "Total:"))
        PageArray(NoPage).AddRightMM(199.1, acumula, New RepString(textpr10bd, "$ " + Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("Total")), "standard")))

        PageArray(NoPage).AddRightMM(178, acumula + 0.1, New RepString(textpr10bd, "Total:"))
        PageArray(NoPage).AddRightMM(199, acumula + 0.1, New RepString(textpr10bd, "$ " + Format(CDec(ds_Cfd.Tables("Venta").Rows(0).Item("Total")), "standard")))
    End Sub

    ''' <summary>
    ''' Opens the next page and draws the header every page carries: certificate number, title,
    ''' issuer and place of issue, folio, date, approval number and year, payment condition, page
    ''' counter, logo and receiver. It increments NoPage first, so later drawing by the caller goes
    ''' to this page; NoPage must stay within PageArray, which Deserializa sized from its estimate.
    ''' </summary>
    Public Sub InicioPagina()
        NoPage = NoPage + 1
        PageArray(NoPage) = New Root.Reports.Page(sourcereport)
        Dim domicilioSAT As New StringBuilder("")

        PageArray(NoPage).AddRightMM(200, 12, New RepString(textpr10bg, "No. de certificado de sello digital:"))
        PageArray(NoPage).AddRightMM(200, 16, New RepString(textpr10bd, Comprobante.noCertificado.ToString))

        PageArray(NoPage).AddMM(60, 12, New RepString(textpr10bg, "COMPROBANTE FISCAL DIGITAL"))
        PageArray(NoPage).AddMM(60, 16, New RepString(textpr10bc, "Este documento es una representación impresa de un CFD"))

        PageArray(NoPage).AddMM(60, 21, New RepString(textpr10bg, "EMISOR"))
        PageArray(NoPage).AddMM(100, 21, New RepString(textpr10bg, "LUGAR DE EXPEDICION"))

        PageArray(NoPage).AddMM(59, 57, New RepRectMM(penp0, brushp0, 105, 35))
        PageArray(NoPage).AddMM(165, 30, New RepRectMM(penp0, brushp0, 35, 8))
        PageArray(NoPage).AddMM(166, 21, New RepString(textpr10bg, "FOLIO"))
        ' The total shown is NoPaginas. For NoPaginas = 3, the first page reads "Pág. 1 de
        ' 3.".
        PageArray(NoPage).AddRightMM(164, 21, New RepString(textpr6, "Pág. " & NoPage.ToString & " de " & NoPaginas.ToString & "."))

        ' The logo is drawn at 57 by 50 mm from the shared stream; any failure leaves the page
        ' without it.
        If ImgFile IsNot Nothing Then
            Try
                PageArray(NoPage).AddMM(1, 56, New RepImageMM(ImgFile, 57, 50))
            Catch

            End Try
        End If
        '<EXPEDIDO EN>
        Try
            ' Each address part has its own Try: a missing part throws on ToString and is skipped,
            ' so absent fields drop out without stopping the header.
            domicilioSAT.Append(Comprobante.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            domicilioSAT.Append("")
        End Try
        Try
            ' A missing exterior number still adds a period after the street.
            domicilioSAT.Append(" No. " + Comprobante.Emisor.ExpedidoEn.noExterior.ToString + ".")
        Catch
            domicilioSAT.Append(".")
        End Try


        Try
            domicilioSAT.Append(" Interior " + Comprobante.Emisor.ExpedidoEn.noInterior.ToString + ".")
        Catch
            domicilioSAT.Append("")
        End Try


        Try
            domicilioSAT.Append(" Col. " + Comprobante.Emisor.ExpedidoEn.colonia.ToString + ".")
        Catch
            domicilioSAT.Append("")
        End Try

        Try
            domicilioSAT.Append(" C.P. " + Comprobante.Emisor.ExpedidoEn.codigoPostal.ToString + ".")
        Catch ex As Exception
            domicilioSAT.Append("")
        End Try

        ' The place of issue fills two small lines at x = 90, at 25 and 27 mm.
        PageArray(NoPage).AddMM(90, 25, New RepString(textpr6, domicilioSAT.ToString))

        domicilioSAT = New StringBuilder("")
        Try

            domicilioSAT.Append(Comprobante.Emisor.ExpedidoEn.localidad.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try

            domicilioSAT.Append("Mpio.: " + Comprobante.Emisor.ExpedidoEn.municipio.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("Edo.: " + Comprobante.Emisor.ExpedidoEn.estado.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append(Comprobante.Emisor.ExpedidoEn.pais.ToString)

        Catch
            domicilioSAT.Append("")
        End Try

        PageArray(NoPage).AddMM(90, 27, New RepString(textpr6, domicilioSAT.ToString))


        ' The issuer name is split at 60 characters over two lines; a shorter name leaves the
        ' second line empty.
        PageArray(NoPage).AddMM(60, 35, New RepString(textpr10bc, Mid(Comprobante.Emisor.nombre.ToString, 1, 60)))
        PageArray(NoPage).AddMM(60, 38, New RepString(textpr10bc, Mid(Comprobante.Emisor.nombre.ToString, 61, Comprobante.Emisor.nombre.ToString.Length)))
        PageArray(NoPage).AddMM(60, 41, New RepString(textpr10bc, Comprobante.Emisor.rfc.ToString))


        '<DOMICILIO FISCAL>

        domicilioSAT = New StringBuilder("")
        ' The street of the fiscal address is read outside a Try. If it is missing, the header
        ' stops with an exception that reaches Deserializa's outer handler, and no PDF is written.
        domicilioSAT.Append(Comprobante.Emisor.DomicilioFiscal.calle.ToString)
        Try
            domicilioSAT.Append(" No. " + Comprobante.Emisor.DomicilioFiscal.noExterior.ToString + ".")
        Catch
            domicilioSAT.Append(".")
        End Try
        Try
            domicilioSAT.Append(" Interior " + Comprobante.Emisor.DomicilioFiscal.noInterior.ToString + ".")
        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append(" Col. " + Comprobante.Emisor.DomicilioFiscal.colonia.ToString + ".")
        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append(" C.P. " + Comprobante.Emisor.DomicilioFiscal.codigoPostal.ToString + ".")
        Catch ex As Exception
            domicilioSAT.Append("")
        End Try
        PageArray(NoPage).AddMM(60, 45, New RepString(textpr10bd, domicilioSAT.ToString))
        domicilioSAT = New StringBuilder("")
        Try

            domicilioSAT.Append(Comprobante.Emisor.DomicilioFiscal.localidad.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try

            domicilioSAT.Append("Mpio.: " + Comprobante.Emisor.DomicilioFiscal.municipio.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("Edo.: " + Comprobante.Emisor.DomicilioFiscal.estado.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append(Comprobante.Emisor.DomicilioFiscal.pais.ToString)

        Catch
            domicilioSAT.Append("")
        End Try
        PageArray(NoPage).AddMM(60, 49, New RepString(textpr10bd, domicilioSAT.ToString))


        Try
            ' Prints serie-folio; when serie is missing its ToString throws, and only the folio is
            ' shown.
            PageArray(NoPage).AddCB_MM(182.5, 27, New RepString(textpr10br, Comprobante.serie.ToString() + "-" + Comprobante.folio.ToString()))
        Catch ex As Exception
            PageArray(NoPage).AddCB_MM(182.5, 27, New RepString(textpr10br, Comprobante.folio.ToString()))
        End Try


        PageArray(NoPage).AddMM(166, 34, New RepString(textpr10bg, "FECHA"))
        PageArray(NoPage).AddMM(165, 43, New RepRectMM(penp0, brushp0, 35, 8))
        ' The date text from the XML is centred in its 35 mm box.
        PageArray(NoPage).AddCB_MM(182.5, 40, New RepString(textpr10bd, Comprobante.fecha))

        PageArray(NoPage).AddMM(166, 46, New RepString(textpr10bg, "Aprobación"))
        PageArray(NoPage).AddMM(165, 57, New RepRectMM(penp0, brushp0, 35, 10))
        PageArray(NoPage).AddCB_MM(175, 50, New RepString(textpr10bc, "No."))
        PageArray(NoPage).AddCB_MM(190, 50, New RepString(textpr10bc, "Año"))


        PageArray(NoPage).AddCB_MM(175, 56, New RepString(textpr10bd, Comprobante.noAprobacion.ToString))
        PageArray(NoPage).AddCB_MM(190, 56, New RepString(textpr10bd, Comprobante.anoAprobacion.ToString))
        Try
            ' A CondPago of C or null prints Contado., and any other value prints Credito.; errors
            ' here are ignored.
            If IsDBNull(ds_Cfd.Tables("Venta").Rows(0).Item("CondPago")) Then
                PageArray(NoPage).AddRightMM(163.5, 56, New RepString(textpr10bd, "Contado."))
            ElseIf ds_Cfd.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                PageArray(NoPage).AddRightMM(163.5, 56, New RepString(textpr10bd, "Contado."))
            Else
                PageArray(NoPage).AddRightMM(163.5, 56, New RepString(textpr10bd, "Credito."))
            End If
        Catch

        End Try

        PageArray(NoPage).AddMM(1, 60, New RepString(textpr10bg, "RECEPTOR"))

        PageArray(NoPage).AddMM(1, 85, New RepRectMM(penp0, brushp0, 199, 23))

        ' The receiver name is split at 105 characters. Name and RFC are read without a handler,
        ' so both must be present.
        PageArray(NoPage).AddMM(1, 66, New RepString(textpr10bd, Mid(Comprobante.Receptor.nombre.ToString, 1, 105)))
        PageArray(NoPage).AddMM(1, 69, New RepString(textpr10bd, Mid(Comprobante.Receptor.nombre.ToString, 106, Comprobante.Receptor.nombre.ToString.Length)))
        PageArray(NoPage).AddMM(1, 72, New RepString(textpr10bd, Comprobante.Receptor.rfc.ToString))

        '<DOMICILIO FISCAL>
        domicilioSAT = New StringBuilder("")
        Try
            domicilioSAT.Append(Comprobante.Receptor.Domicilio.calle.ToString + " ")
        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("No. " + Comprobante.Receptor.Domicilio.noExterior.ToString + ". ")
        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("Interior " + Comprobante.Receptor.Domicilio.noInterior.ToString + ". ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("Col. " + Comprobante.Receptor.Domicilio.colonia.ToString + ". ")
        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("C.P. " + Comprobante.Receptor.Domicilio.codigoPostal.ToString + ".")
        Catch
            domicilioSAT.Append("")
        End Try

        PageArray(NoPage).AddMM(1, 75, New RepString(textpr10bd, domicilioSAT.ToString))
        domicilioSAT = New StringBuilder("")

        Try

            domicilioSAT.Append(Comprobante.Receptor.Domicilio.localidad.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try

            domicilioSAT.Append("Mpio.: " + Comprobante.Receptor.Domicilio.municipio.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append("Edo.: " + Comprobante.Receptor.Domicilio.estado.ToString + ", ")

        Catch
            domicilioSAT.Append("")
        End Try
        Try
            domicilioSAT.Append(Comprobante.Receptor.Domicilio.pais.ToString)

        Catch
            domicilioSAT.Append("")
        End Try

        PageArray(NoPage).AddMM(1, 78, New RepString(textpr10bd, domicilioSAT.ToString))

    End Sub
End Module
End Namespace
