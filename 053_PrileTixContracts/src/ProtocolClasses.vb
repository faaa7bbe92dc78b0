' Contracts for message protocols. IProtocols holds named IProtocol entries from
' UIControls.Contracts, and IProtocolItem is one record with an id, a source, a MessageClass and a
' text. IProtocol(Of T) is a typed list that serializes to and from a string. IProtocolView(Of T)
' shows a protocol as a Control and reports selection and clicks.
Imports System.Windows.Forms

Public Interface IProtocols

    Sub Add(ByVal name As String, ByVal protocol As UIControls.Contracts.IProtocol)
    ''' <summary>
    ''' Returns name and protocol pairs as a list, while Add and Remove address entries by name.
    ''' </summary>
    Function Items() As IList(Of KeyValuePair(Of String, UIControls.Contracts.IProtocol))
    Sub Remove(ByVal name As String)
    Function Count() As Integer
    Sub Clear()

End Interface

Public Interface IProtocolItem


    ReadOnly Property Id() As Integer
    Property Source() As String
    Property [Class]() As MessageClass
    Property Message() As String
End Interface

''' <summary>
''' Single-bit flags, so a filter can combine classes, e.g. warn Or [error] Or critical = 8+16+32 =
''' 56.
''' </summary>
<Flags()> Public Enum MessageClass
    trace = 1
    debug = 2
    info = 4
    warn = 8
    [error] = 16
    critical = 32
    fatal = 64
End Enum

Public Interface IProtocol(Of T)
    Function Count() As Integer
    Function Find(ByVal predicate As Func(Of T, Boolean)) As T
    Sub Add(ByVal Item As T)
    Function Item(ByVal index As Integer) As T
    Sub Remove(ByVal Item As T)
    Sub Deserialize(ByVal serialized As String)
    Function Serialize() As String
    Sub Clear()
    ''' <summary>
    ''' Returns a non-generic IList, so items come back as Object and need a cast to T.
    ''' </summary>
    Function ToList() As System.Collections.IList
End Interface

Public Interface IProtocolView(Of T)

    ''' <summary>
    ''' These events pass items as Object, not T, so handlers must cast them.
    ''' </summary>
    Event OnItemSelected(ByVal Item As Object)
    Event OnItemDoubleClick(ByVal Item As Object)
    Event OnItemRightClick(ByVal Item As Object)

    ''' <summary>
    ''' Write-only; the bound protocol cannot be read back through the view.
    ''' </summary>
    WriteOnly Property DataSource() As IProtocol(Of T)
    ReadOnly Property View() As Control

    Sub SuspendLayout()
    Sub Refresh()
    Sub Clear()
    Sub SetColsVisible(ByVal colList As String, ByVal visible As Boolean)
    ReadOnly Property Name() As String

End Interface
