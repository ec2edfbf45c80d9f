Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The service's application settings; the web service address comes from app.config.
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
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8080/Web_Service/EquipmentWebService.asmx")>
        Public ReadOnly Property ICDAS3_0_Server_Service_EquipmentWebService_EquipmentWebService() As String
            Get
                Return CType(Me("ICDAS3_0_Server_Service_EquipmentWebService_EquipmentWebService"), String)
            End Get
        End Property
    End Class
End Namespace
