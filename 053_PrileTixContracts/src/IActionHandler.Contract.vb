''' <summary>
''' Lets a view answer host actions: GetButtonState returns ActionFlags bits, DoAction takes one
''' flag, DoCommand takes a command name, and OnCommand raises command names outward.
''' </summary>
Public Interface IActionHandler

    Enum ActionFlags
        None = 0
        Cancel = 1
        Close = 2
        Delete = 4
        Reset = 8
        Save = 16
        SaveAs = 32
        ''' <summary>
        ''' All is 1+2+4+8+16+32 = 63; OK and every flag from 64 upward lie outside it.
        ''' </summary>
        All = &H3F
        ' The host's (007) action-bar buttons and the names its option pages and the plug-ins use.
        OK = 64
        Edit = 128
        Apply = 256
        Print = 512
        OkCancel = OK Or Cancel
        ''' <summary>
        ''' These aliases add no bits, because each one equals an earlier member.
        ''' </summary>
        accept = OK
        cmdSave = Save
        cmdCancel = Cancel
        Saving = Save
        Closing = Close
        Undo = 1024
        rollback = Undo
        Activated = 2048
        ClearAll = 4096
        ClearSession = 8192
        DoExport = 16384
        DoImport = 32768
        DoSearch = 65536
        ExpandAll = 131072
        FirstItem = 262144
    End Enum


    Event OnCommand(ByVal command As String, ByVal params() As Object)

	Sub Initialize()
    Function GetButtonState() As ActionFlags
    Function DoAction(ByVal action As ActionFlags, ByVal ParamArray params() As Object) As Object
	Function IsModified() As Boolean

	Sub Selected()
	Sub UnSelected()

	Function DoCommand(ByVal command As String, ByVal ParamArray params() As Object) As Object

End Interface
