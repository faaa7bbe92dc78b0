Option Explicit On

''' <summary>
''' Implementation of IMessage Interface
''' </summary>
''' <remarks></remarks>
Public Class Message : Implements IMessage
  Private _WorkerID As Integer
  Private _CommandID As Integer
  Private _IsRequest As Boolean
  ''' <summary>
  ''' Create an instance of a message object
  ''' </summary>
  ''' <param name="MsgType"></param>
  ''' <remarks></remarks>
  Sub New(ByVal MsgType As Integer)
    _WorkerID = (MsgType \ 1000) * 1000          'WorkerConstant
    ' For non-negative MsgType the command is the last three digits with bit 512 cleared, so it
    ' ranges from 0 to 511. For example, 3517 gives 517, then 5.
    _CommandID = MsgType Mod 1000 And Not 512    'Mask Out Global flagss ex: IsRequest
    ' Tests bit 512 of the last three digits. For example, 3517 gives True and 3005 gives False.
    _IsRequest = (MsgType Mod 1000 And 512) <> 0 'bit True if message is request, sets base worker
  End Sub

  ''' <summary>
  ''' The ID of the worker that can process this message.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property WorkerID() As Integer Implements IMessage.WorkerID
    Get
      Return _WorkerID
    End Get
  End Property

  ''' <summary>
  ''' The command ID that the worker will process in it's current state
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property CommandID() As Integer Implements IMessage.CommandID
    Get
      Return _CommandID
    End Get
  End Property

  ''' <summary>
  ''' If this value is true then this command is request to execute else it is a 
  ''' response { Success, Error, Warning ... }
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property IsRequest() As Boolean Implements IMessage.IsRequest
    Get
      Return _IsRequest
    End Get
  End Property


End Class
