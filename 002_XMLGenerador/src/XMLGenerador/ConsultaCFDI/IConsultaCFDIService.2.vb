' Defines a WCF service contract with one operation that sends a single string and returns an
' Acuse object.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XMLGenerador.ConsultaCFDI
    
    ''' <summary>
    ''' ConfigurationName is the contract name that a client endpoint entry in the configuration
    ''' file must give to bind to this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ConsultaCFDI.IConsultaCFDIService")>  _
    Public Interface IConsultaCFDIService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IConsultaCFDIService/Consulta", ReplyAction:="http://tempuri.org/IConsultaCFDIService/ConsultaResponse")>  _
        Function Consulta(ByVal expresionImpresa As String) As SAT.Services.ConsultaCFDIService.Acuse
    End Interface
    
End Namespace
