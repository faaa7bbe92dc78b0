''' <summary>
''' Contract for a protocol that collects notifications through one call per severity level, from
''' Trace up to Fatal, and lists them back. Because it inherits IProtocol, every region-based member
''' also applies. The parameterless Count, Items and Item(id) add a flat view that returns
''' INotification entries.
''' </summary>
Public Interface INotifications
    Inherits IProtocol

    WriteOnly Property Haeder As String
    WriteOnly Property ShowStatistics As Boolean

    ''' <summary>
    ''' Each level has a pair of overloads, one with a leading message number and one without, and
    ''' an omitted link defaults to an empty string.
    ''' </summary>
    Sub Trace(message As String, Optional link As String = "")
    Sub Trace(msgNo As Integer, message As String, Optional link As String = "")
    Sub Debug(message As String, Optional link As String = "")
    Sub Debug(msgNo As Integer, message As String, Optional link As String = "")
    Sub Info(message As String, Optional link As String = "")
    Sub Info(msgNo As Integer, message As String, Optional link As String = "")
    Sub Warn(message As String, Optional lin As String = "")
    Sub Warn(msgNo As Integer, message As String, Optional link As String = "")
    Sub [Error](message As String, Optional link As String = "")
    Sub [Error](msgNo As Integer, message As String, Optional link As String = "")
    Sub Critical(message As String, Optional link As String = "")
    Sub Critical(msgNo As Integer, message As String, Optional link As String = "")
    Sub Fatal(message As String, Optional link As String = "")
    Sub Fatal(msgNo As Integer, message As String, Optional link As String = "")

    Overloads Function Count() As Integer
    Function Items() As IList
    Function Item(id As Integer) As INotification

    ''' <summary>
    ''' Names of the fixed columns a notification is read from.
    ''' </summary>
    Enum Notifications
        id
        level
    End Enum

End Interface
