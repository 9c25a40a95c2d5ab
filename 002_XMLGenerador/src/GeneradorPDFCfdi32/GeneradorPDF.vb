Imports Root.Reports
Imports System.IO
Imports System.Text
Imports System.Math
Imports System.Data
Imports System.Drawing
Imports System.BitConverter

Namespace GeneradorPDFCfdi32
Partial Module GeneradorPDF

#Region " Variables "

    Private saltoLinea As String
    Friend lectorArchivo As StreamReader
    Private rutaArchivo As String
    Friend textoArchivo As String
    Friend sbTexto As StringBuilder
    Friend textoLinea As String
    Friend contadorLineas As Integer
    Private convLetras As XMLGenerador.Letras
    Private numeroPagina As Integer
    Private totalPaginas As Integer
    Public cfdComprobante As XMLGenerador.cfdv32.Comprobante
    Dim paginas As Page()
    Dim reporte As Report
    Dim fuenteDef As FontDef
    Dim fuenteNormal As FontProp
    Dim fuenteNegra As FontProp
    Dim fuenteRoja As FontProp
    Dim fuenteRojaAlt As FontProp
    Dim fuenteChica As FontProp
    Dim fuenteMediana As FontProp
    Dim brocha As BrushProp
    Dim pluma As PenProp
    Dim archivoStream As FileStream
    Dim posX As Integer
    Dim posY As Integer
    Dim renglon As Integer
    Dim columna As Integer
    Dim dsDatos As DataSet
    Dim conMarca As Boolean
    Dim timbreFiscal As XMLGenerador.TimbreFiscalDigital
    ''' <summary>
    ''' As a Sub New inside a Module, this is the shared constructor, so it runs once before the
    ''' module's members are first used, and every field below is set before any drawing routine can
    ''' read it.
    ''' </summary>
    Sub New()
        ' The obfuscator's start-up call (ObEx8wkNKXeiqM9y6nQ.AakpkVkGGCJdMxJtuoW.Tm5HUAvzHH32J) is left out:
        ' its class is not in the repository and nothing in this module uses what it sets up.
        ' Takes the line break from Console.Out, so text built with saltoLinea uses the platform
        ' newline, CRLF on Windows.
        saltoLinea = Console.Out.NewLine
        sbTexto = New StringBuilder("")
        convLetras = New XMLGenerador.Letras
        numeroPagina = 0
        totalPaginas = 0
        cfdComprobante = New XMLGenerador.cfdv32.Comprobante()
        ' An upper bound of 0 gives an array of exactly one Page slot, which stays Nothing until a
        ' page is assigned.
        paginas = New Page(0) {}
        ' Giving the report a PdfFormatter makes its output PDF; the font definition, brush and
        ' pen below are all bound to this report, so it must exist first.
        reporte = New Report(New PdfFormatter())

        fuenteDef = New FontDef(reporte, FontDef.StandardFont.Helvetica)
        ' These four 2 mm Helvetica properties share fuenteDef: the first two print black and the
        ' last two print red.
        fuenteNormal = New FontPropMM(fuenteDef, 2, Color.Black)
        fuenteNegra = New FontPropMM(fuenteDef, 2, Color.Black)
        fuenteRoja = New FontPropMM(fuenteDef, 2, Color.Red)
        fuenteRojaAlt = New FontPropMM(fuenteDef, 2, Color.Red)

        ' Smaller sizes from the same definition, 1 mm and 1.5 mm, both black.
        fuenteChica = New FontPropMM(fuenteDef, 1, Color.Black)
        fuenteMediana = New FontPropMM(fuenteDef, 1.5, Color.Black)
        brocha = New BrushProp(reporte, Color.Black)
        ' The pen draws black lines of width 0.2 on reporte.
        pluma = New PenProp(reporte, 0.2, Color.Black)
        posY = 0
        renglon = 0
    End Sub
#End Region

#Region "GENERACION PDF"

    Sub GenerarPDF(rutaOrigen As String, rutaDestino As String, datos As System.Data.DataSet, timbre As XMLGenerador.TimbreFiscalDigital, Optional abrir As Boolean = False)

    End Sub

#End Region

End Module
End Namespace
