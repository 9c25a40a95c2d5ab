Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Namespace XMLGenerador.CFDI40FDCancelacionPruebas

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub Cancelacion40_1CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion40_1CompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub Cancelacion40_2CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion40_2CompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4161.0")>
    Public Delegate Sub Cancelacion40_3CompletedEventHandler(ByVal sender As Object, ByVal e As Cancelacion40_3CompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4161.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#", IncludeInSchema:=False)>
    Public Enum ItemsChoiceType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("##any:")>
        [Item]

        '''<remarks/>
        PGPKeyID

        '''<remarks/>
        PGPKeyPacket
    End Enum

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4161.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#", IncludeInSchema:=False)>
    Public Enum ItemsChoiceType1

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("##any:")>
        [Item]

        '''<remarks/>
        X509CRL

        '''<remarks/>
        X509Certificate

        '''<remarks/>
        X509IssuerSerial

        '''<remarks/>
        X509SKI

        '''<remarks/>
        X509SubjectName
    End Enum

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4161.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#", IncludeInSchema:=False)>
    Public Enum ItemsChoiceType2

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("##any:")>
        [Item]

        '''<remarks/>
        KeyName

        '''<remarks/>
        KeyValue

        '''<remarks/>
        MgmtData

        '''<remarks/>
        PGPData

        '''<remarks/>
        RetrievalMethod

        '''<remarks/>
        SPKIData

        '''<remarks/>
        X509Data
    End Enum

End Namespace
