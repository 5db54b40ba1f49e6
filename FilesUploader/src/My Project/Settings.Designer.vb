Option Strict On
Option Explicit On

'The rest of MySettings (class header and Default) is in My/MySettings.Designer.vb.
Namespace My

    Partial Friend NotInheritable Class MySettings

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")>  _
        Public ReadOnly Property MailHost() As String
            Get
                Return CType(Me("MailHost"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2525")>  _
        Public ReadOnly Property MailPort() As String
            Get
                Return CType(Me("MailPort"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property MailEnableSsl() As Boolean
            Get
                Return CType(Me("MailEnableSsl"),Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("uploader@mail.example")>  _
        Public ReadOnly Property MailUserName() As String
            Get
                Return CType(Me("MailUserName"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("YOUR_SMTP_PASSWORD")>  _
        Public ReadOnly Property MailPassword() As String
            Get
                Return CType(Me("MailPassword"),String)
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
        Friend ReadOnly Property Settings() As Global.FilesUploader.My.MySettings
            Get
                Return Global.FilesUploader.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
