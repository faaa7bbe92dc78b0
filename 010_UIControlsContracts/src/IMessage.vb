Imports System.Windows.Forms
Imports System.Xml
Imports System.ComponentModel

Public Interface IMessage
    ReadOnly Property Id() As Integer
    ReadOnly Property ProtocolId() As Guid
    Property Visible() As Boolean
    Property Source() As String
    Property Level() As IMessage.MessageLevel
    Function Items() As ProtocolItem()
    Function ToXml() As XmlElement
    ''' <summary>
    ''' Level is stored and counted by member name, so renaming a member changes stored and counted
    ''' values.
    ''' </summary>
    Enum MessageLevel
        trace
        debug
        info
        warn
        [error]
        critical
        fatal
        ' Further names that callers use for the same levels; each equals its level, so it is
        ' stored and counted as that level.
        Normal = trace
        Confirmation = debug
        Information = info
        Warning = warn
        violation = [error]
        Exception = critical
        Freeze = fatal
        DebugLevel = debug
        InfoLevel = info
        WarningLevel = warn
        ErrorLevel = [error]
        CriticalLevel = critical
        AlertLevel = fatal
        ' Levels of their own.
        NoticeLevel = 7
        None
        Cancel
        Use_Case
        Warning_Save
    End Enum
    ''' <summary>
    ''' Captions of the message columns.
    ''' </summary>
    Enum MessageColProp
        msgText
    End Enum
End Interface
