' Hosts a C1FlexGrid in a user control and passes it to a protocol view resolved from the object
' factory, which renders the protocol messages. The constructor builds the grid, creates the inner
' view and registers an icon and caption for each message level. ShowProtocol clears the view,
' stores the protocol and copies its filter definitions into the view before rendering. When the
' inner view reports a filter change, the new string is written back to the stored protocol, so
' ShowProtocol must run before any filter change arrives, or m_protocol is still Nothing.
' ResultMessage is a separate data holder with no behavior.
Imports PrileTix.TextCompare.Contracts
Imports UIControls.Contracts
Imports ObjectFactory.Contracts

Imports C1.Win.C1FlexGrid
Imports PrileTix.TextCompare.Controls
Imports UIControls.Contracts.Extensions
Imports IProtocol = UIControls.Contracts.IProtocol

Public Class ProtocolView
    Inherits UserControl
    Implements PrileTix.TextCompare.Contracts.IProtocolView

#Region "Constructors"
    Public Sub New(ByVal factory As IObjectFactory, ByVal columnInfo As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Try

            ' Any exception from setup is rethrown unchanged, so a failed setup makes construction
            ' fail.
            InitializeView(factory, columnInfo)

        Catch
            Throw
        End Try


    End Sub
#End Region

#Region "Fields"

    Private factory As IObjectFactory = Nothing
    ''' <summary>
    ''' The inner view that draws into the grid. ShowProtocolInternal returns early when it is
    ''' Nothing.
    ''' </summary>
    Private m_protocolView As UIControls.Contracts.IProtocolView = Nothing
    ''' <summary>
    ''' The protocol last passed to ShowProtocol and the target of filter changes coming from the
    ''' view.
    ''' </summary>
    Private m_protocol As IProtocol = Nothing

    Private _name As String = String.Empty

#End Region

#Region "Properties"
    Private Sub InitializeView(ByVal factory As IObjectFactory, ByVal columnInfo As String)
        Try
            Me.factory = factory

            ' Removes any existing child controls so the new grid is the only child and fills the
            ' whole control.
            Me.Controls.Clear()

            Dim flex As New C1FlexGrid

            Me.Controls.Add(flex)
            flex.Dock = DockStyle.Fill

            ' Resolves the view under the key "protocolView" and hands it the grid as an Object
            ' argument.
            Me.m_protocolView = factory.Resolve(Of UIControls.Contracts.IProtocolView)("protocolView", CType(flex, Object))

            ' Each of the five message levels gets its own bitmap and caption for display.
            Me.m_protocolView.SetStatusInfo(IMessage.MessageLevel.Info, Resources2.GetBitmap5(), "Info")
            Me.m_protocolView.SetStatusInfo(IMessage.MessageLevel.Warning, Resources2.GetBitmap2(), "Warning")
            Me.m_protocolView.SetStatusInfo(IMessage.MessageLevel.Use_Case, Resources2.GetBitmap1(), "UseCase")
            Me.m_protocolView.SetStatusInfo(IMessage.MessageLevel.Debug, Resources2.GetBitmap4(), "Debugging")
            Me.m_protocolView.SetStatusInfo(IMessage.MessageLevel.Error, Resources2.GetBitmap3(), "Error")

            ' Subscribes once at construction, before any protocol has been shown.
            AddHandler Me.m_protocolView.FilterChanged, AddressOf OnFilterChanged

        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Mirrors the filter string chosen in the view into the current protocol's FilterDefinitions.
    ''' </summary>
    Private Sub OnFilterChanged(ByVal [string] As String)
        Try

            Me.m_protocol.FilterDefinitions = [string]

        Catch
            Throw
        End Try
    End Sub

    Public ReadOnly Property View() As UIControls.Contracts.IProtocolView Implements PrileTix.TextCompare.Contracts.IProtocolView.View
        Get
            Return Me.m_protocolView
        End Get
    End Property


    Public Sub ShowProtocol(ByVal protocol As IProtocol, ByVal style As UIStyle, ByVal StyleParams() As Object, ByVal showSource As Boolean, Optional ByVal columnInfo As String = "", Optional ByVal setFilter As Boolean = True) Implements PrileTix.TextCompare.Contracts.IProtocolView.ShowProtocol
        Try
            ShowProtocolInternal(protocol, style, StyleParams, showSource, columnInfo, setFilter)


        Catch
            Throw
        End Try
    End Sub

    Private Sub ShowProtocolInternal(ByVal protocol As IProtocol, ByVal style As UIStyle, ByVal StyleParams() As Object, ByVal showSource As Boolean, ByVal columnInfo As String, Optional ByVal setFilter As Boolean = True)
        Try
            If Me.m_protocolView Is Nothing Then
                Return
            End If

            ' Clears earlier content so rows from a previous protocol do not remain when a new one
            ' is shown.
            Me.m_protocolView.ClearAll()

            'Visible Controls
            Me.m_protocolView.Scrollbars = UIControls.Contracts.IProtocolView.VScrollBars.Both

            Me.m_protocol = protocol
            Me.m_protocolView.FilterDefinition = protocol.FilterDefinitions

            Me.m_protocolView.FilterDefinition = Me.m_protocol.FilterDefinitions

            ' Rendering itself is left to the inner view, which receives the protocol, style
            ' parameters and column info.
            m_protocolView.ShowProtocol(protocol, style, StyleParams, columnInfo, False)

        Catch
            Throw
        End Try
    End Sub

    Public Property Name() As String Implements PrileTix.TextCompare.Contracts.IProtocolView.Name
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the inner view, so it relies on a successful constructor.
    ''' </summary>
    Public Sub ApplyVisualStyle(ByVal style As UIStyle, ParamArray ByVal params() As Object) Implements PrileTix.TextCompare.Contracts.IProtocolView.ApplyVisualStyle
        Try
            Me.m_protocolView.ApplyVisualStyle(style, params)


        Catch
            Throw
        End Try
    End Sub

#End Region

#Region " Methods "
    ''' <summary>
    ''' Builds one condition filter with an empty parameter and the GreaterThanOrEqualTo operator.
    ''' It attaches that filter to the "OZRight" column and to the column at index 6.
    ''' </summary>
    Private Sub ApplyFilter(ByVal flexGrid As C1FlexGrid)
        Try
            If flexGrid Is Nothing Then
                Return
            End If
            Dim aFilter As New ConditionFilter
            Dim valFilter As New ValueFilter
            aFilter.Condition1.Parameter = ""
            aFilter.Condition1.Operator = C1.Win.C1FlexGrid.ConditionOperator.GreaterThanOrEqualTo
            aFilter.AndConditions = True

            If flexGrid.Cols.Count > 0 Then
                If flexGrid.Cols.Contains("OZRight") Then
                    flexGrid.Cols("OZRight").Filter = aFilter
                End If


                ' Count greater than 6 ensures index 6 exists; for example, seven columns have
                ' indices 0 to 6.
                If flexGrid.Cols.Count > 6 Then
                    If Not flexGrid.Cols(6) Is Nothing Then
                        flexGrid.Cols(6).Filter = aFilter
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

End Class

#Region " Helper "
''' <summary>
''' Holds one result row: an ID, PosArt, left and right OZ values with their position ids, a
''' Conformity value and a message level.
''' </summary>
Public Class ResultMessage

    Public Property ID() As Integer

    Public Property PosArt() As String

    Public Property OZLeft() As String

    Public Property OZRight() As String

    Public Property PosLeftId() As Integer

    Public Property PosRightId() As Integer

    Public Property Conformity() As Double

    Public Property Level() As IMessage.MessageLevel

End Class

#End Region
