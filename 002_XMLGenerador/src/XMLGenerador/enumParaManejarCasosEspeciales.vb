' Holds three two-valued enumerations for XML serialization, each bound to an XML namespace and
' marked as an anonymous schema type.
Namespace XMLGenerador
''' <summary>
''' XmlSerializer writes member names as the XML text, so renaming Sí, including dropping its
''' accent, changes the serialized value.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.4084.0"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/CartaPorte20")>
Public Enum CartaPorteTranspInternac
    
    '''<remarks/>
    Sí
    
    '''<remarks/>
    No
End Enum

<System.Serializable(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.4084.0"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/CartaPorte20")>
Public Enum CartaPorteEntradaSalidaMerc

    '''<remarks/>
    Entrada

    '''<remarks/>
    Salida
End Enum

''' <summary>
''' Dobles and Triples are serialized by name, so renaming either one changes the XML produced.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), System.Serializable(), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")> _
Public Enum NominaHorasExtraTipoHoras

    '''<remarks/>
    Dobles

    '''<remarks/>
    Triples
End Enum


End Namespace
