''' <summary>
''' Hands out the shared default instance of the generated application settings.
''' </summary>
<HideModuleName(), DebuggerNonUserCode()>
Friend Module SettingsProvider

    Friend Function GetSettings() As My.MySettings
        Return My.MySettings.Default
    End Function
End Module
