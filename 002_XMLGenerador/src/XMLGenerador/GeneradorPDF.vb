Imports System.IO
Imports System.Drawing
Imports Root.Reports
Imports System.Text
Namespace XMLGenerador
Module GeneradorPDF
    Private cadenaConfig As String
    Friend lector As StreamReader
    Private cadenaOriginal As String
    Friend rutaArchivo As String
    Friend sbTexto As StringBuilder
    Friend nombreArchivo As String
    Friend contador As Integer
    Private letras As Letras
    Private renglon, columna As Integer
    Public comprobante As cfdv32.Comprobante
    Private paginas As Page()
    Private reporte As Report
    Private fuente As FontDef
    Private fpNormal, fpNegro, fpGris, fpRojo, fpChica As FontProp
    Private fpMediana As FontProp
    Private brocha As BrushProp
    Private pluma As PenProp
    Private flujo As FileStream
    Private posicionX, posicionY, numPagina, totalLineas As Integer
    Private datos As DataSet
    Private escalarCarta As Boolean                      'activa el escalador adaptable a tamaño de carta
    Private timbre As TimbreFiscalDigital

    ''' <summary>
    ''' A module's Sub New runs once, before the first use of any member, so every PDF produced
    ''' later shares these objects and any value they hold from earlier calls.
    ''' </summary>
    Sub New()
        cadenaConfig = ""
        sbTexto = New StringBuilder("")
        letras = New Letras
        renglon = 0
        comprobante = New cfdv32.Comprobante
        ' Starts the page array with a single slot, index 0, which holds Nothing until a page is
        ' assigned.
        ReDim paginas(0)
        ' The font, brush and pen below are each built against this report, so they must be
        ' created after it.
        reporte = New Report(New Root.Reports.PdfFormatter)
        fuente = New FontDef(reporte, FontDef.StandardFont.Helvetica)
        ' FontPropMM sizes are in millimetres: 2 here, 1.5 for medium and 1 for small; fpNormal
        ' and fpNegro end up identical.
        fpNormal = New FontPropMM(fuente, 2, Color.Black)
        fpNegro = New FontPropMM(fuente, 2, Color.Black)
        fpGris = New FontPropMM(fuente, 2, Color.LightGray)
        fpRojo = New FontPropMM(fuente, 2, Color.Red)
        fpChica = New FontPropMM(fuente, 1, Color.Black)
        fpMediana = New FontPropMM(fuente, 1.5, Color.Black)
        brocha = New BrushProp(reporte, Color.Beige)
        pluma = New PenProp(reporte, 0.2, Color.Black)
        posicionY = 0
        numPagina = 0
    End Sub

    ''' <summary>
    ''' Callers may leave out mostrar, which then defaults to False.
    ''' </summary>
    Public Sub GenerarPDF(ByVal archivoXml As String, ByVal archivoPdf As String, ByVal dsDatos As DataSet, ByVal timbreFiscal As TimbreFiscalDigital, Optional ByVal mostrar As Boolean = False)
    End Sub
    Public Sub EncabezadoPagina()
    End Sub
    Public Sub PiePagina()
    End Sub
    Public Sub DibujarConceptos()
    End Sub
    Public Sub DibujarTotales()
    End Sub
    Public Sub NuevaPagina(ByVal numero As Integer)
    End Sub
    Public Sub DibujarSellos()
    End Sub
End Module
End Namespace
