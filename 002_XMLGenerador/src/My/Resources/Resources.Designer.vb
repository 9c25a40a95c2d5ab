Namespace My.Resources
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '<summary>
    '  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("XMLGenerador.Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Reemplaza la propiedad CurrentUICulture del subproceso actual para todas las
    '  búsquedas de recursos mediante esta clase de recurso fuertemente tipado.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property AcreditamientoIEPS10() As String
        Get
            Return ResourceManager.GetString("AcreditamientoIEPS10", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property aerolineas() As String
        Get
            Return ResourceManager.GetString("aerolineas", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property cadenaoriginal_3_3() As String
        Get
            Return ResourceManager.GetString("cadenaoriginal_3_3", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property certificadodedestruccion() As String
        Get
            Return ResourceManager.GetString("certificadodedestruccion", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property cfdiregistrofiscal() As String
        Get
            Return ResourceManager.GetString("cfdiregistrofiscal", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property ComercioExterior11() As String
        Get
            Return ResourceManager.GetString("ComercioExterior11", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property consumodecombustibles() As String
        Get
            Return ResourceManager.GetString("consumodecombustibles", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property consumodeCombustibles11() As String
        Get
            Return ResourceManager.GetString("consumodeCombustibles11", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property detallista() As String
        Get
            Return ResourceManager.GetString("detallista", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property divisas() As String
        Get
            Return ResourceManager.GetString("divisas", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property donat11() As String
        Get
            Return ResourceManager.GetString("donat11", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property ecb() As String
        Get
            Return ResourceManager.GetString("ecb", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property ecc11() As String
        Get
            Return ResourceManager.GetString("ecc11", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property ecc12() As String
        Get
            Return ResourceManager.GetString("ecc12", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property iedu() As String
        Get
            Return ResourceManager.GetString("iedu", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property implocal() As String
        Get
            Return ResourceManager.GetString("implocal", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property ine11() As String
        Get
            Return ResourceManager.GetString("ine11", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property leyendasFisc() As String
        Get
            Return ResourceManager.GetString("leyendasFisc", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property nomina12() As String
        Get
            Return ResourceManager.GetString("nomina12", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property notariospublicos() As String
        Get
            Return ResourceManager.GetString("notariospublicos", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property obrasarteantiguedades() As String
        Get
            Return ResourceManager.GetString("obrasarteantiguedades", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property pagoenespecie() As String
        Get
            Return ResourceManager.GetString("pagoenespecie", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property Pagos10() As String
        Get
            Return ResourceManager.GetString("Pagos10", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property pfic() As String
        Get
            Return ResourceManager.GetString("pfic", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property renovacionysustitucionvehiculos() As String
        Get
            Return ResourceManager.GetString("renovacionysustitucionvehiculos", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property servicioparcialconstruccion() As String
        Get
            Return ResourceManager.GetString("servicioparcialconstruccion", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property spei() As String
        Get
            Return ResourceManager.GetString("spei", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property terceros11() As String
        Get
            Return ResourceManager.GetString("terceros11", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property TuristaPasajeroExtranjero() As String
        Get
            Return ResourceManager.GetString("TuristaPasajeroExtranjero", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property utilerias() As String
        Get
            Return ResourceManager.GetString("utilerias", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property valesdedespensa() As String
        Get
            Return ResourceManager.GetString("valesdedespensa", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property vehiculousado() As String
        Get
            Return ResourceManager.GetString("vehiculousado", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Busca los recursos localizados normalmente en un archivo de recursos .resx fuertemente tipado.
    '  Búsqueda de una cadena traducida.
    '</summary>
    Friend ReadOnly Property ventavehiculos11() As String
        Get
            Return ResourceManager.GetString("ventavehiculos11", resourceCulture)
        End Get
    End Property
End Module
End Namespace
