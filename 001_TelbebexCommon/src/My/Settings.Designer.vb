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
        ''' Address of the ClubTelbebex server.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8731/")> _
        Public ReadOnly Property ClubTelbebexUrl() As String
            Get
                Return CType(Me("ClubTelbebexUrl"), String)
            End Get
        End Property

        ''' <summary>
        ''' The public mail server that SendMailViaPublicServer and SendMail (with no server) use.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("smtp.mailhost.example")> _
        Public ReadOnly Property PublicMailServer() As String
            Get
                Return CType(Me("PublicMailServer"), String)
            End Get
        End Property

        ''' <summary>
        ''' The account name on the public mail server.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("mailer@mailhost.example")> _
        Public ReadOnly Property PublicMailUser() As String
            Get
                Return CType(Me("PublicMailUser"), String)
            End Get
        End Property

        ''' <summary>
        ''' The account's password on the public mail server.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("<SMTP_PASSWORD>")> _
        Public ReadOnly Property PublicMailPassword() As String
            Get
                Return CType(Me("PublicMailPassword"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Telbebex.Common.My.MySettings
            Get
                Return Global.Telbebex.Common.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
