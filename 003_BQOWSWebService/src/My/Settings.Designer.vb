Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Addresses of the account host's SOAP services, read by the two proxies. The values come from
    ''' the applicationSettings section of web.config; a relative address is taken from this
    ''' application's root on the current request's host (where the stand-in is served).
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
         Global.System.Configuration.DefaultSettingValueAttribute("BQOHost/BQOHostWebServices.asmx")>
        Public ReadOnly Property BQOWSWebService2012_BQOHostWebServices_BQOHostWebServices() As String
            Get
                Return fp_Url(CType(Me("BQOWSWebService2012_BQOHostWebServices_BQOHostWebServices"), String))
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("BQOHost/BQOHost2011WebServices.asmx")>
        Public ReadOnly Property BQOWSWebService_BQOHost2011WebServices_BQOHost2011WebServices() As String
            Get
                Return fp_Url(CType(Me("BQOWSWebService_BQOHost2011WebServices_BQOHost2011WebServices"), String))
            End Get
        End Property

        Private Shared Function fp_Url(ByVal pUrl As String) As String
            Dim lo_Context As Global.System.ServiceModel.OperationContext = Global.System.ServiceModel.OperationContext.Current
            If lo_Context Is Nothing OrElse Global.System.Uri.IsWellFormedUriString(pUrl, Global.System.UriKind.Absolute) Then Return pUrl
            Dim ls_App As String = Global.System.Web.Hosting.HostingEnvironment.ApplicationVirtualPath.TrimEnd("/"c) & "/"
            Return New Global.System.Uri(New Global.System.Uri(lo_Context.IncomingMessageHeaders.To, ls_App), pUrl).ToString
        End Function
    End Class
End Namespace
