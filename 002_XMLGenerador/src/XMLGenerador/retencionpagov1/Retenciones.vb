' Maps the withholding document Retenciones for XmlSerializer. The root holds Emisor, Receptor,
' Periodo and Totales and writes them in that declared order. Totales holds one ImpRetenidos node
' per withheld tax. Every class takes its namespace from the single Ns constant, so all elements
' land in one namespace.
Imports System.Xml.Serialization

' XmlSerializer classes for the withholding CFDI "Retenciones e información de pagos" 1.0 (SAT's
' retencionpagov1.xsd, namespace http://www.sat.gob.mx/esquemas/retencionpago/1), the nodes and
' attributes Compras writes only. Amounts and dates are strings written as given (Nothing leaves
' the attribute out). Attributes are declared in the schema's order, which is the order of the
' cadena original.
Namespace XMLGenerador.retencionpagov1

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns), _
     XmlRoot([Namespace]:=Retenciones.Ns, IsNullable:=False)> _
    Public Class Retenciones
        ''' <summary>
        ''' This has to be a Const, because attribute arguments must be compile-time constants. It
        ''' is what lets every XmlType and XmlRoot in this file refer to it.
        ''' </summary>
        Public Const Ns As String = "http://www.sat.gob.mx/esquemas/retencionpago/1"

        <XmlAttribute("schemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
        Public schemaLocation As String = Ns & " http://www.sat.gob.mx/esquemas/retencionpago/1/retencionpagov1.xsd"

        Public Property Emisor As RetencionesEmisor
        Public Property Receptor As RetencionesReceptor
        Public Property Periodo As RetencionesPeriodo
        Public Property Totales As RetencionesTotales

        ''' <summary>
        ''' As in the 4.0 class, the initializer writes 1.0 on new objects and keeps 1.0 when a read
        ''' document lacks the attribute.
        ''' </summary>
        <XmlAttribute()> Public Property Version As String = "1.0"
        <XmlAttribute()> Public Property FolioInt As String
        <XmlAttribute()> Public Property Sello As String
        <XmlAttribute()> Public Property NumCert As String
        <XmlAttribute()> Public Property Cert As String
        <XmlAttribute()> Public Property FechaExp As String
        <XmlAttribute()> Public Property CveRetenc As String
        <XmlAttribute()> Public Property DescRetenc As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns)> _
    Public Class RetencionesEmisor
        <XmlAttribute()> Public Property RFCEmisor As String
        <XmlAttribute()> Public Property NomDenRazSocE As String
        <XmlAttribute()> Public Property CURPE As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns)> _
    Public Class RetencionesReceptor
        Public Property Nacional As RetencionesReceptorNacional
        ''' <summary>
        ''' The default writes Nacionalidad="Nacional" on every receptor unless it is changed.
        ''' Nacional is the only receptor child declared here.
        ''' </summary>
        <XmlAttribute()> Public Property Nacionalidad As String = "Nacional"
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns)> _
    Public Class RetencionesReceptorNacional
        <XmlAttribute()> Public Property RFCRecep As String
        <XmlAttribute()> Public Property NomDenRazSocR As String
        <XmlAttribute()> Public Property CURPR As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns)> _
    Public Class RetencionesPeriodo
        <XmlAttribute()> Public Property MesIni As String
        <XmlAttribute()> Public Property MesFin As String
        <XmlAttribute()> Public Property Ejerc As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns)> _
    Public Class RetencionesTotales
        ''' <summary>
        ''' There is no wrapper: each array item becomes one &lt;ImpRetenidos&gt; directly under
        ''' &lt;Totales&gt;, so withholding both ISR and IVA gives two sibling nodes. Nothing or an
        ''' empty array writes none.
        ''' </summary>
        <XmlElement("ImpRetenidos")> Public Property ImpRetenidos As RetencionesTotalesImpRetenidos()
        ''' <summary>
        ''' These names start with a lower-case letter to match the schema's attribute names. XML
        ''' names are case-sensitive, so MontoTotOperacion would be a different attribute.
        ''' </summary>
        <XmlAttribute()> Public Property montoTotOperacion As String
        <XmlAttribute()> Public Property montoTotGrav As String
        <XmlAttribute()> Public Property montoTotExent As String
        <XmlAttribute()> Public Property montoTotRet As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=Retenciones.Ns)> _
    Public Class RetencionesTotalesImpRetenidos
        ''' <summary>
        ''' Impuesto in this class is a plain string holding SAT's two-digit key, unlike the
        ''' three-digit enums of the 4.0 classes. Any text, including a key SAT does not define, is
        ''' written as given.
        ''' </summary>
        <XmlAttribute()> Public Property BaseRet As String
        ''' <summary>01 ISR, 02 IVA, 03 IEPS.</summary>
        <XmlAttribute()> Public Property Impuesto As String
        <XmlAttribute()> Public Property montoRet As String
        <XmlAttribute()> Public Property TipoPagoRet As String
    End Class

End Namespace
