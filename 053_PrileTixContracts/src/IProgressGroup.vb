''' <summary>
''' Progress split into groups. Init sets the group count and, optionally, a step and an overall
''' status text. SetGroupDistribution takes integers and returns success, StartNextGroup sets the
''' next maximum, and ReportProgress advances. The events report the start, each value and the
''' clearing of progress.
''' </summary>
Public Interface IProgressGroup

	Event StartProgress()
	Event SuccProgress(ByVal value As Integer)
	Event ClearProgress()

	Sub Init(ByVal groupCount As Integer)
	Sub Init(ByVal groupCount As Integer, ByVal progressStep As Integer)
	Sub Init(ByVal groupCount As Integer, ByVal progressStep As Integer, ByVal statusTextWholeProgress As String)
    Function SetGroupDistribution(ByVal ParamArray groupDistribution() As Integer) As Boolean

    ''' <param name="statusText">Nur wirksam, wenn AllowIndividualStatusText den Wert True hat</param>
    Sub StartNextGroup(ByVal max As Integer, ByVal statusText As String)
	Sub ReportProgress()

    Property CurrentGroupStatusText() As String
    Property AllowIndividualStatusText() As Boolean
End Interface
