Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.Serialization

Namespace SAT.Services.ConsultaCFDIService

    ''' <summary>
    ''' SAT's answer to a status query (the Consulta result). Name and Namespace must match the
    ''' service's schema; elements this class does not name (CodigoEstatus, EsCancelable,
    ''' EstatusCancelacion) are skipped on reading. Callers read Estado: "Vigente", "Cancelado" or
    ''' "No Encontrado".
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.Runtime.Serialization.DataContractAttribute(Name:="Acuse", [Namespace]:="http://schemas.datacontract.org/2004/07/Sat.Cfdi.Negocio.ConsultaCfdi.Servicio"),
     System.SerializableAttribute()>
    Partial Public Class Acuse
        Inherits Object

        Private EstadoField As String

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Estado() As String
            Get
                Return Me.EstadoField
            End Get
            Set
                Me.EstadoField = value
            End Set
        End Property
    End Class
End Namespace
