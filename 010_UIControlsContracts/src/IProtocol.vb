' Contract for a message protocol split into three tables, header, body and footer, which
' MsgRegion addresses. Messages are added to a region with a level, a visibility flag and a
' caption. They can then be counted, fetched by position or Id, removed or cleared. Each region
' also exposes its DataTable and per-column ColumnInfo, and the whole protocol serializes to XML.
Imports System.Data

Public Interface IProtocol
    Enum TextAlign
        LeftTop
        LeftCenter
        LeftBottom

        CenterTop
        CenterCenter
        CenterBottom

        RightTop
        RightCenter
        RightBottom

        GeneralTop
        GeneralCenter
        GeneralBottom

        ' Further names that callers use for the same alignments; each equals its alignment.
        MiddleLeft = LeftCenter
        MiddleCenter = CenterCenter
    End Enum

    Enum MsgRegion
        Header
        Body 'Datarows
        Footer
        ' Further names that callers use for the same three tables; each equals its table.
        Top = Header
        Source = Header
        MsgPreface = Header
        Log = Body
        bodyText = Body
        Import = Body
        MsgText = Body
        msgr_Protocol = Body
        Bottom = Footer
        Message = Footer
        MsgLog = Footer
    End Enum

    Delegate Function GetCaption(protocol As IProtocol) As String
    Delegate Function GetMessageText(msgNo As Integer, [default] As String) As String

    Event ColumnPropertyChanged(properties As ColumnInfo, propertyName As String)
    Event AfterProtocolClear(protocol As IProtocol)

    ReadOnly Property Id As Guid
    ReadOnly Property Name() As String
    Property FilterDefinitions As String

    Function Count(region As MsgRegion) As Integer
    ''' <summary>
    ''' Passing a MessageLevel picks this overload and passing a Boolean picks the next one, both
    ''' added on top of the plain per-region count.
    ''' </summary>
    Function Count(region As MsgRegion, level As IMessage.MessageLevel) As Integer
    Function Count(region As MsgRegion, visible As Boolean) As Integer
    Function Items(region As MsgRegion) As IList(Of Object)
    Function Data(region As MsgRegion) As DataTable
    Function Item(region As MsgRegion, index As Integer) As IMessage
    Function ItemById(region As MsgRegion, Id As Integer) As IMessage
    Function ColProperties(region As MsgRegion, name As String) As ColumnInfo
    Function ColProperties(region As MsgRegion, index As Integer) As ColumnInfo
    Function Add(region As MsgRegion, source As String, level As IMessage.MessageLevel, visible As Boolean, caption As String, ParamArray items As ProtocolItem()) As IMessage
    Function Remove(Id As Integer) As IMessage

    Sub Clear()
    Sub Clear(region As MsgRegion)

    Function Fields(region As MsgRegion) As String
    Function Caption(Region As MsgRegion) As String
    Function ToXml() As String
    Sub WriteToXml(fileName As String)

End Interface
