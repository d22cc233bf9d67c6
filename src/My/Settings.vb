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
    Partial Friend NotInheritable Class MySettings
        ''' <summary>Address of the box (FTP file service and value reads).</summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
        Public Property BoxAddress() As String
            Get
                Return CType(Me("BoxAddress"), String)
            End Get
            Set(value As String)
                Me("BoxAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2121")> _
        Public Property BoxFtpPort() As Integer
            Get
                Return CType(Me("BoxFtpPort"), Integer)
            End Get
            Set(value As Integer)
                Me("BoxFtpPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("5020")> _
        Public Property BoxValuePort() As Integer
            Get
                Return CType(Me("BoxValuePort"), Integer)
            End Get
            Set(value As Integer)
                Me("BoxValuePort") = value
            End Set
        End Property
    End Class
End Namespace
