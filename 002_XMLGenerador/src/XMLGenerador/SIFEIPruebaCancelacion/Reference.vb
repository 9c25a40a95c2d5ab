Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.SIFEIPruebaCancelacion
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")> _
    Public Delegate Sub cancelaCFDICompletedEventHandler(ByVal sender As Object, ByVal e As cancelaCFDICompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")> _
    Public Delegate Sub cfdiRelacionadoCompletedEventHandler(ByVal sender As Object, ByVal e As cfdiRelacionadoCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")> _
    Public Delegate Sub consultaSATCFDICompletedEventHandler(ByVal sender As Object, ByVal e As consultaSATCFDICompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")> _
    Public Delegate Sub peticionesPendientesCompletedEventHandler(ByVal sender As Object, ByVal e As peticionesPendientesCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")> _
    Public Delegate Sub procesarRespuestaCompletedEventHandler(ByVal sender As Object, ByVal e As procesarRespuestaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://service.sifei.cancelacion/")>  _
    Public Enum respuesta
        
        '''<remarks/>
        Aceptacion
        
        '''<remarks/>
        Rechazo
    End Enum
    
End Namespace
