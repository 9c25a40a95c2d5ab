' Holds DataContractSerializer shapes used in message contracts for a second service. These are
' CompositeType, with equality-guarded and change-notifying properties, a body class carrying
' GetIPResult as an ArrayOfString, and an unwrapped ValidaUsuario request message. None of these
' types calls the service; they only describe what is sent and received.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace XMLGenerador.PRIRETROService
    
    ''' <summary>
    ''' Implements IExtensibleDataObject, so elements this contract does not know are kept in
    ''' ExtensionData when read and written back when sent, rather than lost in a round trip.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CompositeType", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class CompositeType
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension data out of the runtime serialization enabled by
        ''' Serializable, so it survives only the data contract path.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private BoolValueField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StringValueField As String
        
        Private IntegerValueField As Integer
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Members without an Order are written first, in alphabetical order, then those with an
        ''' Order, so the wire order is BoolValue, StringValue, IntegerValue. IsRequired makes a
        ''' missing BoolValue element a deserialization error.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property BoolValue() As Boolean
            Get
                Return Me.BoolValueField
            End Get
            Set
                ' Assigning the current value raises no PropertyChanged.
                If (Me.BoolValueField.Equals(value) <> true) Then
                    Me.BoolValueField = value
                    Me.RaisePropertyChanged("BoolValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue False omits the element when the value is Nothing. Because it is not
        ''' required, a missing element reads back as Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property StringValue() As String
            Get
                Return Me.StringValueField
            End Get
            Set
                ' Compares references, not text, so a different string instance with the same
                ' content still counts as a change and raises the event.
                If (Object.ReferenceEquals(Me.StringValueField, value) <> true) Then
                    Me.StringValueField = value
                    Me.RaisePropertyChanged("StringValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired True makes deserialization fail when the element is absent. A value of 0 is
        ''' still written, because EmitDefaultValue is left at its default.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property IntegerValue() As Integer
            Get
                Return Me.IntegerValueField
            End Get
            Set
                If (Me.IntegerValueField.Equals(value) <> true) Then
                    Me.IntegerValueField = value
                    Me.RaisePropertyChanged("IntegerValue")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetIPResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue False means a Nothing result is sent as no element at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetIPResult As ArrayOfString
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetIPResult As ArrayOfString)
            MyBase.New
            Me.GetIPResult = GetIPResult
        End Sub
    End Class
    
    ''' <summary>
    ''' IsWrapped False adds no wrapper element, so the Body member itself becomes the message body
    ''' element, named ValidaUsuario in its own namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ValidaUsuarioRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Name:="ValidaUsuario", Order:=0)>  _
        Public Body As ValidaUsuarioRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ValidaUsuarioRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
End Namespace
