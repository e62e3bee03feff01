Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Gateway addresses and folders of the test center (frm_TALNOTIX_Testcenter); App.config points
    ''' them at this machine.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8080/?")>
        Public ReadOnly Property TestcenterUrlLive() As String
            Get
                Return CType(Me("TestcenterUrlLive"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8080/?")>
        Public ReadOnly Property TestcenterUrlWww() As String
            Get
                Return CType(Me("TestcenterUrlWww"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("/tmp/TALNOTIX/")>
        Public ReadOnly Property TestcenterDirTalnotix() As String
            Get
                Return CType(Me("TestcenterDirTalnotix"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("/tmp")>
        Public ReadOnly Property TestcenterDirTemp() As String
            Get
                Return CType(Me("TestcenterDirTemp"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("/tmp/Support/EMU")>
        Public ReadOnly Property TestcenterDirSupport() As String
            Get
                Return CType(Me("TestcenterDirSupport"), String)
            End Get
        End Property
    End Class
End Namespace
