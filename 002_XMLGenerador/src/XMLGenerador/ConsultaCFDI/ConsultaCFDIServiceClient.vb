Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XMLGenerador.ConsultaCFDI

    ''' <summary>
    ''' Client of SAT's CFDI status service. The parameterless constructor takes the one client
    ''' endpoint of contract ConsultaCFDI.IConsultaCFDIService from the application configuration.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
    Partial Public Class ConsultaCFDIServiceClient
        Inherits System.ServiceModel.ClientBase(Of XMLGenerador.ConsultaCFDI.IConsultaCFDIService)
        Implements XMLGenerador.ConsultaCFDI.IConsultaCFDIService

        Public Sub New()
            MyBase.New
        End Sub

        Public Function Consulta(ByVal expresionImpresa As String) As SAT.Services.ConsultaCFDIService.Acuse Implements XMLGenerador.ConsultaCFDI.IConsultaCFDIService.Consulta
            Return MyBase.Channel.Consulta(expresionImpresa)
        End Function
    End Class
End Namespace
