' Builds a PDF printout of a CFDI invoice with the Root.Reports library. wu resets the report,
' fonts and counters, stores the XML path, seal string, DataSet and stamp data, and then calls wv.
' wv deserializes the XML into wa, opens a logo and estimates the page count. It then repeats xc
' (new page with header) and ww (concept table) until conceptIndex reaches the Conceptos row
' count, calls wy for the seal string, seals, totals, payment and remarks, and saves and opens the
' PDF next to the XML. All state lives in module fields: pageIndex selects the page being drawn,
' bodyTop carries the table's bottom edge into the footer, and the image streams stay open until
' wv's Finally closes them.
Imports System.IO
Imports XMLGenerador

Module l

    ''' <summary>
    ''' Opened on the XML file in wu. It is read once by the deserializer in wv and closed in wv's
    ''' Finally.
    ''' </summary>
    Friend vr As System.IO.StreamReader
    ''' <summary>
    ''' Set in wu to the XML path. wv and wy cut it down to end at its last dot so that "pdf" or
    ''' "jpg" can be appended; for example "C:\f\a.xml" becomes "C:\f\a." and then "C:\f\a.pdf".
    ''' </summary>
    Dim xmlPath As String
    Friend vt As String
    Dim commandLine As String = System.Environment.CommandLine
    ''' <summary>
    ''' Holds only the string passed to wu, because wu clears it first. wv reads its length for the
    ''' page estimate, and wy prints it in 90-character lines.
    ''' </summary>
    Friend vu As New System.Text.StringBuilder("")
    ''' <summary>
    ''' Only its ack result is used, in xa and xb, where it is placed before "PESOS" in the
    ''' amount-in-words line.
    ''' </summary>
    Dim numberWords As New XMLGenerador.Letras
    ''' <summary>
    ''' Vertical position in millimetres just under the concept table. ww sets it to 96 plus 3 per
    ''' counted line, and wz sets it to 101. wy and xa place footer items at fixed distances below
    ''' it.
    ''' </summary>
    Dim bodyTop As Integer = 0
    ''' <summary>
    ''' Set by wv to estimatedPages + 1. wy copies it into lastPage and raises that by one for each
    ''' extra page it opens for the seal string.
    ''' </summary>
    Dim totalPages As Integer = 0
    ''' <summary>
    ''' Replaced by the deserialized Comprobante in wv. xc, ww, wy, xa and xb all read header,
    ''' concept and tax data from it.
    ''' </summary>
    Public wa As New XMLGenerador.cfdv32.Comprobante
    Friend vv As String

    ''' <summary>
    ''' Indexed by pageIndex. Slot 0 is never assigned, because xc raises pageIndex before creating
    ''' each page.
    ''' </summary>
    Dim pages(0) As Root.Reports.Page
    ''' <summary>
    ''' These starting objects are replaced in wu on each call. Fonts, brushes and pens are built
    ''' against a specific report (the fonts through fontDef), so they are recreated together with
    ''' it.
    ''' </summary>
    Dim report As New Root.Reports.Report(New Root.Reports.PdfFormatter)
    Dim fontDef As New Root.Reports.FontDef(report, Root.Reports.FontDef.StandardFont.Helvetica)
    Dim fontNormal As Root.Reports.FontProp = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.Black)
    Dim fontText As Root.Reports.FontProp = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.Black)
    Dim fontTitle As Root.Reports.FontProp = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.DarkBlue)
    Dim fontRed As Root.Reports.FontProp = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.Red)
    Dim fontSmall As Root.Reports.FontProp = New Root.Reports.FontPropMM(fontDef, 1, System.Drawing.Color.Black)
    Dim fontMedium As Root.Reports.FontProp = New Root.Reports.FontPropMM(fontDef, 1.5, System.Drawing.Color.Black)
    Dim whiteBrush As New Root.Reports.BrushProp(report, System.Drawing.Color.White)
    Dim grayPen As New Root.Reports.PenProp(report, 0.2, System.Drawing.Color.Gray)

    ''' <summary>
    ''' Opened in wv when a logo file is found and drawn by xc on each page. wv's Finally closes it
    ''' and sets it to Nothing. While it is Nothing, xc skips the image.
    ''' </summary>
    Dim logoStream As System.IO.FileStream
    ''' <summary>
    ''' Opened in wy only when includeQr is set, and closed in wv's Finally after the PDF has been
    ''' saved.
    ''' </summary>
    Dim qrStream As System.IO.FileStream
    Friend vw As Integer
    ''' <summary>
    ''' Always set to 41 by ww and wz. xb adds it to all of its fixed footer positions.
    ''' </summary>
    Dim headerOffset As Integer
    ''' <summary>
    ''' conceptIndex and pageIndex grow during a run. wu resets them at the start of each call.
    ''' </summary>
    Dim conceptIndex As Integer = 0
    Dim pageIndex As Integer = 0
    ''' <summary>
    ''' Computed once in wv and printed by xc as the "de N" count in each page header. Pages added
    ''' later for the seal string do not change it.
    ''' </summary>
    Dim estimatedPages As Integer
    Dim data As System.Data.DataSet
    Dim includeQr As Boolean
    ''' <summary>
    ''' Stamp data passed to wu. xc prints FechaTimbrado and noCertificadoSAT from it, and wy prints
    ''' selloCFD, selloSAT and UUID.
    ''' </summary>
    Dim timbre As XMLGenerador.TimbreFiscalDigital

    ''' <summary>
    ''' Entry point. Any exception during setup is shown in a message box, but wv is still called
    ''' because the call is outside the Try.
    ''' </summary>
    Public Sub wu(ByVal xmlFile As String, ByVal originalString As String, ByVal dataSet As System.Data.DataSet, ByVal timbreFiscal As XMLGenerador.TimbreFiscalDigital, Optional ByVal withQr As Boolean = False)
        Try
            conceptIndex = 0
            pageIndex = 0
            ' A fresh report means that pages from an earlier call are not carried into this PDF.
            ' The fonts, brush and pen below must be rebuilt because they are tied to the report.
            report = New Root.Reports.Report(New Root.Reports.PdfFormatter)
            fontDef = New Root.Reports.FontDef(report, Root.Reports.FontDef.StandardFont.Helvetica)
            fontNormal = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.Black)
            fontText = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.Black)
            fontTitle = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.DarkBlue)
            fontRed = New Root.Reports.FontPropMM(fontDef, 2, System.Drawing.Color.Red)
            fontSmall = New Root.Reports.FontPropMM(fontDef, 1, System.Drawing.Color.Black)
            fontMedium = New Root.Reports.FontPropMM(fontDef, 1.5, System.Drawing.Color.Black)
            whiteBrush = New Root.Reports.BrushProp(report, System.Drawing.Color.White)
            grayPen = New Root.Reports.PenProp(report, 0.2, System.Drawing.Color.Gray)
            ' includeQr follows withQr on every call.
            If withQr Then
                includeQr = True
            Else
                includeQr = False
            End If
            xmlPath = xmlFile
            ' vu is cleared first, so only this call's string is kept.
            vu.Length = 0
            vu.Append(originalString)
            ' The reader is created here but consumed and closed in wv, so wv must not run before
            ' wu has set it.
            vr = New System.IO.StreamReader(xmlPath)
            timbre = timbreFiscal
            data = dataSet
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        wv()
    End Sub
    ''' <summary>
    ''' Deserializes, finds a logo, estimates the number of pages, draws every page and saves the
    ''' PDF. If deserialization fails it returns early and no PDF is written.
    ''' </summary>
    Sub wv()
        Dim appDir As String
        Try
            ' The serializer is built for the runtime type of the current wa, and the result
            ' replaces wa. On failure a message is shown and Exit Sub runs, but the Finally still
            ' closes vr first.
            Dim serializer As New System.Xml.Serialization.XmlSerializer(wa.GetType)
            wa = serializer.Deserialize(vr)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        Finally
            If vr IsNot Nothing Then
                vr.Close()
            End If
        End Try

        ' Logo lookup order: logo.jpg in the application folder; otherwise logo.jpg in the parent
        ' folder, copied in; otherwise logo.bmp in the parent folder, copied in under the name
        ' logo.jpg. If none of these works, an information message is shown and logoStream stays
        ' Nothing.
        appDir = My.Application.Info.DirectoryPath.ToString
        Try
            If System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") = True Then
                logoStream = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
            Else
                ' Keeps the text up to and including the last backslash, so "C:\app\bin" becomes
                ' "C:\app\", the parent folder.
                appDir = Mid(appDir, 1, InStrRev(appDir, "\"))
                If System.IO.File.Exists(appDir & "\logo.jpg") = True Then
                    System.IO.File.Copy(appDir & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' Spins until File.Exists reports the copied file, and only then opens it.
                    Do While System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") <> True

                    Loop
                    logoStream = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                Else
                    ' The bitmap is copied under the .jpg name, so the FileStream below always
                    ' opens logo.jpg.
                    System.IO.File.Copy(appDir & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do While System.IO.File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") <> True

                    Loop
                    logoStream = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)

                End If
            End If
        Catch ex As Exception
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information, MsgBoxStyle.OkOnly)
        End Try
        Try
            Dim stringLines As Integer = 0
            Dim original As String = vu.ToString
            ' Rough page count. It allows 35 concepts per page plus, when the seal string has more
            ' than the 15 lines that fit on the last concept page, one page per 38 lines of 90
            ' characters of it. Example: 50 concepts and a 3000-character string give
            ' 50\35 = 1, plus 1 for the remainder 15, plus 1 for the 33 string lines, so 3.
            estimatedPages = (wa.Conceptos.Length \ 35)
            If data.Tables("Conceptos").Rows.Count Mod 35 > 0 Then
                estimatedPages += 1
            End If
            stringLines = (original.Length \ 90)
            estimatedPages += stringLines \ 38
            If stringLines Mod 38 > 0 AndAlso stringLines > 15 Then
                estimatedPages += 1
            End If
            ' This makes room for indices 0 to estimatedPages + 1. xc increments pageIndex before
            ' each use, so slot 0 stays empty. If more pages are needed, xc grows the array.
            ReDim pages(estimatedPages + 1)

            ' Passed to wy as the starting value for its page counter.
            totalPages = estimatedPages + 1
            ' Each pass opens a new page with xc, and ww then places as many concepts as fit on it
            ' while advancing conceptIndex. The loop ends when conceptIndex equals the Conceptos
            ' row count.
            While conceptIndex <> data.Tables("Conceptos").Rows.Count
                xc()
                ww()
            End While

            ' wy draws on the page that ww filled last, because pageIndex still points to it.
            wy()
            Try
                ' InStrRev finds the last dot and Left keeps it, so "pdf" completes the extension.
                ' An existing PDF with that name is deleted before Save writes the new one, and
                ' ViewPDF then opens it.
                Dim dotPos As Long = InStrRev(xmlPath, ".")
                xmlPath = Left(xmlPath, dotPos)
                If System.IO.File.Exists(xmlPath & "pdf") = True Then
                    System.IO.File.Delete(xmlPath & "pdf")
                End If
                report.Save(xmlPath & "pdf")
                Root.Reports.RT.ViewPDF(xmlPath & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        Catch ex As Exception
            ' Errors from the estimate, drawing or wy reach this handler, which shows only the
            ' message text. No PDF is saved when this happens.
            MsgBox(ex.Message.ToString)
        Finally
            ' The image streams are closed here whatever happened, and only after report.Save has
            ' run.
            If logoStream IsNot Nothing Then
                logoStream.Close()
                logoStream = Nothing
            End If
            If qrStream IsNot Nothing Then
                qrStream.Close()
                qrStream = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Works in two passes over the rows from conceptIndex onward. The first pass only counts
    ''' wrapped lines to decide how many rows fit and how tall the box is. The second pass draws
    ''' those rows and advances conceptIndex. Its y positions start at 98 mm and grow through
    ''' lineOffset and extraOffset.
    ''' </summary>
    Sub ww()
        Dim printedRows As Integer
        ' for header

        pages(pageIndex).AddMM(10, 90, New Root.Reports.RepString(fontTitle, "Conceptos"))
        headerOffset = 41
        Dim countedRows As Integer = 0
        Dim lineCount As Integer = 0
        Dim rowIndex As Integer = conceptIndex
        Dim rowsOnPage As Integer = 0
        ' Taken from the first row on the page only. Example: Codigo "AB12" gives 4, so
        ' descriptions wrap at 75 - 4 = 71 characters and the Cod., Cant. and U. Medida columns
        ' move 4 mm to the right. A null Codigo counts as empty, giving 0.
        Dim codeWidth As Integer = Len(If(IsDBNull(data.Tables("Conceptos").Rows(conceptIndex)("Codigo")) = True, "", data.Tables("Conceptos").Rows(conceptIndex)("Codigo")))
        Dim extraOffset As Integer
        Dim lineWidth As Integer = 75
        Dim lineOffset As Integer = 0
        Dim descLines As Integer = 0
        ' countedRows goes up once per row and once more when Descripcion2 is not empty, so the 40
        ' limit counts rows with a second description twice.
        While (countedRows <= 40) And (rowIndex <> wa.Conceptos.Length)
            Dim remaining As String = data.Tables("Conceptos").Rows(rowIndex)("Descripcion")

            ' Counts lines the same way the drawing pass wraps them. Example: 150 characters at
            ' width 71 leave 79, then 8, then "", giving 3 lines. Exactly 71 characters gives 1
            ' line, because Right of length 0 is "".
            While remaining <> ""
                Dim piece As String = Left(remaining, lineWidth - codeWidth)
                lineCount += 1
                If remaining.Length >= lineWidth - codeWidth Then
                    remaining = Right(remaining, remaining.Length - lineWidth + codeWidth)
                Else
                    remaining = ""
                End If
            End While
            If data.Tables("Conceptos").Rows(rowIndex)("Descripcion2").ToString <> "" Then
                countedRows += 1
                ' CountLines returns 0 when there is no CRLF, and then the text is counted by
                ' width wrapping. Otherwise only its CRLF-separated lines are counted, and long
                ' lines are not wrapped.
                descLines = CountLines(data.Tables("Conceptos").Rows(rowIndex)("Descripcion2").ToString)
                If descLines = 0 Then
                    remaining = data.Tables("Conceptos").Rows(rowIndex)("Descripcion2")
                    While remaining <> ""
                        Dim piece As String = Left(remaining, lineWidth - codeWidth)
                        lineCount += 1
                        If remaining.Length >= lineWidth - codeWidth Then
                            remaining = Right(remaining, remaining.Length - lineWidth + codeWidth)
                        Else
                            remaining = ""
                        End If
                    End While
                Else
                    lineCount += descLines
                End If
            End If
            rowIndex += 1
            countedRows += 1
            ' Leaving here skips the rowsOnPage update, yet the drawing loop runs while
            ' printedRows <= rowsOnPage, so it still includes the row that reached 40. Example:
            ' two rows of 20 lines each stop with lineCount 40 and rowsOnPage 1, and both rows are
            ' drawn.
            If lineCount >= 40 Then
                Exit While
            End If
            rowsOnPage = rowIndex - conceptIndex
        End While

        ' Example: 12 counted lines give 96 + 36 = 132 mm. wy and xa place the footer relative to
        ' this value.
        bodyTop = 96 + lineCount * 3

        ' The box is added at bodyTop with a height of lineCount * 3 + 5 mm, so it grows with the
        ' counted lines.
        pages(pageIndex).AddMM(9, bodyTop, New Root.Reports.RepRectMM(grayPen, whiteBrush, 191, lineCount * 3 + 5))
        pages(pageIndex).AddRightMM(20 + codeWidth, 95, New Root.Reports.RepString(fontText, "Cod."))
        pages(pageIndex).AddRightMM(30 + codeWidth, 95, New Root.Reports.RepString(fontText, "Cant."))
        pages(pageIndex).AddRightMM(48 + codeWidth, 95, New Root.Reports.RepString(fontText, "U. Medida"))

        pages(pageIndex).AddMM(50 + codeWidth, 95, New Root.Reports.RepString(fontText, "Descripción"))

        pages(pageIndex).AddRightMM(199, 95, New Root.Reports.RepString(fontText, "Importe"))
        pages(pageIndex).AddRightMM(180, 95, New Root.Reports.RepString(fontText, "P.U."))


        ' for body
        While (printedRows <= rowsOnPage) And (conceptIndex <= wa.Conceptos.Length - 1)
            pages(pageIndex).AddRightMM(20 + codeWidth, 98 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, If(IsDBNull(data.Tables("Conceptos").Rows(conceptIndex)("Codigo")) = True, "", data.Tables("Conceptos").Rows(conceptIndex)("Codigo"))))
            pages(pageIndex).AddRightMM(30 + codeWidth, 98 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, data.Tables("Conceptos").Rows(conceptIndex)("Cantidad")))

            ' A null Unidad prints as "Pieza". Otherwise at most its first 10 characters are
            ' printed.
            pages(pageIndex).AddRightMM(48 + codeWidth, 98 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, If(IsDBNull(data.Tables("Conceptos").Rows(conceptIndex)("Unidad")), "Pieza", Mid(data.Tables("Conceptos").Rows(conceptIndex)("Unidad"), 1, 10))))

            ' The "standard" named format gives thousands separators and two decimals.
            pages(pageIndex).AddRightMM(180, 98 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, Format(CDec(data.Tables("Conceptos").Rows(conceptIndex)("PrecioU")), "standard")))
            pages(pageIndex).AddRightMM(199, 98 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, Format(CDec(data.Tables("Conceptos").Rows(conceptIndex)("Importe")), "standard")))
            Dim remaining As String = data.Tables("Conceptos").Rows(conceptIndex)("Descripcion")

            ' Continuation pieces share the description column. lineOffset grows by 3 mm only when
            ' more text may follow, so the first line of each row stays at the row's base y.
            While remaining <> ""
                Dim piece As String = Left(remaining, lineWidth - codeWidth)
                pages(pageIndex).AddMM(50 + codeWidth, 98 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, piece))
                If remaining.Length >= lineWidth - codeWidth Then
                    remaining = Right(remaining, remaining.Length - lineWidth + codeWidth)
                    lineOffset += 3
                Else
                    remaining = ""
                End If
            End While
            ' Descripcion2 is printed at x = 26 mm and 2.5 mm below the row's line, either split
            ' at CRLFs or, when it has none, wrapped by width.
            If data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2").ToString <> "" Then
                Dim newLine As String
                Dim breakPos As Integer
                Dim foundBreak As Integer = 0
                newLine = vbNewLine
                Dim pos As Integer
                ' Each CRLF found prints the text before it, cut to 75 characters, 3 mm lower. pos
                ' jumps to the LF, and Next steps past it. Example: "A" & vbNewLine & "BC" (length
                ' 5) prints "A", resumes at 4, finds no more breaks and prints "BC".
                For pos = 1 To Len(data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2"))
                    breakPos = -1
                    breakPos = InStr(pos, data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2"), newLine)
                    If breakPos > 0 Then
                        pages(pageIndex).AddMM(26, 100.5 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, Mid(Mid(data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2"), pos, breakPos - pos), 1, lineWidth)))
                        extraOffset = extraOffset + 3
                        pos = breakPos + 1
                        foundBreak = 1
                    Else
                        If foundBreak = 1 Then
                            pages(pageIndex).AddMM(26, 100.5 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, Mid(Mid(data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2"), pos, Len(data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2")) - pos + 1), 1, lineWidth)))
                            extraOffset = extraOffset + 3
                            Exit For
                        End If
                    End If
                Next
                ' Without any CRLF the text is wrapped by width like Descripcion, shifted by
                ' codeWidth, and 3 mm are added after it.
                If foundBreak = 0 Then
                    remaining = data.Tables("Conceptos").Rows(conceptIndex)("Descripcion2")

                    While remaining <> ""
                        Dim piece As String = Left(remaining, lineWidth - codeWidth)
                        pages(pageIndex).AddMM(26 + codeWidth, 100.5 + lineOffset + extraOffset, New Root.Reports.RepString(fontText, piece))
                        If remaining.Length >= lineWidth - codeWidth Then
                            remaining = Right(remaining, remaining.Length - lineWidth + codeWidth)
                            lineOffset += 3
                        Else
                            remaining = ""
                        End If
                    End While
                    extraOffset += 3
                End If


            End If

            conceptIndex += 1
            printedRows += 1
            ' Moves the next row down by 3 mm, the height of this row's first line, which
            ' lineOffset does not count.
            extraOffset = extraOffset + 3
        End While
    End Sub
    ''' <summary>
    ''' Counts the CRLF-separated lines in text, or returns 0 when it has none. Examples: "a" &amp;
    ''' vbNewLine &amp; "b" &amp; vbNewLine &amp; "c" gives 3; "a" &amp; vbNewLine gives 2; "abc"
    ''' and "" give 0.
    ''' </summary>
    Private Function CountLines(ByVal text As String) As Integer
        Dim found As Integer
        Dim hasBreak As Integer = 0
        Dim lines As Integer
        Dim pos As Integer
        Dim newLine As String
        lines = 1
        newLine = vbNewLine
        For pos = 1 To Len(text)
            found = 0
            found = InStr(pos, text, newLine)
            If found > 0 Then
                lines += 1
                ' Next adds 1 more, so the scan resumes just past the two-character break.
                pos = found + 1
                hasBreak = 1
            End If
        Next
        If hasBreak = 0 Then
            lines = 0
        End If
        Return lines


    End Function
    ''' <summary>
    ''' Completes the document on the current page. It prints the tax regime and the seal string in
    ''' 90-character lines, opens extra pages when the string runs long, places the totals through
    ''' xa or xb, and then adds the seals, the QR image, the folio, the payment details and the
    ''' remarks.
    ''' </summary>
    Sub wy() ' final
        Dim cad As String = vu.ToString
        Dim firstPageLines As Integer = 0
        Dim line As String
        Dim lastPage As Integer
        ' 15 lines of the string fit below the last concept table. Each further page starts when
        ' linesPrinted reaches a multiple of 38.
        firstPageLines = 15
        lastPage = totalPages
        Dim CADORI1 As String
        Dim CADORI2 As String

        Try
            ' Reads the first row of the emisor table. An error only shows a message and drawing
            ' continues.
            pages(pageIndex).AddMM(10, 27 + bodyTop, New Root.Reports.RepString(fontText, data.Tables("emisor").Rows(0)("regimenfiscal")))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try

        pages(pageIndex).AddMM(10, 30 + bodyTop, New Root.Reports.RepString(fontText, "Cadena original del complemento de certificación digital del SAT:"))

        Dim offset As Integer = 0
        Dim pageShift As Integer = 0

        Dim linesPrinted As Integer = 0

        Try
            ' Each pass prints the next 90 characters 3 mm below the previous line. Example: 1400
            ' characters give 16 lines (15 × 90 plus 50), so the 16th goes to a new page.
            While cad <> ""

                If linesPrinted < firstPageLines Then
                    line = Left(cad, 90)
                    pages(pageIndex).AddMM(10, 33 + bodyTop + offset, New Root.Reports.RepString(fontText, line))
                    If cad.Length >= 90 Then
                        cad = Right(cad, cad.Length - 90)
                        offset += 3
                    Else
                        cad = ""
                    End If
                    linesPrinted += 1
                Else
                    If linesPrinted = firstPageLines Or ((linesPrinted Mod 38) = 0) Then
                        offset = 0
                        lastPage = lastPage + 1
                        ' ReDim without Preserve empties the array. Afterwards only
                        ' pages(pageIndex), which xc fills right after, is used. If pageIndex + 1
                        ' passes lastPage, xc grows the array.
                        ReDim pages(lastPage)
                        ' xc adds the new page with its header, and wz draws an empty concept
                        ' heading and resets bodyTop to 101, so the string resumes at 134 mm.
                        ' pageShift 100 marks that xb, not xa, places the totals.
                        xc()
                        wz()
                        pageShift = 100
                        Try
                            pages(pageIndex).AddMM(10, 27 + bodyTop + offset, New Root.Reports.RepString(fontText, data.Tables("emisor").Rows(0)("regimenfiscal")))
                        Catch ex As Exception
                            MsgBox("Error en regimen fiscal" & ex.Message)
                        End Try
                        pages(pageIndex).AddMM(10, 30 + bodyTop + offset, New Root.Reports.RepString(fontText, "Cadena original del complemento de certificación digital del SAT:"))
                        xb(pageShift)
                    End If

                    line = Left(cad, 90)
                    pages(pageIndex).AddMM(10, 33 + bodyTop + offset, New Root.Reports.RepString(fontText, line))
                    If cad.Length >= 90 Then
                        cad = Right(cad, cad.Length - 90)
                        offset += 3
                    Else
                        cad = ""
                    End If
                    linesPrinted += 1
                End If

            End While
        Catch ex As Exception

        End Try

        ' pageShift 0 means the whole string fitted on the table page, so xa places the totals
        ' relative to bodyTop. Otherwise xb draws them at its fixed positions moved up by 100 mm.
        If pageShift = 0 Then ' no. page 2
            xa()
        Else
            xb(pageShift)
        End If

        Try
            ' The seal is shown as its first 90 and its last 82 characters. For a 172-character
            ' value the two parts join with no overlap and no gap.
            CADORI1 = Left(timbre.selloCFD, 90)
            CADORI2 = Right(timbre.selloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            CADORI1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            CADORI2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try
        pages(pageIndex).AddMM(10, 46 + bodyTop + offset, New Root.Reports.RepString(fontText, "Sello Digital del CFDI:"))
        pages(pageIndex).AddMM(10, 49 + bodyTop + offset, New Root.Reports.RepString(fontText, CADORI1))
        pages(pageIndex).AddMM(10, 52 + bodyTop + offset, New Root.Reports.RepString(fontText, CADORI2))

        Try
            CADORI1 = Left(timbre.selloSAT, 90)
            CADORI2 = Right(timbre.selloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            CADORI1 = "#ERROR AL GENERAR EL SELLO DIGITAL"
            CADORI2 = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        ' The SAT seal block (37–43 mm below bodyTop) sits above the CFDI seal block (46–52 mm),
        ' although it is added afterwards.
        pages(pageIndex).AddMM(10, 37 + bodyTop + offset, New Root.Reports.RepString(fontText, "Sello del SAT:"))
        pages(pageIndex).AddMM(10, 40 + bodyTop + offset, New Root.Reports.RepString(fontText, CADORI1))
        pages(pageIndex).AddMM(10, 43 + bodyTop + offset, New Root.Reports.RepString(fontText, CADORI2))

        If includeQr Then
            Dim position As Long = InStrRev(xmlPath, ".")

            Dim temp As String = Left(xmlPath, position)

            ' The QR image is read from the XML's path with a .jpg extension, for example
            ' "C:\f\a.jpg" for "C:\f\a.xml". Both branches put it at the same place.
            qrStream = New System.IO.FileStream(temp + "jpg", FileMode.Open)
            If pageShift = 0 Then
                pages(pageIndex).AddRightMM(196, 62 + bodyTop, New Root.Reports.RepImageMM(qrStream, 32, 32))
            Else
                pages(pageIndex).AddRightMM(196, 62 + bodyTop, New Root.Reports.RepImageMM(qrStream, 32, 32))
            End If

        End If


        pages(pageIndex).AddMM(10, 55 + bodyTop + offset, New Root.Reports.RepString(fontText, "Folio Fiscal:"))
        pages(pageIndex).AddMM(10, 58 + bodyTop + offset, New Root.Reports.RepString(fontText, timbre.UUID.ToString))

        Try
            ' The table is looked up as "VentaFPAgo" and "ventafpago". DataTableCollection falls
            ' back to a case-insensitive name match when no exact match exists.
            If data.Tables("VentaFPAgo").Rows.Count > 0 Then
                pages(pageIndex).AddMM(10, 62 + bodyTop + offset, New Root.Reports.RepString(fontText, "Forma de pago"))

                ' If either ID is null, only "Pago No Identificado" is printed, with no currency,
                ' exchange rate or amount.
                If IsDBNull(data.Tables("ventafpago").Rows(0)("IDFormaPago")) Or IsDBNull(data.Tables("ventafpago").Rows(0)("IDVentaFPago")) Then
                    pages(pageIndex).AddMM(10, 65 + bodyTop + offset, New Root.Reports.RepString(fontText, "Pago No Identificado"))
                Else
                    pages(pageIndex).AddMM(10, 65 + bodyTop + offset, New Root.Reports.RepString(fontText, data.Tables("ventafpago").Rows(0)("FormaPago")))


                    pages(pageIndex).AddMM(60, 62 + bodyTop + offset, New Root.Reports.RepString(fontText, "Moneda"))
                    pages(pageIndex).AddMM(60, 65 + bodyTop + offset, New Root.Reports.RepString(fontText, If(IsDBNull(data.Tables("ventafpago").Rows(0)("Moneda")), "", data.Tables("ventafpago").Rows(0)("Moneda"))))
                    pages(pageIndex).AddMM(90, 62 + bodyTop + offset, New Root.Reports.RepString(fontText, "Tipo de cambio"))
                    ' Null values print as empty. Otherwise numbers use "#,##0.00", for example
                    ' 17.5 as "17.50".
                    pages(pageIndex).AddMM(90, 65 + bodyTop + offset, New Root.Reports.RepString(fontText, If(IsDBNull(data.Tables("ventafpago").Rows(0)("tipocambio")), "", Format(data.Tables("ventafpago").Rows(0)("tipocambio"), "#,##0.00"))))

                    pages(pageIndex).AddMM(120, 62 + bodyTop + offset, New Root.Reports.RepString(fontText, "Importe"))
                    pages(pageIndex).AddMM(120, 65 + bodyTop + offset, New Root.Reports.RepString(fontText, If(IsDBNull(data.Tables("ventafpago").Rows(0)("importe")), "", Format(data.Tables("ventafpago").Rows(0)("importe"), "#,##0.00"))))

                End If
            Else
                pages(pageIndex).AddMM(10, 62 + bodyTop + offset, New Root.Reports.RepString(fontText, "Forma de pago"))
                pages(pageIndex).AddMM(10, 65 + bodyTop + offset, New Root.Reports.RepString(fontText, "Pago No Identificado"))

            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try

        Try
            ' Non-empty remarks print as up to 150 characters on one line, with the rest on the
            ' next line; for example, 200 characters give 150 and 50. Any error here is ignored.
            If Not (data.Tables("Venta").Rows(0)("Observaciones") = "" Or IsDBNull(data.Tables("Venta").Rows(0)("Observaciones"))) Then
                pages(pageIndex).AddMM(10, 68 + bodyTop + offset, New Root.Reports.RepString(fontText, "Observaciones"))

                line = Left(data.Tables("Venta").Rows(0)("Observaciones"), 150)
                pages(pageIndex).AddMM(10, 71 + bodyTop + offset, New Root.Reports.RepString(fontText, line))
                If data.Tables("Venta").Rows(0)("Observaciones").Length >= 150 Then
                    line = Right(data.Tables("Venta").Rows(0)("Observaciones"), data.Tables("Venta").Rows(0)("Observaciones").Length - 150)
                    pages(pageIndex).AddMM(10, 74 + bodyTop + offset, New Root.Reports.RepString(fontText, line))
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Draws the concept heading for a seal-string page that has no concepts. It uses a 10 mm box
    ''' and a fixed bodyTop of 101, so wy's later lines start from a known height.
    ''' </summary>
    Sub wz()
        pages(pageIndex).AddMM(10, 90, New Root.Reports.RepString(fontTitle, "Conceptos"))
        headerOffset = 41
        bodyTop = 60 + headerOffset
        pages(pageIndex).AddMM(9, 60 + headerOffset, New Root.Reports.RepRectMM(grayPen, whiteBrush, 191, 10))
        pages(pageIndex).AddRightMM(20, 95, New Root.Reports.RepString(fontText, "Cant."))
        pages(pageIndex).AddMM(25, 95, New Root.Reports.RepString(fontText, "Descripción"))
        pages(pageIndex).AddRightMM(199, 95, New Root.Reports.RepString(fontText, "Importe"))
        pages(pageIndex).AddRightMM(180, 95, New Root.Reports.RepString(fontText, "P.U."))
    End Sub

    ''' <summary>
    ''' Draws the amount in words and the totals column below the table on the same page. m starts
    ''' at bodyTop + 6 for SubTotal and moves down 4 mm for each optional line. Example: no
    ''' discount, IVA present, no retention, no IEPS gives SubTotal at +6, IVA at +10 and Total at
    ''' +14.
    ''' </summary>
    Sub xa()
        pages(pageIndex).AddMM(9, 9 + bodyTop, New Root.Reports.RepString(fontTitle, "Total en letra:"))
        pages(pageIndex).AddRightMM(200, 24 + bodyTop, New Root.Reports.RepRectMM(grayPen, whiteBrush, 40, 24))
        pages(pageIndex).AddMM(9, 24 + bodyTop, New Root.Reports.RepRectMM(grayPen, whiteBrush, 149, 14))
        ' Drops the last three characters of the formatted total. Example: "1,234.50" becomes
        ' "1,234", CDec and "############0" turn it into "1234", and the "/100" part takes "50"
        ' from the right of the same format.
        Dim tot As String = Left(Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard").ToString, Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard").ToString.Length - 3)

        pages(pageIndex).AddMM(10, 14 + bodyTop,
                   New Root.Reports.RepString(fontText, numberWords.ack(Format(CDec(tot), "############0")) &
                                         "PESOS " & Right(Format(data.Tables("Venta").Rows(0)("Total"),
                                         "standard"), 2) & "/100 M.N."))
        pages(pageIndex).AddMM(10, 22 + bodyTop, New Root.Reports.RepString(fontText, "EFECTOS FISCALES AL PAGO " & wa.formaDePago.ToString))

        pages(pageIndex).AddRightMM(178, 6 + bodyTop, New Root.Reports.RepString(fontText, "SubTotal:"))
        pages(pageIndex).AddRightMM(199, 6 + bodyTop, New Root.Reports.RepString(fontText, Format(CDec(data.Tables("Venta").Rows(0)("SubTotal")), "standard")))
        Dim m As Integer = 6 + bodyTop

        m += 4

        Try
            If data.Tables("Venta").Rows(0)("DescImporte") <> 0.0 Then
                pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(data.Tables("Venta").Rows(0)("DescImporte")), "standard")))
                pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "Desc.:"))

                m += 4
            End If
        Catch ex As Exception
        End Try
        Dim CEPSv As Double = 0

        Try
            ' Only the first transfer is checked for IVA, but the amounts of all IEPS transfers
            ' are added into CEPSv.
            If wa.Impuestos IsNot Nothing And wa.Impuestos.Traslados IsNot Nothing Then
                If wa.Impuestos.Traslados(0).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IVA Then
                    pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "IVA:"))
                    pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(wa.Impuestos.Traslados(0).importe), "standard")))

                    m += 4
                End If
                If wa.Impuestos.Traslados IsNot Nothing Then
                    For Each traslado As cfdv32.ComprobanteImpuestosTraslado In wa.Impuestos.Traslados
                        If traslado.impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                            CEPSv += CDbl(traslado.importe)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' Retenciones appears only when totalImpuestosRetenidos is non-zero. Any error in this
            ' block is ignored.
            If CDbl(wa.Impuestos.totalImpuestosRetenidos) <> 0 Then
                pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "Retenciones:"))
                pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(wa.Impuestos.totalImpuestosRetenidos), "standard")))

                m += 4
            End If
        Catch ex As Exception
        End Try

        Try
            If CEPSv > 0 Then
                pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "IEPS:"))
                pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(CEPSv), "standard")))
                m += 4
            End If
        Catch ex As Exception
        End Try

        Try
            ' The total is drawn three times, moved 0.1 mm right and then 0.1 mm down, so the
            ' overlapping text appears heavier.
            pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "Total:"))
            pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard")))
            pages(pageIndex).AddRightMM(178.1, m, New Root.Reports.RepString(fontText, "Total:"))
            pages(pageIndex).AddRightMM(199.1, m, New Root.Reports.RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard")))
            pages(pageIndex).AddRightMM(178, m + 0.1, New Root.Reports.RepString(fontText, "Total:"))
            pages(pageIndex).AddRightMM(199, m + 0.1, New Root.Reports.RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard")))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same totals layout as xa, but placed at fixed page positions less shift plus headerOffset.
    ''' Example: shift 100 and headerOffset 41 put SubTotal at 107 mm and the amount in words at 115
    ''' mm. Unlike xa, the tax lines have no Try, so their errors pass to the caller.
    ''' </summary>
    Sub xb(ByVal shift As Integer)


        pages(pageIndex).AddMM(9, 169 - shift + headerOffset, New Root.Reports.RepString(fontTitle, "Total en letra:"))
        pages(pageIndex).AddRightMM(200, 184 - shift + headerOffset, New Root.Reports.RepRectMM(grayPen, whiteBrush, 40, 24))
        pages(pageIndex).AddMM(9, 184 - shift + headerOffset, New Root.Reports.RepRectMM(grayPen, whiteBrush, 149, 14))
        Dim tot As String = Left(Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard").ToString, Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard").ToString.Length - 3)

        pages(pageIndex).AddMM(10, 174 - shift + headerOffset,
                   New Root.Reports.RepString(fontText, numberWords.ack(Format(CDec(tot), "############0")) &
                                         "PESOS " & Right(Format(data.Tables("Venta").Rows(0)("Total"),
                                         "standard"), 2) & "/100 M.N."))
        pages(pageIndex).AddMM(10, 182 - shift + headerOffset, New Root.Reports.RepString(fontText, "EFECTOS FISCALES AL PAGO " & wa.formaDePago.ToString))
        ' formaDePago is printed again at x = 56 mm with a trailing dot, or "Contado." is printed
        ' when it is Nothing.
        If (wa.formaDePago IsNot Nothing) Then
            pages(pageIndex).AddMM(56, 182 - shift + headerOffset, New Root.Reports.RepString(fontText, wa.formaDePago.ToString & "."))
        Else
            pages(pageIndex).AddMM(56, 182 - shift + headerOffset, New Root.Reports.RepString(fontText, "Contado."))
        End If

        pages(pageIndex).AddRightMM(178, 166 - shift + headerOffset, New Root.Reports.RepString(fontText, "SubTotal:"))
        pages(pageIndex).AddRightMM(199, 166 - shift + headerOffset, New Root.Reports.RepString(fontText, Format(CDec(data.Tables("Venta").Rows(0)("SubTotal")), "standard")))
        ' Totals lines stack 4 mm apart below this point, in the order Desc., IVA, Retenciones,
        ' IEPS, Total, skipping any line that does not apply.
        Dim subTotalTop As Integer = 166 - shift + headerOffset
        Dim m As Integer = subTotalTop + 4


        Try
            If data.Tables("Venta").Rows(0)("DescImporte") <> 0.0 Then
                pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(data.Tables("Venta").Rows(0)("DescImporte")), "standard")))
                pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "Desc.:"))

                m += 4
            End If
        Catch ex As Exception
        End Try
        Dim iepsTotal As Double = 0
        If wa.Impuestos IsNot Nothing And wa.Impuestos.Traslados IsNot Nothing Then
            If wa.Impuestos.Traslados(0).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IVA Then
                pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "IVA:"))
                pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(wa.Impuestos.Traslados(0).importe), "standard")))

                m += 4
            End If
            If wa.Impuestos.Traslados IsNot Nothing Then
                For Each traslado As cfdv32.ComprobanteImpuestosTraslado In wa.Impuestos.Traslados
                    If traslado.impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS Then
                        iepsTotal += CDbl(traslado.importe)
                    End If
                Next
            End If
        End If

        If CDbl(wa.Impuestos.totalImpuestosRetenidos) <> 0 Then
            pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "Retenciones:"))
            pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(wa.Impuestos.totalImpuestosRetenidos), "standard")))

            m += 4
        End If

        If iepsTotal > 0 Then
            pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "IEPS:"))
            pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, Format(CDec(iepsTotal), "standard")))
            m += 4
        End If
        pages(pageIndex).AddRightMM(178, m, New Root.Reports.RepString(fontText, "Total:"))
        pages(pageIndex).AddRightMM(199, m, New Root.Reports.RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard")))
        pages(pageIndex).AddRightMM(178.1, m, New Root.Reports.RepString(fontText, "Total:"))
        pages(pageIndex).AddRightMM(199.1, m, New Root.Reports.RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard")))
        pages(pageIndex).AddRightMM(178, m + 0.1, New Root.Reports.RepString(fontText, "Total:"))
        pages(pageIndex).AddRightMM(199, m + 0.1, New Root.Reports.RepString(fontText, "$ " & Format(CDec(data.Tables("Venta").Rows(0)("Total")), "standard")))
    End Sub
    ''' <summary>
    ''' Starts a new page and draws the full invoice header on it. pageIndex is raised first, so
    ''' every drawing call after this one targets the new page.
    ''' </summary>
    Sub xc()

        pageIndex += 1
        ' ReDim Preserve grows the array by only the missing slot and keeps the pages already
        ' created.
        If pageIndex > pages.GetUpperBound(0) Then
            ReDim Preserve pages(pageIndex)
        End If
        pages(pageIndex) = New Root.Reports.Page(report)

        Dim lugexp As New System.Text.StringBuilder("")

        pages(pageIndex).AddRightMM(130, 12, New Root.Reports.RepString(fontTitle, "Serie"))
        pages(pageIndex).AddRightMM(130, 16, New Root.Reports.RepString(fontText, wa.serie))
        pages(pageIndex).AddRightMM(150, 12, New Root.Reports.RepString(fontTitle, "Folio"))
        pages(pageIndex).AddRightMM(150, 16, New Root.Reports.RepString(fontText, wa.folio))
        pages(pageIndex).AddRightMM(200, 12, New Root.Reports.RepString(fontTitle, "No. de Serie del Certificado:"))
        pages(pageIndex).AddRightMM(200, 16, New Root.Reports.RepString(fontText, wa.noCertificado))

        pages(pageIndex).AddMM(10, 12, New Root.Reports.RepString(fontTitle, "COMPROBANTE FISCAL DIGITAL"))
        pages(pageIndex).AddMM(10, 16, New Root.Reports.RepString(fontNormal, "Este documento es una representación impresa de un CFDI"))
        pages(pageIndex).AddMM(10, 21, New Root.Reports.RepString(fontTitle, "EMISOR"))

        pages(pageIndex).AddMM(100, 21, New Root.Reports.RepString(fontTitle, "LUGAR DE EXPEDICION"))
        pages(pageIndex).AddMM(9, 55, New Root.Reports.RepRectMM(grayPen, whiteBrush, 155, 33))
        pages(pageIndex).AddMM(165, 30, New Root.Reports.RepRectMM(grayPen, whiteBrush, 35, 8))
        pages(pageIndex).AddMM(166, 21, New Root.Reports.RepString(fontTitle, "Fecha de Expedición"))
        ' Example: the second page of a run with estimatedPages 3 shows "Pág. 2 de 3.".
        pages(pageIndex).AddRightMM(164, 21, New Root.Reports.RepString(fontSmall, "Pág. " + pageIndex.ToString + " de " + estimatedPages.ToString + "."))

        If logoStream IsNot Nothing Then
            Try
                pages(pageIndex).AddMM(10, 48,
                       New Root.Reports.RepImageMM(logoStream, 26, 25))
            Catch ex As Exception

            End Try
        End If


        ' Each address part has its own Try. A missing element throws on ToString and is replaced
        ' by "" (or by "." for the street number), so absent fields are skipped rather than
        ' stopping the header.
        Try
            lugexp.Append(wa.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(" No. " + wa.Emisor.ExpedidoEn.noExterior.ToString + ".")
        Catch ex As Exception
            lugexp.Append(".")
        End Try

        Try
            lugexp.Append(" Interior " + wa.Emisor.ExpedidoEn.noInterior.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(" Col. " + wa.Emisor.ExpedidoEn.colonia.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(" C.P. " + wa.Emisor.ExpedidoEn.codigoPostal.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        pages(pageIndex).AddMM(100, 25, New Root.Reports.RepString(fontSmall, lugexp.ToString))
        lugexp = New System.Text.StringBuilder("")

        Try
            lugexp.Append(wa.Emisor.ExpedidoEn.localidad.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("Mpio.: " + wa.Emisor.ExpedidoEn.municipio.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try
        Try
            lugexp.Append("Edo.: " + wa.Emisor.ExpedidoEn.estado.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(wa.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            lugexp.Append("")
        End Try

        pages(pageIndex).AddMM(100, 27, New Root.Reports.RepString(fontSmall, lugexp.ToString))

        ' The emitter name is split over two lines: characters 1–34, then from 35 to the end.
        pages(pageIndex).AddMM(39, 27, New Root.Reports.RepString(fontNormal, Mid(wa.Emisor.nombre.ToString, 1, 34)))
        pages(pageIndex).AddMM(39, 31, New Root.Reports.RepString(fontNormal, Mid(wa.Emisor.nombre.ToString, 35, wa.Emisor.nombre.ToString.Length)))

        pages(pageIndex).AddMM(39, 35, New Root.Reports.RepString(fontNormal, wa.Emisor.rfc.ToString))

        '' ADDED ON 15.1
        lugexp = New System.Text.StringBuilder("")
        Try
            lugexp.Append(wa.Emisor.DomicilioFiscal.calle.ToString)
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(" No. " + wa.Emisor.DomicilioFiscal.noExterior.ToString + ".")
        Catch ex As Exception
            lugexp.Append(".")
        End Try

        Try
            lugexp.Append(" Interior " + wa.Emisor.DomicilioFiscal.noInterior.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(" Col. " + wa.Emisor.DomicilioFiscal.colonia.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(" C.P. " + wa.Emisor.DomicilioFiscal.codigoPostal.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        pages(pageIndex).AddMM(10, 50, New Root.Reports.RepString(fontText, lugexp.ToString))
        lugexp = New System.Text.StringBuilder("")


        Try
            lugexp.Append(wa.Emisor.DomicilioFiscal.localidad.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("Mpio.: " + wa.Emisor.DomicilioFiscal.municipio.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try
        Try
            lugexp.Append("Edo.: " + wa.Emisor.DomicilioFiscal.estado.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(wa.Emisor.DomicilioFiscal.pais.ToString)
        Catch ex As Exception
            lugexp.Append("")
        End Try

        pages(pageIndex).AddMM(10, 54, New Root.Reports.RepString(fontText, lugexp.ToString))


        pages(pageIndex).AddCB_MM(182.5, 27, New Root.Reports.RepString(fontText, wa.fecha))
        pages(pageIndex).AddMM(166, 34, New Root.Reports.RepString(fontTitle, "Fecha de Certificación"))

        pages(pageIndex).AddMM(165, 43, New Root.Reports.RepRectMM(grayPen, whiteBrush, 35, 8))
        Dim fecha As String
        ' The stamp date is printed as "yyyy-MM-dd HH:mm:ss", for example "2020-01-31 14:05:09".
        fecha = Format$(timbre.FechaTimbrado, "yyyy-MM-dd") & " " & Format(timbre.FechaTimbrado, "HH:mm:ss")

        pages(pageIndex).AddCB_MM(182.5, 40, New Root.Reports.RepString(fontText, fecha))


        pages(pageIndex).AddMM(166, 46, New Root.Reports.RepString(fontTitle, "No. Serie Certificado SAT"))
        pages(pageIndex).AddMM(165, 55, New Root.Reports.RepRectMM(grayPen, whiteBrush, 35, 8))


        pages(pageIndex).AddCB_MM(182.5, 52, New Root.Reports.RepString(fontText, timbre.noCertificadoSAT.ToString))

        Try
            ' A null CondPago or "C" prints "Contado."; any other value prints "Credito.". Errors
            ' are ignored.
            If IsDBNull(data.Tables("Venta").Rows(0)("CondPago")) Then
                pages(pageIndex).AddRightMM(163.5, 54, New Root.Reports.RepString(fontText, "Contado."))
            Else
                If data.Tables("Venta").Rows(0)("CondPago") = "C" Then
                    pages(pageIndex).AddRightMM(163.5, 54, New Root.Reports.RepString(fontText, "Contado."))
                Else
                    pages(pageIndex).AddRightMM(163.5, 54, New Root.Reports.RepString(fontText, "Credito."))
                End If
            End If
        Catch ex As Exception
        End Try

        pages(pageIndex).AddMM(10, 60, New Root.Reports.RepString(fontTitle, "RECEPTOR"))
        pages(pageIndex).AddMM(9, 85, New Root.Reports.RepRectMM(grayPen, whiteBrush, 191, 23))
        ' The receiver name is split into characters 1–105 and the rest.
        pages(pageIndex).AddMM(10, 66, New Root.Reports.RepString(fontText, Mid(wa.Receptor.nombre.ToString, 1, 105)))
        pages(pageIndex).AddMM(10, 69, New Root.Reports.RepString(fontText, Mid(wa.Receptor.nombre.ToString, 106, wa.Receptor.nombre.ToString.Length)))

        pages(pageIndex).AddMM(10, 72, New Root.Reports.RepString(fontText, wa.Receptor.rfc.ToString))

        ''ADDED 15.1
        lugexp = New System.Text.StringBuilder("")
        Try
            ' Unlike the emitter address, each receiver part carries its own trailing space, and a
            ' missing part adds nothing.
            lugexp.Append(wa.Receptor.Domicilio.calle.ToString + " ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("No. " + wa.Receptor.Domicilio.noExterior.ToString + ". ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("Interior " + wa.Receptor.Domicilio.noInterior.ToString + ". ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("Col. " + wa.Receptor.Domicilio.colonia.ToString + ". ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("C.P. " + wa.Receptor.Domicilio.codigoPostal.ToString + ".")
        Catch ex As Exception
            lugexp.Append("")
        End Try
        pages(pageIndex).AddMM(10, 75, New Root.Reports.RepString(fontText, lugexp.ToString))

        lugexp = New System.Text.StringBuilder("")

        Try
            lugexp.Append(wa.Receptor.Domicilio.localidad.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append("Mpio.: " + wa.Receptor.Domicilio.municipio.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try
        Try
            lugexp.Append("Edo.: " + wa.Receptor.Domicilio.estado.ToString + ", ")
        Catch ex As Exception
            lugexp.Append("")
        End Try

        Try
            lugexp.Append(wa.Receptor.Domicilio.pais.ToString)
        Catch ex As Exception
            lugexp.Append("")
        End Try
        pages(pageIndex).AddMM(10, 78, New Root.Reports.RepString(fontText, lugexp.ToString))


        ' end 15.1

    End Sub

End Module
