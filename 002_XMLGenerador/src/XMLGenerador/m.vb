' Builds a PDF printout of a signed invoice with Root.Reports, taking the invoice data from three
' places: an XML file deserialized into a Comprobante, a DataSet of sale tables, and a
' TimbreFiscalDigital with the stamp data. yAnadir stores these inputs in module fields and calls
' yAplicacion. yAplicacion draws every page, saves the PDF next to the XML file and hands its path
' to RT.ViewPDF. Every helper draws on the page xo(xset2). xset2 is advanced only by
' yAnadirPagina, so a page header must be drawn before any detail, total or stamp text for that
' page. The helpers also share xset (the next concept row) and the vertical offsets ya and xl,
' which later steps read after earlier steps set them.
Option Strict Off

Imports System.IO
Imports System.Xml
Imports System.Text
Imports Root.Reports
Imports XMLGenerador.cfdv32

Namespace XMLGenerador
Module m
    Dim xd As String = Environment.CommandLine
    ''' <summary>
    ''' Reader over the XML file at xf. yAnadir opens it, and yAplicacion consumes it in Deserialize
    ''' and closes it in the Finally block.
    ''' </summary>
    Friend xe As StreamReader
    Dim xf As String
    Friend xg As String
    ''' <summary>
    ''' Holds the text printed under the "Cadena original" heading. yAnadir appends to it rather
    ''' than replacing it, so text from an earlier call in the same process stays in front.
    ''' </summary>
    Friend xh As StringBuilder = New StringBuilder("")
    Friend xi As String
    ''' <summary>
    ''' Its ack method receives the integer part of the sale total, and its result is followed by
    ''' "PESOS", the cents and "/100 M.N." in the total-in-words line.
    ''' </summary>
    Dim xk As New Letras
    Friend xj As Integer
    ''' <summary>
    ''' Vertical shift in mm for the totals and stamp blocks: 4 mm per retention row beyond two. For
    ''' example, 3 rows give (3 - 2) * 4 = 4, and 1 row gives -4.
    ''' </summary>
    Dim xl As Integer = 0
    ''' <summary>
    ''' Retention row count minus two, set in yAplicacion and used only to derive xl. The For Each
    ''' loops in the totals methods declare a local xm that hides this field.
    ''' </summary>
    Dim xm As Integer
    ''' <summary>
    ''' Filled by deserializing the XML. Its serie, folio, Emisor, Receptor, Conceptos, Impuestos,
    ''' fecha and formaDePago feed every page.
    ''' </summary>
    Public xn As New Comprobante
    ''' <summary>
    ''' Logo image stream, opened once in yAplicacion and drawn on each page header. It is closed
    ''' only in the Finally block that runs after the PDF is saved.
    ''' </summary>
    Dim xz As FileStream

    ''' <summary>
    ''' Page array indexed by xset2. Index 0 is never filled, because yAnadirPagina increments xset2
    ''' before creating the page.
    ''' </summary>
    Dim xo(0) As Page
    ''' <summary>
    ''' The report that every Page is created on and that is finally saved as the PDF.
    ''' </summary>
    Dim xp As Report = New Report(New PdfFormatter)
    Dim xq As New FontDef(xp, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' xr and xs are identical 2 mm black fonts used for body text. xt (dark blue) is used for
    ''' section headings.
    ''' </summary>
    Dim xr As FontProp = New FontPropMM(xq, 2, Color.Black)
    Dim xs As FontProp = New FontPropMM(xq, 2, Color.Black)
    Dim xt As FontProp = New FontPropMM(xq, 2, Color.DarkBlue)
    Dim xu As FontProp = New FontPropMM(xq, 2, Color.Red)


    ''' <summary>
    ''' xv is a 1 mm font, used for the page number and the place-of-issue address lines.
    ''' </summary>
    Dim xv As FontProp = New FontPropMM(xq, 1, Color.Black)
    Dim xw As FontProp = New FontPropMM(xq, 1.5, Color.Black)
    ''' <summary>
    ''' The white brush and the thin gray pen draw every framed box on the pages.
    ''' </summary>
    Dim xx As BrushProp = New BrushProp(xp, Color.White)
    Dim xy As PenProp = New PenProp(xp, 0.2, Color.Gray)
    ''' <summary>
    ''' Vertical offset added to most y positions below the concept area. It is 0 until
    ''' yAnadirDetalle or yAnadirEncDetalle sets it to 41.
    ''' </summary>
    Dim ya As Integer
    ''' <summary>
    ''' Index of the next Conceptos row to print. It is advanced only in yAnadirDetalle and drives
    ''' the page loop in yAplicacion.
    ''' </summary>
    Dim xset As Integer = 0
    ''' <summary>
    ''' Index of the current page in xo. It starts at 0, and each yAnadirPagina call moves it up by
    ''' one.
    ''' </summary>
    Dim xset2 As Integer = 0
    ''' <summary>
    ''' Estimated page total printed in each header as "de N". It is computed before the first page
    ''' is drawn, so the header can show it.
    ''' </summary>
    Dim xNumAdicional As Integer
    Dim xdsds As DataSet
    ''' <summary>
    ''' Once set to True by yAnadir, it is not cleared anywhere here. When True, yAplicacion looks
    ''' for a JPG beside the XML file and places it on the last page.
    ''' </summary>
    Dim LlevaFacturaOriginal As Boolean
    Dim xftd As TimbreFiscalDigital

    ''' <summary>
    ''' Saves the XML path, the original-string text, the DataSet and the stamp in module fields,
    ''' then always calls yAplicacion. It does so even if opening the reader failed: the failure is
    ''' reported with MsgBox only, and yAplicacion then ends after its deserialization error
    ''' message.
    ''' </summary>
    Public Sub yAnadir(pRuta As String, pTextoXML As String, pDataSet As DataSet, pFTD As TimbreFiscalDigital, Optional iFacturaOriginal As Boolean = False)
        Try
            If iFacturaOriginal = True Then
                LlevaFacturaOriginal = True
            End If
            xf = pRuta
            xh.Append(pTextoXML)
            ' Opening the file here can throw if the path is invalid. The catch below then shows
            ' the message, and yAplicacion still runs.
            xe = New StreamReader(xf)
            xftd = pFTD
            xdsds = pDataSet
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ' Called outside the Try, so it runs whether or not the fields above were all set.
        yAplicacion()

    End Sub
    ''' <summary>
    ''' Draws the whole document in order: it deserializes the XML, loads the logo, draws the
    ''' concept pages two concepts at a time, writes the original string (adding pages if it runs
    ''' long), then the totals, seals, folio and payment data, and finally saves the PDF. If
    ''' deserialization fails, it shows a message and exits before drawing anything.
    ''' </summary>
    Public Sub yAplicacion()
        Try
            ' If the Retenciones table is missing, xm keeps its previous value (0 on a first
            ' call), so xl becomes -8.
            xm = xdsds.Tables("Retenciones").Rows.Count
        Catch ex As Exception
            MsgBox("Error al obtener numero de retenciones")
        End Try
        xm = xm - 2
        xl = xm * 4


        Try
            ' The serializer is built from the type of the xn instance created at declaration, so
            ' xn must not be Nothing at this point.
            Dim xSerializer As New System.Xml.Serialization.XmlSerializer(xn.GetType)
            xn = CType(xSerializer.Deserialize(xe), Comprobante)
        Catch ex As Exception
            MsgBox("Error al obtener datos de xml " & ex.ToString)
            Exit Sub
        Finally
            ' The reader is closed on both success and failure, so it can be read only once. A new
            ' yAnadir call is needed to read the file again.
            If xe IsNot Nothing Then xe.Close()
        End Try

        Dim xPathDelEXE2 As String = My.Application.Info.DirectoryPath.ToString
        Try
            ' The logo is looked for first in the program folder. Otherwise logo.jpg, or failing
            ' that logo.bmp, is copied from one folder up into the program folder as logo.jpg and
            ' opened there.
            If File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                xz = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
            Else
                ' The program path is cut after its last backslash, which drops the final folder
                ' name. For example, C:\app\bin becomes C:\app\.
                xPathDelEXE2 = Mid(xPathDelEXE2, 1, InStrRev(xPathDelEXE2, "\"))
                If File.Exists(xPathDelEXE2 & "\logo.jpg") Then
                    File.Copy(xPathDelEXE2 & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do While File.Exists(xPathDelEXE2 & "\logo.jpg") = False
                    Loop
                    xz = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                Else
                    ' The bitmap is copied under the .jpg name, so later runs find it by the first
                    ' check. If it is missing too, the catch shows a message, and pages are drawn
                    ' without a logo because xz stays Nothing.
                    File.Copy(xPathDelEXE2 & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do While File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = False
                    Loop
                    xz = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                End If
            End If
        Catch ex As Exception
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
        End Try


        Dim auxADD As Integer = 0
        Try
            Dim cont As Integer = 0
            Dim auxTextoEnCadena As String
            Dim auxContLineas As Integer = 0
            Dim cont2 As Integer = 0
            auxTextoEnCadena = xh.ToString
            ' Estimated total pages, shown as "Pág. n de N": one per 2 concepts, plus one per 38
            ' lines of 90 characters of the original string, each rounded up. For example, 40
            ' concepts and 500 characters give 20 + 1 = 21.
            xNumAdicional = xn.Conceptos.Length \ 2     'Buscar cada cuantos conceptos entra en una pagina
            ' The parity check counts DataSet rows, while the division above uses the deserialized
            ' Conceptos array. The two counts are assumed to match.
            If xdsds.Tables("Conceptos").Rows.Count Mod 2 > 0 Then
                xNumAdicional = xNumAdicional + 1
            End If

            auxContLineas = auxTextoEnCadena.Length \ 90
            xNumAdicional = xNumAdicional + auxContLineas \ 38
            If auxContLineas Mod 38 > 0 Then
                xNumAdicional = xNumAdicional + 1
            End If

            ' Sized with slack above the estimate, because pages are also added for long original
            ' strings and for the closing stamp page.
            ReDim xo(xNumAdicional + xdsds.Tables("Conceptos").Rows.Count + 1)     'Tamaño de arreglo de paginas
            ' Each pass opens one page and prints up to two concepts on it. yAnadirDetalle
            ' advances xset, so the loop ends once every row has been printed.
            Do While xset < xdsds.Tables("Conceptos").Rows.Count
                yAnadirPagina()
                yAnadirDetalle()
            Loop

            'Inicio cadena original
            Dim xTextParcial As String
            Try
                ' This and the following strings go on the last concept page, because xset2 still
                ' points at it.
                xo(xset2).AddMM(10, 190 + xl + auxADD + ya, New RepString(xs, xdsds.Tables("emisor").Rows(0).Item("regimenfiscal")))
            Catch ex As Exception
                MsgBox("Error en regimen fiscal" & ex.Message)
            End Try
            ' The heading uses no auxADD, and its y value is written before auxADD is reset on the
            ' next line.
            xo(xset2).AddMM(10, 195 + xl + ya, New RepString(xs, "Cadena original del complemento de certificación digital del SAT:"))
            auxADD = 0
            cont = 0
            Do While auxTextoEnCadena <> ""
                ' For example, 300 characters print as 90, 90, 90 and 30 in four lines, ending
                ' with cont = 4. The Else branch is never reached, so cont2 stays 0.
                If cont < 4 Then
                    xTextParcial = Strings.Left(auxTextoEnCadena, 90)
                    xo(xset2).AddMM(10, 198 + xl + auxADD + ya, New RepString(xs, xTextParcial))

                    If auxTextoEnCadena.Length >= 90 Then
                        auxTextoEnCadena = Strings.Right(auxTextoEnCadena, auxTextoEnCadena.Length - 90)
                        auxADD = auxADD + 3
                    Else
                        auxTextoEnCadena = ""
                    End If
                    cont += 1
                Else


                    If cont = 4 Or cont Mod 38 = 0 Then
                        auxADD = -106
                        yAnadirPagina()
                        yAnadirEncDetalle()
                        ' Marks that the original string overflowed. The totals are drawn 100 mm
                        ' higher by yTotales, and the later branches pick positions for this
                        ' layout.
                        cont2 = 100
                        yTotales(cont2)
                        Try
                            xo(xset2).AddMM(10, 190 + xl + auxADD + ya, New RepString(xs, xdsds.Tables("emisor").Rows(0).Item("regimenfiscal")))
                        Catch ex As Exception
                            MsgBox("Error en regimen fiscal" & ex.Message)
                        End Try
                        xo(xset2).AddMM(10, 195 + xl + auxADD + ya, New RepString(xs, "Cadena original del complemento de certificación digital del SAT:"))
                    End If
                    xTextParcial = Strings.Left(auxTextoEnCadena, 90)
                    xo(xset2).AddMM(10, 198 + xl + auxADD + ya, New RepString(xs, xTextParcial))

                    If auxTextoEnCadena.Length >= 90 Then
                        auxTextoEnCadena = Strings.Right(auxTextoEnCadena, auxTextoEnCadena.Length - 90)
                        auxADD = auxADD + 3
                    Else
                        auxTextoEnCadena = ""
                    End If
                    cont += 1
                End If
            Loop
            Dim extLineas As String
            Dim extLineas2 As String
            ' When the string fit in four lines, the totals go on the concept page. The seals,
            ' folio and payment data then go on a new page that has only the header and concept
            ' caption, with xl reset to 0.
            If cont2 = 0 Then
                yEncabezadoDeMontosLetras()
                yAnadirPagina()
                yAnadirEncDetalle()
                ' Resetting xl here affects only the positions written below, on the new page.
                xl = 0
            Else
                yTotales(cont2)
            End If


            'Fin Cadena Original
            'Inicio sello digital
            Try
                ' The seal is printed as its first 90 and its last 82 characters. For a
                ' 172-character seal, these two lines are exactly the whole value.
                extLineas = Strings.Left(xftd.selloCFD, 90)
                extLineas2 = Strings.Right(xftd.selloCFD, 82)
            Catch ex As Exception
                MsgBox("Error: " & ex.Message.ToString)
                extLineas = "#ERROR AL GENERAR EL SELLO DIGITAL"
                extLineas2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            End Try
            ' These lines share auxADD with the last original-string line, so they move with it.
            ' The SAT seal below is drawn 9 mm above this block.
            xo(xset2).AddMM(10, 211 + xl + auxADD + ya, New RepString(xs, "Sello Digital del CFDI:"))
            xo(xset2).AddMM(10, 214 + xl + auxADD + ya, New RepString(xs, extLineas))
            xo(xset2).AddMM(10, 217 + xl + auxADD + ya, New RepString(xs, extLineas2))
            Try
                extLineas = Strings.Left(xftd.selloSAT, 90)
                extLineas2 = Strings.Right(xftd.selloSAT, 82)
            Catch ex As Exception
                MsgBox("Error: " & ex.Message.ToString)
                extLineas = "#ERROR AL GENERAR EL SELLO DIGITAL"
                extLineas2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            End Try

            ' Same split as the CFDI seal: first 90 and last 82 characters. A failure in either
            ' Try prints the error text in both lines instead.
            xo(xset2).AddMM(10, 202 + xl + auxADD + ya, New RepString(xs, "Sello del SAT:"))
            xo(xset2).AddMM(10, 205 + xl + auxADD + ya, New RepString(xs, extLineas))
            xo(xset2).AddMM(10, 208 + xl + auxADD + ya, New RepString(xs, extLineas2))

            Dim xzFacturaOriginal As FileStream = Nothing
            ' The image file must exist beside the XML. A missing file throws here, and the outer
            ' catch then ends the method without saving the PDF.
            If LlevaFacturaOriginal = True Then
                Dim xxo As Long
                ' The image path is the XML path up to and including the last dot, plus "jpg". For
                ' example, C:\f\A1.xml becomes C:\f\A1.jpg. It has its own stream, apart from xz.
                xxo = InStrRev(xf, ".", , CompareMethod.Binary)
                Dim xXMLFacturaOriginal As String = Left(xf, xxo)
                xzFacturaOriginal = New FileStream(xXMLFacturaOriginal + "jpg", FileMode.Open)
                ' Placement depends on the layout: 265 + xl on the separate stamp page, or 163 +
                ' xl when the original string overflowed.
                If cont2 = 0 Then
                    xo(xset2).AddRightMM(196, 265 + xl, New RepImageMM(xzFacturaOriginal, 32, 32))
                Else
                    xo(xset2).AddRightMM(196, 163 + xl, New RepImageMM(xzFacturaOriginal, 32, 32))
                End If
            End If
            xo(xset2).AddMM(10, 220 + xl + auxADD + ya, New RepString(xs, "Folio Fiscal:"))
            xo(xset2).AddMM(10, 223 + xl + auxADD + ya, New RepString(xs, xftd.UUID.ToString))
            xo(xset2).AddMM(10, 227 + xl + auxADD + ya, New RepString(xs, "Forma de pago"))
            ' If either ID column is DBNull, only "Pago No Identificado" is printed, and the
            ' Moneda, Tipo de cambio and Importe columns are left out. Row 0 of ventafpago must
            ' exist.
            If IsDBNull(xdsds.Tables("ventafpago").Rows(0).Item("IDFormaPago")) = True Or IsDBNull(xdsds.Tables("ventafpago").Rows(0).Item("IDVentaFPago")) = True Then
                xo(xset2).AddMM(10, 230 + xl + auxADD + ya, New RepString(xs, "Pago No Identificado"))
            Else
                xo(xset2).AddMM(10, 230 + xl + auxADD + ya, New RepString(xs, xdsds.Tables("ventafpago").Rows(0).Item("FormaPago")))
                xo(xset2).AddMM(60, 227 + xl + auxADD + ya, New RepString(xs, "Moneda"))
                xo(xset2).AddMM(60, 230 + xl + auxADD + ya, New RepString(xs, If(IsDBNull(xdsds.Tables("ventafpago").Rows(0).Item("Moneda")) = True, "", xdsds.Tables("ventafpago").Rows(0).Item("Moneda"))))
                xo(xset2).AddMM(90, 227 + xl + auxADD + ya, New RepString(xs, "Tipo de cambio"))
                xo(xset2).AddMM(90, 230 + xl + auxADD + ya, New RepString(xs, If(IsDBNull(xdsds.Tables("ventafpago").Rows(0).Item("tipocambio")) = True, "", Strings.Format(xdsds.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))

                xo(xset2).AddMM(120, 227 + xl + auxADD + ya, New RepString(xs, "Importe"))
                xo(xset2).AddMM(120, 230 + xl + auxADD + ya, New RepString(xs, If(IsDBNull(xdsds.Tables("ventafpago").Rows(0).Item("importe")) = True, "", Strings.Format(xdsds.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
            End If

            Try
                Dim xo2 As Long
                xo2 = InStrRev(xf, ".", , CompareMethod.Binary)
                ' xf is permanently cut to end at its last dot. For example, C:\f\A1.xml becomes
                ' C:\f\A1. and the output is C:\f\A1.pdf.
                xf = Left(xf, xo2)
                If File.Exists(xf & "pdf") Then
                    File.Delete(xf & "pdf")
                End If
                ' Any existing PDF of that name is deleted first, then the report is saved there.
                ' The path is then passed to RT.ViewPDF.
                xp.Save(xf & "pdf")
                RT.ViewPDF(xf & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Finally
                ' Both image streams are closed only after saving, whether or not saving
                ' succeeded.
                If xz IsNot Nothing Then xz.Close()
                If xzFacturaOriginal IsNot Nothing Then xzFacturaOriginal.Close()
            End Try

        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Prints up to two concepts, starting at row xset, on the current page, and sets ya to 41 for
    ''' later blocks. A concept with a non-empty Descripcion2 takes both slots: ccont rises by 2 in
    ''' that pass. If the first concept on a page has one, it is the only concept on that page.
    ''' </summary>
    Public Sub yAnadirDetalle()
        xo(xset2).AddMM(10, 90, New RepString(xt, "Conceptos"))
        ya = 41

        ' The code column widens by one mm per character of the first printed row's code, and the
        ' later columns and the wrap width shift with it. For example, a code of length 5 moves
        ' Cant. to 35 and leaves 65 characters per description line.
        Dim xlong As Integer = Len(If(IsDBNull(xdsds.Tables("Conceptos").Rows(xset).Item("Codigo")) = True, "", xdsds.Tables("Conceptos").Rows(xset).Item("Codigo")))
        xo(xset2).AddMM(9, 160 + ya, New RepRectMM(xy, xx, 191, 69 + ya))

        xo(xset2).AddRightMM(20 + xlong, 95, New RepString(xs, "Cod."))
        xo(xset2).AddRightMM(30 + xlong, 95, New RepString(xs, "Cant."))
        xo(xset2).AddMM(35 + xlong, 95, New RepString(xs, "Descripción"))
        xo(xset2).AddRightMM(199, 95, New RepString(xs, "Importe"))
        xo(xset2).AddRightMM(180, 95, New RepString(xs, "P.U."))

        Dim ccont2 As Integer
        Dim ccont As Integer = 0
        Dim sino As Integer = 0
        ' ccont counts slots used. sino adds 3 mm per extra wrapped description line, and ccont2
        ' adds 3 mm per concept, so later rows sit below earlier ones.
        Do While ccont <= 1
            ' Stops early on the last row, when only one concept remains for this page.
            If xset = xn.Conceptos.Length Then Exit Do
            xo(xset2).AddRightMM(20 + xlong, 98 + sino + ccont2, New RepString(xs, If(IsDBNull(xdsds.Tables("Conceptos").Rows(xset).Item("Codigo")) = True, "", xdsds.Tables("Conceptos").Rows(xset).Item("Codigo"))))

            xo(xset2).AddRightMM(30 + xlong, 98 + sino + ccont2, New RepString(xs, xdsds.Tables("Conceptos").Rows(xset).Item("Cantidad")))

            xo(xset2).AddRightMM(180, 98 + sino + ccont2, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Conceptos").Rows(xset).Item("PrecioU")), "standard")))

            xo(xset2).AddRightMM(199, 98 + sino + ccont2, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Conceptos").Rows(xset).Item("Importe")), "standard")))

            Dim xcad As String = xdsds.Tables("Conceptos").Rows(xset).Item("Descripcion")
            ' Wraps the description at 70 - xlong characters. Each full chunk moves the next line
            ' down 3 mm, and the loop ends when a shorter chunk empties the text.
            Do While xcad <> ""
                Dim xcad2 As String = Strings.Left(xcad, (70 - xlong))
                xo(xset2).AddMM(35 + xlong, 98 + sino + ccont2, New RepString(xs, xcad2))

                ' A description of exactly 70 - xlong characters also adds 3 mm, then loops once
                ' more with the empty remainder, which stops the loop.
                If xcad.Length >= (70 - xlong) Then
                    xcad = Strings.Right(xcad, xcad.Length - 70 + xlong)
                    sino = sino + 3
                Else
                    xcad = ""
                End If
            Loop
            ' The second description starts 3 mm below the first one and wraps at the same width.
            ' Its concept also counts as an extra slot and 3 mm of spacing.
            If xdsds.Tables("Conceptos").Rows(xset).Item("Descripcion2").ToString <> "" Then
                sino = sino + 3
                Dim xcada As String = xdsds.Tables("Conceptos").Rows(xset).Item("Descripcion2")
                Do While xcada <> ""
                    Dim xcad2 As String = Strings.Left(xcada, (70 - xlong))
                    xo(xset2).AddMM(35 + xlong, 98 + sino + ccont2, New RepString(xs, xcad2))
                    If xcada.Length >= (70 - xlong) Then
                        xcada = Strings.Right(xcada, xcada.Length - 70 + xlong)
                        sino = sino + 3
                    Else
                        xcada = ""
                    End If
                Loop
                ccont2 = ccont2 + 3
                ccont = ccont + 1
            End If
            ' Moves the shared row cursor forward, which is what ends the page loop in
            ' yAplicacion.
            xset += 1
            ccont += 1
            ccont2 = ccont2 + 3
        Loop
    End Sub
    ''' <summary>
    ''' Draws the concept caption, a column header and a 10 mm frame on a page that has no concept
    ''' rows, and sets ya to 41 like yAnadirDetalle. The headers omit the Cod. column and use
    ''' unshifted positions.
    ''' </summary>
    Public Sub yAnadirEncDetalle()
        xo(xset2).AddMM(10, 90, New RepString(xt, "Conceptos"))
        ya = 41
        xo(xset2).AddMM(9, 60 + ya, New RepRectMM(xy, xx, 191, 10))
        xo(xset2).AddRightMM(20, 95, New RepString(xs, "Cant."))
        xo(xset2).AddMM(25, 95, New RepString(xs, "Descripción"))
        xo(xset2).AddRightMM(199, 95, New RepString(xs, "Importe"))
        xo(xset2).AddRightMM(180, 95, New RepString(xs, "P.U."))
    End Sub

    ''' <summary>
    ''' Draws the total-in-words box, the retention table and the discount, retentions, IEPS and
    ''' total lines below the concepts. Positions come from xl and ya. Unlike yTotales, it also
    ''' prints the final Total line.
    ''' </summary>
    Public Sub yEncabezadoDeMontosLetras()
        xo(xset2).AddMM(9, 169 + xl + ya, New RepString(xt, "Total en letra:"))
        xo(xset2).AddRightMM(200, 184 + xl + ya, New RepRectMM(xy, xx, 89, 24 + xl))
        xo(xset2).AddMM(9, 184 + xl + ya, New RepRectMM(xy, xx, 100, 14))

        Dim xd As String
        Dim xd2 As String
        ' Drops the last five characters of the total's text to get its integer part. For example,
        ' a value whose text is 1234.5600 gives 1234.
        Dim xTotalEntero As String = Strings.Left(xdsds.Tables("Venta").Rows(0).Item("Total").ToString, xdsds.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        ' The cents come from the last two characters of the "standard" format. For example,
        ' 1,234.56 gives "56", so the line ends "PESOS 56/100 M.N.".
        xd = xk.ack(Strings.Format(CDec(xTotalEntero), "############0")) & "PESOS " & Strings.Right(Strings.Format(xdsds.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."
        xd2 = Mid(xd, 60, xd.Length)
        xo(xset2).AddMM(10, 174 + xl + ya, New RepString(xs, Strings.Mid(xd, 1, 59)))
        xo(xset2).AddMM(10, 178 + xl + ya, New RepString(xs, xd2))
        xo(xset2).AddMM(10, 182 + xl + ya, New RepString(xs, "EFECTOS FISCALES AL PAGO"))
        If xn.formaDePago IsNot Nothing Then
            xo(xset2).AddMM(56, 182 + xl + ya, New RepString(xs, xn.formaDePago.ToString + "."))
        Else
            xo(xset2).AddMM(56, 182 + xl + ya, New RepString(xs, "Contado."))
        End If

        xo(xset2).AddRightMM(198, 166 + ya, New RepString(xs, "Total"))
        Dim auXY2 As Integer = 0
        Dim num2 As Double
        ' Each retention row is drawn 4 mm below the previous one, with its description cut to 30
        ' characters. The Estatal and Federal headers are drawn only when at least one row exists.
        For y = 0 To xdsds.Tables("Retenciones").Rows.Count - 1
            auXY2 = auXY2 + 4
            ' A bad value in this block skips the description, federal and estatal cells of the
            ' row only. The total cell has its own Try, so it can still print.
            Try
                xo(xset2).AddRightMM(180, 166 + ya, New RepString(xs, "Estatal"))
                xo(xset2).AddRightMM(162, 166 + ya, New RepString(xs, "Federal"))
                xTotalEntero = Strings.Left(xdsds.Tables("Retenciones").Rows(y).Item("descripcion").ToString, 30)
                xo(xset2).AddRightMM(148, 166 + auXY2 + ya, New RepString(xs, xTotalEntero))
                xo(xset2).AddRightMM(162, 166 + auXY2 + ya, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Retenciones").Rows(y).Item("federal")), "standard")))
                xo(xset2).AddRightMM(180, 166 + auXY2 + ya, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Retenciones").Rows(y).Item("estatal")), "standard")))

            Catch

            End Try
            Try
                xo(xset2).AddRightMM(198, 166 + auXY2 + ya, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Retenciones").Rows(y).Item("total")), "standard")))
            Catch

            End Try

        Next y
        'Descuentos
        Dim auXY2_desc As Integer = 166 + auXY2 + ya + 4
        Try
            ' The discount line appears only for a non-zero DescImporte. A DBNull or missing
            ' column lands in the empty catch, and the line is skipped.
            If xdsds.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "Desc.:"))
                auXY2_desc = auXY2_desc + 4
            End If
        Catch ex As Exception

        End Try


        num2 = 0
        If xn.Impuestos IsNot Nothing And xn.Impuestos.Traslados IsNot Nothing Then
            ' When the first transfer tax's enum value is 0, a 4 mm gap is added before the
            ' following lines.
            If CInt(xn.Impuestos.Traslados(0).impuesto) = 0 Then
                auXY2_desc = auXY2_desc + 4
            End If
            If xn.Impuestos.Traslados IsNot Nothing Then
                ' Adds up the importe of every IEPS transfer entry for the IEPS line below.
                For Each xm As ComprobanteImpuestosTraslado In xn.Impuestos.Traslados
                    If xm.impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        num2 = num2 + xm.importe
                    End If
                Next

            End If
        End If

        ' The retentions line needs both a non-zero total and a non-Nothing Retenciones list.
        If xn.Impuestos.totalImpuestosRetenidos <> 0 Then
            If xn.Impuestos.Retenciones IsNot Nothing Then
                xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "Retenciones:"))
                xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, Strings.Format(CDec(xn.Impuestos.totalImpuestosRetenidos), "standard")))
                auXY2_desc = auXY2_desc + 4
            End If
        End If

        If num2 > 0 Then
            xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "IEPS:"))
            xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, Strings.Format(CDec(num2), "standard")))
            auXY2_desc = auXY2_desc + 4
        End If

        xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "Total:"))
        xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, "$ " & Strings.Format(CDec(xdsds.Tables("Venta").Rows(0).Item("Total")), "standard")))

        ' The Total line is drawn three times, offset by 0.1 mm horizontally and then vertically,
        ' which makes it print heavier.
        xo(xset2).AddRightMM(178.1, auXY2_desc + 0, New RepString(xs, "Total:"))
        xo(xset2).AddRightMM(199.1, auXY2_desc + 0, New RepString(xs, "$ " & Strings.Format(CDec(xdsds.Tables("Venta").Rows(0).Item("Total")), "standard")))

        xo(xset2).AddRightMM(178, auXY2_desc + 0.1, New RepString(xs, "Total:"))
        xo(xset2).AddRightMM(199, auXY2_desc + 0.1, New RepString(xs, "$ " & Strings.Format(CDec(xdsds.Tables("Venta").Rows(0).Item("Total")), "standard")))
    End Sub
    ''' <summary>
    ''' Same content as yEncabezadoDeMontosLetras, with every y value except the box heights moved
    ''' up by d mm. yAplicacion passes 100 when the original string overflowed. Here the retention
    ''' descriptions are cut to 17 characters, the column headers are always drawn, and no final
    ''' Total line is printed.
    ''' </summary>
    Public Sub yTotales(ByVal d As Integer)
        xo(xset2).AddMM(9, 169 + xl - d + ya, New RepString(xt, "Total en letra:"))
        xo(xset2).AddRightMM(200, 184 + xl - d + ya, New RepRectMM(xy, xx, 89, 24 + xl))
        xo(xset2).AddMM(9, 184 + xl - d + ya, New RepRectMM(xy, xx, 100, 14))

        Dim xd As String
        Dim xd2 As String
        Dim xTotalEntero As String = Strings.Left(xdsds.Tables("Venta").Rows(0).Item("Total").ToString, xdsds.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        xd = xk.ack(Strings.Format(CDec(xTotalEntero), "############0")) & "PESOS " & Strings.Right(Strings.Format(xdsds.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."
        xd2 = Mid(xd, 60, xd.Length)
        xo(xset2).AddMM(10, 174 + xl - d + ya, New RepString(xs, Strings.Mid(xd, 1, 59)))
        xo(xset2).AddMM(10, 178 + xl - d + ya, New RepString(xs, xd2))
        xo(xset2).AddMM(10, 182 + xl - d + ya, New RepString(xs, "EFECTOS FISCALES AL PAGO"))
        If xn.formaDePago IsNot Nothing Then
            xo(xset2).AddMM(56, 182 + xl - d + ya, New RepString(xs, xn.formaDePago.ToString + "."))
        Else
            xo(xset2).AddMM(56, 182 + xl - d + ya, New RepString(xs, "Contado."))
        End If
        ' The Total, Estatal and Federal headers are drawn here even when the Retenciones table
        ' has no rows.
        xo(xset2).AddRightMM(198, 166 - d + ya, New RepString(xs, "Total"))
        xo(xset2).AddRightMM(180, 166 - d + ya, New RepString(xs, "Estatal"))
        xo(xset2).AddRightMM(162, 166 - d + ya, New RepString(xs, "Federal"))
        Dim auXY2 As Integer = 0
        Dim num2 As Double
        For y = 0 To xdsds.Tables("Retenciones").Rows.Count - 1
            auXY2 = auXY2 + 4
            Try
                xTotalEntero = Strings.Left(xdsds.Tables("Retenciones").Rows(y).Item("descripcion").ToString, 17)
                xo(xset2).AddRightMM(148, 166 - d + auXY2 + ya, New RepString(xs, xTotalEntero))
                xo(xset2).AddRightMM(162, 166 - d + auXY2 + ya, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Retenciones").Rows(y).Item("federal")), "standard")))
                xo(xset2).AddRightMM(180, 166 - d + auXY2 + ya, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Retenciones").Rows(y).Item("estatal")), "standard")))
            Catch

            End Try
            Try
                xo(xset2).AddRightMM(198, 166 - d + auXY2 + ya, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Retenciones").Rows(y).Item("total")), "standard")))
            Catch

            End Try

        Next y

        'Descuentos
        Dim auXY2_desc As Integer = 166 - d + auXY2 + ya + 4
        Try
            If xdsds.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, Strings.Format(CDec(xdsds.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "Desc.:"))
                auXY2_desc = auXY2_desc + 4
            End If
        Catch ex As Exception

        End Try


        num2 = 0
        If xn.Impuestos IsNot Nothing And xn.Impuestos.Traslados IsNot Nothing Then
            If CInt(xn.Impuestos.Traslados(0).impuesto) = 0 Then
                auXY2_desc = auXY2_desc + 4
            End If
            If xn.Impuestos.Traslados IsNot Nothing Then
                For Each xm As ComprobanteImpuestosTraslado In xn.Impuestos.Traslados
                    If xm.impuesto = ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        num2 = num2 + xm.importe
                    End If
                Next

            End If
        End If

        If xn.Impuestos.totalImpuestosRetenidos <> 0 Then
            If xn.Impuestos.Retenciones IsNot Nothing Then
                xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "Retenciones:"))
                xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, Strings.Format(CDec(xn.Impuestos.totalImpuestosRetenidos), "standard")))
                auXY2_desc = auXY2_desc + 4
            End If
        End If

        If num2 > 0 Then
            xo(xset2).AddRightMM(178, auXY2_desc + 0, New RepString(xs, "IEPS:"))
            xo(xset2).AddRightMM(199, auXY2_desc + 0, New RepString(xs, Strings.Format(CDec(num2), "standard")))
            auXY2_desc = auXY2_desc + 4
        End If

    End Sub

    ''' <summary>
    ''' Opens the next page and draws the full header on it: serie, folio, original-invoice
    ''' references, certificate number, page number, logo, issuer, place of issue, dates, payment
    ''' condition and recipient. Every other drawing method writes to the page created here.
    ''' </summary>
    Public Sub yAnadirPagina()
        ' The page is created after incrementing the index, so the first page is xo(1). Calls
        ' beyond the array size set in yAplicacion would be out of range.
        xset2 = xset2 + 1
        xo(xset2) = New Page(xp)
        Dim xMonedaPalabras As New StringBuilder("")
        xo(xset2).AddRightMM(95, 12, New RepString(xt, "Serie"))
        xo(xset2).AddRightMM(95, 16, New RepString(xs, xn.serie))
        xo(xset2).AddRightMM(103, 12, New RepString(xt, "Folio"))
        xo(xset2).AddRightMM(103, 16, New RepString(xs, xn.folio))

        ' The "Serie Original" and "Folio Original" labels are always drawn. Their values appear
        ' only when the FacturaOriginal table has a row with non-null, non-empty Serie or NoDoc. A
        ' missing table just ends this block.
        Try
            xo(xset2).AddRightMM(125, 12, New RepString(xt, "Serie Original"))
            xo(xset2).AddRightMM(145, 12, New RepString(xt, "Folio Original"))
            If xdsds.Tables("FacturaOriginal").Rows.Count > 0 Then
                If IsDBNull(xdsds.Tables("FacturaOriginal").Rows(0).Item("Serie")) = False Then
                    If xdsds.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                        xo(xset2).AddRightMM(125, 16, New RepString(xs, xdsds.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString))
                    End If
                End If
                If IsDBNull(xdsds.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) = False Then
                    If xdsds.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                        xo(xset2).AddRightMM(145, 16, New RepString(xs, xdsds.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString))
                    End If
                End If

            End If
        Catch
        End Try

        xo(xset2).AddRightMM(200, 12, New RepString(xt, "No. de Serie del Certificado:"))
        xo(xset2).AddRightMM(200, 16, New RepString(xs, xn.noCertificado))
        xo(xset2).AddMM(10, 12, New RepString(xt, "COMPROBANTE FISCAL DIGITAL"))
        xo(xset2).AddMM(10, 16, New RepString(xr, "Este documento es una representación impresa de un CFDI"))

        xo(xset2).AddMM(10, 21, New RepString(xt, "EMISOR"))
        xo(xset2).AddMM(100, 21, New RepString(xt, "LUGAR DE EXPEDICION"))
        xo(xset2).AddMM(9, 55, New RepRectMM(xy, xx, 155, 33))
        xo(xset2).AddMM(165, 30, New RepRectMM(xy, xx, 35, 8))

        xo(xset2).AddMM(166, 21, New RepString(xt, "Fecha de Expedición"))

        ' Numbered from xset2, so the page index doubles as the printed page number. N is the
        ' estimate from yAplicacion, which can differ from the number of pages actually drawn.
        xo(xset2).AddRightMM(164, 21, New RepString(xv, "Pág. " & xset2.ToString & " de " & xNumAdicional.ToString & "."))
        'imagen

        If xz IsNot Nothing Then
            ' Every page uses the same logo stream xz.
            xo(xset2).AddMM(10, 37, New RepImageMM(xz, 14, 14))
        End If

        ' Each address part has its own Try. A Nothing part throws on ToString and is replaced by
        ' an empty string, or by "." for the outside number. The other parts still print.
        Try
            xMonedaPalabras.Append(xn.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(" No. " + xn.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch
            xMonedaPalabras.Append(".")
        End Try
        Try
            xMonedaPalabras.Append(" Interior " + xn.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(" Col. " + xn.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(" C.P. " + xn.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try


        xo(xset2).AddMM(100, 25, New RepString(xv, xMonedaPalabras.ToString))

        xMonedaPalabras = New StringBuilder("")

        Try
            xMonedaPalabras.Append(xn.Emisor.ExpedidoEn.localidad.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Mpio.: " + xn.Emisor.ExpedidoEn.municipio.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Edo.: " + xn.Emisor.ExpedidoEn.estado.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(xn.Emisor.ExpedidoEn.pais.ToString)
        Catch
            xMonedaPalabras.Append("")
        End Try

        xo(xset2).AddMM(100, 27, New RepString(xv, xMonedaPalabras.ToString))

        xo(xset2).AddMM(25, 27, New RepString(xr, xn.Emisor.nombre.ToString))

        xo(xset2).AddMM(25, 33, New RepString(xr, xn.Emisor.rfc.ToString))


        xMonedaPalabras = New StringBuilder("")

        ' The street of the fiscal address is not wrapped in a Try, so a missing value ends the
        ' header and the exception reaches the caller.
        xMonedaPalabras.Append(xn.Emisor.DomicilioFiscal.calle.ToString)
        Try
            xMonedaPalabras.Append(" No. " + xn.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception
            xMonedaPalabras.Append(".")
        End Try
        Try
            xMonedaPalabras.Append(" Interior " + xn.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(" Col. " + xn.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(" C.P. " + xn.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        xo(xset2).AddMM(10, 42, New RepString(xs, xMonedaPalabras.ToString))

        xMonedaPalabras = New StringBuilder("")
        Try
            xMonedaPalabras.Append(xn.Emisor.DomicilioFiscal.localidad.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Mpio.: " + xn.Emisor.DomicilioFiscal.municipio.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Edo.: " + xn.Emisor.DomicilioFiscal.estado.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(xn.Emisor.DomicilioFiscal.pais.ToString)
        Catch
            xMonedaPalabras.Append("")
        End Try
        xo(xset2).AddMM(10, 46, New RepString(xs, xMonedaPalabras.ToString))
        ' The issue date and the stamp date are both printed as yyyy-MM-dd HH:mm:ss, centred in
        ' their framed boxes at x = 182.5.
        xo(xset2).AddCB_MM(182.5, 27, New RepString(xs, Strings.Format(xn.fecha, "yyyy-MM-dd") & " " & Strings.Format(xn.fecha, "HH:mm:ss")))

        xo(xset2).AddMM(166, 34, New RepString(xt, "Fecha de Certificación"))
        xo(xset2).AddMM(165, 43, New RepRectMM(xy, xx, 35, 8))

        Dim xstr2 As String = Strings.Format(xftd.FechaTimbrado, "yyyy-MM-dd") & " " & Strings.Format(xftd.FechaTimbrado, "HH:mm:ss")
        xo(xset2).AddCB_MM(182.5, 40, New RepString(xs, xstr2))

        xo(xset2).AddMM(166, 46, New RepString(xt, "No. Serie Certificado SAT"))
        xo(xset2).AddMM(165, 55, New RepRectMM(xy, xx, 35, 8))
        xo(xset2).AddCB_MM(182.5, 52, New RepString(xs, xftd.noCertificadoSAT.ToString))
        Try
            ' A DBNull condition or the code "C" prints "Contado.", and any other value prints
            ' "Credito.". A failure leaves the field blank.
            If IsDBNull(xdsds.Tables("Venta").Rows(0).Item("CondPago")) Then
                xo(xset2).AddRightMM(163.5, 54, New RepString(xs, "Contado."))
            Else
                If xdsds.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                    xo(xset2).AddRightMM(163.5, 54, New RepString(xs, "Contado."))
                Else
                    xo(xset2).AddRightMM(163.5, 54, New RepString(xs, "Credito."))

                End If
            End If
        Catch ex As Exception

        End Try

        xo(xset2).AddMM(10, 60, New RepString(xt, "RECEPTOR"))
        xo(xset2).AddMM(9, 85, New RepRectMM(xy, xx, 191, 23))
        xo(xset2).AddMM(10, 66, New RepString(xs, Mid(xn.Receptor.nombre.ToString, 1, 105)))
        xo(xset2).AddMM(10, 69, New RepString(xs, Mid(xn.Receptor.nombre.ToString, 106, xn.Receptor.nombre.ToString.Length)))
        xo(xset2).AddMM(10, 72, New RepString(xs, xn.Receptor.rfc.ToString))
        xMonedaPalabras = New StringBuilder("")

        ' The recipient address follows the same per-part Try pattern as the issuer's, but each
        ' part carries its own trailing space instead of a leading one.
        Try
            xMonedaPalabras.Append(xn.Receptor.Domicilio.calle.ToString & " ")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("No. " + xn.Receptor.Domicilio.noExterior.ToString & ". ")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Interior " + xn.Receptor.Domicilio.noInterior.ToString & ". ")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Col. " + xn.Receptor.Domicilio.colonia.ToString & ". ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("C.P. " + xn.Receptor.Domicilio.codigoPostal.ToString & ".")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        xo(xset2).AddMM(10, 75, New RepString(xs, xMonedaPalabras.ToString))

        xMonedaPalabras = New StringBuilder("")

        Try
            xMonedaPalabras.Append(xn.Receptor.Domicilio.localidad.ToString + ", ")
        Catch ex As Exception
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Mpio.: " + xn.Receptor.Domicilio.municipio.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append("Edo.: " + xn.Receptor.Domicilio.estado.ToString + ", ")
        Catch
            xMonedaPalabras.Append("")
        End Try
        Try
            xMonedaPalabras.Append(xn.Receptor.Domicilio.pais.ToString)
        Catch
            xMonedaPalabras.Append("")
        End Try

        xo(xset2).AddMM(10, 78, New RepString(xs, xMonedaPalabras.ToString))

    End Sub


End Module
End Namespace
