Namespace My
    ''' <summary>The My.Settings property that the auto-save code and the program call.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Namespace My
    ''' <summary>The box's address and ports, application settings: Mono reads these from the applicationSettings section of App.exe.config.</summary>
    Partial Friend NotInheritable Class MySettings
        ''' <summary>Address of the box (FTP file service and value reads).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
        Public ReadOnly Property BoxAddress() As String
            Get
                Return CType(Me("BoxAddress"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2121")> _
        Public ReadOnly Property BoxFtpPort() As Integer
            Get
                Return CType(Me("BoxFtpPort"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("5020")> _
        Public ReadOnly Property BoxValuePort() As Integer
            Get
                Return CType(Me("BoxValuePort"), Integer)
            End Get
        End Property
    End Class
End Namespace
