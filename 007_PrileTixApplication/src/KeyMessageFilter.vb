' Intercepts key-down messages before they are dispatched and hands the pressed key to the handler
' set through SetKeyHandler; with no handler set, every message passes on unchanged.
Option Compare Text

Imports System.Security.Permissions

''' <summary>
'''   Forwards pressed keys of the application to a handler
''' </summary>
<SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
Public NotInheritable Class KeyMessageFilter
  Implements IMessageFilter

  Public Delegate Sub KeyPressedHandler(key As Keys)

  Private _keyHandler As KeyPressedHandler = Nothing

  Friend Sub SetKeyHandler(handler As KeyPressedHandler)
    _keyHandler = handler
  End Sub

  Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
    ' WM_KEYDOWN
    If m.Msg = &H100 Then
      If _keyHandler IsNot Nothing Then
        _keyHandler.Invoke(CType(m.WParam.ToInt32(), Keys))
        ' Returning True swallows the message, so the focused control never receives this
        ' key-down.
        Return True
      End If
      Return False
    End If
    Return False
  End Function

End Class
