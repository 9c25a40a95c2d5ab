Imports System.Xml.Serialization

Namespace XMLGenerador.cfdiv33Pagos
''' <summary>
''' XmlEnum maps each member to its catalog code string, e.g. Item03 is written as "03"; a value
''' missing from this list, such as "07", makes XmlSerializer throw when reading.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sat.gob.mx/sitio_internet/cfd/catalogos")>  _
Public Enum c_FormaPago

    ''' <summary>
    ''' Underlying integers run 0 to 19 in declaration order and differ from the codes: Item01 is 0
    ''' and Item08 is 6, so casting to Integer never yields the code.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("01")> Item01

    <System.Xml.Serialization.XmlEnumAttribute("02")> Item02

    <System.Xml.Serialization.XmlEnumAttribute("03")> Item03

    <System.Xml.Serialization.XmlEnumAttribute("04")> Item04

    <System.Xml.Serialization.XmlEnumAttribute("05")> Item05

    <System.Xml.Serialization.XmlEnumAttribute("06")> Item06

    <System.Xml.Serialization.XmlEnumAttribute("08")> Item08

    <System.Xml.Serialization.XmlEnumAttribute("12")> Item12

    <System.Xml.Serialization.XmlEnumAttribute("13")> Item13

    <System.Xml.Serialization.XmlEnumAttribute("14")> Item14

    <System.Xml.Serialization.XmlEnumAttribute("15")> Item15

    <System.Xml.Serialization.XmlEnumAttribute("17")> Item17

    <System.Xml.Serialization.XmlEnumAttribute("23")> Item23

    <System.Xml.Serialization.XmlEnumAttribute("24")> Item24

    <System.Xml.Serialization.XmlEnumAttribute("25")> Item25

    <System.Xml.Serialization.XmlEnumAttribute("26")> Item26

    <System.Xml.Serialization.XmlEnumAttribute("27")> Item27

    <System.Xml.Serialization.XmlEnumAttribute("28")> Item28

    <System.Xml.Serialization.XmlEnumAttribute("29")> Item29

    ''' <summary>
    ''' Underlying value 19, since it is the twentieth member; only the XmlEnum string "99" appears
    ''' in the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("99")> Item99
End Enum

''' <summary>
''' The codes are strings, so leading zeros are kept: Item001 is written as "001", not "1".
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sat.gob.mx/sitio_internet/cfd/catalogos")>  _
Public Enum c_Impuesto

    <System.Xml.Serialization.XmlEnumAttribute("001")> Item001

    <System.Xml.Serialization.XmlEnumAttribute("002")> Item002

    <System.Xml.Serialization.XmlEnumAttribute("003")> Item003
End Enum

''' <summary>
''' No XmlEnum attributes, so PUE, PIP and PPD are written exactly as the member names; XmlType here
''' has the same effect as XmlTypeAttribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlType([Namespace]:="http://www.sat.gob.mx/sitio_internet/cfd/catalogos")>  _
Public Enum c_MetodoPago

    ''' <summary>
    ''' Underlying value 0, with PIP 1 and PPD 2.
    ''' </summary>
    PUE

    PIP

    PPD
End Enum

' The SAT catalogue c_TipoFactor, which Pagos.vb's PagosPagoImpuestosTraslado names.
<System.Xml.Serialization.XmlType([Namespace]:="http://www.sat.gob.mx/sitio_internet/cfd/catalogos")>  _
Public Enum c_TipoFactor
    Tasa
    Cuota
    Exento
End Enum

End Namespace
