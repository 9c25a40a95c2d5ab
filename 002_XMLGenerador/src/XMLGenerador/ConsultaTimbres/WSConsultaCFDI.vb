Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XMLGenerador.ConsultaTimbres
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/")>  _
    Partial Public Class wsConsultaTransaccionesResponse
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private Private_codigoRespuesta As Integer
        
        ''' <summary>
        ''' Holds the text for mensajeRespuesta, which the XmlSerializer writes second (Order 1),
        ''' after codigoRespuesta and before the summaries array.
        ''' </summary>
        Private Private_mensajeRespuesta As String
        
        ''' <summary>
        ''' Holds the backing array for resumenesTransacciones; the XmlArray and XmlArrayItem pair
        ''' makes one wrapper element with one child per item, so two summaries serialize as a
        ''' resumenesTransacciones element enclosing two resumenTransacciones elements.
        ''' </summary>
        Private Private_resumenesTransacciones() As resumenTransacciones
        
        ''' <summary>
        ''' Declared so the class satisfies INotifyPropertyChanged; handlers attach here, and only
        ''' RaisePropertyChanged in this class can fire it.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property codigoRespuesta() As Integer
            Get
                Return 0
            End Get
            Set
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property mensajeRespuesta() As String
            Get
                Return Nothing
            End Get
            Set
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
         System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property resumenesTransacciones() As resumenTransacciones()
            Get
                Return Nothing
            End Get
            Set
            End Set
        End Property
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        End Sub
    End Class
    
    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaTransacciones", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Partial Public Class ConsultaTransaccionesRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As XMLGenerador.ConsultaTimbres.accesos
        
        '''<remarks/>
        Public Sub New()
            ' Leaves accesos as Nothing, so the caller must assign the field before the request
            ' goes out.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal accesos As XMLGenerador.ConsultaTimbres.accesos)
            ' Wrapped contract: the credentials object becomes an unqualified accesos element
            ' inside a ConsultaTransacciones wrapper element in the service namespace.
            MyBase.New
            ' Stores the caller's reference as given, so later changes to that object appear in
            ' the request.
            Me.accesos = accesos
        End Sub
    End Class
    
    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaTransaccionesResponse", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Partial Public Class ConsultaTransaccionesResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As XMLGenerador.ConsultaTimbres.wsConsultaTransaccionesResponse
        
        '''<remarks/>
        Public Sub New()
            ' Leaves [return] as Nothing until the message body is read into it.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal [return] As XMLGenerador.ConsultaTimbres.wsConsultaTransaccionesResponse)
            ' The brackets are needed because Return is a Visual Basic keyword; on the wire the
            ' field is the return element inside the ConsultaTransaccionesResponse wrapper.
            MyBase.New
            ' Keeps the supplied wsConsultaTransaccionesResponse, whose codigoRespuesta,
            ' mensajeRespuesta and summaries carry the actual result.
            Me.[return] = [return]
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class WSConsultaClient
        Inherits System.ServiceModel.ClientBase(Of XMLGenerador.ConsultaTimbres.WSConsulta)
        Implements XMLGenerador.ConsultaTimbres.WSConsulta
        
        '''<remarks/>
        Public Sub New()
            ' The ClientBase default constructor looks up the single client endpoint configured
            ' for the WSConsulta contract and throws if the configuration has none or more than
            ' one.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Selects a named client endpoint from the configuration file, taking its binding and
            ' address from there.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Uses the named endpoint's binding from configuration but sends to the given address
            ' string instead of the configured one.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Same as the string overload, but the address comes as an EndpointAddress, which can
            ' also carry identity and headers.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Builds the channel from code alone, so no configuration entry is read; both the
            ' binding and the address must be supplied.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultaTimbres_WSConsulta_ConsultaTransacciones(ByVal request As XMLGenerador.ConsultaTimbres.ConsultaTransaccionesRequest) As XMLGenerador.ConsultaTimbres.ConsultaTransaccionesResponse Implements XMLGenerador.ConsultaTimbres.WSConsulta.ConsultaTransacciones
            ' Explicit implementation of WSConsulta.ConsultaTransacciones under a prefixed name,
            ' which lets the public ConsultaTransacciones(accesos) overload exist beside it; it
            ' works on the whole message contract objects rather than their parts.
            Return Nothing
        End Function
        
        '''<remarks/>
        Public Function ConsultaTransacciones(ByVal accesos As XMLGenerador.ConsultaTimbres.accesos) As XMLGenerador.ConsultaTimbres.wsConsultaTransaccionesResponse
            ' Flat overload with the credentials as its only argument and the inner
            ' wsConsultaTransaccionesResponse as its result, rather than the wrapping
            ' ConsultaTransaccionesResponse.
            Return Nothing
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultaCFDI(ByVal request As XMLGenerador.ConsultaTimbres.ConsultaCFDIRequest) As XMLGenerador.ConsultaTimbres.ConsultaCFDIResponse Implements XMLGenerador.ConsultaTimbres.WSConsulta.ConsultaCFDI
            ' Interface implementation for ConsultaCFDI taking the full message contract; it
            ' shares its name with the flat overload below and differs only by parameter list.
            Return Nothing
        End Function
        
        '''<remarks/>
        Public Function ConsultaCFDI(ByVal accesos As XMLGenerador.ConsultaTimbres.accesos, ByVal parametrosBusqueda() As XMLGenerador.ConsultaTimbres.parametroBusqueda, ByVal limiteResultados As Integer, ByVal inicio As Integer) As XMLGenerador.ConsultaTimbres.wsConsultaCFDIResponse
            ' Flat overload whose four arguments match the four body members of
            ' ConsultaCFDIRequest in order, and whose result is the inner wsConsultaCFDIResponse
            ' rather than the wrapper.
            Return Nothing
        End Function
    End Class
    
    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaCFDI", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Partial Public Class ConsultaCFDIRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As XMLGenerador.ConsultaTimbres.accesos
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute("parametrosBusqueda", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public parametrosBusqueda() As XMLGenerador.ConsultaTimbres.parametroBusqueda
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public limiteResultados As Integer
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public inicio As Integer
        
        '''<remarks/>
        Public Sub New()
            ' Leaves accesos and parametrosBusqueda as Nothing and both integers at 0, which is
            ' what is sent if nothing is assigned.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal accesos As XMLGenerador.ConsultaTimbres.accesos, ByVal parametrosBusqueda() As XMLGenerador.ConsultaTimbres.parametroBusqueda, ByVal limiteResultados As Integer, ByVal inicio As Integer)
            ' The Order values fix the element sequence inside the ConsultaCFDI wrapper: accesos,
            ' parametrosBusqueda, limiteResultados, then inicio.
            MyBase.New
            Me.accesos = accesos
            ' The array is serialized without a wrapper element, so three search parameters become
            ' three sibling parametrosBusqueda elements directly under ConsultaCFDI, and a Nothing
            ' array emits none.
            Me.parametrosBusqueda = parametrosBusqueda
            ' Being an Integer, this value is always written, so a 0 from the default constructor
            ' still reaches the service as an element.
            Me.limiteResultados = limiteResultados
            ' Also always written; it is serialized last, after limiteResultados.
            Me.inicio = inicio
        End Sub
    End Class
    
    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultaCFDIResponse", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=true)>  _
    Partial Public Class ConsultaCFDIResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As XMLGenerador.ConsultaTimbres.wsConsultaCFDIResponse
        
        '''<remarks/>
        Public Sub New()
            ' Leaves [return] as Nothing until the response body is read into it.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal [return] As XMLGenerador.ConsultaTimbres.wsConsultaCFDIResponse)
            ' The brackets escape the Return keyword; the wire element is return inside the
            ' ConsultaCFDIResponse wrapper.
            MyBase.New
            ' Keeps the supplied wsConsultaCFDIResponse, which holds the query result.
            Me.[return] = [return]
        End Sub
    End Class
End Namespace
