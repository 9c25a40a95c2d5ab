' Declares a WCF service contract of five operations. Each operation takes its own request object
' and returns its own response object. The SOAP action set on each operation tells the service
' which one is being called.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XMLGenerador.PRIRETROService
    
    ''' <summary>
    ''' ConfigurationName is the contract name that a client endpoint entry in the configuration
    ''' file must give to bind to this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="PRIRETROService.IServicioPRIRETRO")>  _
    Public Interface IServicioPRIRETRO
        
        ''' <summary>
        ''' No XmlSerializerFormat attribute is applied in this contract, so its operations use the
        ''' default data contract serializer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/GetIP", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/GetIPResponse")>  _
        Function GetIP(ByVal request As GetIPRequest) As GetIPResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/ValidaUsuario", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/ValidaUsuarioResponse")>  _
        Function ValidaUsuario(ByVal request As ValidaUsuarioRequest) As ValidaUsuarioResponse
        
        ''' <summary>
        ''' Changing an Action or ReplyAction string here without the same change on the service
        ''' side makes that call fail.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/UpdateIP", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/UpdateIPResponse")>  _
        Function UpdateIP(ByVal request As UpdateIPRequest) As UpdateIPResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/GetPublicIP", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/GetPublicIPResponse")>  _
        Function GetPublicIP(ByVal request As GetPublicIPRequest) As GetPublicIPResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/GetDataUsingDataContract", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/GetDataUsingDataContractResponse")>  _
        Function GetDataUsingDataContract(ByVal request As GetDataUsingDataContractRequest) As GetDataUsingDataContractResponse
    End Interface
    
End Namespace
