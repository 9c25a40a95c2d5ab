Imports System.IO
Imports System.Text
Imports Root.Reports
Imports XMLGenerador

Namespace InvoiceReportCfd22
Module InvoiceReport

    Public comprobante As New cfdv22.Comprobante

    ''' <summary>
    ''' Read once, when the module is first used, so later changes to the process's command line are
    ''' not seen.
    ''' </summary>
    Dim commandLine As String = Environment.CommandLine

    Friend reader As StreamReader

    Dim textLine As String
    Friend xmlPath As String
    Friend buffer As New StringBuilder("")
    Friend fileName As String

    ''' <summary>
    ''' With an upper bound of 0, this array holds exactly one Page slot.
    ''' </summary>
    Dim pages(0) As Page
    ''' <summary>
    ''' The PdfFormatter makes this report render as PDF. Module fields initialize in textual order,
    ''' so this must stay above the font, brush and pen fields that take the report as an argument.
    ''' </summary>
    Dim report As New Report(New PdfFormatter())
    Dim fontDef As New FontDef(report, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' FontPropMM sizes are in millimetres, so these fonts are 2 mm high and the small ones 1.5 mm.
    ''' The color functions are called while the module initializes.
    ''' </summary>
    Dim fontNormal As New FontPropMM(fontDef, 2, TextColor())
    Dim fontText As New FontPropMM(fontDef, 2, TextColor())
    Dim fontHeader As New FontPropMM(fontDef, 2, HeaderColor())
    Dim fontTitle As New FontPropMM(fontDef, 2, TitleColor())
    Dim fontSmall As New FontPropMM(fontDef, 1.5, TextColor())
    Dim fontSmallText As New FontPropMM(fontDef, 1.5, TextColor())
    Dim brush As New BrushProp(report, BrushColor())
    ''' <summary>
    ''' 0.2 is the line width given to PenProp.
    ''' </summary>
    Dim pen As New PenProp(report, 0.2, PenColor())
    Dim fileStream As FileStream
    Dim posX As Integer
    Dim posY As Integer = 0
    Dim rowCount As Integer = 0
    Dim pageCount As Integer
    Dim dataSet As DataSet

    Dim amountInWords As New Letras
    Dim rowIndex As Integer = 0
    Dim columnIndex As Integer = 0

    Friend counter As Integer

    Public Sub CreateReport(ByVal sourcePath As String, ByVal targetPath As String,
                                         ByVal data As DataSet)

    End Sub

    Public Sub CheckTaxStatus()


    End Sub


    ''' <summary>
    ''' Always returns 0, whatever text is passed, including Nothing.
    ''' </summary>
    Private Function ParseValue(ByVal text As String) As Integer

        Return 0


    End Function

    Public Sub LoadData()

    End Sub

    Public Sub DrawHeader()

    End Sub

    Public Sub DrawDetails()

    End Sub


    Public Sub PrintReport()

    End Sub

    Public Sub DrawBarcode(ByVal value As Integer)

    End Sub

    Public Sub SaveReport()

    End Sub

    Friend Function TextColor() As System.Drawing.Color
    End Function

    Friend Function HeaderColor() As System.Drawing.Color
    End Function
    Friend Function TitleColor() As System.Drawing.Color
    End Function
    Friend Function BrushColor() As System.Drawing.Color
    End Function
    Friend Function PenColor() As System.Drawing.Color
    End Function

End Module
End Namespace
