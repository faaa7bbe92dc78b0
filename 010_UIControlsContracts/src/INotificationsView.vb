''' <summary>
''' Contract for a protocol view whose selection and removal events carry notifications, while
''' GetMenuCaption returns its text through the ByRef caption.
''' </summary>
Public Interface INotificationsView
    Inherits IProtocolView

    Event BeforeSelectedItemChanged(notifications As INotifications, notification As INotification)
    Event AfterSelectedItemChanged(notifications As INotifications, notification As INotification)
    Event AfterRemoveProtocol(protocol As IProtocol)
    Event GetMenuCaption(name As String, [default] As String, ByRef caption As String)

End Interface
