''' <summary>
''' Keys of the program's own settings in the entity store. The files of this part also read
''' vbTab and vbCrLf through this name, as Microsoft.VisualBasic.Constants gives them.
''' </summary>
Friend NotInheritable Class Constants
    Public Const UctSettingKeyRecentOSM As String = "RecentOSM"
    Public Const UctSettingKeyDebug As String = "Debug"
    Public Const UctSettingKeySelectedPlugin As String = "SelectedPlugin"
    ''' <summary>The key under which MainForm stores the chosen language.</summary>
    Public Shared ReadOnly UctLastLanguage As String = StringResources.GetString(1793909938)
    Public Const vbTab As String = Microsoft.VisualBasic.Constants.vbTab
    Public Const vbCrLf As String = Microsoft.VisualBasic.Constants.vbCrLf
End Class

''' <summary>Defaults of the editor size and of the time the splash stays visible (ms).</summary>
Friend NotInheritable Class ConstantsGUI
    Public Const DefEditorWidth As String = "1024"
    Public Const DefEditorHeight As String = "768"
    Public Const DefDurationVisibleInfo As String = "500"
End Class

''' <summary>Container keys of the program's objects, as the shipped mapping names them.</summary>
Friend NotInheritable Class ObjNames
    Public Const Core As String = "Core"
End Class

Friend NotInheritable Class CoreKeys
    Public Const Contracts_ICore As String = ObjNames.Core
End Class

Friend NotInheritable Class ty_ConfigManager
    ''' <summary>Suffix of the settings key that shows a plug-in's set-up page.</summary>
    Public Const Show As String = ".Show"
    Public Const Contracts_IProgressGroup As String = "ProgressGroup"
    Public Const Contracts_IProgressTrigger As String = "ProgressTrigger"
End Class

''' <summary>Request types of the client service (Status is the probe Core sends too).</summary>
Friend NotInheritable Class ClientCommands
    Public Const Status As Integer = 2000
    Public Const GetInstallationString As Integer = 2001
End Class

Friend NotInheritable Class GlobalItems
    Public Const C_EmptyPwd As String = ""
End Class

Namespace My
    ''' <summary>Action keys that plug-ins hand to INotifier.DoAction.</summary>
    Friend NotInheritable Class ty_Actions
        Public Const Close_Timeout_Dialog As String = "Close_Timeout_Dialog"
        Public Const Enable_Ribbontab As String = "Enable_Ribbontab"
        Public Const Open_File_Dialog As String = "Open_File_Dialog"
        Public Const ExportLog As String = "ExportLog"
        Public Const CheckOptions As String = "CheckOptions"
    End Class
End Namespace
