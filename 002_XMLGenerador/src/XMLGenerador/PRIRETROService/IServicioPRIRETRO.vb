Option Strict Off
Option Explicit On

Namespace XMLGenerador.PRIRETROService
''' <summary>
''' No namespace and no format attribute are given, so the contract uses WCF's default namespace and
''' the default DataContractSerializer for its message types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="PRIRETROService.IServicioPRIRETRO")>  _
Public Interface IServicioPRIRETRO
    
    ''' <summary>
    ''' Each operation takes a single request wrapper and returns a response wrapper; calls are
    ''' synchronous and block until the reply arrives or the binding timeout passes.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/GetIP", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/GetIPResponse")>  _
    Function GetIP(ByVal request As GetIPRequest) As GetIPResponse
    
    ''' <summary>
    ''' The Action string is what the server uses to route this call; it must stay identical to the
    ''' server's contract.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/ValidaUsuario", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/ValidaUsuarioResponse")>  _
    Function ValidaUsuario(ByVal request As ValidaUsuarioRequest) As ValidaUsuarioResponse
    
    ''' <summary>
    ''' Like GetIP, all inputs travel inside the request class and results inside the response
    ''' class, so adding a field means regenerating both types.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/UpdateIP", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/UpdateIPResponse")>  _
    Function UpdateIP(ByVal request As UpdateIPRequest) As UpdateIPResponse
    
    ''' <summary>
    ''' A fault from the server arrives as a FaultException, since no XmlSerializer fault settings
    ''' apply here.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/GetPublicIP", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/GetPublicIPResponse")>  _
    Function GetPublicIP(ByVal request As GetPublicIPRequest) As GetPublicIPResponse
    
    ''' <summary>
    ''' Uses the same default serializer as the other operations; the reply is matched by its
    ''' ReplyAction.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServicioPRIRETRO/GetDataUsingDataContract", ReplyAction:="http://tempuri.org/IServicioPRIRETRO/GetDataUsingDataContractResponse")>  _
    Function GetDataUsingDataContract(ByVal request As GetDataUsingDataContractRequest) As GetDataUsingDataContractResponse
    
End Interface
End Namespace
