Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Gateway addresses and folders of the test center (frm_TALNOTIX_Testcenter). The defaults are the
    ''' test center's own values; the shipped App.config points them at this machine.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Application-scoped settings are read-only at run time; the value comes from the .config
        ''' file, and this default applies only when that entry is missing.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://live.api.example/?")>
        Public ReadOnly Property TestcenterUrlLive() As String
            Get
                ' The indexer returns Object, so Option Strict On needs the explicit CType; the
                ' key must match the property name, because the settings base looks the value up
                ' by that name.
                Return CType(Me("TestcenterUrlLive"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://talnotix.api.example/?")>
        Public ReadOnly Property TestcenterUrlWww() As String
            Get
                Return CType(Me("TestcenterUrlWww"), String)
            End Get
        End Property

        ''' <summary>
        ''' This default ends with a backslash while the other folder defaults do not, so plain
        ''' concatenation onto them gives different results, whereas Path.Combine accepts both
        ''' forms.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\TALNOTIX\")>
        Public ReadOnly Property TestcenterDirTalnotix() As String
            Get
                Return CType(Me("TestcenterDirTalnotix"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\temp")>
        Public ReadOnly Property TestcenterDirTemp() As String
            Get
                Return CType(Me("TestcenterDirTemp"), String)
            End Get
        End Property

        ''' <summary>
        ''' TestcenterDirTmp and TestcenterDirTemp are separate settings with separate defaults, so
        ''' changing one in the .config leaves the other as it was.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\Tmp")>
        Public ReadOnly Property TestcenterDirTmp() As String
            Get
                Return CType(Me("TestcenterDirTmp"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\Support\Example Telematik GmbH\EMU")>
        Public ReadOnly Property TestcenterDirSupport() As String
            Get
                ' The default contains spaces, so any code that splits this path on spaces would
                ' break it.
                Return CType(Me("TestcenterDirSupport"), String)
            End Get
        End Property
    End Class
End Namespace
