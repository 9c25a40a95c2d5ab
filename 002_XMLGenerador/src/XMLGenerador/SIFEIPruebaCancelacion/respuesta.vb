Option Strict Off
Option Explicit On

Imports System

Namespace XMLGenerador.SIFEIPruebaCancelacion
''' <summary>
''' No XmlEnum attributes, so XmlSerializer writes the member names themselves as the values.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sifei.cancelacion/")> _
Public Enum respuesta

    ''' <summary>
    ''' Underlying value 0.
    ''' </summary>
    Aceptacion

    ''' <summary>
    ''' Underlying value 1.
    ''' </summary>
    Rechazo
End Enum
End Namespace
