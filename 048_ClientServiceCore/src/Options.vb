' Carries the command-line switches passed to Core.Initialize. Enabled is fixed at construction,
' while RunConfig, MustEdit and Verify start False and can be set afterwards.
Imports ClientService.Contracts

Public Class Options
    Implements ICmdOptions

#Region "Member"
    Private _enabled As Boolean = False
    Private _runConfig As Boolean
    Private _mustEdit As Boolean
    ''' <summary>
    ''' Backing field for Verify.
    ''' </summary>
    Private _showConfig As Boolean
#End Region

    Public Sub New(ByVal enabled As Boolean)
        _enabled = enabled
    End Sub

#Region "ICmdOption"
    Public ReadOnly Property Enabled As Boolean Implements ICmdOptions.Enabled
        Get
            Return _enabled
        End Get
    End Property

    Public Property RunConfig As Boolean Implements ICmdOptions.RunConfig
        Get
            Return _runConfig
        End Get
        Set(value As Boolean)
            _runConfig = value
        End Set
    End Property

    Public Property MustEdit As Boolean Implements ICmdOptions.MustEdit
        Get
            Return _mustEdit
        End Get
        Set(value As Boolean)
            _mustEdit = value
        End Set
    End Property

    Public Property Verify As Boolean Implements ICmdOptions.Verify
        Get
            Return _showConfig
        End Get
        Set(value As Boolean)
            _showConfig = value
        End Set
    End Property

#End Region
End Class
