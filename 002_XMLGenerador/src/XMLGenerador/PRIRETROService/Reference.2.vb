Option Strict On
Option Explicit On


Namespace XMLGenerador.PRIRETROService
    
    ''' <summary>
    ''' Defines the request and reply messages for a web service that checks a user and password,
    ''' records an IP for a user, returns the public IP and exchanges a composite value, plus the
    ''' reply body of a GetIP call. Each operation pairs an unwrapped message class, whose single
    ''' Body field becomes the whole SOAP body, with a data contract class that holds the real
    ''' fields. A call fills a body class, wraps it through the message constructor and sends it; a
    ''' reply is read back Body first, then its result field. Element names, Order values and the
    ''' tempuri namespace in the attributes fix the XML on the wire, so renaming a field or
    ''' reordering changes what the service sees.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetIPResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue false drops the element when the field is Nothing, so an empty reply
        ''' and a reply with no list both leave this field Nothing; callers must test for it before
        ''' reading items.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetIPResult As ArrayOfString
        
        ''' <summary>
        ''' Leaves GetIPResult at Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetIPResult As ArrayOfString)
            MyBase.New
            Me.GetIPResult = GetIPResult
        End Sub
    End Class
    
    ''' <summary>
    ''' IsWrapped false means no extra wrapper element is written around the body, so the
    ''' ValidaUsuario element named on Body is the outermost element inside the SOAP body.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class ValidaUsuarioRequest
        
        ''' <summary>
        ''' The Name given here, not the field name Body, is the element the service matches against
        ''' the operation.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuario", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuarioRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the reference as given; passing Nothing sends a message without the ValidaUsuario
        ''' element.
        ''' </summary>
        Public Sub New(ByVal Body As ValidaUsuarioRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ValidaUsuarioRequestBody
        
        ''' <summary>
        ''' Order 0 and 1 put usuario before pass in the XML, and a Nothing value is omitted rather
        ''' than sent as an empty element; for example, New ValidaUsuarioRequestBody("user1",
        ''' Nothing) writes only the usuario element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public usuario As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public pass As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map one to one onto the fields in the same order as their Order values.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal pass As String)
            MyBase.New
            Me.usuario = usuario
            Me.pass = pass
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class ValidaUsuarioResponse
        
        ''' <summary>
        ''' The reply body element is ValidaUsuarioResponse in the tempuri namespace; a reply using
        ''' another name will not fill this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuarioResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ValidaUsuarioResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ValidaUsuarioResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ValidaUsuarioResponseBody
        
        ''' <summary>
        ''' Unlike the string members, this Boolean has no EmitDefaultValue false, so False is
        ''' always written when sending; when reading, a reply missing the element leaves the field
        ''' at False, which reads the same as a rejected user.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public ValidaUsuarioResult As Boolean
        
        ''' <summary>
        ''' ValidaUsuarioResult starts as False.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ValidaUsuarioResult As Boolean)
            MyBase.New
            Me.ValidaUsuarioResult = ValidaUsuarioResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Same unwrapped pattern as ValidaUsuarioRequest, with UpdateIP as the outer element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class UpdateIPRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateIP", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UpdateIPRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As UpdateIPRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdateIPRequestBody
        
        ''' <summary>
        ''' The same user and password pair as the validation request, in the same order, followed
        ''' by the IP to record.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public usuario As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public pass As String
        
        ''' <summary>
        ''' Order 2 places IP last; with EmitDefaultValue false, New UpdateIPRequestBody("user1",
        ''' "secret", Nothing) writes usuario and pass only, and whatever the service does with a
        ''' missing IP happens on its side.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public IP As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' All three values are stored as given with no trimming or format check, so an address
        ''' string is sent exactly as the caller built it.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal pass As String, ByVal IP As String)
            MyBase.New
            Me.usuario = usuario
            Me.pass = pass
            Me.IP = IP
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class UpdateIPResponse
        
        ''' <summary>
        ''' Holds the UpdateIPResponse element; its Body is Nothing when the reply carries no such
        ''' element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateIPResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UpdateIPResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As UpdateIPResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdateIPResponseBody
        
        ''' <summary>
        ''' Result comes back as an ArrayOfString and, as with GetIPResult, is Nothing when the
        ''' service omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UpdateIPResult As ArrayOfString
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal UpdateIPResult As ArrayOfString)
            MyBase.New
            Me.UpdateIPResult = UpdateIPResult
        End Sub
    End Class
    
    ''' <summary>
    ''' The request for the public IP carries no arguments, only the GetPublicIP element itself.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class GetPublicIPRequest
        
        ''' <summary>
        ''' The element name and namespace come from this attribute even though the body class
        ''' declares no namespace of its own.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPublicIP", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetPublicIPRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetPublicIPRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' DataContract without a Namespace gets the serializer's default namespace built from the .NET
    ''' namespace; with no data members this only affects an empty element, but any member added
    ''' here would not be in the tempuri namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class GetPublicIPRequestBody
        
        ''' <summary>
        ''' No fields to set, so a new instance is all a GetPublicIP call needs to send.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class GetPublicIPResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPublicIPResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetPublicIPResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetPublicIPResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetPublicIPResponseBody
        
        ''' <summary>
        ''' A single string rather than an ArrayOfString; omitted in the reply means Nothing, not an
        ''' empty string.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetPublicIPResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets a test or caller build a reply holding a given address without a service call.
        ''' </summary>
        Public Sub New(ByVal GetPublicIPResult As String)
            MyBase.New
            Me.GetPublicIPResult = GetPublicIPResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Message wrapper for an operation that sends a CompositeType value under the
    ''' GetDataUsingDataContract element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetDataUsingDataContractRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDataUsingDataContract", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetDataUsingDataContractRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetDataUsingDataContractRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class GetDataUsingDataContractRequestBody
        
        ''' <summary>
        ''' The composite value is omitted from the XML when Nothing, so the service receives the
        ''' operation element with no content.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public composite As CompositeType
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal composite As CompositeType)
            MyBase.New
            Me.composite = composite
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetDataUsingDataContractResponse
        
        ''' <summary>
        ''' The reply wrapper names its element GetDataUsingDataContractResponse; its Body stays
        ''' Nothing when the reply lacks that element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDataUsingDataContractResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetDataUsingDataContractResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the body reference as given, like the other message constructors.
        ''' </summary>
        Public Sub New(ByVal Body As GetDataUsingDataContractResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
End Namespace
