' Declares the object graph that XmlSerializer turns into the nomina:Nomina element. The root
' class carries the employee and pay-period attributes. Two wrapper classes hold the percepciones
' and deducciones lists with their totals, and leaf classes describe each line, disability and
' overtime entry. The serializer walks down from Nomina through these properties, so a property
' left Nothing writes no element, and an array left Nothing drops its whole list. Every class
' names the nomina namespace, so the child elements are qualified with it.
Imports System.Xml.Serialization

' XmlSerializer classes for the payroll complement Nomina 1.1 (SAT's nomina11.xsd, namespace
' http://www.sat.gob.mx/nomina), the members INomina fills and reads only. As in the cfdv32n
' classes, amounts and dates are strings written as given (Nothing leaves the attribute out); the
' overtime kind is the enum NominaHorasExtraTipoHoras (enumParaManejarCasosEspeciales.vb).
Namespace XMLGenerador

    ''' <summary>
    ''' Because XmlRoot gives no ElementName, the root element takes the class name, Nomina.
    ''' AnonymousType keeps the serializer from treating this as a named schema type.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina"), _
     XmlRoot([Namespace]:="http://www.sat.gob.mx/nomina", IsNullable:=False)> _
    Public Class Nomina
        ' Child elements in the schema's sequence.
        Public Property Percepciones As NominaPercepciones
        Public Property Deducciones As NominaDeducciones
        ''' <summary>
        ''' Writes an Incapacidades container with one Incapacidad child per entry. Because
        ''' IsNullable is False, an entry that is Nothing gets no xsi:nil element.
        ''' </summary>
        <XmlArrayItem("Incapacidad", IsNullable:=False)> Public Property Incapacidades As NominaIncapacidad()
        ''' <summary>
        ''' The container is HorasExtras and each entry is HorasExtra, so the item name is the
        ''' container name without the trailing s.
        ''' </summary>
        <XmlArrayItem("HorasExtra", IsNullable:=False)> Public Property HorasExtras As NominaHorasExtra()

        ''' <summary>
        ''' No formatting or checking happens here: the caller's text, such as "1.1" for Version, is
        ''' written exactly as given.
        ''' </summary>
        <XmlAttribute()> Public Property Version As String
        <XmlAttribute()> Public Property RegistroPatronal As String
        <XmlAttribute()> Public Property NumEmpleado As String
        <XmlAttribute()> Public Property CURP As String
        <XmlAttribute()> Public Property TipoRegimen As String
        <XmlAttribute()> Public Property NumSeguridadSocial As String
        <XmlAttribute()> Public Property FechaPago As String
        <XmlAttribute()> Public Property FechaInicialPago As String
        <XmlAttribute()> Public Property FechaFinalPago As String
        <XmlAttribute()> Public Property NumDiasPagados As String
        <XmlAttribute()> Public Property Departamento As String
        <XmlAttribute()> Public Property CLABE As String
        <XmlAttribute()> Public Property Banco As String
        <XmlAttribute()> Public Property FechaInicioRelLaboral As String
        <XmlAttribute()> Public Property Antiguedad As String
        <XmlAttribute()> Public Property Puesto As String
        <XmlAttribute()> Public Property TipoContrato As String
        <XmlAttribute()> Public Property TipoJornada As String
        <XmlAttribute()> Public Property PeriodicidadPago As String
        <XmlAttribute()> Public Property SalarioBaseCotApor As String
        <XmlAttribute()> Public Property RiesgoPuesto As String
        <XmlAttribute()> Public Property SalarioDiarioIntegrado As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
    Public Class NominaPercepciones
        ''' <summary>
        ''' Plain XmlElement on an array puts each Percepcion directly under Percepciones with no
        ''' extra list element. If the array is Nothing, Percepciones still appears, carrying only
        ''' its totals.
        ''' </summary>
        <XmlElement("Percepcion")> Public Property Percepcion As NominaPercepcionesPercepcion()
        <XmlAttribute()> Public Property TotalGravado As String
        <XmlAttribute()> Public Property TotalExento As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
    Public Class NominaPercepcionesPercepcion
        <XmlAttribute()> Public Property TipoPercepcion As String
        <XmlAttribute()> Public Property Clave As String
        <XmlAttribute()> Public Property Concepto As String
        <XmlAttribute()> Public Property ImporteGravado As String
        <XmlAttribute()> Public Property ImporteExento As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
    Public Class NominaDeducciones
        ''' <summary>
        ''' Same layout as Percepciones: Deduccion elements sit directly under Deducciones, next to
        ''' the two total attributes.
        ''' </summary>
        <XmlElement("Deduccion")> Public Property Deduccion As NominaDeduccionesDeduccion()
        <XmlAttribute()> Public Property TotalGravado As String
        <XmlAttribute()> Public Property TotalExento As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
    Public Class NominaDeduccionesDeduccion
        <XmlAttribute()> Public Property TipoDeduccion As String
        <XmlAttribute()> Public Property Clave As String
        <XmlAttribute()> Public Property Concepto As String
        <XmlAttribute()> Public Property ImporteGravado As String
        <XmlAttribute()> Public Property ImporteExento As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
    Public Class NominaIncapacidad
        <XmlAttribute()> Public Property DiasIncapacidad As String
        <XmlAttribute()> Public Property TipoIncapacidad As String
        <XmlAttribute()> Public Property Descuento As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
    Public Class NominaHorasExtra
        <XmlAttribute()> Public Property Dias As String
        ''' <summary>
        ''' Unlike the string members, this enum has no Nothing state, so it is always written. A
        ''' freshly created NominaHorasExtra writes the enum's default member.
        ''' </summary>
        <XmlAttribute()> Public Property TipoHoras As NominaHorasExtraTipoHoras
        <XmlAttribute()> Public Property HorasExtra As String
        <XmlAttribute()> Public Property ImportePagado As String
    End Class

End Namespace
