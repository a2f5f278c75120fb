Option Strict On
Option Explicit On


Namespace Resources
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module SettingsAccessor
    
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
    Friend ReadOnly Property Settings() As My.MySettings
        Get
            ' Nothing is cached here; every access returns the default settings instance.
            Return Global.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
