Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The address of the activation service, read by both service clients. The default is this
    ''' machine's stand-in (stubs/LicenceServer); the application's .config file may name another.
    ''' </summary>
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
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8731/Servizio Attivazione Prodotti/Service.asmx")>
        Public ReadOnly Property AttivazioneProdotti_it_ceamsupport_www_Service() As String
            Get
                Return CType(Me("AttivazioneProdotti_it_ceamsupport_www_Service"), String)
            End Get
        End Property
    End Class
End Namespace
