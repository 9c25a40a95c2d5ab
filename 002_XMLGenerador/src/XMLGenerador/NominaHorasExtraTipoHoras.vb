Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace XMLGenerador
''' <summary>
''' The enum stands for an anonymous schema type in the given namespace; values are written as the
''' member names Dobles and Triples.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/nomina")>  _
Public Enum NominaHorasExtraTipoHoras

    Dobles

    Triples
End Enum
End Namespace
