' Keeps one synchronized settings object that exposes a read-only, application-scoped SMTP host
' name, reachable either as MySettings.Default or as My.Settings. In Windows Forms projects, the
' first read of Default attaches a shutdown handler. That handler saves the settings only when the
' application is set to save on exit. The module property forwards to Default, so both access
' paths share the same instance and the same one-time handler registration.
Option Strict On
Option Explicit On

Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.8.1.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        ''' <summary>
        ''' Synchronized wraps the instance so that concurrent property access is serialized. The
        ''' instance is created once, during type initialization, before any caller reads Default.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings automatische Speicherfunktion"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Becomes True once the Shutdown handler is attached, so later reads of Default never add it a
    ''' second time.
    ''' </summary>
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        ' Saving depends on the application-level save-on-exit flag; when it is off, changes made
        ' at runtime are lost at shutdown.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               ' Double-checked locking: the outer test skips the lock on most reads, and the
               ' inner test stops two threads that both passed the outer test from attaching the
               ' handler twice.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("mail.service.example")>
        Public ReadOnly Property SmtpHost() As String
            Get
                ' The indexer returns Object keyed by the setting name, so the key must match
                ' exactly; when configuration holds no entry, the DefaultSettingValue attribute
                ' supplies the value.
                Return CType(Me("SmtpHost"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.LandaNex.My.MySettings
            Get
                Return Global.LandaNex.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
