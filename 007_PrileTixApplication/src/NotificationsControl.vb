Imports UIControls.Contracts
Imports UIControls.Contracts.Extensions
Imports ObjectFactory.Contracts
Imports PrileTix.Contracts

''' <summary>proxy for TCPIP protocol view</summary>
Public NotInheritable Class NotificationsControl : Inherits UserControl

#Region "events"
    ''' <summary>
    ''' notify a protcol was removed
    ''' </summary>
    Public Event AfterRemoveProtocol As ProtocolListener

    ''' <summary>
    ''' notify a protcol was removed
    ''' </summary>
    ''' <param name="p">the protocoll</param>
    Public Delegate Sub ProtocolListener(p As IProtocol)

    ''' <summary>
    ''' notification was clicked
    ''' </summary>
    ''' <param name="item">the application</param>
    ''' <param name="note">the notification</param>
    Private Sub _GetNotifications(item As INotifications, note As INotification)
        Static last_notification_id As Integer? = Nothing
        Try
            If Program.Core.PluginController IsNot Nothing Then
                Dim plugin As IPlugin = Program.Core.PluginController.SelectedPlugin
                If plugin IsNot Nothing Then
                    ' Clicks go only to the selected plugin and are ignored when there is no
                    ' controller or no selected plugin. Exceptions from the plugin reach the view
                    ' that raised the event.
                    plugin.OnNotificationClick(note)
                End If
            End If
        Catch
            Throw
        Finally
            ' This runs even when the plugin throws, and it needs a non-null note.
            last_notification_id = note.Id
        End Try
    End Sub

    ''' <summary>
    ''' forward a removed protocol
    ''' </summary>
    ''' <param name="p">the protocoll</param>
    Private Sub _RemoveProtocol(p As IProtocol)
        RaiseEvent AfterRemoveProtocol(p)
    End Sub

#End Region

#Region "private fields"

    ''' <summary>protocol controls list</summary>
    Private control_list As INotificationsView = Nothing

#End Region

#Region "construction and disposal"
    ''' <summary>creates a new protocol proxy</summary>
    Public Sub New(factory As IObjectFactory)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ' The view is resolved by interface name and draws into this control's grid with the
            ' given bitmap. Every later call on control_list depends on this succeeding.
            control_list = factory.Resolve(Of INotificationsView)(NameOf(INotificationsView), New Object() {Me.C1FlexGrid, Resources2.GetBitmap29()})
            ' The handlers are attached only after the view exists, and any failure fails
            ' construction.
            AddHandler control_list.AfterSelectedItemChanged, AddressOf _GetNotifications
            AddHandler control_list.AfterRemoveProtocol, AddressOf _RemoveProtocol
            AddHandler control_list.GetMenuCaption, AddressOf _GetText
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "protocol view"

    ''' <summary>
    ''' return the number of open views
    ''' </summary>
    Public Function GetProtocolCount() As Integer
        If control_list IsNot Nothing Then
            ' This returns 0 while no view has been resolved.
            Return control_list.Count()
        End If
        Return 0
    End Function

    ''' <summary>
    ''' try to translate text
    ''' </summary>
    ''' <param name="cid">the id</param>
    ''' <param name="default_value">the default error/fault text</param>
    ''' <param name="msg">the translated text</param>
    Private Sub _GetText(cid As String, default_value As String, ByRef msg As String)
        Try
            ' The key is the class name combined with the id, for example "Close" gives
            ' "NotificationsControl\Close".
            msg = Program.Notifier.MsgText(IO.Path.Combine(GetType(NotificationsControl).Name, cid), default_value, New Object() {})
        Catch
            ' Any lookup failure falls back to the default text, so a caption is always returned.
            msg = default_value
        End Try
    End Sub

#End Region

#Region "show protocol"

    ''' <summary>Show protocols
    ''' </summary>
    ''' <param name="protocol">the protocol</param>
    Public Sub ShowProtocol2(protocol As IProtocol)
        Try
            If protocol IsNot Nothing Then
                ' A Nothing protocol is ignored, and the view is docked center with this control's
                ' back colour.
                control_list.ShowProtocol(protocol, UIStyle.DockCenter, New Object() {MyBase.BackColor}, String.Empty, True)
                ' This pumps pending messages so the view paints at once, and event handlers can
                ' run again before it returns.
                System.Windows.Forms.Application.DoEvents()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>clear protocol</summary>
    ''' <param name="protocol">the protocol to clear</param>
    Public Sub ClearProtocol(protocol As IProtocol)
        control_list.Clear(protocol)
    End Sub

    ''' <summary>clear all</summary>
    Public Sub ClearAllProtocols()
        control_list.ClearAll()
    End Sub

#End Region


End Class
