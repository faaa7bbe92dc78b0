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
    End Enum
End Interface
