' Renders a CFD invoice as a PDF. GeneratePdf stores the XML path, the original string and a
' DataSet, then calls BuildPdf. BuildPdf deserializes the XML into comprobante, opens a logo and
' counts the pages. It then alternates NewPage and WriteConcepts until every concept row is
' placed, and WriteConcepts calls WriteTotals once the last concept is written. Concept lines and
' totals come from the DataSet tables Conceptos, Venta and Sistema, while the header, taxes and
' seal come from comprobante. The methods share module-level state (report, pages, pageIndex,
' conceptIndex, offsetY and logoStream), so they depend on this call order.
Imports System.Xml
Imports Root.Reports
Imports System.Xml.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports Chilkat
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO

Namespace XMLGenerador

    Friend Module CfdPdf
        ''' <summary>
        ''' GeneratePdf opens this reader and BuildPdf consumes it, closing it in its Finally block
        ''' whether or not deserialization succeeds.
        ''' </summary>
        Friend xmlReader As StreamReader
        Dim xmlPath As String
        Friend outputText As String
        Dim commandLine As String = System.Environment.CommandLine
        ''' <summary>
        ''' GeneratePdf appends to this builder and BuildPdf prints its whole content as the cadena
        ''' original on the last page.
        ''' </summary>
        Friend originalString As New Text.StringBuilder("")
        Dim amountInWords As New Letras
        Public comprobante As New cfdv22.Comprobante
        ''' <summary>
        ''' BuildPdf resizes this array once the page count is known. NewPage fills it from index 1
        ''' upward, so slot 0 never holds a page.
        ''' </summary>
        Dim pages(0) As Page
        ''' <summary>
        ''' Every page, font, pen and brush below is bound to this single report, which BuildPdf
        ''' finally passes to RT.ViewPDF.
        ''' </summary>
        Dim report As Report = New Report(New PdfFormatter)
        Dim fontDef As New FontDef(report, FontDef.StandardFont.Helvetica)
        Dim fontNormal As FontProp = New FontPropMM(fontDef, 2, Color.Black)
        Dim fontText As FontProp = New FontPropMM(fontDef, 2, Color.Black)
        Dim fontTitle As FontProp = New FontPropMM(fontDef, 2, Color.DarkBlue)
        Dim fontRed As FontProp = New FontPropMM(fontDef, 2, Color.Red)
        Dim fontSmall As FontProp = New FontPropMM(fontDef, 1, Color.Black)
        Dim fontMedium As FontProp = New FontPropMM(fontDef, 1.5, Color.Black)
        Dim whiteBrush As New BrushProp(report, Color.White)
        Dim grayPen As New PenProp(report, 0.2, Color.Gray)
        Friend resultText As String
        Dim logoStream As FileStream
        ''' <summary>
        ''' WriteConcepts sets this to 41. BuildPdf and WriteTotals add it to their vertical
        ''' positions so the totals and seal sit below the concept box.
        ''' </summary>
        Dim offsetY As Integer
        ''' <summary>
        ''' Index of the next concept to print. It carries progress across successive WriteConcepts
        ''' calls, so each new page resumes where the previous one stopped.
        ''' </summary>
        Dim conceptIndex As Integer = 0
        Dim pageIndex As Integer = 0
        Dim pageCount As Integer
        ''' <summary>
        ''' The DataSet supplied to GeneratePdf. It must contain the tables Conceptos, Venta and
        ''' Sistema, which are read by row and column name.
        ''' </summary>
        Dim data As DataSet
        Friend resultCode As Integer

        ''' <summary>
        ''' If opening the reader fails, the error is shown but BuildPdf still runs. Deserializing
        ''' from a reader that was never opened then fails, and BuildPdf reports that and returns
        ''' early.
        ''' </summary>
        Sub GeneratePdf(xmlFile As String, original As String, dataSet As DataSet)
            Try
                xmlPath = xmlFile
                originalString.Append(original)
                xmlReader = New StreamReader(xmlPath)
                data = dataSet
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            BuildPdf()
        End Sub

        ''' <summary>
        ''' Does the setup that NewPage and WriteConcepts need: the comprobante, logoStream,
        ''' pageCount and the pages array. It then drives the page loop and writes the seal block
        ''' onto whichever page is current at the end.
        ''' </summary>
        Sub BuildPdf()
            Dim serializer As New XmlSerializer(comprobante.GetType)

            Try
                ' A parse failure exits before any page is created, so no PDF is written.
                comprobante = serializer.Deserialize(xmlReader)
            Catch ex As Exception
                MsgBox(ex.ToString)
                Exit Sub
            Finally
                If xmlReader IsNot Nothing Then xmlReader.Close()
            End Try
            Dim c As String = My.Application.Info.DirectoryPath.ToString
            Try
                ' Logo lookup order: logo.jpg in the application folder, then logo.jpg in the
                ' parent folder, then logo.bmp in the parent folder. Either parent file is copied
                ' into the application folder as logo.jpg before it is opened.
                If File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                    logoStream = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                Else
                    ' Keeps everything up to and including the last backslash. For example,
                    ' "C:\App\bin" becomes "C:\App\".
                    c = Mid(c, 1, InStrRev(c, "\"))
                    If File.Exists(c & "\logo.jpg") Then
                        File.Copy(c & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                        ' Busy-waits until the copied file is visible before opening it.
                        Do
                        Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                        logoStream = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                    Else
                        File.Copy(c & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                        Do
                        Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                        logoStream = New FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                    End If

                End If

            Catch ex As Exception
                ' Reached when none of the three files exists, because File.Copy then throws.
                ' logoStream stays Nothing, and NewPage draws pages without an image.
                MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            End Try
            Try


                ' The count follows the row rule of WriteConcepts: a page takes concepts until more
                ' than 30 rows are used, and a concept with Descripcion2 uses two rows.
                pageCount = 0
                ' Starting above 30 makes the first concept open page 1. For example, 31 one-row
                ' concepts fit on one page with rowTotal ending at 31, and a 32nd concept starts
                ' page 2.
                Dim rowTotal As Integer = 31
                For k As Integer = 0 To comprobante.Conceptos.Length - 1
                    If rowTotal > 30 Then
                        pageCount = pageCount + 1
                        rowTotal = 0
                    End If
                    If data.Tables("Conceptos").Rows(k).Item("Descripcion2").ToString <> "" Then rowTotal = rowTotal + 1
                    rowTotal = rowTotal + 1
                Next
                ' Sized to pageCount+1 because NewPage stores pages starting at index 1.
                ReDim pages(0 To pageCount + 1)

                ' The loop ends when conceptIndex equals the DataSet row count, but WriteConcepts
                ' stops at comprobante.Conceptos.Length, so both counts must agree. With zero
                ' concepts no page is created, and the write to pages(0) below throws into the
                ' outer Catch.
                Do Until conceptIndex = data.Tables("Conceptos").Rows.Count
                    'Definiendo las propiedades de la nueva hoja 
                    NewPage()
                    'Primera Sección
                    WriteConcepts()
                Loop

                ' offsetY is 41 by now, so the label sits at 236 mm on the last page, below the
                ' concept box.
                CType(pages(pageIndex), StaticContainer).AddMM(10, 195 + offsetY, New RepString(fontText, "Cadena Original"))
                Dim lineOffset As Integer
                Dim pending As String = originalString.ToString
                lineOffset = 0
                Do Until pending = ""
                    Dim line As String
                    ' The cadena original is cut into 110-character lines spaced 3 mm apart. For a
                    ' 250-character string the lines hold 110, 110 and 30 characters, and
                    ' lineOffset ends at 6.
                    line = Left(pending, 110)
                    CType(pages(pageIndex), StaticContainer).AddMM(10, 198 + lineOffset + offsetY, New RepString(fontText, line))
                    ' When the remaining text is exactly 110 characters, pending becomes empty but
                    ' lineOffset still grows by 3, which leaves an extra gap before the seal.
                    If pending.Length >= 110 Then
                        pending = Right(pending, pending.Length - 110)
                        lineOffset += 3
                    Else
                        pending = ""

                    End If

                Loop

                Dim selloPart1, selloPart2 As String

                Try
                    ' The seal is printed as its first 100 and last 72 characters. A 172-character
                    ' seal splits exactly; a longer one loses its middle, and a shorter one
                    ' repeats characters. A missing sello throws here, and the error text is
                    ' printed instead.
                    selloPart1 = Left(comprobante.sello.ToString, 100)
                    selloPart2 = Right(comprobante.sello.ToString, 72)
                Catch ex As Exception
                    MsgBox("Error: " & ex.Message.ToString)
                    selloPart1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
                    selloPart2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
                End Try

                ' Positioned from lineOffset, so the seal always follows the last cadena line by
                ' at least 4 mm.
                CType(pages(pageIndex), StaticContainer).AddMM(10, 202 + lineOffset + offsetY, New RepString(fontText, "Sello Digital:"))
                CType(pages(pageIndex), StaticContainer).AddMM(10, 205 + lineOffset + offsetY, New RepString(fontText, selloPart1))
                CType(pages(pageIndex), StaticContainer).AddMM(10, 208 + lineOffset + offsetY, New RepString(fontText, selloPart2))



                'Visualiza el documento
                Try
                    Dim dotPos As Long

                    ' Keeps the path up to and including its last dot, so "C:\f\a.xml" becomes
                    ' "C:\f\a." and the output goes to "C:\f\a.pdf". Any existing file with that
                    ' name is deleted first.
                    dotPos = InStrRev(xmlPath, ".")
                    xmlPath = Left(xmlPath, CInt(dotPos))
                    If File.Exists(xmlPath & "pdf") Then File.Delete(xmlPath & "pdf")
                    RT.ViewPDF(report, xmlPath & "pdf")
                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try

                'Aquí acaba el try del principal
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                ' The logo stream stays open while every page is built, because each page adds an
                ' image from the same stream.
                If logoStream IsNot Nothing Then
                    logoStream.Close()
                    logoStream = Nothing
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Fills the current page with up to 31 table rows, starting at conceptIndex. It follows
        ''' the same row rule that BuildPdf's page count uses, so the two agree on where pages
        ''' break. On the final page it also calls WriteTotals.
        ''' </summary>
        Sub WriteConcepts()
            CType(pages(pageIndex), StaticContainer).AddMM(10, 90, New RepString(fontTitle, "Conceptos"))
            offsetY = 41
            ' The box's position and height both include offsetY, so changing offsetY moves the
            ' box's lower part together with the totals and seal.
            CType(pages(pageIndex), StaticContainer).AddMM(9, 160 + offsetY, New RepRectMM(grayPen, whiteBrush, 191, 69 + offsetY))

            CType(pages(pageIndex), StaticContainer).AddRightMM(20, 95, New RepString(fontText, "Cant."))
            CType(pages(pageIndex), StaticContainer).AddMM(25, 95, New RepString(fontText, "Descripción"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(199, 95, New RepString(fontText, "Importe"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(180, 95, New RepString(fontText, "P.U."))
            Dim rowOffset As Integer
            Dim rowCount As Integer = 0
            ' The limit is checked before each concept is placed, so a two-row concept that starts
            ' at row 30 ends the page at 32 rows.
            Do Until ((rowCount > 30) Or (conceptIndex = comprobante.Conceptos.Length))

                CType(pages(pageIndex), StaticContainer).AddRightMM(20, 98 + rowOffset, New RepString(fontText, data.Tables("Conceptos").Rows(conceptIndex).Item("Cantidad")))
                CType(pages(pageIndex), StaticContainer).AddMM(25, 98 + rowOffset, New RepString(fontText, data.Tables("Conceptos").Rows(conceptIndex).Item("Descripcion")))
                CType(pages(pageIndex), StaticContainer).AddRightMM(180, 98 + rowOffset, New RepString(fontText, Format(CDec(data.Tables("Conceptos").Rows(conceptIndex).Item("PrecioU")), "standard")))
                CType(pages(pageIndex), StaticContainer).AddRightMM(199, 98 + rowOffset, New RepString(fontText, Format(CDec(data.Tables("Conceptos").Rows(conceptIndex).Item("Importe")), "standard")))
                ' A second description prints 2.5 mm below the first line and adds one row and 3
                ' mm, which keeps rowOffset and rowCount in step with BuildPdf's count.
                If data.Tables("Conceptos").Rows(conceptIndex).Item("Descripcion2").ToString <> "" Then
                    CType(pages(pageIndex), StaticContainer).AddMM(25, 100.5 + rowOffset, New RepString(fontText, data.Tables("Conceptos").Rows(conceptIndex).Item("Descripcion2")))
                    rowOffset = rowOffset + 3
                    rowCount = rowCount + 1
                End If
                conceptIndex = conceptIndex + 1
                rowCount = rowCount + 1
                rowOffset = rowOffset + 3
            Loop
            ' Totals are written only on the page where the last concept is placed.
            If conceptIndex >= comprobante.Conceptos.Length Then
                WriteTotals()
            End If

        End Sub 'Fin de la propiedad que se manda a la segunda hoja 

        ''' <summary>
        ''' Draws the amount in words, the payment method and the right-hand column of totals. Each
        ''' column line sits 4 mm below the previous one, starting at y = 211 mm, which is 166+41+4.
        ''' </summary>
        Sub WriteTotals()
            CType(pages(pageIndex), StaticContainer).AddMM(9, 169 + offsetY, New RepString(fontTitle, "Total en letra:"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(200, 184 + offsetY, New RepRectMM(grayPen, whiteBrush, 40, 24))


            CType(pages(pageIndex), StaticContainer).AddMM(9, 184 + offsetY, New RepRectMM(grayPen, whiteBrush, 149, 14))
            ' Drops the last five characters of Total's text form. A value rendered as 1234.5600
            ' gives 1234, which becomes the integer part passed to amountInWords.ack.
            Dim totalInteger As String = Left(data.Tables("Venta").Rows(0).Item("Total").ToString, data.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
            ' Cents are the last two digits of the "standard" format. For 1234.56, "1,234.56"
            ' gives "56/100 M.N.".
            CType(pages(pageIndex), StaticContainer).AddMM(10, 174 + offsetY, New RepString(fontText, amountInWords.ack(Format(CDec(totalInteger), "############0")) & "PESOS " & Right(Format((data.Tables("Venta").Rows(0).Item("Total")), "standard"), 2) & "/100 M.N."))
            CType(pages(pageIndex), StaticContainer).AddMM(10, 182 + offsetY, New RepString(fontText, "Efectos Fiscales al Pago. " & comprobante.formaDePago.ToString))
            CType(pages(pageIndex), StaticContainer).AddRightMM(178, 166 + offsetY, New RepString(fontText, "SubTotal:"))
            ' The subtotal shown is the sum of ImporteConIVA and ImporteSinIVA from the Venta row,
            ' not a value read from comprobante.
            CType(pages(pageIndex), StaticContainer).AddRightMM(199, 166 + offsetY, New RepString(fontText, Format(CDec(data.Tables("Venta").Rows(0).Item("ImporteConIVA")) + CDec(data.Tables("Venta").Rows(0).Item("ImporteSinIVA")), "standard")))
            Dim y As Integer = 166 + offsetY + 4
            Try

                ' A DescImporte that cannot be compared with 0 raises an exception, which the
                ' empty Catch swallows, so no discount line is printed and y does not advance.
                If data.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0 Then
                    CType(pages(pageIndex), StaticContainer).AddRightMM(199, y, New RepString(fontText, Format(CDec(data.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                    CType(pages(pageIndex), StaticContainer).AddRightMM(178, y, New RepString(fontText, "Desc.:"))
                    y += 4
                End If

            Catch ex As Exception
            End Try
            Dim ieps As Double = 0
            If (comprobante.Impuestos IsNot Nothing) And (comprobante.Impuestos.Traslados IsNot Nothing) Then
                ' Only the first traslado is tested. When its impuesto value is 0, its amount is
                ' printed under the label IVA.
                If comprobante.Impuestos.Traslados(0).impuesto = 0 Then
                    CType(pages(pageIndex), StaticContainer).AddRightMM(178, y, New RepString(fontText, "IVA:"))
                    CType(pages(pageIndex), StaticContainer).AddRightMM(199, y, New RepString(fontText, Format(CDec(comprobante.Impuestos.Traslados(0).importe), "standard")))
                    y = y + 4
                End If
                If comprobante.Impuestos.Traslados IsNot Nothing Then
                    ' Each IEPS traslado takes its label from the Sistema row's next column,
                    ' starting at Imp2Nombre. Two IEPS entries therefore read Imp2Nombre and then
                    ' Imp3Nombre.
                    Dim j As Integer = 2
                    For Each i As cfdv22.ComprobanteImpuestosTraslado In comprobante.Impuestos.Traslados
                        If i.impuesto = cfdv22.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                            ieps = CDbl(i.importe)
                            Dim nm As String = data.Tables("Sistema").Rows(0).Item("Imp" & j & "Nombre").ToString
                            CType(pages(pageIndex), StaticContainer).AddRightMM(178, y, New RepString(fontText, nm))
                            CType(pages(pageIndex), StaticContainer).AddRightMM(199, y, New RepString(fontText, Format(CDec(ieps), "standard")))
                            y = y + 4
                            j += 1
                        End If
                    Next
                End If

            End If


            ' A retention line is added only when the total of retained taxes is nonzero.
            If CDbl(comprobante.Impuestos.totalImpuestosRetenidos) <> 0 Then
                CType(pages(pageIndex), StaticContainer).AddRightMM(178, y, New RepString(fontText, "Retenciones:"))
                CType(pages(pageIndex), StaticContainer).AddRightMM(199, y, New RepString(fontText, Format(CDec(comprobante.Impuestos.totalImpuestosRetenidos), "standard")))
                y = y + 4
            End If
            CType(pages(pageIndex), StaticContainer).AddRightMM(178, y, New RepString(fontText, "Total:"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(199, y, New RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0).Item("Total")), "standard")))
            CType(pages(pageIndex), StaticContainer).AddRightMM(178.1, y, New RepString(fontText, "Total:"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(199.1, y, New RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0).Item("Total")), "standard")))
            CType(pages(pageIndex), StaticContainer).AddRightMM(178, y + 0.1, New RepString(fontText, "Total:"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(199, y + 0.1, New RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0).Item("Total")), "standard")))
        End Sub 'Fin de la propiedad que se manda a la tercera hoja ó segunda
        ''' <summary>
        ''' Advances pageIndex, creates that page and draws the header: certificate number, issuer,
        ''' place of issue, folio, date, approval data and receiver. The page number uses the
        ''' pageCount that BuildPdf computed beforehand.
        ''' </summary>
        Sub NewPage()
            pageIndex = pageIndex + 1
            pages(pageIndex) = New Page(report)
            Dim text As New Text.StringBuilder("")
            'Cabecera
            CType(pages(pageIndex), StaticContainer).AddRightMM(200, 12, New RepString(fontTitle, "No. de certificado de sello digital:"))
            CType(pages(pageIndex), StaticContainer).AddRightMM(200, 16, New RepString(fontText, comprobante.noCertificado.ToString))
            CType(pages(pageIndex), StaticContainer).AddMM(10, 12, New RepString(fontTitle, "COMPROBANTE FISCAL DIGITAL"))
            CType(pages(pageIndex), StaticContainer).AddMM(10, 16, New RepString(fontNormal, "Este documento es una representación impresa de un CFD"))
            CType(pages(pageIndex), StaticContainer).AddMM(10, 21, New RepString(fontTitle, "EMISOR"))
            CType(pages(pageIndex), StaticContainer).AddMM(100, 21, New RepString(fontTitle, "LUGAR DE EXPEDICION"))
            'Recuadros 
            CType(pages(pageIndex), StaticContainer).AddMM(9, 55, New RepRectMM(grayPen, whiteBrush, 155, 33))
            CType(pages(pageIndex), StaticContainer).AddMM(165, 30, New RepRectMM(grayPen, whiteBrush, 35, 8))
            CType(pages(pageIndex), StaticContainer).AddMM(166, 21, New RepString(fontTitle, "FOLIO"))
            ' Prints as "Pág. 2 de 3." for the second of three pages.
            CType(pages(pageIndex), StaticContainer).AddRightMM(164, 21, New RepString(fontSmall, "Pág. " & pageIndex.ToString & " de " & pageCount.ToString & "."))
            ' Adds the same logo stream to every page when BuildPdf managed to open it.
            If (logoStream IsNot Nothing) Then CType(pages(pageIndex), StaticContainer).AddMM(10, 37, New RepImageMM(logoStream, 14, 14))

            'Datos

            Try
                ' Each address part has its own Try, so a missing element (ToString on Nothing
                ' throws) simply leaves that part out. A missing outside number instead appends a
                ' lone ".".
                text.Append(comprobante.Emisor.ExpedidoEn.calle.ToString)
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(" No. " & comprobante.Emisor.ExpedidoEn.noExterior.ToString & ".")
            Catch ex As Exception
                text.Append(".")
            End Try
            Try
                text.Append(" Interior " & comprobante.Emisor.ExpedidoEn.noInterior.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(" Col. " & comprobante.Emisor.ExpedidoEn.colonia.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(" C.P. " & comprobante.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(100, 25, New RepString(fontSmall, text.ToString))
            text = New Text.StringBuilder("")


            Try
                text.Append(comprobante.Emisor.ExpedidoEn.localidad.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Mpio.: " & comprobante.Emisor.ExpedidoEn.municipio.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Edo.: " & comprobante.Emisor.ExpedidoEn.estado.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(comprobante.Emisor.ExpedidoEn.pais.ToString)
            Catch ex As Exception
                text.Append("")
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(100, 27, New RepString(fontSmall, text.ToString))
            CType(pages(pageIndex), StaticContainer).AddMM(25, 27, New RepString(fontNormal, comprobante.Emisor.nombre.ToString))
            CType(pages(pageIndex), StaticContainer).AddMM(25, 33, New RepString(fontNormal, comprobante.Emisor.rfc.ToString))



            text = New Text.StringBuilder("")
            ' Unlike the other address parts, the fiscal street has no Try. A missing calle aborts
            ' NewPage, and the error reaches BuildPdf's outer Catch.
            text.Append(comprobante.Emisor.DomicilioFiscal.calle.ToString)
            Try
                text.Append(" No. " & comprobante.Emisor.DomicilioFiscal.noExterior.ToString & ".")
            Catch ex As Exception
                text.Append(".")
            End Try
            Try
                text.Append(" Interior " & comprobante.Emisor.DomicilioFiscal.noInterior.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(" Col. " & comprobante.Emisor.DomicilioFiscal.colonia.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(" C.P. " & comprobante.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(10, 42, New RepString(fontText, text.ToString))
            text = New Text.StringBuilder("")

            Try
                text.Append(comprobante.Emisor.DomicilioFiscal.localidad.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try

            Try
                text.Append("Mpio.: " & comprobante.Emisor.DomicilioFiscal.municipio.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Edo.: " & comprobante.Emisor.DomicilioFiscal.estado.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(comprobante.Emisor.DomicilioFiscal.pais.ToString)
            Catch ex As Exception
                text.Append("")
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(10, 46, New RepString(fontText, text.ToString))
            Try
                ' Centered at 182.5 mm, the midpoint of the 35 mm box that starts at 165 mm. When
                ' serie is missing, ToString throws and only the folio is shown.
                CType(pages(pageIndex), Container).AddCB_MM(182.5, 27, New RepString(fontRed, comprobante.serie.ToString & "-" & comprobante.folio.ToString))
            Catch ex As Exception
                CType(pages(pageIndex), Container).AddCB_MM(182.5, 27, New RepString(fontRed, comprobante.folio.ToString))
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(166, 34, New RepString(fontTitle, "FECHA"))
            CType(pages(pageIndex), StaticContainer).AddMM(165, 43, New RepRectMM(grayPen, whiteBrush, 35, 8))
            CType(pages(pageIndex), Container).AddCB_MM(182.5, 40, New RepString(fontText, comprobante.fecha))
            CType(pages(pageIndex), StaticContainer).AddMM(166, 46, New RepString(fontTitle, "Aprobación"))
            CType(pages(pageIndex), StaticContainer).AddMM(165, 55, New RepRectMM(grayPen, whiteBrush, 35, 8))
            CType(pages(pageIndex), Container).AddCB_MM(175, 50, New RepString(fontNormal, "No."))
            CType(pages(pageIndex), Container).AddCB_MM(190, 50, New RepString(fontNormal, "Año"))
            CType(pages(pageIndex), Container).AddCB_MM(175, 54, New RepString(fontText, comprobante.noAprobacion.ToString))
            CType(pages(pageIndex), Container).AddCB_MM(190, 54, New RepString(fontText, comprobante.anoAprobacion.ToString))

            CType(pages(pageIndex), StaticContainer).AddMM(10, 60, New RepString(fontTitle, "RECEPTOR"))
            CType(pages(pageIndex), StaticContainer).AddMM(9, 85, New RepRectMM(grayPen, whiteBrush, 191, 23))
            ' The receiver's name and RFC have no fallback, so a missing value aborts the page the
            ' same way as the fiscal street.
            CType(pages(pageIndex), StaticContainer).AddMM(10, 66, New RepString(fontText, comprobante.Receptor.nombre.ToString))
            CType(pages(pageIndex), StaticContainer).AddMM(10, 70, New RepString(fontText, comprobante.Receptor.rfc.ToString))

            text = New Text.StringBuilder("")
            Try
                ' Receptor parts end with trailing spaces, and a missing part contributes nothing,
                ' including its label.
                text.Append(comprobante.Receptor.Domicilio.calle.ToString & " ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("No. " & comprobante.Receptor.Domicilio.noExterior.ToString & ". ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Interior " & comprobante.Receptor.Domicilio.noInterior.ToString & ". ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Col. " & comprobante.Receptor.Domicilio.colonia.ToString & ". ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("C.P. " & comprobante.Receptor.Domicilio.codigoPostal.ToString & ".")
            Catch ex As Exception
                text.Append("")
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(10, 74, New RepString(fontText, text.ToString))
            text = New Text.StringBuilder("")
            Try
                text.Append(comprobante.Receptor.Domicilio.localidad.ToString & ", ")

            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Mpio.: " & comprobante.Receptor.Domicilio.municipio.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append("Edo.: " & comprobante.Receptor.Domicilio.estado.ToString & ", ")
            Catch ex As Exception
                text.Append("")
            End Try
            Try
                text.Append(comprobante.Receptor.Domicilio.pais.ToString)
            Catch ex As Exception
                text.Append("")
            End Try
            CType(pages(pageIndex), StaticContainer).AddMM(10, 78, New RepString(fontText, text.ToString))
        End Sub
    End Module
End Namespace
