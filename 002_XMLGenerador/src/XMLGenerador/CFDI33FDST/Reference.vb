Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.CFDI33FDST
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub Cancelacion_1CompletedEventHandler(ByVal sender As Object, ByVal e As CFDI33FDPruebas.Cancelacion_1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub Cancelacion_2CompletedEventHandler(ByVal sender As Object, ByVal e As CFDI33FDPruebas.Cancelacion_2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub TimbrarCFDICompletedEventHandler(ByVal sender As Object, ByVal e As CFDI33FDPruebas.TimbrarCFDICompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub TimbrarCFDIV2CompletedEventHandler(ByVal sender As Object, ByVal e As CFDI33FDPruebas.TimbrarCFDIV2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub TimbrarZipCompletedEventHandler(ByVal sender As Object, ByVal e As CFDI33FDPruebas.TimbrarZipCompletedEventArgs)
    
End Namespace
