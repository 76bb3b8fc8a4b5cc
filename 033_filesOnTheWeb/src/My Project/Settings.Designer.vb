Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Settings of the library, read from the host program's .config (applicationSettings section
    ''' filesOnTheWeb.My.MySettings): the addresses of the SOAP services its clients call.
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
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/fileOnTheWeb.asmx")>
        Public ReadOnly Property filesOnTheWeb_filesWebService_fileOnTheWeb() As String
            Get
                Return CType(Me("filesOnTheWeb_filesWebService_fileOnTheWeb"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/pos.asmx")>
        Public ReadOnly Property filesOnTheWeb_net_solberix_poscloud_pos() As String
            Get
                Return CType(Me("filesOnTheWeb_net_solberix_poscloud_pos"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/Registros2012.asmx")>
        Public ReadOnly Property filesOnTheWeb_Registros2012_Registros2012() As String
            Get
                Return CType(Me("filesOnTheWeb_Registros2012_Registros2012"), String)
            End Get
        End Property
    End Class
End Namespace
