' Builds a PDF printout of an invoice from a serialized XML voucher, a DataSet with sale, issuer,
' waybill and concept tables, and a digital tax stamp object, using Root.Reports. lg stores the
' inputs and calls lh, which deserializes the XML into km, opens a logo, estimates the page count
' and then alternates lo (page header) and li (a block of concept rows) until every concept row is
' placed. lk then adds the stamp chain, seals, folio, payment data and totals to the last page: lm
' draws the totals in place, while ll and ln draw them on a continuation page. The PDF is saved
' beside the XML and opened. All of these routines share module state: la is the next concept row,
' lb the current page, kk the base height of the totals block, and kn and ko the pages and report,
' which are never reset between calls.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Drawing
Imports System.Data
Imports Root.Reports
Imports System.Text

Module g
    'Variables para documento de datos de impresion
    Dim kc As String = Environment.CommandLine  'Instruccion para leer la linea de comandos con la que se llamo esta aplicacion
    Friend kd As System.IO.StreamReader         'Archivo XML de entrada
    Private ke As String                        'Nombre del archivo XML
    Friend kf As String                         'Objeto cmdArchivo: Para seleccionar el archivo XML de entrada
    ''' <summary>
    ''' Original chain of the digital tax stamp; lg empties it and appends the call's chain.
    ''' </summary>
    Friend kg As New System.Text.StringBuilder("")  'Cadena original del timbre fiscal 
    Friend kh As String                         'Para salids de datos
    Friend ki As Integer
    Private kj As New XMLGenerador.Letras
    ''' <summary>
    ''' Set by li to 96 + r*3 + 8, where r is the number of lines counted for the block, and by ll
    ''' to 101. lk and lm place their rows at fixed offsets below it.
    ''' </summary>
    Private kk As Integer = 0                               'Variable para la impresion del pdf (linea superior del string)
    ''' <summary>
    ''' lh sets this to lc + 1. lk copies it into a local variable.
    ''' </summary>
    Private kl As Integer = 0
    Private ky As System.IO.FileStream                      'Logotipo
    Private kyImagen As System.IO.FileStream                'Imagen con el nombre del XML
    Public km As New XMLGenerador.cfdv32.Comprobante        'Objeto principal del documento XML
    ''' <summary>
    ''' Pages are indexed by lb starting at 1, so slot 0 stays empty. lh re-dimensions this array to
    ''' lc + 1 before any page is built.
    ''' </summary>
    Private kn(0) As Root.Reports.Page
    ''' <summary>
    ''' Every page, font, brush and pen below is created against this one report, which lh saves as
    ''' PDF.
    ''' </summary>
    Private ko As New Root.Reports.Report(New Root.Reports.PdfFormatter)
    Private kp As New Root.Reports.FontDef(ko, Root.Reports.FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' kq and kr are identical 2 mm black fonts. ks is used for dark blue headings, and ku for the
    ''' small address and page-number lines.
    ''' </summary>
    Private kq As Root.Reports.FontProp = New Root.Reports.FontPropMM(kp, 2, System.Drawing.Color.Black)
    Private kr As Root.Reports.FontProp = New Root.Reports.FontPropMM(kp, 2, System.Drawing.Color.Black)
    Private ks As Root.Reports.FontProp = New Root.Reports.FontPropMM(kp, 2, System.Drawing.Color.DarkBlue)
    Private kt As Root.Reports.FontProp = New Root.Reports.FontPropMM(kp, 2, System.Drawing.Color.Red)
    Private ku As Root.Reports.FontProp = New Root.Reports.FontPropMM(kp, 1, System.Drawing.Color.Black)
    Private kv As Root.Reports.FontProp = New Root.Reports.FontPropMM(kp, 1.5, System.Drawing.Color.Black)
    ''' <summary>
    ''' Every box on the pages is drawn with the gray 0.2 outline kx and filled with the white brush
    ''' kw.
    ''' </summary>
    Private kw As New Root.Reports.BrushProp(ko, System.Drawing.Color.White)
    Private kx As New Root.Reports.PenProp(ko, 0.2, System.Drawing.Color.Gray)
    ''' <summary>
    ''' li and ll set this to 41. ln adds it to every row position, so with an offset of 100 the
    ''' totals start at 107.
    ''' </summary>
    Private kz As Integer
    ''' <summary>
    ''' Index of the next Conceptos row to print. li advances it row by row, and lh's page loop ends
    ''' when it equals the DataSet row count.
    ''' </summary>
    Private la As Integer = 0
    ''' <summary>
    ''' Current page index. Only lo raises it, and every drawing call writes to kn(lb).
    ''' </summary>
    Private lb As Integer = 0
    ''' <summary>
    ''' Estimated page count, computed in lh. lo prints it in the "Pág. x de y" line.
    ''' </summary>
    Private lc As Integer
    Private ld As System.Data.DataSet

    ''' <summary>
    ''' When True, lk places an image file named like the XML with a jpg extension.
    ''' </summary>
    Private le As Boolean
    Private lf As XMLGenerador.TimbreFiscalDigital

    ''' <summary>
    ''' Resets the chain buffer and stores the XML path, the dataset, the stamp object and the image
    ''' flag into module fields. It then calls lh even if one of these steps failed. Only kg is
    ''' cleared here, so la, lb, kn and ko keep their values from any earlier call.
    ''' </summary>
    Public Sub lg(ByVal c As String, ByVal e As String, ByVal o As System.Data.DataSet, ByVal s As XMLGenerador.TimbreFiscalDigital, Optional ByVal [as] As Boolean = False)
        Try
            le = [as]
            ke = c
            kg.Length = 0
            kg.Append(e)
            ' The reader stays open until lh's Finally block closes it, whether or not
            ' deserialization succeeded.
            kd = New System.IO.StreamReader(ke)
            lf = s

            ld = o
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        lh()
    End Sub

    Public Sub lh()
        Try
            Dim [by] As New XmlSerializer(km.GetType)

            ' Replaces the initial empty voucher with the deserialized one. XmlSerializer uses
            ' km's runtime type, so the XML must match that class layout.
            km = [by].Deserialize(kd)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' After a deserialization failure the Finally block still runs, and no logo or PDF is
            ' produced.
            Exit Sub
        Finally
            If kd IsNot Nothing Then
                kd.Close()
            End If
        End Try

        Dim t As String = My.Application.Info.DirectoryPath.ToString

        Try
            ' Looks for logo.jpg in the application folder first. Otherwise it copies logo.jpg, or
            ' failing that logo.bmp under the name logo.jpg, from the parent folder.
            If File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg") Then
                ky = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
            Else
                ' Cuts the path back to its last backslash, keeping it; for example C:\app\bin
                ' becomes C:\app\.
                t = Mid(t, 1, InStrRev(t, "\"))
                If File.Exists(t & "\logo.jpg") Then
                    File.Copy(t & "\logo.jpg", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ' Spins until the copied file is visible before opening it.
                    Do
                    Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ky = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                Else
                    File.Copy(t & "\logo.bmp", My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    Do
                    Loop Until File.Exists(My.Application.Info.DirectoryPath.ToString & "\logo.jpg")
                    ky = New System.IO.FileStream(My.Application.Info.DirectoryPath.ToString & "\logo.jpg", FileMode.Open)
                End If
            End If
        Catch ex As Exception
            ' On any failure ky stays Nothing, and lo then draws pages without the logo.
            MsgBox("No se encontro el archivo 'logo.jpg'", MsgBoxStyle.Information, MsgBoxStyle.OkOnly)
        End Try

        Try
            Dim s As Integer = 0
            Dim [if] As String = kg.ToString
            ' Estimates 35 concept rows per page. The quotient comes from the deserialized
            ' concepts and the remainder test from the DataSet rows; for example, 40 rows give 40
            ' \ 35 = 1, plus 1 for the remainder 5, so 2.
            lc = km.Conceptos.Length \ 35
            If ld.Tables("Conceptos").Rows.Count Mod 35 > 0 Then
                lc += 1
            End If
            ' The chain prints 90 characters per line and 38 lines per page; up to 15 lines fit
            ' under the concepts and add no page. E.g. 4000 characters give 44 lines, which adds
            ' 1 + 1 pages, so 40 rows and this chain make lc = 4.
            s = [if].Length \ 90
            If [if].Length > 15 * 90 Then
                lc += s \ 38
                If s Mod 38 > 0 Then
                    lc += 1
                End If
            End If

            ' Keeps one slot beyond the estimate. lo still grows the array if more pages are
            ' added.
            ReDim kn(lc + 1)
            kl = lc + 1
            ' Each pass starts a new page with lo and fills it with li. li moves la forward, and
            ' the loop stops when la reaches the DataSet row count.
            While la <> ld.Tables("Conceptos").Rows.Count
                lo()
                li()
            End While
            ' Runs after the last li, so the chain, seals and totals land on page lb, or on pages
            ' that lk adds itself.
            lk()

            Dim [on] As Long
            Try
                ' Keeps the path up to and including its last dot. For example, C:\f\x.xml becomes
                ' C:\f\x., and appending pdf names the output beside the XML.
                [on] = InStrRev(ke, ".", -1)
                ke = Left(ke, [on])
                ' An existing PDF of the same name is deleted first, so Save writes a fresh file.
                If File.Exists(ke & "pdf") Then
                    File.Delete(ke & "pdf")
                End If
                ko.Save(ke & "pdf")

                Root.Reports.RT.ViewPDF(ke & "pdf")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try

        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
        ' Both image streams are closed here after saving, whether or not the report step above
        ' raised an error.
        If ky IsNot Nothing Then
            ky.Close()
        End If
        If kyImagen IsNot Nothing Then
            kyImagen.Close()
        End If
    End Sub

    ''' <summary>
    ''' Fills the current page with as many concept rows as fit. A first pass counts the printed
    ''' lines r for the rows starting at la. Headers and boxes are then sized from r, and a second
    ''' pass draws the rows and advances la.
    ''' </summary>
    Public Sub li()
        ' conceptos    
        kn(lb).AddMM(10, 90, New Root.Reports.RepString(ks, "Se recogera en"))
        kn(lb).AddMM(110, 90, New Root.Reports.RepString(ks, "Se entregara en"))

        kz = 41
        Dim zz As Integer = 0
        Dim r As Integer = 0
        Dim n As Integer = la
        Dim x As Integer = 0
        Dim offsetCantidadCliente As Integer = 0
        Dim yz As Integer = 0
        Dim w As Integer = 0
        Dim conceptoDesc As Integer = 75
        Dim Separacion As Integer = 0
        Dim descripcion2Line As Integer = 0
        Dim descripcion As String
        Dim descripcionCortada As String
        ' zz counts rows plus one per non-empty Descripcion2, so the block holds at most 21 of
        ' these counts. The loop also stops at the end of the concepts.
        While (zz <= 20 And n <> km.Conceptos.Length)
            descripcion = ld.Tables("Conceptos").Rows(n).Item("Descripcion")
            While descripcion <> ""
                ' Counts 75-character chunks; for example, a 160-character description gives
                ' chunks of 75, 75 and 10, so r grows by 3.
                descripcionCortada = Left(descripcion, conceptoDesc - offsetCantidadCliente)
                r += 1
                If (descripcion.Length) >= (conceptoDesc - offsetCantidadCliente) Then
                    descripcion = Right(descripcion, descripcion.Length - conceptoDesc + offsetCantidadCliente)
                Else
                    descripcion = ""
                End If
            End While

            If ld.Tables("Conceptos").Rows(n).Item("Descripcion2").ToString <> "" Then
                zz += 1
                ' lj returns the number of CRLF-separated lines, or 0 when there is no line break.
                ' In that case the text is counted in 75-character chunks like Descripcion.
                descripcion2Line = lj(ld.Tables("Conceptos").Rows(n).Item("Descripcion2").ToString)
                If descripcion2Line = 0 Then
                    descripcion = ld.Tables("Conceptos").Rows(n).Item("Descripcion2")
                    While descripcion <> ""
                        descripcionCortada = Left(descripcion, conceptoDesc - offsetCantidadCliente)
                        r += 1
                        If (descripcion.Length) >= (conceptoDesc - offsetCantidadCliente) Then
                            descripcion = Right(descripcion, descripcion.Length - conceptoDesc + offsetCantidadCliente)
                        Else
                            descripcion = ""
                        End If
                    End While
                Else
                    r += descripcion2Line
                End If
            End If

            ' A row that brings the count to 32 lines or more ends the pass without updating x.
            ' Rows from this one on can wait for the next page.
            If r >= 32 Then
                Exit While
            End If

            ' Offset from la of the last row counted; it is raised by one below and bounds the
            ' drawing loop.
            x = n - la
            n += 1
            zz += 1
        End While

        x += 1
        ' For example, r = 5 gives kk = 96 + 15 + 8 = 119. The outer frame height r*3 + 13 grows
        ' with the row count.
        kk = 96 + (r * 3) + 8

        kn(lb).AddMM(9, kk, New Root.Reports.RepRectMM(kx, kw, 191, r * 3 + 5 + 8))
        ' Because kk includes r*3, this height is always 99. The three header boxes stay fixed
        ' while only the outer frame grows.
        kn(lb).AddMM(9, kk - (r * 3) + 3 - 8, New Root.Reports.RepRectMM(kx, kw, 72, 8))
        kn(lb).AddMM(10, 95, New Root.Reports.RepString(kr, "VALOR UNITARIO"))
        kn(lb).AddMM(10, 98, New Root.Reports.RepString(kr, "CUOTA CONVENIDA POR TON."))
        kn(lb).AddMM(72, kk - (r * 3) + 3 - 8, New Root.Reports.RepRectMM(kx, kw, 64, 8))
        kn(lb).AddMM(73, 95, New Root.Reports.RepString(kr, "VALOR DECLARADO"))
        kn(lb).AddMM(73, 98, New Root.Reports.RepString(kr, "VOLUMEN"))
        kn(lb).AddMM(136, kk - (r * 3) + 3 - 8, New Root.Reports.RepRectMM(kx, kw, 64, 8))
        kn(lb).AddMM(137, 95, New Root.Reports.RepString(kr, "CONDICIONES DE PAGO"))

        ' This height is always 107, placing the column-title boxes at a fixed position.
        kn(lb).AddMM(9, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 26, 8))
        kn(lb).AddMM(9, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 10, 4))
        kn(lb).AddMM(19, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 18, 4))
        kn(lb).AddMM(35, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 72, 8))
        kn(lb).AddMM(107, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 10, 8))
        kn(lb).AddMM(117, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 10, 8))
        kn(lb).AddMM(127, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 18, 8))
        kn(lb).AddMM(145, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 30, 8))
        kn(lb).AddMM(175, kk - (r * 3) + 3, New Root.Reports.RepRectMM(kx, kw, 25, 8))
        ' offsetCantidadCliente stays 0 in this method, so every column sits at its literal
        ' position.
        kn(lb).AddMM(15 + offsetCantidadCliente, 102, New Root.Reports.RepString(kr, "BULTOS"))
        kn(lb).AddMM(10 + offsetCantidadCliente, 106, New Root.Reports.RepString(kr, "CANT."))
        kn(lb).AddMM(20 + offsetCantidadCliente, 106, New Root.Reports.RepString(kr, "EMBALAJE"))
        kn(lb).AddMM(36 + offsetCantidadCliente, 102, New Root.Reports.RepString(kr, "QUE EL REMITENTE DICE CONTIENEN"))
        kn(lb).AddMM(108 + offsetCantidadCliente, 102, New Root.Reports.RepString(kr, "PESO"))
        kn(lb).AddMM(118 + offsetCantidadCliente, 102, New Root.Reports.RepString(kr, "M3"))
        kn(lb).AddMM(118 + offsetCantidadCliente, 106, New Root.Reports.RepString(kr, "ESTIM"))
        kn(lb).AddMM(128 + offsetCantidadCliente, 102, New Root.Reports.RepString(kr, "PESO"))
        kn(lb).AddMM(128 + offsetCantidadCliente, 106, New Root.Reports.RepString(kr, "ESTIMADO"))
        kn(lb).AddMM(146 + offsetCantidadCliente, 102, New Root.Reports.RepString(kr, "CONCEPTO"))
        kn(lb).AddMM(187, 102, New Root.Reports.RepString(kr, "IMPORTE"))


        ' Draws rows from la while w runs from 0 through x, stopping early at the end of the
        ' concepts. Each row's height is 110 plus Separacion plus yz.
        While w <= x And la <> km.Conceptos.Length
            kn(lb).AddMM(10 + offsetCantidadCliente, 110 + Separacion + yz, New Root.Reports.RepString(kr, CStr(ld.Tables("Conceptos").Rows(la).Item("Cantidad"))))
            ' A null unit prints "Pieza". Otherwise the unit is cut to its first 10 characters.
            kn(lb).AddMM(20 + offsetCantidadCliente, 110 + Separacion + yz, New Root.Reports.RepString(kr, If(IsDBNull(ld.Tables("Conceptos").Rows(la).Item("Unidad")), "Pieza", Mid(ld.Tables("Conceptos").Rows(la).Item("Unidad"), 1, 10))))
            ' Right-aligned at 199 mm in "standard" format, which uses group separators and two
            ' decimals.
            kn(lb).AddRightMM(199, 110 + Separacion + yz, New Root.Reports.RepString(kr, Format(CDec(ld.Tables("Conceptos").Rows(la).Item("Importe")), "standard")))
            descripcion = ld.Tables("Conceptos").Rows(la).Item("Descripcion")
            While descripcion <> ""
                descripcionCortada = Left(descripcion, conceptoDesc - offsetCantidadCliente)
                ' Description chunks go in the column headed CONCEPTO, at 146 mm.
                kn(lb).AddMM(146 + offsetCantidadCliente, 110 + Separacion + yz, New Root.Reports.RepString(kr, descripcionCortada))
                If (descripcion.Length) >= (conceptoDesc - offsetCantidadCliente) Then
                    descripcion = Right(descripcion, descripcion.Length - conceptoDesc + offsetCantidadCliente)
                    ' Each description of 75 characters or more pushes every later line down 3 mm.
                    ' This also happens when exactly 75 characters leave nothing more to print.
                    Separacion += 3
                Else
                    descripcion = ""
                End If

            End While

            If ld.Tables("Conceptos").Rows(la).Item("Descripcion2").ToString <> "" Then
                Dim locX, locB As Integer
                Dim Flag As Integer = 0
                Dim flag2 As String = Chr(13) & Chr(10)
                For locX = 1 To Len(ld.Tables("Conceptos").Rows(la).Item("Descripcion2"))
                    locB = -1
                    ' Splits on CRLF. For "A", CRLF, "BC", the first match is at 2, so "A" is
                    ' printed. The search then resumes at 4, finds no break and prints "BC" as the
                    ' last line.
                    locB = InStr(locX, ld.Tables("Conceptos").Rows(la).Item("Descripcion2"), flag2)
                    If locB > 0 Then
                        kn(lb).AddMM(36, 110 + Separacion + yz, New Root.Reports.RepString(kr, Mid(Mid(ld.Tables("Conceptos").Rows(la).Item("Descripcion2"), locX, locB - locX), 1, conceptoDesc)))
                        yz += 3
                        ' Together with the For step, this moves locX two characters past the
                        ' match, beyond both CR and LF.
                        locX = locB + 1
                        Flag = 1
                    Else
                        ' Reached only once a break has been found. It prints the text after the
                        ' last break, then leaves the loop.
                        If Flag = 1 Then
                            kn(lb).AddMM(36, 110 + Separacion + yz, New Root.Reports.RepString(kr, Mid(Mid(ld.Tables("Conceptos").Rows(la).Item("Descripcion2"), locX, Len(ld.Tables("Conceptos").Rows(la).Item("Descripcion2")) - locX + 1), 1, conceptoDesc)))
                            yz += 3
                            Exit For
                        End If
                    End If

                Next

                ' Text without CRLF is printed in 75-character chunks at 36 mm, followed by one
                ' extra 3 mm gap.
                If Flag = 0 Then
                    descripcion = ld.Tables("Conceptos").Rows(la).Item("Descripcion2")
                    While descripcion <> ""
                        descripcionCortada = Left(descripcion, conceptoDesc - offsetCantidadCliente)
                        kn(lb).AddMM(36 + offsetCantidadCliente, 110 + Separacion + yz, New Root.Reports.RepString(kr, descripcionCortada))
                        If (descripcion.Length) >= (conceptoDesc - offsetCantidadCliente) Then
                            descripcion = Right(descripcion, descripcion.Length - conceptoDesc + offsetCantidadCliente)
                            Separacion += 3
                        Else
                            descripcion = ""
                        End If
                    End While
                    yz += 3
                End If
            End If
            ' Advancing la here is what lets lh's loop end and lets the next li continue from the
            ' following row.
            la += 1
            w += 1
            yz += 3
        End While
    End Sub
    ''' <summary>
    ''' Counts lines separated by CRLF. For example, "A", CRLF, "B", CRLF, "C" gives 3, and a string
    ''' ending in CRLF counts one more line. It returns 0 when there is no break, which li reads as
    ''' "measure by chunks instead".
    ''' </summary>
    Private Function lj(ByVal c As String) As Integer
        Dim e As String
        Dim o As Integer
        Dim s As Integer
        Dim [as] As Integer = 0
        s = 1
        e = Chr(13) & Chr(10)
        Dim [by] As Integer
        For [by] = 1 To Len(c)
            o = 0
            o = InStr([by], c, e)
            If o > 0 Then
                s += 1
                ' Together with the For step, this skips the LF that follows the CR just found.
                [by] = o + 1
                [as] = 1
            End If
        Next
        If [as] = 0 Then
            s = 0
        End If
        lj = s
    End Function

    ''' <summary>
    ''' Prints the stamp chain in 90-character lines under the concepts and starts continuation
    ''' pages when it overflows. It then draws the totals, the two seals, the folio, the optional
    ''' image and the payment details. All positions are relative to kk and the running offset o.
    ''' </summary>
    Public Sub lk()
        Dim c As String = kg.ToString
        Dim e As Integer = 0
        Dim o As Integer = 0
        Dim s As Integer = 0
        Dim [as] As String
        Dim [by] As Integer
        Dim separacionEspacio As Integer = 15
        Dim separacion As Integer
        Dim [do], fe As String
        separacion = kl

        Try
            ' Reads the tax regime from the first emisor row. A failure only shows a message, and
            ' the rest of the page is still drawn.
            kn(lb).AddMM(10, 27 + kk, New Root.Reports.RepString(kr, CStr(ld.Tables("emisor").Rows(0).Item("regimenfiscal"))))
        Catch ex As Exception
            MsgBox("Error en regimen fiscal" & ex.Message)
        End Try

        'emitir timbre fiscal digital
        kn(lb).AddMM(10, 30 + kk, New Root.Reports.RepString(kr, "Cadena original del complemento de certificación digital del SAT:"))
        o = 0
        [by] = 0
        ' Any exception inside this loop ends chain printing and is passed on to the caller.
        Try
            While Not c = ""

                ' The first 15 chain lines go on the current page, 3 mm apart.
                If [by] < separacionEspacio Then
                    [as] = Left(c, 90)
                    kn(lb).AddMM(10, 33 + kk + o, New Root.Reports.RepString(kr, [as]))
                    If c.Length >= 90 Then
                        c = Right(c, c.Length - 90)
                        o += 3
                    Else
                        c = ""
                    End If
                    [by] += 1
                Else
                    'Hay que dejar libre el primer renglon de la hoja (1 renglon)
                    If separacionEspacio = [by] Or [by] Mod 38 = 0 Then
                        o = 0
                        lo()
                        ll()
                        ' With s = 100 and kz = 41, ln places the totals starting at 166 - 100 +
                        ' 41 = 107 mm.
                        s = 100
                        Try
                            kn(lb).AddMM(10, 27 + kk + o, New Root.Reports.RepString(kr, CStr(ld.Tables("emisor").Rows(0).Item("regimenfiscal"))))
                        Catch ex As Exception
                            MsgBox("Error en regimen fiscal" & ex.Message)
                        End Try

                        'emitir timbre fiscal digital
                        kn(lb).AddMM(10, 30 + kk + o, New Root.Reports.RepString(kr, "Cadena original del complemento de certificación digital del SAT:"))
                        ' The totals block is drawn on each page added here. ln is called once
                        ' more after the loop with the same offset.
                        ln(s)
                    End If

                    [as] = Left(c, 90)
                    kn(lb).AddMM(10, 33 + kk + o, New Root.Reports.RepString(kr, [as]))
                    If c.Length >= 90 Then
                        c = Right(c, c.Length - 90)
                        o += 3
                    Else
                        c = ""
                    End If
                    [by] += 1
                End If
            End While
        Catch
            ' Any error while printing the chain ends lk. lh's handler then shows it, and no PDF
            ' is saved.
            Throw
        End Try


        ' s stays 0 only when the whole chain fit on the original page. In that case the totals
        ' are placed relative to kk by lm.
        If s = 0 Then
            lm()
        Else
            ln(s)
        End If


        'aqui inserta el sello del CFDI

        Try
            ' The seal is printed as its first 90 and last 82 characters. A 172-character value is
            ' split exactly, while other lengths overlap or are only partly shown. A null seal
            ' shows the error text.
            [do] = Left(lf.selloCFD, 90)
            fe = Right(lf.selloCFD, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            [do] = "#ERROR AL GENERAR EL SELLO DIGITAL"
            fe = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        kn(lb).AddMM(10, 46 + kk + o, New Root.Reports.RepString(kr, "Sello Digital del CFDI:"))
        kn(lb).AddMM(10, 49 + kk + o, New Root.Reports.RepString(kr, [do]))
        kn(lb).AddMM(10, 52 + kk + o, New Root.Reports.RepString(kr, fe))

        'aqui poner el sello del SAT
        Try
            [do] = Left(lf.selloSAT, 90)
            fe = Right(lf.selloSAT, 82)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message.ToString)
            [do] = "#ERROR AL GENERAR EL SELLO DIGITAL"
            fe = "#ERROR AL GENERAR EL SELLO DIGITAL"
        End Try

        ' The SAT seal sits above the CFD seal on the page, at 37 to 43 mm past kk + o, while the
        ' CFD seal sits at 46 to 52.
        kn(lb).AddMM(10, 37 + kk + o, New Root.Reports.RepString(kr, "Sello del SAT:"))
        kn(lb).AddMM(10, 40 + kk + o, New Root.Reports.RepString(kr, [do]))
        kn(lb).AddMM(10, 43 + kk + o, New Root.Reports.RepString(kr, fe))

        If le Then
            Dim lo As Long = InStrRev(ke, ".", -1)
            Dim [on] As String = Left(ke, lo)
            ' Opens the XML path with its extension replaced by jpg; the stream is closed at the
            ' end of lh.
            kyImagen = New System.IO.FileStream([on] & "jpg", FileMode.Open)
            If s = 0 Then
                kn(lb).AddRightMM(196, 62 + kk, New Root.Reports.RepImageMM(kyImagen, 32, 32))
            Else
                kn(lb).AddRightMM(196, 62 + kk, New Root.Reports.RepImageMM(kyImagen, 32, 32))
            End If

        End If

        kn(lb).AddMM(10, 55 + kk + o, New Root.Reports.RepString(kr, "Folio Fiscal:"))
        ' A failure reading the UUID leaves the folio line empty without a message.
        Try
            kn(lb).AddMM(10, 58 + kk + o, New Root.Reports.RepString(kr, CStr(lf.UUID)))
        Catch

        End Try

        Try
            ' The DataSet looks up tables by name without regard to case, so "VentaFPAgo" and
            ' "ventafpago" refer to the same table. Only the first row is printed.
            If (ld.Tables("VentaFPAgo").Rows.Count > 0) Then
                kn(lb).AddMM(10, 62 + kk + o, New Root.Reports.RepString(kr, "Forma de pago"))

                ' If either identifier is null, "Pago No Identificado" replaces the method,
                ' currency, exchange rate and amount.
                If (IsDBNull(ld.Tables("ventafpago").Rows(0).Item("IDFormaPago"))) Or (IsDBNull(ld.Tables("ventafpago").Rows(0).Item("IDVentaFPago"))) Then
                    kn(lb).AddMM(10, 65 + kk + o, New Root.Reports.RepString(kr, "Pago No Identificado"))
                Else
                    kn(lb).AddMM(10, 65 + kk + o, New Root.Reports.RepString(kr, CStr(ld.Tables("ventafpago").Rows(0).Item("FormaPago"))))

                    'moneda
                    kn(lb).AddMM(60, 62 + kk + o, New Root.Reports.RepString(kr, "Moneda"))
                    kn(lb).AddMM(60, 65 + kk + o, New Root.Reports.RepString(kr, CStr(If(IsDBNull(ld.Tables("ventafpago").Rows(0).Item("Moneda")), "", ld.Tables("ventafpago").Rows(0).Item("Moneda")))))

                    'tipo de cambio
                    kn(lb).AddMM(90, 62 + kk + o, New Root.Reports.RepString(kr, "Tipo de cambio"))
                    kn(lb).AddMM(90, 65 + kk + o, New Root.Reports.RepString(kr, If(IsDBNull(ld.Tables("ventafpago").Rows(0).Item("tipocambio")), "", Format(ld.Tables("ventafpago").Rows(0).Item("tipocambio"), "#,##0.00"))))

                    'importe
                    kn(lb).AddMM(120, 62 + kk + o, New Root.Reports.RepString(kr, "Importe"))
                    kn(lb).AddMM(120, 65 + kk + o, New Root.Reports.RepString(kr, If(IsDBNull(ld.Tables("ventafpago").Rows(0).Item("importe")), "", Format(ld.Tables("ventafpago").Rows(0).Item("importe"), "#,##0.00"))))
                End If

            Else
                kn(lb).AddMM(10, 62 + kk + o, New Root.Reports.RepString(kr, "Forma de pago"))
                kn(lb).AddMM(10, 65 + kk + o, New Root.Reports.RepString(kr, "Pago No Identificado"))
            End If
        Catch ex As Exception
            MsgBox("Error en pdf forma de pago " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Draws the column titles for a continuation page. It resets kz to 41 and kk to 101, so lines
    ''' that lk draws afterwards relative to kk start 134 mm down.
    ''' </summary>
    Public Sub ll()          'imprime los encabezados de cada hoja nueva

        kn(lb).AddMM(10, 90, New Root.Reports.RepString(ks, "Se recogera en"))
        kn(lb).AddMM(110, 90, New Root.Reports.RepString(ks, "Se entregara en"))

        kz = 41
        kk = 60 + kz

        kn(lb).AddMM(9, 60 + kz, New Root.Reports.RepRectMM(kx, kw, 191, 10))
        kn(lb).AddRightMM(20, 95, New Root.Reports.RepString(kr, "Cant."))
        kn(lb).AddMM(25, 95, New Root.Reports.RepString(kr, "Descripción"))
        kn(lb).AddRightMM(199, 95, New Root.Reports.RepString(kr, "Importe"))
        kn(lb).AddRightMM(180, 95, New Root.Reports.RepString(kr, "P.U."))
    End Sub

    ''' <summary>
    ''' Draws the amount in words, the payment note, and the right-aligned subtotal, discount, IVA,
    ''' retentions, IEPS and total column, all offset from kk. son moves down 4 mm per printed line.
    ''' </summary>
    Public Sub lm()
        'Importe con letra
        kn(lb).AddMM(9, 9 + kk, New Root.Reports.RepString(ks, "Total en letra:"))
        kn(lb).AddRightMM(200, 24 + kk, New Root.Reports.RepRectMM(kx, kw, 40, 24))
        kn(lb).AddMM(9, 24 + kk, New Root.Reports.RepRectMM(kx, kw, 149, 14))
        ' Drops the last five characters of the total's text; for example, a total rendered as
        ' 1234.5600 yields 1234 for the words.
        Dim c As String = Left(ld.Tables("Venta").Rows(0).Item("Total").ToString, ld.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        ' The cents are the last two characters of the standard-format total; for example,
        ' 1,234.56 gives 56.
        kn(lb).AddMM(10, 14 + kk, New Root.Reports.RepString(kr, kj.ack(Format(CDec(c), "############0")) & "PESOS " & Right(Format(ld.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))

        'Efectos fiscales
        kn(lb).AddMM(10, 22 + kk, New Root.Reports.RepString(kr, "EFECTOS FISCALES AL PAGO " & km.formaDePago.ToString))

        kn(lb).AddRightMM(178, 6 + kk, New Root.Reports.RepString(kr, "SubTotal:"))
        kn(lb).AddRightMM(199, 6 + kk, New Root.Reports.RepString(kr, Format(CDec(ld.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        Dim son As Integer = 6 + kk + 4
        Try
            ' Shown only when the discount is nonzero. A null or non-numeric value skips it
            ' silently.
            If (ld.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0) Then
                kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(ld.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "Desc.:"))
                son += 4
            End If
        Catch ex As Exception

        End Try
        Dim IEPS As Double = 0
        Try
            ' VB's And evaluates both sides, so a missing Impuestos raises an error here. This Try
            ' skips the IVA and IEPS lines in that case.
            If ((Not km.Impuestos Is Nothing) And (Not km.Impuestos.Traslados Is Nothing)) Then
                ' IVA is printed only from the first transfer, and only when its tax code is the
                ' enum's zero value.
                If (km.Impuestos.Traslados(0).impuesto = 0) Then
                    kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "IVA:"))
                    kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(km.Impuestos.Traslados(0).importe), "standard")))
                    son += 4
                End If
                If (Not km.Impuestos.Traslados Is Nothing) Then
                    ' Every IEPS transfer is summed into one line, which is printed below only
                    ' when the sum is positive.
                    For Each impTraslado In km.Impuestos.Traslados
                        If (impTraslado.impuesto = XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS) Then
                            IEPS += impTraslado.importe
                        End If
                    Next
                End If

            End If
        Catch

        End Try
        Try
            ' Shows the retention total when it is nonzero.
            If (km.Impuestos.totalImpuestosRetenidos <> 0) Then
                kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "Retenciones:"))
                kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(km.Impuestos.totalImpuestosRetenidos), "standard")))
                son += 4
            End If
        Catch

        End Try

        Try
            If (IEPS > 0) Then
                kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "IEPS:"))
                kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(IEPS), "standard")))
                son += 4
            End If
        Catch

        End Try
        Try
            ' The total is drawn three times, shifted by 0.1 mm, so the overprint makes it look
            ' heavier.
            kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "Total:"))
            kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, "$ " & Format(CDec(ld.Tables("Venta").Rows(0).Item("Total")), "standard")))

            kn(lb).AddRightMM(178.1, son, New Root.Reports.RepString(kr, "Total:"))
            kn(lb).AddRightMM(199.1, son, New Root.Reports.RepString(kr, "$ " & Format(CDec(ld.Tables("Venta").Rows(0).Item("Total")), "standard")))

            kn(lb).AddRightMM(178, son + 0.1, New Root.Reports.RepString(kr, "Total:"))
            kn(lb).AddRightMM(199, son + 0.1, New Root.Reports.RepString(kr, "$ " & Format(CDec(ld.Tables("Venta").Rows(0).Item("Total")), "standard")))
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Same totals block as lm, but positioned from the fixed base 166 - c + kz. For example, c =
    ''' 100 and kz = 41 put the subtotal at 107 mm. Unlike lm, the tax lines here are not wrapped in
    ''' Try, so their errors reach lk's caller.
    ''' </summary>
    Public Sub ln(ByVal c As Integer)
        'Importe con letra
        kn(lb).AddMM(9, 169 - c + kz, New Root.Reports.RepString(ks, "Total en letra:"))
        kn(lb).AddRightMM(200, 184 - c + kz, New Root.Reports.RepRectMM(kx, kw, 40, 24))
        kn(lb).AddMM(9, 184 - c + kz, New Root.Reports.RepRectMM(kx, kw, 149, 14))
        ' Same integer-part extraction as lm: the last five characters of the total's text are
        ' removed.
        Dim e As String = Left(ld.Tables("Venta").Rows(0).Item("Total").ToString, ld.Tables("Venta").Rows(0).Item("Total").ToString.Length - 5)
        kn(lb).AddMM(10, 174 - c + kz, New Root.Reports.RepString(kr, kj.ack(Format(CDec(e), "############0")) & "PESOS " & Right(Format(ld.Tables("Venta").Rows(0).Item("Total"), "standard"), 2) & "/100 M.N."))

        'Efectos fiscales
        kn(lb).AddMM(10, 182 - c + kz, New Root.Reports.RepString(kr, "EFECTOS FISCALES AL PAGO " & km.formaDePago.ToString))
        ' Appends the payment method a second time at 56 mm, or "Contado." when it is Nothing.
        If (km.formaDePago IsNot Nothing) Then
            kn(lb).AddMM(56, 182 - c + kz, New Root.Reports.RepString(kr, km.formaDePago.ToString & "."))
        Else
            kn(lb).AddMM(56, 182 - c + kz, New Root.Reports.RepString(kr, "Contado."))
        End If


        kn(lb).AddRightMM(178, 166 - c + kz, New Root.Reports.RepString(kr, "SubTotal:"))
        kn(lb).AddRightMM(199, 166 - c + kz, New Root.Reports.RepString(kr, Format(CDec(ld.Tables("Venta").Rows(0).Item("SubTotal")), "standard")))
        Dim son As Integer = 166 - c + kz + 4
        Try
            If (ld.Tables("Venta").Rows(0).Item("DescImporte") <> 0.0) Then
                kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(ld.Tables("Venta").Rows(0).Item("DescImporte")), "standard")))
                kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "Desc.:"))
                son += 4
            End If
        Catch ex As Exception

        End Try
        Dim IEPS As Double = 0
        ' Without a Try, a missing Impuestos raises here and ends the report in lh's handler.
        If ((Not km.Impuestos Is Nothing) And (Not km.Impuestos.Traslados Is Nothing)) Then
            If (km.Impuestos.Traslados(0).impuesto = 0) Then
                kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "IVA:"))
                kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(km.Impuestos.Traslados(0).importe), "standard")))
                son += 4
            End If
            If (Not km.Impuestos.Traslados Is Nothing) Then
                For Each impTraslado In km.Impuestos.Traslados
                    If (impTraslado.impuesto = XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS) Then
                        IEPS += impTraslado.importe
                    End If
                Next
            End If

        End If

        ' Retentions print only when nonzero. The IEPS line follows, with son moving 4 mm per
        ' printed line.
        If (km.Impuestos.totalImpuestosRetenidos <> 0) Then
            kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "Retenciones:"))
            kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(km.Impuestos.totalImpuestosRetenidos), "standard")))
            son += 4
        End If


        If (IEPS > 0) Then
            kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "IEPS:"))
            kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, Format(CDec(IEPS), "standard")))
            son += 4
        End If


        ' Overprinted three times with 0.1 mm shifts, as in lm.
        kn(lb).AddRightMM(178, son, New Root.Reports.RepString(kr, "Total:"))
        kn(lb).AddRightMM(199, son, New Root.Reports.RepString(kr, "$ " & Format(CDec(ld.Tables("Venta").Rows(0).Item("Total")), "standard")))

        kn(lb).AddRightMM(178.1, son, New Root.Reports.RepString(kr, "Total:"))
        kn(lb).AddRightMM(199.1, son, New Root.Reports.RepString(kr, "$ " & Format(CDec(ld.Tables("Venta").Rows(0).Item("Total")), "standard")))

        kn(lb).AddRightMM(178, son + 0.1, New Root.Reports.RepString(kr, "Total:"))
        kn(lb).AddRightMM(199, son + 0.1, New Root.Reports.RepString(kr, "$ " & Format(CDec(ld.Tables("Venta").Rows(0).Item("Total")), "standard")))

    End Sub

    Public Sub lo()
        ' Raises lb before use, so page numbers start at 1; kn grows when lb passes the bound set
        ' in lh.
        lb += 1
        If lb > kn.GetUpperBound(0) Then ReDim Preserve kn(lb)
        kn(lb) = New Root.Reports.Page(ko)
        Dim c As New System.Text.StringBuilder("")

        kn(lb).AddRightMM(130, 12, New Root.Reports.RepString(ks, "Serie"))
        kn(lb).AddRightMM(130, 16, New Root.Reports.RepString(kr, km.serie))

        kn(lb).AddRightMM(150, 12, New Root.Reports.RepString(ks, "Folio"))
        kn(lb).AddRightMM(150, 16, New Root.Reports.RepString(kr, km.folio))

        kn(lb).AddRightMM(200, 12, New Root.Reports.RepString(ks, "No. de Serie del Certificado:"))
        kn(lb).AddRightMM(200, 16, New Root.Reports.RepString(kr, km.noCertificado))

        kn(lb).AddMM(10, 12, New Root.Reports.RepString(ks, "COMPROBANTE FISCAL DIGITAL"))
        kn(lb).AddMM(10, 16, New Root.Reports.RepString(kq, "Este documento es una representación impresa de un CFDI"))
        kn(lb).AddMM(10, 21, New Root.Reports.RepString(ks, "EMISOR"))
        kn(lb).AddMM(100, 21, New Root.Reports.RepString(ks, "LUGAR DE EXPEDICION"))
        kn(lb).AddMM(9, 55, New Root.Reports.RepRectMM(kx, kw, 155, 33))
        kn(lb).AddMM(165, 30, New Root.Reports.RepRectMM(kx, kw, 35, 8))
        kn(lb).AddMM(166, 21, New Root.Reports.RepString(ks, "Fecha de Expedición"))
        ' The page number is lb, and the total is lc, which is the estimate made in lh.
        kn(lb).AddRightMM(164, 21, New Root.Reports.RepString(ku, "Pág. " & lb.ToString & " de " & lc.ToString & "."))
        ' Drawn only when lh opened the logo. Errors while placing it are ignored.
        If Not ky Is Nothing Then
            Try
                kn(lb).AddMM(10, 48, New Root.Reports.RepImageMM(ky, 26, 25))
            Catch
            End Try
        End If

        'emisor splitter

        'aqui va la calle
        Try
            ' Each address part has its own Try. A missing part throws on ToString, and its text
            ' is replaced by an empty string, or by "." for the exterior number.
            c.Append(km.Emisor.ExpedidoEn.calle.ToString)
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append(" No. " & km.Emisor.ExpedidoEn.noExterior.ToString & ".")
        Catch
            c.Append(".")
        End Try

        Try
            c.Append(" Interior " & km.Emisor.ExpedidoEn.noInterior.ToString & ".")
        Catch
            c.Append("")
        End Try

        Try
            c.Append(" Col. " & km.Emisor.ExpedidoEn.colonia.ToString & ".")
        Catch
            c.Append("")
        End Try

        Try
            c.Append(" C.P. " & km.Emisor.ExpedidoEn.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        kn(lb).AddMM(100, 25, New Root.Reports.RepString(ku, c.ToString))

        c = New System.Text.StringBuilder("")
        'aqui va el municipio y estado
        Try
            c.Append(km.Emisor.ExpedidoEn.localidad.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append("Mpio.: " & km.Emisor.ExpedidoEn.municipio.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append("Edo.: " & km.Emisor.ExpedidoEn.estado.ToString & ", ")
        Catch ex As Exception
            c.Append("")
        End Try

        Try
            c.Append(km.Emisor.ExpedidoEn.pais.ToString)
        Catch ex As Exception
            c.Append("")
        End Try
        kn(lb).AddMM(100, 27, New Root.Reports.RepString(ku, c.ToString))


        ' aqui va el nombre y la razon social
        kn(lb).AddMM(39, 27, New Root.Reports.RepString(kq, Mid(km.Emisor.nombre.ToString, 1, 34)))
        kn(lb).AddMM(39, 31, New Root.Reports.RepString(kq, Mid(km.Emisor.nombre.ToString, 35, km.Emisor.nombre.ToString.Length)))
        kn(lb).AddMM(39, 35, New Root.Reports.RepString(kq, km.Emisor.rfc.ToString))

        c = New System.Text.StringBuilder("")
        Try
            c.Append(km.Emisor.DomicilioFiscal.calle.ToString)
        Catch ex As Exception
            c.Append("")
        End Try
        Try
            c.Append(" No. " & km.Emisor.DomicilioFiscal.noExterior.ToString & ".")
        Catch ex As Exception
            c.Append(".")
        End Try

        Try
            c.Append(" Interior " & km.Emisor.DomicilioFiscal.noInterior.ToString & ".")
        Catch
            c.Append("")
        End Try

        Try
            c.Append(" Col. " & km.Emisor.DomicilioFiscal.colonia.ToString & ".")
        Catch
            c.Append("")
        End Try

        Try
            c.Append(" C.P. " & km.Emisor.DomicilioFiscal.codigoPostal.ToString & ".")
        Catch ex As Exception
            c.Append("")
        End Try
        kn(lb).AddMM(10, 50, New Root.Reports.RepString(kr, c.ToString))

        c = New System.Text.StringBuilder("")
        Try
            c.Append(km.Emisor.DomicilioFiscal.localidad.ToString & ", ")
        Catch
            c.Append("")
        End Try

        Try
            c.Append("Mpio.: " & km.Emisor.DomicilioFiscal.municipio.ToString & ", ")
        Catch
            c.Append("")
        End Try

        Try
            c.Append("Edo.: " & km.Emisor.DomicilioFiscal.estado.ToString & ", ")
        Catch
            c.Append("")
        End Try

        Try
            c.Append(km.Emisor.DomicilioFiscal.pais.ToString)
        Catch
            c.Append("")
        End Try

        kn(lb).AddMM(10, 54, New Root.Reports.RepString(kr, c.ToString))

        kn(lb).AddCB_MM(182.5, 27, New Root.Reports.RepString(kr, km.fecha))

        kn(lb).AddMM(166, 34, New Root.Reports.RepString(ks, "Fecha de Certificación"))
        kn(lb).AddMM(165, 43, New Root.Reports.RepRectMM(kx, kw, 35, 8))

        'Aqui va la fecha de certificación y el número de certificado SAT
        Dim fecha As String
        ' The stamping date is shown as year-month-day and 24-hour time.
        fecha = Format(lf.FechaTimbrado, "yyyy-MM-dd") & " " & Format(lf.FechaTimbrado, "HH:mm:ss")
        kn(lb).AddCB_MM(182.5, 40, New Root.Reports.RepString(kr, fecha))

        kn(lb).AddMM(166, 46, New Root.Reports.RepString(ks, "No. Serie Certificado SAT"))
        kn(lb).AddMM(165, 55, New Root.Reports.RepRectMM(kx, kw, 35, 8))

        Try
            kn(lb).AddCB_MM(182.5, 52, New Root.Reports.RepString(kr, lf.noCertificadoSAT))
        Catch

        End Try

        Try
            ' A null condition or "C" prints "Contado.", and any other value prints "Credito.".
            ' Errors are ignored.
            If (IsDBNull(ld.Tables("Venta").Rows(0).Item("CondPago"))) Then
                kn(lb).AddRightMM(163.5, 54, New Root.Reports.RepString(kr, "Contado."))

            Else
                If (ld.Tables("Venta").Rows(0).Item("CondPago") = "C") Then
                    kn(lb).AddRightMM(163.5, 54, New Root.Reports.RepString(kr, "Contado."))
                Else
                    kn(lb).AddRightMM(163.5, 54, New Root.Reports.RepString(kr, "Credito."))

                End If
            End If

        Catch

        End Try

        ' With format "2", the sender block comes from the first CartaPorte row and the recipient
        ' block from the voucher's Receptor. The other branch swaps these two sources.
        If ld.Tables("Emisor").Rows(0).Item("FormatoFactura").ToString = "2" Then
            kn(lb).AddMM(10, 60, New Root.Reports.RepString(ks, "RECEPTOR"))
            kn(lb).AddMM(9, 85, New Root.Reports.RepRectMM(kx, kw, 191, 23))
            kn(lb).AddMM(109, 85, New Root.Reports.RepRectMM(kx, kw, 91, 23))
            kn(lb).AddMM(10, 69, New Root.Reports.RepString(kr, "REMITENTE  " & ld.Tables("CartaPorte").Rows(0).Item("EnviarNombre")))
            kn(lb).AddMM(10, 75, New Root.Reports.RepString(kr, "RFC  " & ld.Tables("CartaPorte").Rows(0).Item("EnviarRFC")))
            c = New System.Text.StringBuilder("Domicilio  ")
            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarDom") & ".")
            Catch ex As Exception
                c.Append("")
            End Try

            kn(lb).AddMM(10, 78, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("ORIGEN   ")
            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarContacto") & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarPob") & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            kn(lb).AddMM(10, 66, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("Destino  ")
            Try
                c.Append(km.Receptor.Domicilio.referencia.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.localidad.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.municipio.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.estado.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.pais.ToString)
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 66, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("Destinatario  ")
            Try
                c.Append(Mid(km.Receptor.nombre.ToString, 1, 105))
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 69, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("RFC  ")
            Try
                c.Append(km.Receptor.rfc.ToString)
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 72, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("Domicilio  ")
            Try
                c.Append(km.Receptor.Domicilio.calle.ToString & " ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("No. " & km.Receptor.Domicilio.noExterior.ToString & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("Interior " & km.Receptor.Domicilio.noInterior.ToString & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("Col. " & km.Receptor.Domicilio.colonia.ToString & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("C.P. " & km.Receptor.Domicilio.codigoPostal.ToString & ".")
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 75, New Root.Reports.RepString(kr, c.ToString))

        Else
            kn(lb).AddMM(10, 60, New Root.Reports.RepString(ks, "RECEPTOR"))
            kn(lb).AddMM(9, 85, New Root.Reports.RepRectMM(kx, kw, 191, 23))
            kn(lb).AddMM(109, 85, New Root.Reports.RepRectMM(kx, kw, 91, 23))
            ' The receiver name is split at 105 characters over two lines.
            kn(lb).AddMM(10, 69, New Root.Reports.RepString(kr, "REMITENTE  " & Mid(km.Receptor.nombre.ToString, 1, 105)))
            kn(lb).AddMM(10, 72, New Root.Reports.RepString(kr, Mid(km.Receptor.nombre.ToString, 106, km.Receptor.nombre.ToString.Length)))

            kn(lb).AddMM(10, 75, New Root.Reports.RepString(kr, "RFC  " & km.Receptor.rfc.ToString))

            c = New System.Text.StringBuilder("Domicilio  ")
            Try
                c.Append(km.Receptor.Domicilio.calle.ToString & " ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("No. " & km.Receptor.Domicilio.noExterior.ToString & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("Interior " & km.Receptor.Domicilio.noInterior.ToString & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("Col. " & km.Receptor.Domicilio.colonia.ToString & ". ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append("C.P. " & km.Receptor.Domicilio.codigoPostal.ToString & ".")
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(10, 78, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("ORIGEN   ")
            Try
                c.Append(km.Receptor.Domicilio.referencia.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.localidad.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.municipio.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.estado.ToString & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(km.Receptor.Domicilio.pais.ToString)
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(10, 66, New Root.Reports.RepString(kr, c.ToString))

            ' In this layout the destination side shows the waybill contact, town, name, RFC and
            ' address from the first CartaPorte row.
            c = New System.Text.StringBuilder("Destino  ")
            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarContacto") & ", ")
            Catch ex As Exception
                c.Append("")
            End Try

            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarPob"))
            Catch ex As Exception
                c.Append("")
            End Try

            kn(lb).AddMM(110, 66, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("Destinatario  ")
            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarNombre"))
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 69, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("RFC  ")
            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarRFC"))
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 72, New Root.Reports.RepString(kr, c.ToString))

            c = New System.Text.StringBuilder("Domicilio  ")
            Try
                c.Append(ld.Tables("CartaPorte").Rows(0).Item("EnviarDom"))
            Catch ex As Exception
                c.Append("")
            End Try
            kn(lb).AddMM(110, 75, New Root.Reports.RepString(kr, c.ToString))
        End If

    End Sub
End Module
