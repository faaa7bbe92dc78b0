<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module SettingsAccessor

    Friend Function GetSettings() As My.MySettings
        Return My.MySettings.Default
    End Function
End Module
