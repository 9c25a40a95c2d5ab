Imports XMLGenerador

Namespace PdfGeneratorCfdi32
    Module PdfGenerator
        ''' <summary>
        ''' The single report that every font, brush and pen below is bound to. Module fields
        ''' initialise in the order they are written, so this line has to stay above those
        ''' declarations, or their constructors would run before the report exists.
        ''' </summary>
        Private report As New Root.Reports.Report(New Root.Reports.PdfFormatter())
        ''' <summary>
        ''' Current page of the report. It holds nothing until a page is assigned.
        ''' </summary>
        Private page As Root.Reports.Page
        ''' <summary>
        ''' Together with finished, these flags start False when the module initialises and are
        ''' shared by every call into the module.
        ''' </summary>
        Dim started As Boolean = False
        Dim finished As Boolean = False
        ''' <summary>
        ''' Layout cursor shared by all methods here. Both coordinates start at 75 and stay Integer.
        ''' The AddText helpers take Double, so passing these widens them implicitly.
        ''' </summary>
        Dim posX As Integer = 75
        Dim posY As Integer = 75
        ''' <summary>
        ''' Friend, so other code in the assembly can reach the reader and the buffer directly, not
        ''' only through this module.
        ''' </summary>
        Friend reader As IO.StreamReader
        Dim currentLine As String
        ''' <summary>
        ''' Text buffer that starts empty and lives as long as the module. Text appended by one call
        ''' is still there for the next unless something clears it.
        ''' </summary>
        Friend buffer As New Text.StringBuilder("")
        Dim invoiceData As DataSet
        Dim printFlag As Boolean
        ''' <summary>
        ''' Same type as the stamp parameter of GeneratePdf, so a stamp passed there can be kept
        ''' here.
        ''' </summary>
        Dim currentStamp As TimbreFiscalDigital
        ''' <summary>
        ''' The amount-in-words helper is created once, at module initialisation, and reused
        ''' afterwards.
        ''' </summary>
        Dim amountToWords As New Letras
        ''' <summary>
        ''' Public and created at module initialisation, so callers can read or replace the invoice
        ''' before or after printing.
        ''' </summary>
        Public Invoice As New cfdv32.Comprobante
        Private fileStream As IO.FileStream
        Dim fileOpen As Boolean
        ''' <summary>
        ''' Courier is a standard PDF font with fixed-width glyphs. Text laid out by character count
        ''' therefore lines up in columns.
        ''' </summary>
        Private baseFont As New Root.Reports.FontDef(report, Root.Reports.FontDef.StandardFont.Courier)
        ''' <summary>
        ''' Each FontPropMM calls its colour function while the module initialises. GetTextColor and
        ''' the other colour helpers therefore run before any public member is reached. Sizes are in
        ''' millimetres.
        ''' </summary>
        Private fontNormal As New Root.Reports.FontPropMM(baseFont, 1.5, GetTextColor())
        ''' <summary>
        ''' Same size and colour source as fontNormal, but a separate object, so changing one leaves
        ''' the other alone.
        ''' </summary>
        Private fontNormal2 As New Root.Reports.FontPropMM(baseFont, 1.5, GetTextColor())
        Private fontTitle As New Root.Reports.FontPropMM(baseFont, 1.5, GetTitleColor())
        Private fontHeader As New Root.Reports.FontPropMM(baseFont, 1.5, GetHeaderColor())
        ''' <summary>
        ''' Half the size of the normal fonts, with the same text colour.
        ''' </summary>
        Private fontSmall As New Root.Reports.FontPropMM(baseFont, 0.75, GetTextColor())
        ''' <summary>
        ''' The only font with a fixed colour: Black, not one of the colour helpers.
        ''' </summary>
        Private fontBlack As New Root.Reports.FontPropMM(baseFont, 1, Drawing.Color.Black)
        ''' <summary>
        ''' Fill brush and line pen draw their colours from GetFillColor and GetLineColor while the
        ''' module initialises. Like the fonts, they need report to be built first.
        ''' </summary>
        Private brush As New Root.Reports.BrushProp(report, GetFillColor())
        Private pen As New Root.Reports.PenProp(report, 0.2, GetLineColor())
        ''' <summary>
        ''' Takes the source and target paths, the invoice data as a DataSet, the fiscal stamp, and
        ''' showResult, a flag whose use the body does not show.
        ''' </summary>
        Public Sub GeneratePdf(ByVal sourcePath As String, ByVal targetPath As String, ByVal dataSource As DataSet, ByVal stamp As TimbreFiscalDigital, ByVal showResult As Boolean)
        End Sub
        ''' <summary>
        ''' PrintRow and PrintRowAt share the signature (row, bold, column), as do CalculateRow and
        ''' CalculateRowAt. Keep each pair's arguments in the same order when calling either one.
        ''' </summary>
        Private Sub PrintRow(ByVal row As Integer, ByVal bold As Boolean, ByVal column As Integer)

        End Sub
        ''' <summary>
        ''' Returns True whatever the cursor position or page state.
        ''' </summary>
        Private Function CheckPage() As Boolean
            Return True
        End Function
        Public Sub Finish()

        End Sub
        ''' <summary>
        ''' Public, unlike its companion CalculateRowAt. It returns 0 for every row, bold flag and
        ''' column.
        ''' </summary>
        Public Function CalculateRow(ByVal row As Integer, ByVal bold As Boolean, ByVal column As Integer) As Integer
            Return 0
        End Function
        ''' <summary>
        ''' ColumnX and ColumnWidth have Friend counterparts, GetColumnX and GetColumnWidth, with
        ''' the same index parameter. Both return 0 for any index.
        ''' </summary>
        Private Function ColumnX(ByVal index As Integer) As Integer
            Return 0
        End Function
        Private Function ColumnWidth(ByVal index As Integer) As Integer
            Return 0
        End Function
        ''' <summary>
        ''' AdvanceLine and MoveDown both take a count of lines.
        ''' </summary>
        Private Sub AdvanceLine(ByVal lines As Integer)

        End Sub
        Private Function RowHeight(ByVal index As Integer) As Integer
            Return 0
        End Function

        Public Sub ResetState()

        End Sub
        Friend Sub InitializeRuntime()

        End Sub
        ''' <summary>
        ''' The five colour functions feed the field initialisers above, so they must not depend on
        ''' state that is set up later.
        ''' </summary>
        Friend Function GetTextColor() As Drawing.Color
            Return Nothing
        End Function
        Friend Function GetTitleColor() As Drawing.Color
            Return Nothing
        End Function
        Friend Function GetHeaderColor() As Drawing.Color
            Return Nothing
        End Function
        Friend Function GetFillColor() As Drawing.Color
            Return Nothing
        End Function
        Friend Function GetLineColor() As Drawing.Color
            Return Nothing
        End Function
        ''' <summary>
        ''' IsAvailable and IsReady both return True regardless of module state.
        ''' </summary>
        Friend Function IsAvailable() As Boolean
            Return True

        End Function
        Friend Function IsReady() As Boolean
            Return True

        End Function

        Friend Sub ShowMessage(ByVal message As Object)

        End Sub
        ''' <summary>
        ''' Takes a prompt, a MsgBoxStyle and a title, the same order as Interaction.MsgBox, and
        ''' returns a MsgBoxResult.
        ''' </summary>
        Friend Function AskUser(ByVal prompt As Object, ByVal style As MsgBoxStyle, ByVal title As Object) As MsgBoxResult
            Return Nothing
        End Function
        Friend Function ConvertToText(ByVal value As Object) As Object
            Return Nothing

        End Function
        Friend Sub ClearError()

        End Sub
        Friend Sub PrintRowAt(ByVal row As Integer, ByVal bold As Boolean, ByVal column As Integer)

        End Sub
        ''' <summary>
        ''' Takes an integer character code and returns the character as Object.
        ''' </summary>
        Friend Function GetCharacter(ByVal code As Integer) As Object
            Return Nothing
        End Function
        ''' <summary>
        ''' The start position comes third here, but first in FindFrom. Check the order when
        ''' switching between the two.
        ''' </summary>
        Friend Function FindPosition(ByVal text As Object, ByVal search As Object, ByVal start As Integer, ByVal compare As CompareMethod) As Integer
            Return 0
        End Function
        ''' <summary>
        ''' TakeLeft takes a length. ExtractText further down takes both a start and a length.
        ''' </summary>
        Friend Function TakeLeft(ByVal text As Object, ByVal length As Integer) As Object
            Return Nothing

        End Function
        Friend Function JoinValues(ByVal first As Object, ByVal second As Object) As Object
            Return Nothing

        End Function
        Friend Sub AppendValue(ByVal target As Object, ByVal value As Object)

        End Sub
        ''' <summary>
        ''' WriteItem and ReleaseItem take the same item argument.
        ''' </summary>
        Friend Sub WriteItem(ByVal item As Object)

        End Sub
        Friend Sub ReleaseItem(ByVal item As Object)

        End Sub
        ''' <summary>
        ''' HasMoreLines takes no source, while ReadLineFrom takes one explicitly.
        ''' </summary>
        Friend Function HasMoreLines() As Boolean
            Return True
        End Function
        Friend Function ReadLineFrom(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function SplitText(ByVal text As Object, ByVal separator As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' GetTables, then GetTable with an index, then GetColumn by name: each step takes the
        ''' previous step's result as Object.
        ''' </summary>
        Friend Function GetTables(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetTable(ByVal tables As Object, ByVal index As Integer) As Object
            Return Nothing

        End Function
        Friend Function GetColumn(ByVal row As Object, ByVal name As Object) As Object
            Return Nothing

        End Function
        Friend Function TrimText(ByVal text As Object) As Object
            Return Nothing

        End Function
        Friend Function IsEmptyValue(ByVal value As Object) As Boolean
            Return True

        End Function
        ''' <summary>
        ''' AreEqual, ValuesDiffer and ValuesMatch all return Boolean and take the same trailing
        ''' textCompare flag. CompareValues returns an Integer, while CompareObjects and LessThan
        ''' return Object.
        ''' </summary>
        Friend Function AreEqual(ByVal first As Object, ByVal second As Object, ByVal textCompare As Boolean) As Boolean
            Return True

        End Function
        Friend Sub ClosePage()

        End Sub
        Friend Function CalculateRowAt(ByVal row As Integer, ByVal bold As Boolean, ByVal column As Integer) As Integer
            Return 0
        End Function
        Friend Function GetColumnX(ByVal index As Integer) As Integer
            Return 0
        End Function
        Friend Function GetColumnWidth(ByVal index As Integer) As Integer
            Return 0
        End Function
        Friend Sub MoveDown(ByVal lines As Integer)

        End Sub
        Friend Function GetCurrentPage() As Object
            Return Nothing

        End Function
        Friend Function GetRows(ByVal table As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' GetRowEnumerator, GetCurrentItem and MoveToNext follow the enumerator pattern. The
        ''' enumerator returned by the first is passed to the other two.
        ''' </summary>
        Friend Function GetRowEnumerator(ByVal items As Object) As Object
            Return Nothing

        End Function
        Friend Function GetCurrentItem(ByVal enumerator As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Returns True for any enumerator.
        ''' </summary>
        Friend Function MoveToNext(ByVal enumerator As Object) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Takes the target that receives the page, then the page to add.
        ''' </summary>
        Friend Sub AddPage(ByVal target As Object, ByVal newPage As Object)

        End Sub
        ''' <summary>
        ''' AddText, AddTextRight and AddTextCentered share the signature (target, x, y, content)
        ''' with Double coordinates. Only the alignment implied by the name tells them apart.
        ''' </summary>
        Friend Sub AddText(ByVal target As Object, ByVal x As Double, ByVal y As Double, ByVal content As Object)

        End Sub
        ''' <summary>
        ''' FormatDateText and FormatTimeText each take a single value.
        ''' </summary>
        Friend Function FormatDateText(ByVal value As Object) As Object
            Return Nothing

        End Function
        Friend Function FormatTimeText(ByVal value As Object) As Object
            Return Nothing

        End Function
        Friend Sub AddTextRight(ByVal target As Object, ByVal x As Double, ByVal y As Double, ByVal content As Object)

        End Sub
        Friend Sub SetWidth(ByVal item As Object, ByVal width As Double)

        End Sub
        ''' <summary>
        ''' The issuer accessors take the object returned by GetIssuer. The address accessors take
        ''' the one returned by GetAddress.
        ''' </summary>
        Friend Function GetIssuer(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetIssuerName(ByVal issuer As Object) As Object
            Return Nothing

        End Function
        Friend Function GetIssuerRfc(ByVal issuer As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' CombineText joins two values, and CombineThree below joins three.
        ''' </summary>
        Friend Function CombineText(ByVal first As Object, ByVal second As Object) As Object
            Return Nothing

        End Function
        Friend Function GetAddress(ByVal issuer As Object) As Object
            Return Nothing

        End Function
        Friend Function GetStreet(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function GetExteriorNumber(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function CombineThree(ByVal first As Object, ByVal second As Object, ByVal third As Object) As Object
            Return Nothing

        End Function
        Friend Function GetInteriorNumber(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function GetNeighborhood(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function GetCity(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function GetState(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function GetCountry(ByVal address As Object) As Object
            Return Nothing

        End Function
        Friend Function GetPostalCode(ByVal address As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Takes the text, a start position and a length.
        ''' </summary>
        Friend Function ExtractText(ByVal text As Object, ByVal start As Integer, ByVal length As Integer) As Object
            Return Nothing

        End Function
        Friend Function GetTextLength(ByVal text As Object) As Integer
            Return 0

        End Function
        ''' <summary>
        ''' Receiver accessors mirror the issuer ones. The receiver's address comes from
        ''' GetReceiverAddress, not GetAddress.
        ''' </summary>
        Friend Function GetReceiver(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetReceiverName(ByVal receiver As Object) As Object
            Return Nothing

        End Function
        Friend Function GetReceiverRfc(ByVal receiver As Object) As Object
            Return Nothing

        End Function
        Friend Function GetReceiverAddress(ByVal receiver As Object) As Object
            Return Nothing

        End Function
        Friend Function GetSerie(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetFolio(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetDateText(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetPaymentMethod(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetPaymentForm(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Sub AddTextCentered(ByVal target As Object, ByVal x As Double, ByVal y As Double, ByVal content As Object)

        End Sub
        ''' <summary>
        ''' Returns a Date. For a Date return, Nothing is the default DateTime value.
        ''' </summary>
        Friend Function ToDateValue(ByVal value As Object) As Date
            Return Nothing

        End Function
        ''' <summary>
        ''' Takes the value first and the format pattern second.
        ''' </summary>
        Friend Function FormatValue(ByVal value As Object, ByVal pattern As Object) As Object
            Return Nothing

        End Function
        Friend Function ToUpperText(ByVal text As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Concept accessors take one item from the collection returned by GetConcepts.
        ''' </summary>
        Friend Function GetConcepts(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetQuantity(ByVal concept As Object) As Object
            Return Nothing

        End Function
        Friend Function GetUnit(ByVal concept As Object) As Object
            Return Nothing

        End Function
        Friend Function GetDescription(ByVal concept As Object) As Object
            Return Nothing

        End Function
        Friend Function GetUnitPrice(ByVal concept As Object) As Object
            Return Nothing

        End Function
        Friend Function GetAmount(ByVal concept As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Returns 0 for every index.
        ''' </summary>
        Friend Function NextIndex(ByVal index As Integer) As Integer
            Return 0
        End Function
        ''' <summary>
        ''' For a Decimal return, Nothing converts to 0.
        ''' </summary>
        Friend Function ToDecimalValue(ByVal value As Object) As Decimal
            Return Nothing

        End Function
        ''' <summary>
        ''' Takes the value and the number of digits to round to.
        ''' </summary>
        Friend Function RoundValue(ByVal value As Object, ByVal digits As Integer) As Object
            Return Nothing

        End Function
        Friend Function CompareValues(ByVal first As Object, ByVal second As Object, ByVal textCompare As Boolean) As Integer
            Return 0
        End Function
        ''' <summary>
        ''' Start comes first here, unlike FindPosition.
        ''' </summary>
        Friend Function FindFrom(ByVal start As Integer, ByVal text As Object, ByVal search As Object, ByVal compare As CompareMethod) As Integer
            Return 0
        End Function
        Friend Function GetSubtotal(ByVal source As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Returns Decimal, unlike GetSubtotal, which returns Object.
        ''' </summary>
        Friend Function ToAmount(ByVal value As Object) As Decimal
            Return Nothing

        End Function
        Friend Function AddValues(ByVal first As Object, ByVal second As Object) As Object
            Return Nothing

        End Function
        Friend Function GetTaxes(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function ValuesDiffer(ByVal first As Object, ByVal second As Object, ByVal textCompare As Boolean) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Transfer accessors take the item from GetTransferItem. GetTransferTax returns the typed
        ''' cfdv32 transfer tax, not Object.
        ''' </summary>
        Friend Function GetTransfers(ByVal taxes As Object) As Object
            Return Nothing

        End Function
        Friend Function GetTransferItem(ByVal transfers As Object) As Object
            Return Nothing

        End Function
        Friend Function GetTransferTax(ByVal transfer As Object) As cfdv32.ComprobanteImpuestosTrasladoImpuesto
            Return Nothing

        End Function
        Friend Function GetTransferRate(ByVal transfer As Object) As Object
            Return Nothing

        End Function
        Friend Function CompareObjects(ByVal first As Object, ByVal second As Object, ByVal textCompare As Boolean) As Object
            Return Nothing

        End Function
        Friend Function MultiplyValues(ByVal first As Object, ByVal second As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Returns True for any value.
        ''' </summary>
        Friend Function ToBooleanValue(ByVal value As Object) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Retention accessors take the item from GetRetentionItem. GetRetentionTax returns the
        ''' typed cfdv32 retention tax.
        ''' </summary>
        Friend Function GetRetentions(ByVal taxes As Object) As Object
            Return Nothing

        End Function
        Friend Function GetTransferAmount(ByVal transfer As Object) As Object
            Return Nothing

        End Function
        Friend Function GetRetentionItem(ByVal retentions As Object) As Object
            Return Nothing

        End Function
        Friend Function GetRetentionTax(ByVal retention As Object) As cfdv32.ComprobanteImpuestosRetencionImpuesto
            Return Nothing

        End Function
        Friend Function ValuesMatch(ByVal first As Object, ByVal second As Object, ByVal textCompare As Boolean) As Boolean
            Return True
        End Function
        Friend Function GetRetentionAmount(ByVal retention As Object) As Object
            Return Nothing

        End Function
        Friend Function ToDoubleValue(ByVal value As Object) As Double
            Return 0

        End Function
        Friend Function ToNumber(ByVal value As Object) As Double
            Return 0

        End Function
        Friend Function GetTotal(ByVal source As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' A separate accessor from GetTotal, which takes the same source argument.
        ''' </summary>
        Friend Function GetTotalText(ByVal source As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' GetStampUuid and GetStampDate take the stamp object, not the invoice source.
        ''' </summary>
        Friend Function GetStampUuid(ByVal stamp As Object) As Object
            Return Nothing

        End Function
        Friend Function GetStampDate(ByVal stamp As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' The arithmetic helpers SubtractValues, DivideValues, AddValues and MultiplyValues take
        ''' and return Object.
        ''' </summary>
        Friend Function SubtractValues(ByVal first As Object, ByVal second As Object) As Object
            Return Nothing

        End Function
        Friend Function LessThan(ByVal first As Object, ByVal second As Object, ByVal textCompare As Boolean) As Object
            Return Nothing

        End Function
        Friend Function DivideValues(ByVal first As Object, ByVal second As Object) As Object
            Return Nothing

        End Function
        Friend Function GetSeal(ByVal source As Object) As Object
            Return Nothing

        End Function
        ''' <summary>
        ''' Returns Integer. CountItems below also returns Integer, for a collection.
        ''' </summary>
        Friend Function ToIntegerValue(ByVal value As Object) As Integer
            Return 0

        End Function
        Friend Function CountItems(ByVal items As Object) As Integer
            Return 0

        End Function
        ''' <summary>
        ''' GetCertificate, GetSeal and GetOriginalString all read from the same source argument.
        ''' </summary>
        Friend Function GetCertificate(ByVal source As Object) As Object
            Return Nothing

        End Function
        Friend Function GetOriginalString(ByVal source As Object) As Object
            Return Nothing

        End Function

    End Module
End Namespace
