Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://timbre02.facturaxion.net:443/CFDI.asmx")>  _
        Public ReadOnly Property XMLGenerador_wsFac_TimbreFiscalDigital() As String
            Get
                Return CType(Me("XMLGenerador_wsFac_TimbreFiscalDigital"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.facturacfdi.mx:443/WSTimbrado/WSForcogsaService")>  _
        Public ReadOnly Property XMLGen_Produccion_WSForcogsaService() As String
            Get
                Return CType(Me("XMLGen_Produccion_WSForcogsaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.tusfacturas.com.mx/axis2/services/TimbradorIntegradores.TimbradorIntegra"& _ 
            "doresHttpsSoap11Endpoint/")>  _
        Public ReadOnly Property XMLGen_koneshTimbrar_TimbradorIntegradores() As String
            Get
                Return CType(Me("XMLGen_koneshTimbrar_TimbradorIntegradores"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.tusfacturas.com.mx:59080/axis2/services/CancelaComprobante.CancelaComprobant"& _ 
            "eHttpSoap11Endpoint/")>  _
        Public ReadOnly Property XMLGen_koneshCancelar_CancelaComprobante() As String
            Get
                Return CType(Me("XMLGen_koneshCancelar_CancelaComprobante"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://dev33.facturacfdi.mx:80/WSTimbradoCFDIService")>  _
        Public ReadOnly Property XMLGen_CFDI33FDPruebas_WSForcogsaService() As String
            Get
                Return CType(Me("XMLGen_CFDI33FDPruebas_WSForcogsaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://v33.facturacfdi.mx:80/WSForcogsaService")>  _
        Public ReadOnly Property XMLGen_CFDI33FD_WSForcogsaService() As String
            Get
                Return CType(Me("XMLGen_CFDI33FD_WSForcogsaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://v33.facturacfdi.mx:80/WSCancelacionService")>  _
        Public ReadOnly Property XMLGen_WSCancelacionService2_WSCancelacionService() As String
            Get
                Return CType(Me("XMLGen_WSCancelacionService2_WSCancelacionService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://devcfdi.sifei.com.mx:8443/SIFEI33/SIFEI")>  _
        Public ReadOnly Property XMLGen_PruebasSIFEI_SIFEIService() As String
            Get
                Return CType(Me("XMLGen_PruebasSIFEI_SIFEIService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://devcfdi.sifei.com.mx:8888/CancelacionSIFEI/Cancelacion")>  _
        Public ReadOnly Property XMLGen_SIFEIPruebaCancelacion_Cancelacion() As String
            Get
                Return CType(Me("XMLGen_SIFEIPruebaCancelacion_Cancelacion"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://v33.facturacfdi.mx:80/WSTimbradoCFDIService")>  _
        Public ReadOnly Property XMLGen_CFDI33FDST_WSTimbradoCFDIService() As String
            Get
                Return CType(Me("XMLGen_CFDI33FDST_WSTimbradoCFDIService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://dev33.facturacfdi.mx:80/WSCancelacion40Service")>  _
        Public ReadOnly Property XMLGen_CFDI40FDPruebas_WSCancelacion40Service() As String
            Get
                Return CType(Me("XMLGen_CFDI40FDPruebas_WSCancelacion40Service"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://cancelacion.facturacfdi.mx:80/WSCancelacion40Service")>  _
        Public ReadOnly Property XMLGen_WSCancelacionService40_WSCancelacion40Service() As String
            Get
                Return CType(Me("XMLGen_WSCancelacionService40_WSCancelacion40Service"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://taecel.com/app/api/")>  _
        Public ReadOnly Property TaecelURL() As String
            Get
                Return CType(Me("TaecelURL"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://services.sw.com.mx")>  _
        Public ReadOnly Property SWURL() As String
            Get
                Return CType(Me("SWURL"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://services.test.sw.com.mx")>  _
        Public ReadOnly Property SWURLPruebas() As String
            Get
                Return CType(Me("SWURLPruebas"),String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
