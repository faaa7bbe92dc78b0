Public Interface IActionHandler

    ''' <summary>
    ''' Single bits so button states combine. All = &amp;H3F = 63, every action bit, with None
    ''' excluded.
    ''' </summary>
    Enum ActionFlags
        None = 0
        Cancel = 1
        Close = 2
        Delete = 4
        Reset = 8
        Save = 16
        SaveAs = 32
        All = &H3F
    End Enum


    Event OnCommand(ByVal command As String, ByVal params() As Object)

	Sub Initialize()
    ''' <summary>
    ''' Returns the actions currently allowed, as a combination of bits.
    ''' </summary>
    Function GetButtonState() As ActionFlags
    Function DoAction(ByVal action As ActionFlags, ByVal ParamArray params() As Object) As Object
	''' <summary>
	''' Lets the host ask before Close or Cancel whether unsaved changes exist.
	''' </summary>
	Function IsModified() As Boolean

	Sub Selected()
	Sub UnSelected()

	Function DoCommand(ByVal command As String, ByVal ParamArray params() As Object) As Object

End Interface
