' Exposes the project's settings object as My.Settings; the hidden module name lets callers write
' My.Settings, and the getter always hands back MySettings.Default.
Option Strict On
Option Explicit On

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.CytaFen.My.MySettings
            Get
                Return Global.CytaFen.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
