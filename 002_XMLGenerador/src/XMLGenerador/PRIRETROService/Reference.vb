Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace XMLGenerador.PRIRETROService
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString", [Namespace]:="http://tempuri.org/", ItemName:="string"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Partial Public Class ArrayOfString
        Inherits System.Collections.Generic.List(Of String)
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CompositeType", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class CompositeType
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Excluded from binary serialization because the class is also marked Serializable; under
        ''' the data contract serializer it is the store for elements this contract does not define.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Backs BoolValue; as a Boolean it is False until set.
        ''' </summary>
        Private BoolValueField As Boolean
        
        ''' <summary>
        ''' OptionalField lets binary deserialization accept a stream that lacks this field instead
        ''' of failing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StringValueField As String
        
        ''' <summary>
        ''' Backs IntegerValue; as an Integer it is 0 until set.
        ''' </summary>
        Private IntegerValueField As Integer
        
        ''' <summary>
        ''' Present so the type meets INotifyPropertyChanged; only RaisePropertyChanged in this
        ''' class can fire it.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Part of IExtensibleDataObject, through which the data contract serializer
                ' round-trips unknown elements.
                Return Nothing
            End Get
            Set
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired makes deserialization fail when the BoolValue element is missing. Members
        ''' without an Order come first, alphabetically, so the sequence is BoolValue, StringValue,
        ''' then IntegerValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property BoolValue() As Boolean
            Get
                Return True
            End Get
            Set
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue False means a Nothing string produces no StringValue element at all
        ''' rather than a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property StringValue() As String
            Get
                Return Nothing
            End Get
            Set
            End Set
        End Property
        
        ''' <summary>
        ''' Order 2 puts IntegerValue after the unordered members, and IsRequired rejects messages
        ''' that omit it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property IntegerValue() As Integer
            Get
                Return 0
            End Get
            Set
            End Set
        End Property
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetIPRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetIP", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As XMLGenerador.PRIRETROService.GetIPRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' Leaves Body as Nothing; with IsWrapped False there is no outer wrapper element, so
            ' the body member itself supplies the GetIP element.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As XMLGenerador.PRIRETROService.GetIPRequestBody)
            MyBase.New
            ' Stores the reference as given, without copying.
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class GetIPRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public usuario As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public pass As String
        
        '''<remarks/>
        Public Sub New()
            ' Leaves both strings as Nothing; with EmitDefaultValue False, such members are left
            ' out of the GetIP element rather than sent empty.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal usuario As String, ByVal pass As String)
            ' Order 0 and 1 write usuario before pass.
            MyBase.New
            ' A Nothing user name is omitted from the message rather than sent as a nil element.
            Me.usuario = usuario
            ' Same rule as usuario: a Nothing password produces no pass element.
            Me.pass = pass
        End Sub
    End Class
    
    '''<remarks/>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public Class GetIPResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetIPResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As XMLGenerador.PRIRETROService.GetIPResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' Leaves Body as Nothing until the reply is read; the unwrapped contract maps it
            ' straight to the GetIPResponse element.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As XMLGenerador.PRIRETROService.GetIPResponseBody)
            MyBase.New
            ' Stores the supplied body reference unchanged.
            Me.Body = Body
        End Sub
    End Class
    
End Namespace
