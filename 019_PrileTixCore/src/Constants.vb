' Names and log texts that PluginController and ProgressGroup read by these names. Declared in the
' root namespace, so that they bind before the namespaces of the same name (ConfigReader,
' System.Data.Common).

''' <summary>
''' The section and keys of a plug-in's config.gplugin, the settings key suffix and partition of a
''' plug-in's active flag, and the type names of the controls a plug-in's UIControls hold.
''' </summary>
Friend Module PluginConstants
    Public Const ConfigReader As String = "Plugin"
    Public Const ConfigName As String = "Name"
    Public Const ConfigIsOptional As String = "IsOptional"
    Public Const ConfigDescription As String = "Description"
    Public Const ConfigHasGUI As String = "HasGUI"
    Public Const ConfigFileUri As String = "FileUri"
    Public Const ConfigFileName As String = "FileName"
    ''' <summary>Stands in a FileUri for the program's folder.</summary>
    Public Const ReplaceWith_Startup As String = "{Startup}"
    Public Const IsActive As String = ".IsActive"
    Public Const UserScope As String = "Plugins"
    Public Const UIControlRibbonTab As String = "RibbonTab"
    Public Const UIControlNavbarPanel As String = "C1NavBarPanel"
    Public Const Debug_IncreaseProgressBar1percent As String = "{0}: the progress is already at {1} percent."
End Module

Friend NotInheritable Class Context
    Public Const DebugMessage_MaximumProgressExceeded As String = "The group has reached its share: step {0} of {1}."
End Class

Namespace Common
    Friend NotInheritable Class Constants
        Public Const DebugMessage_PluginIsDeactivated As String = "The plugin '{0}' is deactivated."
        Public Const ErrorMessage_GroupDistributionSum As String = "The group distribution sums to {0} instead of 100."
    End Class
End Namespace
