' The application settings the web reference proxies read their service URLs from (MyType Web gives the
' project no My.MySettings of its own). Each value can be overridden in web.config's applicationSettings.
Namespace My

    <Global.System.Configuration.SettingsProvider(GetType(Global.System.Configuration.LocalFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' SysService.SystemService (call, action and action count numbers)
        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.SpecialSetting(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValue("http://127.0.0.1/BelroLor/services/system_service/SystemService.asmx")>
        Public ReadOnly Property BelroLor_SysService_SystemService() As String
            Get
                Return CType(Me("BelroLor_SysService_SystemService"), String)
            End Get
        End Property

    End Class

End Namespace
