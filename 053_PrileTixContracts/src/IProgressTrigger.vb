''' <summary>
''' SuccProgress advances one step; ProgressStep passes the value and a ByRef cancel that handlers
''' can set.
''' </summary>
Public Interface IProgressTrigger

	Event ProgressStep(ByVal value As Integer, ByRef cancel As Boolean)
	Sub SuccProgress()

End Interface
