' Declares a WCF service contract with two operations: one takes five values, including a byte
' array, and returns a string; the other takes and returns a CompositeType.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XMLGenerador.PrintServer

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="PrintServer.IService1")>
    Public Interface IService1

        ''' <summary>
        ''' The bytes array travels inside the SOAP message, so its size counts against the
        ''' binding's message size limits.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetData", ReplyAction:="http://tempuri.org/IService1/GetDataResponse")>
        Function GetData(ByVal impresora As String, ByVal datos As String, ByVal bytes() As Byte, ByVal filename As String, ByVal tipo As String) As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDataUsingDataContract", ReplyAction:="http://tempuri.org/IService1/GetDataUsingDataContractResponse")>
        Function GetDataUsingDataContract(ByVal composite As CompositeType) As CompositeType

    End Interface

End Namespace
