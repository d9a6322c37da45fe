Namespace My

    ''' <summary>
    ''' The library's settings; the host's configuration file may override the defaults.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Address of the error-reporting web service.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8731/ErrorReportingService")> _
        Public ReadOnly Property Controls_web_telbebex_net_ErrorReportingService() As String
            Get
                Return CType(Me("Controls_web_telbebex_net_ErrorReportingService"), String)
            End Get
        End Property
    End Class

End Namespace
