''' <summary>
''' Splits 0 to 100 percent into per-group shares. Call Init, then optionally SetGroupDistribution,
''' then StartNextGroup once per group, with ReportProgress calls in between. Each group advances
''' only within its own share, in 1% steps.
''' </summary>
Public Class ProgressGroup
    Implements PrileTix.Contracts.IProgressGroup

#Region "Public Events"
    ''' <summary>
    ''' Is triggert whenever the progress is done an the state should be cleared.
    ''' </summary>
    Public Event ClearProgress() Implements PrileTix.Contracts.IProgressGroup.ClearProgress

    ''' <summary>
    ''' Is triggert in case of the first call of the StartNextGroup() Method.
    ''' </summary>
    Public Event StartProgress() Implements PrileTix.Contracts.IProgressGroup.StartProgress

    ''' <summary>
    ''' Indicates that a certain progress-staff has been suceeded.
    ''' </summary>
    Public Event SuccProgress(ByVal currentProgressValue As Integer) Implements PrileTix.Contracts.IProgressGroup.SuccProgress
#End Region

#Region "Private Properties"
    Private log As log4net.ILog = log4net.LogManager.GetLogger("UI.dll | ProgressGroup.vb")

    ''' <summary>
    ''' Holds the distribution of the specific group, values between 0 and 100.
    ''' </summary>
    Private m_groupDistribution As Integer()

    ''' <summary>
    ''' Indicates if the group distribution has to be calculated automatically or it was setted explicitly.
    ''' </summary>
    Private m_useStaticGroupDistribution As Boolean = False

    ''' <summary>
    ''' Holds the values of the current group.
    ''' </summary>
    Private m_currentProgressGroup As New ProgressGroupState()

    ''' <summary>
    ''' Counts the 1% increases within the current group.
    ''' </summary>
    Private m_uiCurrentProgressStepCount As Integer

    ''' <summary>
    ''' Progress value which has to be reached at the start of the current group.
    ''' </summary>
    Private m_currentGroupTargetPosition As Integer = 0

    ''' <summary>
    ''' Holds the count of groups, which then later can be corrected up or down.
    ''' </summary>
    Private Property TotalGroupCount As Integer

    ''' <summary>
    ''' Counts how many progresses have been initialized.
    ''' </summary>
    Private Property CurrentInitializedCount As Integer

    ''' <summary>
    ''' Specifies the maximum of progresses
    ''' of the current group.
    ''' </summary>
    Private Property CurrentGroupMaxValue As Integer

    ''' <summary>
    ''' Specifies how often the progressbar should work.
    ''' Informations helps in cases the progress reports 
    ''' face a very low call frequency and the progressbar wouldn't
    ''' receive continuous increases. So without visual feedback.
    ''' </summary>
    Private Property CallFrequency As Integer

    ''' <summary>
    ''' Will be increased by each occuring calls.
    ''' </summary>
    Private Property CounterForIncrements As Integer

    ''' <summary>
    ''' Can contain a global status text information.
    ''' </summary>
    Private Property UIStatusTextWholeProgress As String

    ''' <summary>
    ''' Share of the 100 percent given to the current group.
    ''' </summary>
    Private Property CurrentGroupDistribution As Integer

    ''' <summary>
    ''' Indicates how much steps should be taken in one group.
    ''' </summary>
    Private Property UIProgressStep As Integer

#End Region

#Region "Pubilc Properties Section"
    ''' <summary>
    ''' Can be utilizes in order to get the current global status value,
    ''' which has been setted by each StartNextGroup() call.
    ''' </summary>
    Public Property CurrentGroupStatusText() As String Implements PrileTix.Contracts.IProgressGroup.CurrentGroupStatusText

    Public Property AllowIndividualStatusText() As Boolean = True Implements PrileTix.Contracts.IProgressGroup.AllowIndividualStatusText

#End Region

#Region " Public Control's Helpers "
    ''' <summary>
    ''' Is quite needfull to the hold all group information smoothly.
    ''' </summary>
    Public Property AllGroupsProgressValue As Integer

#End Region

#Region "Public Methods"
    Public Overloads Sub Init(ByVal groupCount As Integer) Implements PrileTix.Contracts.IProgressGroup.Init
        Init(groupCount, 1)
    End Sub

    Public Overloads Sub Init(ByVal groupCount As Integer, ByVal progressStep As Integer) Implements PrileTix.Contracts.IProgressGroup.Init
        Init(groupCount, progressStep, String.Empty)
    End Sub

    Public Overloads Sub Init(ByVal groupCount As Integer, ByVal progressStep As Integer, ByVal statusTextWholeProgress As String) Implements PrileTix.Contracts.IProgressGroup.Init
        Try
            ' These exceptions are logged and passed on to the caller, and Init returns with
            ' nothing changed.
            If groupCount > 100 Then
                Throw New ArgumentOutOfRangeException("At this time the Progress class does only support max. 100 groups." &
                                                      "In case higher values are planned, you need to extend 'Code.Controls.Containers.ProgressGroup.Init()'.")
            End If
            If progressStep > 50 OrElse progressStep < 1 Then
                Throw New ArgumentOutOfRangeException("Please adapt your progressStep between 1 and TBD")
            End If

            ' Rounds down. Examples: 3 groups give 33, 6
            ' give 16, 8 give 12. The last group later takes the remainder.
            Me.CurrentGroupDistribution = 100 \ groupCount
            Me.TotalGroupCount = groupCount
            Me.UIProgressStep = progressStep
            Me.UIStatusTextWholeProgress = statusTextWholeProgress

            ' A Nothing text throws here after the fields above are set, and the swallowed error
            ' skips the reset below.
            If statusTextWholeProgress.Length = 0 Then
                Me.AllowIndividualStatusText = True
            Else
                Me.AllowIndividualStatusText = False
            End If

            'Clear all values
            Me.m_currentProgressGroup = New ProgressGroupState()
            Me.m_groupDistribution = Nothing
            Me.m_useStaticGroupDistribution = False
            Me.m_uiCurrentProgressStepCount = 0
            Me.m_currentGroupTargetPosition = 0
            Me.CurrentInitializedCount = 0
            Me.CurrentGroupMaxValue = 0
            Me.CallFrequency = 0
            Me.CounterForIncrements = 0
            Me.AllGroupsProgressValue = 0

        Catch ex As Exception When TypeOf ex Is ArgumentOutOfRangeException OrElse TypeOf ex Is DivideByZeroException
            log.Warn(ex)
            Throw
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' One entry per group, in StartNextGroup order. For example, 20, 30, 50 for three groups.
    ''' </summary>
    Public Function SetGroupDistribution(ByVal ParamArray groupDistribution As Integer()) As Boolean Implements PrileTix.Contracts.IProgressGroup.SetGroupDistribution
        Try
            Dim grpDistributionSum As Integer = 0
            For Each arrayValue As Integer In groupDistribution
                grpDistributionSum = grpDistributionSum + arrayValue
            Next
            ' An empty array sums to 0 and fails. On failure the previous distribution stays in
            ' use.
            If grpDistributionSum <> 100 Then
                log.ErrorFormat(Common.Constants.ErrorMessage_GroupDistributionSum, grpDistributionSum.ToString)
                Return False
            Else
                Me.m_groupDistribution = groupDistribution
                Me.m_useStaticGroupDistribution = True
                Return True
            End If
        Catch ex As Exception
            log.Warn(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Is usually embedded in for either for- or while-Loops 
    ''' in order to increase the UI progress.
    ''' </summary>
    Public Sub ReportProgress() Implements PrileTix.Contracts.IProgressGroup.ReportProgress
        Try
            With m_currentProgressGroup
                .ThisGroupCurrentValue += 1
                Me.CounterForIncrements += 1
                ' Every CallFrequency-th call adds 1%. Before the first StartNextGroup,
                ' CallFrequency is 0, the Mod throws, and only the two counters above change.
                If Me.CounterForIncrements Mod Me.CallFrequency = 0 Then

                    ' Caps the group at its share, so extra calls never run into the next group's
                    ' range.
                    If Me.m_uiCurrentProgressStepCount < Me.CurrentGroupDistribution Then
                        IncreaseProgressBar_1percent()
                        Me.m_uiCurrentProgressStepCount = Me.m_uiCurrentProgressStepCount + 1
                    Else
                        log.DebugFormat(String.Format(Context.DebugMessage_MaximumProgressExceeded, Me.m_uiCurrentProgressStepCount.ToString, Me.CurrentGroupDistribution.ToString))
                    End If
                End If
            End With

            'When the current group is done and the current progress still didn't
            'show that the group is done, since the calculations aren't 100% correct
            'then set it to 100.
            If Me.CurrentInitializedCount = Me.TotalGroupCount Then
                ' On the last group, reaching its max fills the bar to 100. Example: max 50 with
                ' share 34 gives frequency 2, so 50 calls add 25% and the fill supplies the rest.
                If Me.CounterForIncrements >= Me.CurrentGroupMaxValue Then

                    While Me.AllGroupsProgressValue < 100
                        IncreaseProgressBar_1percent()
                    End While
                    ' Fires only on call max + 1, so ClearProgress is raised once, and only if the
                    ' caller reports one call past the max.
                    If Me.CounterForIncrements = Me.CurrentGroupMaxValue + 1 Then
                        RaiseEvent ClearProgress()
                    End If
                End If
            End If

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' A well-defined call, which should be called in
    ''' intervals whereas for AND while-Loops. Generally after
    ''' the completion of a worker thread.
    ''' </summary>
    Public Sub StartNextGroup(ByVal thisGroupMaxValue As Integer, ByVal thisGroupStatusText As String) Implements PrileTix.Contracts.IProgressGroup.StartNextGroup
        Try
            With m_currentProgressGroup
                .ThisGroupMaxValue += thisGroupMaxValue
            End With
            Me.m_uiCurrentProgressStepCount = 0

            If Me.AllowIndividualStatusText = True Then
                Me.CurrentGroupStatusText = thisGroupStatusText
            Else
                Me.CurrentGroupStatusText = Me.UIStatusTextWholeProgress
            End If

            'Execute only in cases the first group occured.
            If Me.CurrentInitializedCount = 0 Then
                ' StartProgress is raised only for the first group.
                RaiseEvent StartProgress()
                Me.m_currentGroupTargetPosition = 0
            End If

            If Me.m_useStaticGroupDistribution = True Then
                If Me.CurrentInitializedCount > 0 Then
                    ' Static target is the sum of earlier shares. With 20, 30, 50, group 3 starts
                    ' at 50.
                    Me.m_currentGroupTargetPosition += Me.m_groupDistribution(Me.CurrentInitializedCount - 1)
                End If
                Me.CurrentGroupDistribution = Me.m_groupDistribution(Me.CurrentInitializedCount)
            Else
                ' Example: share 33 with two groups already started gives a target of 66.
                Me.m_currentGroupTargetPosition = Me.CurrentGroupDistribution * Me.CurrentInitializedCount
            End If

            ' Fills any gap left when the previous group reported fewer calls than its share. Each
            ' group then starts at its exact position.
            While Me.AllGroupsProgressValue < Me.m_currentGroupTargetPosition
                IncreaseProgressBar_1percent()
            End While

            'Reorder the absolute values of the current progress in relation to the group count.
            If Me.m_useStaticGroupDistribution = False Then
                If Me.CurrentInitializedCount + 1 = Me.TotalGroupCount Then
                    ' The last group takes the rounding remainder: 3 groups give 100 - 2 × 33 =
                    ' 34, and 8 groups give 100 - 7 × 12 = 16.
                    Me.CurrentGroupDistribution = 100 - (Me.CurrentInitializedCount * Me.CurrentGroupDistribution)
                End If
            End If

            'Set some variables.
            Me.CounterForIncrements = 0
            ' CallFrequency is ceil(max / share), at least 1. 500 calls over 34% give 15, so 33
            ' steps. 10 calls over 34% give 1, so the group stops at 10%. A share of 0 is
            ' divided as 1, and the group then adds nothing.
            Me.CurrentGroupMaxValue = thisGroupMaxValue
            'Set the variable neccessary to drive the progress of the current group.
            Me.CallFrequency = Math.Max(CInt(Math.Ceiling(Me.CurrentGroupMaxValue / Math.Max(Me.CurrentGroupDistribution, 1))), 1)

            ' Compared with TotalGroupCount in ReportProgress to detect the last group.
            Me.CurrentInitializedCount = Me.CurrentInitializedCount + 1

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' SuccProgress fires only on multiples of UIProgressStep. With step 5 it fires at 5, 10, and
    ''' so on up to 100.
    ''' </summary>
    Private Sub IncreaseProgressBar_1percent()
        Try
            If Me.AllGroupsProgressValue < 100 Then
                Me.AllGroupsProgressValue = Me.AllGroupsProgressValue + 1
                If Me.AllGroupsProgressValue Mod Me.UIProgressStep = 0 Then
                    RaiseEvent SuccProgress(Me.AllGroupsProgressValue)
                End If
            Else
                log.DebugFormat(Debug_IncreaseProgressBar1percent, "IncreaseProgressBar_1percent", Me.AllGroupsProgressValue.ToString)
                ' Past 100 the value still grows, without an event, so AllGroupsProgressValue can
                ' read above 100.
                Me.AllGroupsProgressValue = Me.AllGroupsProgressValue + 1
            End If
        Catch
        End Try
    End Sub
#End Region

    Private NotInheritable Class ProgressGroupState
        Public Property ThisGroupCurrentValue As Integer
        Public Property ThisGroupMaxValue As Integer
    End Class

End Class
