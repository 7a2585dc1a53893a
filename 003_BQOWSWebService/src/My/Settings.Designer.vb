Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Addresses of the account host's SOAP services, read by the two proxies. The values come from
    ''' the applicationSettings section of web.config; the defaults point at this machine.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1/BQOHost/BQOHostWebServices.asmx")>
        Public ReadOnly Property BQOWSWebService2012_BQOHostWebServices_BQOHostWebServices() As String
            Get
                Return CType(Me("BQOWSWebService2012_BQOHostWebServices_BQOHostWebServices"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1/BQOHost/BQOHost2011WebServices.asmx")>
        Public ReadOnly Property BQOWSWebService_BQOHost2011WebServices_BQOHost2011WebServices() As String
            Get
                Return CType(Me("BQOWSWebService_BQOHost2011WebServices_BQOHost2011WebServices"), String)
            End Get
        End Property
    End Class
End Namespace
