Imports System.Math
Imports System.Drawing.Printing
Imports Root.Reports
Imports System.IO

Namespace ImpresionCfd22
Module PdfCfd22
#Region "Declaraciones"
    Dim sFolio As String = String.Empty


    ''' <summary>
    ''' Opened by AbrirArchivo and closed only by CerrarArchivo, so the source file stays open between
    ''' those two calls.
    ''' </summary>
    Friend srArchivoXml As StreamReader
    Dim sRutaPdf As String

    Friend sContenidoXml As String
    Friend W9989dPyBE As New System.Text.StringBuilder("")
    ''' <summary>
    ''' The source path with every ".xml" replaced by ".pdf", matched case-sensitively; only its
    ''' folder and base name are used later to build the saved PDF path.
    ''' </summary>
    Friend sRutaBasePdf As String
    Friend iPaginaActual As Integer
    Dim oLetras As New XMLGenerador.Letras
    Dim iRenglon As Integer = 0
    Dim iColumna As Integer = 0

    ''' <summary>
    ''' The type test in GenerarReportePdf reads this field after the XML is parsed into it, so it checks
    ''' the document just loaded.
    ''' </summary>
    Public oComprobante As New XMLGenerador.cfdv22.Comprobante

    Dim aPaginas(0) As Page
    Dim oReporte As New Report(New PdfFormatter)
    Dim oFontDef As New FontDef(oReporte, FontDef.StandardFont.Helvetica)
    Dim fpNormal As FontProp = New FontPropMM(oFontDef, 2, Color.Black)
    Dim fpTexto As FontProp = New FontPropMM(oFontDef, 2, Color.Black)
    Dim fpAzul As FontProp = New FontPropMM(oFontDef, 2, Color.DarkBlue)
    Dim fpRojo As FontProp = New FontPropMM(oFontDef, 2, Color.Red)
    Dim fpChica As FontProp = New FontPropMM(oFontDef, 1.5, Color.Black)
    Dim fpChica2 As FontProp = New FontPropMM(oFontDef, 1.5, Color.Black)
    Dim bpNegro As New BrushProp(oReporte, Color.Black)
    Dim ppLinea As New PenProp(oReporte, 0.2, Color.Black)

    Dim fsArchivo As System.IO.FileStream
    Dim iPosY As Integer
    Dim iPosX As Integer = 0
    Dim iContador As Integer = 0
    Dim iLinea As Integer

    Dim dsDatos As System.Data.DataSet


#End Region
    ''' <summary>
    ''' Keeps the dataset for the type test, derives the PDF path, and reads the whole file into
    ''' sContenidoXml; the file is opened for reading only, so a missing file throws.
    ''' </summary>
    Public Sub AbrirArchivo(ByVal e As String, ByVal o As String, ByVal v As System.Data.DataSet)
        Try

            dsDatos = v
            sRutaBasePdf = Replace(e, ".xml", ".pdf")
            srArchivoXml = New StreamReader(IO.File.Open(e, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))

            If Not srArchivoXml Is Nothing Then
                sContenidoXml = srArchivoXml.ReadToEnd
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub GenerarReportePdf()
        ' Runs for types I, E and T, or for P when the first row's ID is not "103". The first row
        ' of dsDatos.Tables(0) is read only for type P.
        oComprobante = XMLGenerador.cfdv22.Comprobante.LoadXml(sContenidoXml)
        If oComprobante.TipoDeComprobante = "I" OrElse oComprobante.TipoDeComprobante = "E" OrElse oComprobante.TipoDeComprobante = "T" OrElse (oComprobante.TipoDeComprobante = "P" AndAlso dsDatos.Tables(0).Rows(0).Item("ID").ToString <> "103") Then
            Try




                oReporte = New Report(New PdfFormatter)

                ' Keeps a single page slot and fills it with a page of the new report.
                ReDim Preserve aPaginas(0)
                aPaginas(0) = oReporte.NewPage()
                iPaginaActual = 0

                ' Fonts, brush and pen are built against a specific Report, so they are rebuilt
                ' for the new oReporte.
                oFontDef = New FontDef(oReporte, FontDef.StandardFont.Helvetica)
                fpNormal = New FontPropMM(oFontDef, 2, Color.Black)
                fpTexto = New FontPropMM(oFontDef, 2, Color.Black)
                fpAzul = New FontPropMM(oFontDef, 2, Color.DarkBlue)
                fpRojo = New FontPropMM(oFontDef, 2, Color.Red)
                fpChica = New FontPropMM(oFontDef, 1.5, Color.Black)
                fpChica2 = New FontPropMM(oFontDef, 1.5, Color.Black)
                bpNegro = New BrushProp(oReporte, Color.Black)
                ppLinea = New PenProp(oReporte, 0.2, Color.Black)


                iPosY = 0
                iLinea = 0
                iPosX = 0

                'Inicio generar PDF

                sRutaPdf = System.IO.Path.GetDirectoryName(sRutaBasePdf) + "\" + Replace(System.IO.Path.GetFileNameWithoutExtension(sRutaBasePdf) & Now.Ticks.ToString, ".", "") & ".pdf"

                ' Ticks are added to the name and dots are stripped, so "C:\f\A.1.pdf" becomes
                ' "C:\f\A1" plus the tick count, plus ".pdf".
                oReporte.Save(sRutaPdf)


                ' The PDF is deleted right after saving, so no file remains.
                System.IO.File.Delete(sRutaPdf)
            Catch ex As Exception
                Throw ex
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Throws if AbrirArchivo has not opened the reader first.
    ''' </summary>
    Public Sub CerrarArchivo()

        srArchivoXml.Close()
    End Sub

    ''' <summary>
    ''' The text argument is ignored; this always returns 0.
    ''' </summary>
    Private Function InicializarLetras(ByVal texto As String) As Integer
        oLetras = New XMLGenerador.Letras
        Return 0
    End Function

    Public Sub JAs8IlVE2K()

    End Sub

    Public Sub xhR8u6QIbc()



    End Sub

    Public Sub wmo8xRhKsJ()

    End Sub
    Public Sub Ffx8rbAdgI(ByVal e As Integer)


    End Sub

    Public Sub kfQ8vPNTx1()



    End Sub

End Module
End Namespace
