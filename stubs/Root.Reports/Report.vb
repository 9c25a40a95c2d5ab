' Stand-in for the Report.NET PDF library (namespace Root.Reports): only the members XMLGen calls.
' Positions are in millimetres from the top left of an A4 page. AddMM puts an object's bottom left
' corner at the point (for text: the start of its baseline), AddRightMM its bottom right corner and
' AddCB_MM its bottom centre. Report.Save writes a PDF 1.4 file with the standard fonts in
' WinAnsiEncoding, RGB colours, rectangles, lines and JPEG images.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Root.Reports

    Public Class Report
        Friend ReadOnly Pages As New List(Of Page)
        Friend ReadOnly Formatter As PdfFormatter

        Public Sub New(ByVal formatter As PdfFormatter)
            Me.Formatter = If(formatter, New PdfFormatter)
        End Sub

        Public Function NewPage() As Page
            Return New Page(Me)
        End Function

        Public Sub Save(ByVal sFileName As String)
            Using fs As New FileStream(sFileName, FileMode.Create, FileAccess.Write)
                Formatter.Write(Me, fs)
            End Using
        End Sub
    End Class

    ''' <summary>Report.NET opens the saved file in a viewer; this stand-in saves it and opens nothing.</summary>
    Public NotInheritable Class RT
        Public Shared Sub ViewPDF(ByVal report As Report, ByVal sFileName As String)
            report.Save(sFileName)
        End Sub

        Public Shared Sub ViewPDF(ByVal sFileName As String)
        End Sub
    End Class

    Public Class Container
        Friend ReadOnly Items As New List(Of Tuple(Of Double, Double, RepObj))

        ' ax: 0 = the point is the left edge, 0.5 = the centre, 1 = the right edge.
        Private Sub Add(ByVal x As Double, ByVal y As Double, ByVal ax As Double, ByVal repObj As RepObj)
            Items.Add(Tuple.Create(x - ax * repObj.WidthMM, y, repObj))
        End Sub

        Public Sub AddMM(ByVal rX As Double, ByVal rY As Double, ByVal repObj As RepObj)
            Add(rX, rY, 0, repObj)
        End Sub

        Public Sub AddRightMM(ByVal rX As Double, ByVal rY As Double, ByVal repObj As RepObj)
            Add(rX, rY, 1, repObj)
        End Sub

        Public Sub AddCB_MM(ByVal rX As Double, ByVal rY As Double, ByVal repObj As RepObj)
            Add(rX, rY, 0.5, repObj)
        End Sub
    End Class

    Public Class StaticContainer
        Inherits Container
    End Class

    Public Class Page
        Inherits StaticContainer

        Public Sub New(ByVal report As Report)
            report.Pages.Add(Me)
        End Sub
    End Class

    Public Class FontDef
        Public Enum StandardFont
            Courier
            Helvetica
        End Enum

        Friend ReadOnly Font As StandardFont

        Public Sub New(ByVal report As Report, ByVal standardFont As StandardFont)
            Font = If(standardFont = StandardFont.Courier, StandardFont.Courier, StandardFont.Helvetica)
        End Sub
    End Class

    Public Class FontProp
        Friend ReadOnly FontDef As FontDef
        Friend ReadOnly Color As Color
        ''' <summary>Em size in millimetres; a RepString keeps the size it had when the string was made.</summary>
        Public Property rSizeMM As Double

        Protected Sub New(ByVal fontDef As FontDef, ByVal rSizeMM As Double, ByVal color As Color)
            Me.FontDef = fontDef
            Me.rSizeMM = rSizeMM
            Me.Color = color
        End Sub
    End Class

    Public Class FontPropMM
        Inherits FontProp

        Public Sub New(ByVal fontDef As FontDef, ByVal rSizeMM As Double, ByVal color As Color)
            MyBase.New(fontDef, rSizeMM, color)
        End Sub
    End Class

    Public Class BrushProp
        Friend ReadOnly Color As Color

        Public Sub New(ByVal report As Report, ByVal color As Color)
            Me.Color = color
        End Sub
    End Class

    ''' <summary>rWidth is the line width in points (1/72 inch).</summary>
    Public Class PenProp
        Friend ReadOnly Width As Double
        Friend ReadOnly Color As Color

        Public Sub New(ByVal report As Report, ByVal rWidth As Double, ByVal color As Color)
            Width = rWidth
            Me.Color = color
        End Sub
    End Class

    Public MustInherit Class RepObj
        Friend WidthMM As Double
        Friend HeightMM As Double
        ''' <summary>Writes the PDF operators for the object whose bottom left corner is at (x, y) points.</summary>
        Friend MustOverride Sub Write(ByVal w As PdfFormatter.PageWriter, ByVal x As Double, ByVal y As Double)
    End Class

    Public Class RepString
        Inherits RepObj
        Private ReadOnly font As FontDef.StandardFont
        Private ReadOnly sizeMM As Double
        Private ReadOnly color As Color
        Private ReadOnly bytes As Byte()

        Public Sub New(ByVal fontProp As FontProp, ByVal sText As String)
            font = fontProp.FontDef.Font
            sizeMM = fontProp.rSizeMM
            color = fontProp.Color
            bytes = PdfFormatter.WinAnsi(sText)
            WidthMM = PdfFormatter.TextWidth(font, bytes) * sizeMM / 1000
            HeightMM = sizeMM
        End Sub

        Friend Overrides Sub Write(ByVal w As PdfFormatter.PageWriter, ByVal x As Double, ByVal y As Double)
            w.Text(font, sizeMM, color, x, y, bytes)
        End Sub
    End Class

    Public Class RepRectMM
        Inherits RepObj
        Private ReadOnly pen As PenProp
        Private ReadOnly brush As BrushProp

        Public Sub New(ByVal penProp As PenProp, ByVal brushProp As BrushProp, ByVal rWidthMM As Double, ByVal rHeightMM As Double)
            pen = penProp
            brush = brushProp
            WidthMM = rWidthMM
            HeightMM = rHeightMM
        End Sub

        Friend Overrides Sub Write(ByVal w As PdfFormatter.PageWriter, ByVal x As Double, ByVal y As Double)
            w.Rect(pen, brush, x, y, PdfFormatter.Pt(WidthMM), PdfFormatter.Pt(HeightMM))
        End Sub
    End Class

    ''' <summary>A line from the top left to the bottom right of its box (rDeltaX wide, rDeltaY high, y downwards).</summary>
    Public Class RepLineMM
        Inherits RepObj
        Private ReadOnly pen As PenProp

        Public Sub New(ByVal penProp As PenProp, ByVal rDeltaX As Double, ByVal rDeltaY As Double)
            pen = penProp
            WidthMM = rDeltaX
            HeightMM = rDeltaY
        End Sub

        Friend Overrides Sub Write(ByVal w As PdfFormatter.PageWriter, ByVal x As Double, ByVal y As Double)
            w.Line(pen, x, y + PdfFormatter.Pt(HeightMM), x + PdfFormatter.Pt(WidthMM), y)
        End Sub
    End Class

    ''' <summary>The image is read from the stream's start when the object is made; other formats than JPEG are converted to JPEG.</summary>
    Public Class RepImageMM
        Inherits RepObj
        Friend ReadOnly Jpeg As Byte()
        Friend PixelWidth, PixelHeight, Components As Integer

        Public Sub New(ByVal stream As Stream, ByVal rWidthMM As Double, ByVal rHeightMM As Double)
            If stream.CanSeek Then stream.Position = 0
            Dim ms As New MemoryStream
            stream.CopyTo(ms)
            Jpeg = ms.ToArray()
            If Not PdfFormatter.ReadJpegSize(Jpeg, PixelWidth, PixelHeight, Components) Then
                ms.Position = 0
                Using img = Image.FromStream(ms), outMs As New MemoryStream
                    img.Save(outMs, Imaging.ImageFormat.Jpeg)
                    Jpeg = outMs.ToArray()
                End Using
                PdfFormatter.ReadJpegSize(Jpeg, PixelWidth, PixelHeight, Components)
            End If
            WidthMM = rWidthMM
            HeightMM = rHeightMM
        End Sub

        Friend Overrides Sub Write(ByVal w As PdfFormatter.PageWriter, ByVal x As Double, ByVal y As Double)
            w.Image(Me, x, y, PdfFormatter.Pt(WidthMM), PdfFormatter.Pt(HeightMM))
        End Sub
    End Class

End Namespace
