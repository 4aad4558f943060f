Option Strict On
Option Explicit On

Namespace My

    ' The project's application settings: the CT-e service address (host/App.config, section E047CTE.My.MySettings).
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8089/CTe/Service.asmx")> _
        Public ReadOnly Property E047CTE21_WebServiceCte_Service() As String
            Get
                Return CType(Me("E047CTE21_WebServiceCte_Service"), String)
            End Get
        End Property
    End Class
End Namespace
