Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XMLGenerador.PrintServer

    ''' <summary>
    ''' Client of the print server's IService1. The parameterless constructor takes the one client
    ''' endpoint of contract PrintServer.IService1 from the application configuration; Module1 then
    ''' sets the address (and, for files, the binding) itself.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
    Partial Public Class Service1Client
        Inherits System.ServiceModel.ClientBase(Of XMLGenerador.PrintServer.IService1)
        Implements XMLGenerador.PrintServer.IService1

        Public Sub New()
            MyBase.New
        End Sub

        Public Function GetData(ByVal impresora As String, ByVal datos As String, ByVal bytes() As Byte, ByVal filename As String, ByVal tipo As String) As String Implements XMLGenerador.PrintServer.IService1.GetData
            Return MyBase.Channel.GetData(impresora, datos, bytes, filename, tipo)
        End Function

        Public Function GetDataUsingDataContract(ByVal composite As XMLGenerador.PrintServer.CompositeType) As XMLGenerador.PrintServer.CompositeType Implements XMLGenerador.PrintServer.IService1.GetDataUsingDataContract
            Return MyBase.Channel.GetDataUsingDataContract(composite)
        End Function
    End Class
End Namespace
