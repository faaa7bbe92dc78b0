' Base for protocol entries holding source, message class and message text, plus an Id assigned by
' ProtocolBase.Add.
Imports System
Imports System.Resources

Public MustInherit Class ProtocolItemBase : Implements IProtocolItem

  ''' <summary>
  ''' Stays -1 until the item is added; Friend so ProtocolBase can set it.
  ''' </summary>
  Friend iId As Integer = -1

  Public ReadOnly Property Id As Integer Implements IProtocolItem.Id
    Get
      Return iId
    End Get
  End Property

  Public Property Source As String Implements IProtocolItem.Source

  Public Property [Class] As MessageClass Implements IProtocolItem.Class

  Public Property Message As String Implements IProtocolItem.Message
End Class
