Namespace My

    ''' <summary>The program's settings (App.config): the URLs of the SOAP clients under net\solberix.</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.SpecialSetting(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValue("http://127.0.0.1:58000/SQLiteWeb.asmx")>
        Public ReadOnly Property MyCFD_net_solberix_oficina_SQLiteWeb As String
            Get
                Return Me("MyCFD_net_solberix_oficina_SQLiteWeb")
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.SpecialSetting(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValue("http://127.0.0.1:58000/serverService.asmx")>
        Public ReadOnly Property MyCFD_net_solberix_poscloud_serverService As String
            Get
                Return Me("MyCFD_net_solberix_poscloud_serverService")
            End Get
        End Property
    End Class
End Namespace
