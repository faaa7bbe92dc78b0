' Specializes a flex-grid protocol view for notification protocols. The constructor registers an
' icon and key for each message level and subscribes to the base view's selection and removal
' events, which the handlers re-raise as notification-typed events. Each ShowProtocol call
' delegates to the base and then rebuilds the context menu, whose captions come from
' GetMenuCaption subscribers. Menu clicks clear the protocol under the current row or every shown
' protocol, or switch the tree outline. ProtocolDescriptor groups a protocol with its grid root
' row, merge index and data cell range.
Imports UIControls.Contracts
Imports C1.Win.C1FlexGrid
Imports UIControls.Contracts.Extensions
Public Class ProtocolDescriptor
    Public Property Protocol As IProtocol
    Public Property Root As Row
    Public Property MergeIndex As Integer
    Public Property Data As CellRange
End Class
Public Class NotificationsView
    Inherits FlexGridProtocolView
    Implements INotificationsView

    Public Shadows Event AfterSelectedItemChanged As INotificationsView.AfterSelectedItemChangedEventHandler Implements INotificationsView.AfterSelectedItemChanged
    Public Shadows Event BeforeSelectedItemChanged As INotificationsView.BeforeSelectedItemChangedEventHandler Implements INotificationsView.BeforeSelectedItemChanged
    Public Shadows Event AfterRemoveProtocol As INotificationsView.AfterRemoveProtocolEventHandler Implements INotificationsView.AfterRemoveProtocol

    Public Event GetMenuCaption As INotificationsView.GetMenuCaptionEventHandler Implements INotificationsView.GetMenuCaption

    Private _lastSelectedMenuItem As ToolStripMenuItem = Nothing
    Public Sub New(ByVal flexGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal haederImage As Image)
        MyBase.New(flexGrid)
        Try
            ' The caller's haederImage is registered first, at Normal level; the other levels take
            ' bitmaps from LocalizedResources, and violation, Exception and Freeze share one
            ' bitmap while keeping separate keys.
            SetStatusInfo(IMessage.MessageLevel.Normal, haederImage, C_AREH)
            SetStatusInfo(IMessage.MessageLevel.Normal, LocalizedResources.GetBitmapThree(), C_ARES)
            SetStatusInfo(IMessage.MessageLevel.Information, LocalizedResources.GetBitmapSix(), C_AREN)
            SetStatusInfo(IMessage.MessageLevel.Warning, LocalizedResources.GetBitmapSeven(), C_AREW)
            SetStatusInfo(IMessage.MessageLevel.Confirmation, LocalizedResources.GetBitmapNine(), C_ARET)
            SetStatusInfo(IMessage.MessageLevel.violation, LocalizedResources.GetBitmapOne(), C_AREV)
            SetStatusInfo(IMessage.MessageLevel.Exception, LocalizedResources.GetBitmapOne(), C_AREE)
            SetStatusInfo(IMessage.MessageLevel.Freeze, LocalizedResources.GetBitmapOne(), C_AREF)

            ' These handlers turn the base view's IProtocol/IMessage events into this view's
            ' INotifications/INotification events.
            AddHandler MyBase.BeforeSelectedItemChanged, AddressOf BeforeSelectedItemChanged_Handler
            AddHandler MyBase.AfterSelectedItemChanged, AddressOf AfterSelectedItemChanged_Handler
            ' A removal in the base raises this view's AfterRemoveProtocol.
            AddHandler MyBase.AfterRemoveProtocol, AddressOf AfterRemoveProtocol_Handler


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function GetMenuCaption_Handler(ByVal key As String, ByVal defaultCaption As String) As String
        ' The function's return variable is seeded with the default and handed to subscribers as
        ' the third argument, so with no GetMenuCaption subscriber the default caption is what
        ' comes back.
        GetMenuCaption_Handler = defaultCaption
        RaiseEvent GetMenuCaption(key, defaultCaption, GetMenuCaption_Handler)
    End Function

    ''' <summary>
    ''' Raised when user select another item of Notifications
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Private Sub BeforeSelectedItemChanged_Handler(ByVal sender As IProtocol, ByVal msg As IMessage)
        Try
            ' DirectCast requires the sender to implement INotifications; any other protocol
            ' throws InvalidCastException, which is rethrown to the base view.
            Dim sourceNotifications As INotifications = DirectCast(sender, INotifications)
            ' The message is looked up by Id in the notification collection; when the lookup
            ' yields Nothing, no event is raised.
            Dim selectedNotification As INotification = sourceNotifications.Item(msg.Id)
            If selectedNotification IsNot Nothing Then
                RaiseEvent BeforeSelectedItemChanged(sourceNotifications, selectedNotification)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AfterSelectedItemChanged_Handler(ByVal sender As IProtocol, ByVal msg As IMessage)
        Try
            Dim sourceNotifications As INotifications = DirectCast(sender, INotifications)
            ' Same lookup as the Before handler, so both events carry the same INotification for a
            ' given message.
            Dim selectedNotification As INotification = sourceNotifications.Item(msg.Id)
            If selectedNotification IsNot Nothing Then
                RaiseEvent AfterSelectedItemChanged(sourceNotifications, selectedNotification)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub AfterRemoveProtocol_Handler(ByVal sender As IProtocol)
        RaiseEvent AfterRemoveProtocol(sender)
    End Sub

    Private Sub InitContextMenu()
        Try
            ' Clearing first keeps repeated ShowProtocol calls from stacking duplicate menu items.
            ContextMenuStrip.Items.Clear()

            With ContextMenuStrip
                ' Each item's Name is the key MenuItem_click dispatches on, while its text may be
                ' replaced through GetMenuCaption.
                .Items.Add(New ToolStripMenuItem(GetMenuCaption_Handler(C_CTCC, C_CTCCap), Nothing, AddressOf MenuItem_click) With {.Name = C_CTCC, .CheckOnClick = False})
                ' The remove-all item is created hidden, so it cannot be clicked unless other code
                ' makes it visible.
                .Items.Add(New ToolStripMenuItem(GetMenuCaption_Handler(C_CTRAll, C_CTRAllCap), Nothing, AddressOf MenuItem_click) With {.Name = C_CTRAll, .CheckOnClick = False, .Visible = False})
                .Items.Add(New ToolStripSeparator())
                .Items.Add(New ToolStripMenuItem(GetMenuCaption_Handler(C_CTE_c, C_CTE_cap), Nothing, AddressOf MenuItem_click) With {.Name = C_CTE_c, .CheckOnClick = False})
                .Items.Add(New ToolStripMenuItem(GetMenuCaption_Handler(C_CTC_c, C_CTC_cap), Nothing, AddressOf MenuItem_click) With {.Name = C_CTC_c, .CheckOnClick = False})
            End With


        Catch
            Throw
        End Try
    End Sub

    Private Sub MenuItem_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim tsb = DirectCast(sender, ToolStripMenuItem)
            ' Dispatch goes by the Name assigned in InitContextMenu, not by the displayed caption.
            Select Case tsb.Name
                Case C_CTCC
                    Dim i As Integer
                    i = FlexGrid.Row
                    ' Walks forward from the cursor row past node (group header) rows to the first
                    ' data row; the Count - 1 bound stops the walk on the last row. Example: with
                    ' 5 rows, cursor on header row 1 and data in rows 2 to 4, i ends at 2.
                    While FlexGrid.Rows(i).IsNode And i < FlexGrid.Rows.Count - 1
                        i = i + 1
                    End While
                    If i < FlexGrid.Rows.Count Then
                        ' Column 2 of the data row holds the Guid that FindProtocol uses to locate
                        ' the protocol owning that row.
                        Dim id As Guid = FlexGrid.Rows(i)(2)

                        Dim ip = FindProtocol(id)
                        If ip IsNot Nothing Then
                            Clear(ip)
                            RaiseEvent AfterRemoveProtocol(ip)
                        End If
                    End If
                Case C_CTRAll
                    ' Each entry in Protocols exposes its protocol through .Protocol; every one is
                    ' cleared and reported in turn.
                    For Each ip In Protocols
                        Clear(ip.Protocol)
                        RaiseEvent AfterRemoveProtocol(ip.Protocol)
                    Next
                Case C_CTE_c
                    ' Argument 0 goes to the expand item and 1 to the collapse item, matching the
                    ' order of the two items added in InitContextMenu.
                    FlexGrid.Tree.Show(0)
                Case C_CTC_c
                    FlexGrid.Tree.Show(1)
            End Select
        Catch
        End Try

    End Sub


    ''' <summary>
    ''' прицепляем групповой заголовок
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="protocol"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ShowHeader(ByVal root As Row, ByVal protocol As IProtocol)
        Try
            ' The base header is drawn first; then the protocol's Source caption goes into the
            ' first visible column whose name contains C_ARG, and Exit For keeps it to that one
            ' cell. The left alignment is set on the whole column.
            MyBase.ShowHeader(root, protocol)
            Dim s1 As String
            s1 = protocol.Caption(IProtocol.MsgRegion.Source)
            For Each col As Column In _FlexGrid.Cols
                If InStr(col.Name, C_ARG) > 0 And col.Visible = True Then
                    _FlexGrid.Rows(root.Index).Item(col.Index) = s1
                    col.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    Exit For
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    Public Overrides Sub ShowProtocol(ByVal protocol As IProtocol, ByVal style As UIStyle, ByVal StyleParams() As Object, ByVal columnInfo As String, Optional ByVal showGroupColumn As Boolean = True)
        ' The menu is rebuilt after the base has shown the protocol, so captions are requested
        ' again on every call.
        MyBase.ShowProtocol(protocol, style, StyleParams, columnInfo, showGroupColumn)
        InitContextMenu()
    End Sub

End Class
