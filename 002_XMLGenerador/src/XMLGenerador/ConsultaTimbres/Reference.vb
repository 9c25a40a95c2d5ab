' Defines the XML shapes and a client proxy for a SOAP query service with two operations.
' ConsultaTransacciones sends accesos and gets back an array of resumenTransacciones. ConsultaCFDI
' sends accesos, a list of nombreParametro/operador/valorParametro criteria, and the integers
' limiteResultados and inicio. Callers use WSConsultaClient: its argument-based methods pack plain
' values into a wrapped request message, send it through the channel of ClientBase, and hand back
' only the return payload of the reply. The data classes hold no logic beyond raising
' PropertyChanged on each assignment, while their XmlSerializer attributes fix element order and
' write child elements unqualified.
Imports System.ComponentModel
Imports System.ServiceModel

Namespace XMLGenerador.ConsultaTimbres
    
    ''' <summary>
    ''' One search criterion carried inside ConsultaCFDIRequest. XmlType places the type in the
    ''' service namespace, while each child element is unqualified and written in the order
    ''' nombreParametro, operador, valorParametro, as set by Order 0 to 2.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/")>  _
    Public Class parametroBusqueda
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private nombreParametroField As String
        
        Private operadorField As String
        
        Private valorParametroField As String
        
        ''' <summary>
        ''' XmlSerializer requires that once any member carries an Order, every serialized member
        ''' does, so a property added here needs its own distinct Order or serialization throws.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property nombreParametro() As String
            Get
                Return Me.nombreParametroField
            End Get
            Set
                Me.nombreParametroField = value
                ' The event is raised on every assignment, even when the new value equals the old
                ' one, unlike the equality-guarded setters of the data contract classes.
                Me.RaisePropertyChanged("nombreParametro")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property operador() As String
            Get
                Return Me.operadorField
            End Get
            Set
                Me.operadorField = value
                Me.RaisePropertyChanged("operador")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property valorParametro() As String
            Get
                Return Me.valorParametroField
            End Get
            Set
                Me.valorParametroField = value
                Me.RaisePropertyChanged("valorParametro")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
            Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The property name travels as a string literal, so renaming a property without updating
        ''' its literal leaves listeners watching the old name.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One entry of the resumenesTransacciones list in wsConsultaTransaccionesResponse, read from
    ''' the elements fechavigencia, tipoTransaccion, totalContratadas and totalDisponibles in that
    ''' order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/")>  _
    Public Class resumenTransacciones
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private fechavigenciaField As Date
        
        ''' <summary>
        ''' Companion flag for fechavigencia under the XmlSerializer Specified convention: the date
        ''' element is written only while this is True, and reading sets it to True only when the
        ''' element was present.
        ''' </summary>
        Private fechavigenciaFieldSpecified As Boolean
        
        Private tipoTransaccionField As Integer
        
        ''' <summary>
        ''' Long rather than Integer, so totals above 2,147,483,647 still deserialize without
        ''' overflow.
        ''' </summary>
        Private totalContratadasField As Long
        
        Private totalDisponiblesField As Long
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property fechavigencia() As Date
            Get
                Return Me.fechavigenciaField
            End Get
            Set
                Me.fechavigenciaField = value
                Me.RaisePropertyChanged("fechavigencia")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. For example, a reply with no
        ''' fechavigencia element leaves this False and fechavigencia at Date.MinValue, so the flag
        ''' must be checked before the date is trusted.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechavigenciaSpecified() As Boolean
            Get
                Return Me.fechavigenciaFieldSpecified
            End Get
            Set
                Me.fechavigenciaFieldSpecified = value
                Me.RaisePropertyChanged("fechavigenciaSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property tipoTransaccion() As Integer
            Get
                Return Me.tipoTransaccionField
            End Get
            Set
                Me.tipoTransaccionField = value
                Me.RaisePropertyChanged("tipoTransaccion")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property totalContratadas() As Long
            Get
                Return Me.totalContratadasField
            End Get
            Set
                Me.totalContratadasField = value
                Me.RaisePropertyChanged("totalContratadas")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property totalDisponibles() As Long
            Get
                Return Me.totalDisponiblesField
            End Get
            Set
                Me.totalDisponiblesField = value
                Me.RaisePropertyChanged("totalDisponibles")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
            Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Payload found under the return element of the ConsultaTransacciones reply: codigoRespuesta
    ''' and mensajeRespuesta come first, then the summary list.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/")>  _
    Public Class wsConsultaTransaccionesResponse
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private codigoRespuestaField As Integer
        
        Private mensajeRespuestaField As String
        
        Private resumenesTransaccionesField() As resumenTransacciones
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property codigoRespuesta() As Integer
            Get
                Return Me.codigoRespuestaField
            End Get
            Set
                Me.codigoRespuestaField = value
                Me.RaisePropertyChanged("codigoRespuesta")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensajeRespuesta() As String
            Get
                Return Me.mensajeRespuestaField
            End Get
            Set
                Me.mensajeRespuestaField = value
                Me.RaisePropertyChanged("mensajeRespuesta")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlArray wraps the items in a single resumenesTransacciones element, with each item as a
        ''' child element named after its type. This differs from parametrosBusqueda in
        ''' ConsultaCFDIRequest, which is written as repeated siblings with no wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=2, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
         System.Xml.Serialization.XmlArrayItemAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property resumenesTransacciones() As resumenTransacciones()
            Get
                Return Me.resumenesTransaccionesField
            End Get
            Set
                Me.resumenesTransaccionesField = value
                Me.RaisePropertyChanged("resumenesTransacciones")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
            Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The request body is one ConsultaTransacciones wrapper element in the service namespace,
    ''' holding the accesos element. The wrapper name and namespace here decide the element the
    ''' operation is sent as.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaTransacciones", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Public Class ConsultaTransaccionesRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        ''' <summary>
        ''' Leaves accesos as Nothing until it is assigned, which is how the argument-based client
        ''' method uses it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal accesos As accesos)
            MyBase.New
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Wrapped request for ConsultaCFDI: the four body members go inside a ConsultaCFDI element in
    ''' MessageBodyMember order, that is accesos, the criteria, limiteResultados, then inicio.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaCFDI", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Public Class ConsultaCFDIRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        ''' <summary>
        ''' XmlElement rather than XmlArray on an array writes one parametrosBusqueda element per
        ''' criterion directly inside the wrapper. For example, two criteria give two sibling
        ''' parametrosBusqueda elements, and Nothing or an empty array gives none.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute("parametrosBusqueda", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public parametrosBusqueda() As parametroBusqueda
        
        ''' <summary>
        ''' limiteResultados and inicio are value types, so when left unset they are still sent, as
        ''' 0, rather than omitted.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public limiteResultados As Integer
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public inicio As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal accesos As accesos, ByVal parametrosBusqueda() As parametroBusqueda, ByVal limiteResultados As Integer, ByVal inicio As Integer)
            MyBase.New
            Me.accesos = accesos
            Me.parametrosBusqueda = parametrosBusqueda
            Me.limiteResultados = limiteResultados
            Me.inicio = inicio
        End Sub
    End Class
    
    ''' <summary>
    ''' Wrapped reply for ConsultaCFDI. Its single return element becomes a wsConsultaCFDIResponse,
    ''' which the argument-based ConsultaCFDI overload hands back to the caller.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaCFDIResponse", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Public Class ConsultaCFDIResponse
        
        ''' <summary>
        ''' The brackets escape the Visual Basic keyword, so both the member and its XML element are
        ''' named return.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsConsultaCFDIResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsConsultaCFDIResponse)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Proxy over the WSConsulta contract. Each constructor passes its arguments to ClientBase,
    ''' which builds the channel from the configuration file, a named endpoint configuration, an
    ''' address override or an explicit binding. The operation methods forward to that channel.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class WSConsultaClient
        Inherits System.ServiceModel.ClientBase(Of Global.XMLGenerador.ConsultaTimbres.WSConsulta)
        Implements Global.XMLGenerador.ConsultaTimbres.WSConsulta
        
        ''' <summary>
        ''' Takes the WSConsulta endpoint from the application configuration file.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' remoteAddress replaces the address of the named endpoint configuration, while its
        ''' binding and behaviours still apply.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Implements the interface's ConsultaTransacciones under a different public name, which
        ''' leaves ConsultaTransacciones free for the argument-based method below. It sends the
        ''' request message unchanged through the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultaTimbres_WSConsulta_ConsultaTransacciones(ByVal request As Global.XMLGenerador.ConsultaTimbres.ConsultaTransaccionesRequest) As Global.XMLGenerador.ConsultaTimbres.ConsultaTransaccionesResponse Implements Global.XMLGenerador.ConsultaTimbres.WSConsulta.ConsultaTransacciones
            Return MyBase.Channel.ConsultaTransacciones(request)
        End Function
        
        ''' <summary>
        ''' Wraps accesos in a request, sends it through the interface member above, and returns
        ''' only the return payload, dropping the message wrapper.
        ''' </summary>
        Public Function ConsultaTransacciones(ByVal accesos As accesos) As wsConsultaTransaccionesResponse
            Dim inValue As ConsultaTransaccionesRequest = New ConsultaTransaccionesRequest()
            inValue.accesos = accesos
            ' The cast reaches the interface method, which this class exposes publicly only under
            ' the longer name above.
            Dim retVal As ConsultaTransaccionesResponse = CType(Me,Global.XMLGenerador.ConsultaTimbres.WSConsulta).ConsultaTransacciones(inValue)
            Return retVal.[return]
        End Function
        
        ''' <summary>
        ''' This interface method keeps its own name, so it and the argument-based version below are
        ''' overloads told apart by their parameter lists.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultaCFDI(ByVal request As Global.XMLGenerador.ConsultaTimbres.ConsultaCFDIRequest) As Global.XMLGenerador.ConsultaTimbres.ConsultaCFDIResponse Implements Global.XMLGenerador.ConsultaTimbres.WSConsulta.ConsultaCFDI
            Return MyBase.Channel.ConsultaCFDI(request)
        End Function
        
        ''' <summary>
        ''' Example: ConsultaCFDI(acc, criterios, 50, 0) builds a request with limiteResultados 50
        ''' and inicio 0, with each criterion as a sibling parametrosBusqueda element. The caller
        ''' receives the return element of the reply.
        ''' </summary>
        Public Function ConsultaCFDI(ByVal accesos As accesos, ByVal parametrosBusqueda() As parametroBusqueda, ByVal limiteResultados As Integer, ByVal inicio As Integer) As wsConsultaCFDIResponse
            Dim inValue As ConsultaCFDIRequest = New ConsultaCFDIRequest()
            inValue.accesos = accesos
            inValue.parametrosBusqueda = parametrosBusqueda
            inValue.limiteResultados = limiteResultados
            inValue.inicio = inicio
            Dim retVal As ConsultaCFDIResponse = CType(Me,Global.XMLGenerador.ConsultaTimbres.WSConsulta).ConsultaCFDI(inValue)
            Return retVal.[return]
        End Function
    End Class
End Namespace
