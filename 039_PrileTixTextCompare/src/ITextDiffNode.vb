Imports PrileTix.Compare.Contracts

''' <summary>
''' A position node with the values that the pairing by short text and by long text
''' (TextCompare.7) sorts and matches on. Nodes that are no ITextDiffNode are left out of that
''' pairing.
''' </summary>
Public Interface ITextDiffNode
    ReadOnly Property OrgNr As String
    ReadOnly Property ShortText As String
    ReadOnly Property DiffFieldList As IList(Of ILVPosField)
    ReadOnly Property OrderNumber As String
    ReadOnly Property Position As Integer
End Interface
