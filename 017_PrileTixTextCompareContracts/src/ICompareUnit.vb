' Declares a compare unit that holds one comparison's settings, active template, file list, left
' and right list views, compared positions and protocols, and can be terminated.
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts

Public Interface ICompareUnit
    ReadOnly Property Name As String
    Property Settings As ISettings
    Property CurrentTemplate As ITemplate
    Property FileList As IList(Of FileListItem)
    Property LVLeft As ILV
    Property LVRight As ILV
    Property ComparedList As IList(Of IComparedPos)
    ReadOnly Property Protocol As UIControls.Contracts.IProtocol
    ReadOnly Property Notifications As PrileTix.Contracts.IProtocols

    Sub Terminate()

End Interface
