Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Settings of the library, read from the host program's .config (applicationSettings section
    ''' My.MySettings): the address of the cloud's SQLiteWeb service that the client compiled in from
    ''' 001_MyCFD reads, and whose host the other cloud clients share.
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
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:58000/SQLiteWeb.asmx")>
        Public ReadOnly Property MyCFD_net_solberix_oficina_SQLiteWeb() As String
            Get
                Return CType(Me("MyCFD_net_solberix_oficina_SQLiteWeb"), String)
            End Get
        End Property
    End Class
End Namespace
