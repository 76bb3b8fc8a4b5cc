Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Settings of the library, read from the host program's .config (applicationSettings section
    ''' TiempoAire.My.MySettings): the addresses of the recharge, bill-payment and update services.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/TiempoAire.asmx")>
        Public ReadOnly Property TiempoAire_Tae_Servicios() As String
            Get
                Return CType(Me("TiempoAire_Tae_Servicios"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/PagosServicios.asmx")>
        Public ReadOnly Property TiempoAire_PagoServicios_Servicios() As String
            Get
                Return CType(Me("TiempoAire_PagoServicios_Servicios"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/wsActualizar.asmx")>
        Public ReadOnly Property TiempoAire_Actualiza_wsActualizar() As String
            Get
                Return CType(Me("TiempoAire_Actualiza_wsActualizar"), String)
            End Get
        End Property
    End Class
End Namespace
