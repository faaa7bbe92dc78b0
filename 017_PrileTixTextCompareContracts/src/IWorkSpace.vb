' Extends the shared workspace contract with a compare unit, ribbon group, file list,
' notifications and result lists of equal, differing and uncompared positions. Selection in the
' result protocol is signalled through an event. Write-only ids push the selected positions in.
' Further methods show results in a text-difference control or run a diashow.
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts

Public Interface IWorkSpace
    Inherits PrileTix.Compare.Contracts.IWorkSpace

    ''' <summary>
    ''' Handlers receive the protocol, a position id and an enTrigger value.
    ''' </summary>
    Event ResultSelectionChanged(protocol As UIControls.Contracts.IProtocol, posId As Integer, align As ISettings.enTrigger)

#Region "Properties"
    Property CompareUnit As ICompareUnit
    ReadOnly Property Notifications As PrileTix.Contracts.IProtocols
    Property RgTextCompare As IRgTextCompare
    Property FileList As IList(Of FileListItem)

#End Region

#Region "Methods"
    ' PartnerPos neither selected in left- nor in right LV:
    Sub PartnerPosNotAvailable(LV As ILV, selectedPos As IListNode, view As ILV.enTextView, type As IText.enTextType)

    ' show equal and diff pos in textDifference control
    Sub ShowResultInTextDiffControl(value As Boolean, ByRef idLeft As Integer, ByRef idRight As Integer, ByRef method As ISettings.enCompareMethods)

    ''' <summary>
    ''' Equal, uncompared and differing results are separate lists, and the uncompared count is a
    ''' property of its own.
    ''' </summary>
    Property EqualPosList As IList(Of IComparedPos)
    Property NotComparedList As IList(Of IListNode)
    Property NotComparedCount As Int32
    Property DiffComparedList As IList(Of IComparedPos)

    ReadOnly Property ResultProtocol As UIControls.Contracts.IProtocol

    Property ProtocolView As IProtocolView

    Property ShowResultProtocol As Boolean

    Property HideNotifications As Boolean

    ''' <summary>
    ''' Callers can set the selected ids but cannot read them back through this contract.
    ''' </summary>
    WriteOnly Property SelectedIdLeft As Int32
    WriteOnly Property SelectedIdRight As Int32

    ' Show result diashow
    Sub StartDiaShow(ByRef comparedList As IList(Of IComparedPos), ByRef lvLeft As ILV, ByRef lvRight As ILV, method As ISettings.enCompareMethods, speed As Integer)
#End Region

End Interface
