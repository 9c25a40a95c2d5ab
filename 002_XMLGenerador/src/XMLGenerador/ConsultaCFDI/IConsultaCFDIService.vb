Option Strict Off
Option Explicit On

Imports System

Namespace XMLGenerador.ConsultaCFDI
    
    ''' <summary>
    ''' WCF client contract; ConfigurationName is the key the client endpoint entry in the
    ''' application configuration must use to bind to it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ConsultaCFDI.IConsultaCFDIService")>  _
    Public Interface IConsultaCFDIService
        
        ''' <summary>
        ''' Sends the printed expression in one SOAP call and returns the Acuse; Action and
        ''' ReplyAction must match the server's exactly or dispatch fails.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IConsultaCFDIService/Consulta", ReplyAction:="http://tempuri.org/IConsultaCFDIService/ConsultaResponse")>  _
        Function Consulta(ByVal expresionImpresa As String) As SAT.Services.ConsultaCFDIService.Acuse
    End Interface
End Namespace
