''' <summary>
''' Status captions, menu item names and captions of the protocol views. A status caption is also
''' the key of its image in the level column.
''' </summary>
Friend Module ViewNames
    Friend Const C_AREH As String = "Protocol"
    Friend Const C_ARES As String = "Normal"
    Friend Const C_AREN As String = "Information"
    Friend Const C_AREW As String = "Warning"
    Friend Const C_ARET As String = "Confirmation"
    Friend Const C_AREV As String = "Violation"
    Friend Const C_AREE As String = "Exception"
    Friend Const C_AREF As String = "Freeze"

    ''' <summary>
    ''' Shown in the level column of a protocol's header row, so the header image is drawn there.
    ''' </summary>
    Friend Const PROTOCOL_NAME As String = C_AREH

    ''' <summary>
    ''' The header row shows the source caption in the column whose name contains this.
    ''' </summary>
    Friend Const C_ARG As String = "source"

    Friend Const C_CTCC As String = "Close"
    Friend Const C_CTCCap As String = "Close"
    Friend Const C_CTRAll As String = "CloseAll"
    Friend Const C_CTRAllCap As String = "Close all"
    Friend Const C_CTSEP As String = "-"
    Friend Const C_CTE_c As String = "ExpandAll"
    Friend Const C_CTE_cap As String = "Expand all"
    Friend Const C_CTC_c As String = "CollapseAll"
    Friend Const C_CTC_cap As String = "Collapse all"
End Module

''' <summary>
''' Captions and keys of the notification columns.
''' </summary>
Public Enum NotificationCol
    text
    msgNo
    ref
End Enum

''' <summary>
''' Lower-case names of the protocol table columns (ProtocolBase) and of the ColumnInfo properties
''' that the grid views read.
''' </summary>
Friend NotInheritable Class Columns

    Friend NotInheritable Class Column
        Friend ReadOnly Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>
    ''' Message text columns (msg0, msg1, ...) start with Prefix; comment columns with CommentPrefix.
    ''' </summary>
    Friend NotInheritable Class Col
        Friend Const Prefix As String = "msg"
        Friend Const CommentPrefix As String = "msg_c"
    End Class

    Friend Shared ReadOnly item_id As New Column("id")
    Friend Shared ReadOnly protocol_id As New Column("protocolid")
    Friend Shared ReadOnly Level As New Column("level")
    Friend Shared ReadOnly LevelMessage As New Column("level")
    Friend Shared ReadOnly TimeStamp As New Column("source")
    Friend Shared ReadOnly Visible As New Column("visible")
    Friend Shared ReadOnly Caption As New Column("caption")
    Friend Shared ReadOnly Width As New Column("width")
    Friend Shared ReadOnly TextAlign As New Column("textalign")
End Class
