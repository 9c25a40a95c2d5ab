Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.CFDI33FD

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
    Public Delegate Sub AutenticarCompletedEventHandler(ByVal sender As Object, ByVal e As AutenticarCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
    Public Delegate Sub Cancelacion_1CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion_1CompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
    Public Delegate Sub Cancelacion_2CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion_2CompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
    Public Delegate Sub TimbrarCompletedEventHandler(ByVal sender As Object, ByVal e As TimbrarCompletedEventArgs)

End Namespace
