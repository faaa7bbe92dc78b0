Imports System.Text
Imports UIControls.Contracts

''' <summary>
''' Protocol of notifications in seven levels, with each entry stored as one body row holding a
''' message number, the text and a link.
''' </summary>
Public Class Notifications
    Inherits ProtocolBase
    Implements INotifications

    Private msStatName As String = String.Empty

    ''' <summary>
    ''' Header text placed on the second line of the footer, between the creation timestamp and the
    ''' optional statistics; it stays empty until Haeder is set.
    ''' </summary>
    Private msHaeder As String = String.Empty

    ''' <summary>
    ''' When True, GetHaederFunc adds the per-level counts from GetAllMessagesAsText after the
    ''' header text.
    ''' </summary>
    Private mbShowStatistics As Boolean = False

    ''' <summary>
    ''' The name goes to the base protocol. The header text and the statistics flag are stored
    ''' through the same write-only properties that callers use later, so the constructor and the
    ''' setters share one path.
    ''' </summary>
    Public Sub New( _
               ByVal name As String, _
               ByVal haeder As String, _
           Optional ByVal showStatistics As Boolean = False)

        'Call base constructor to add a GetMessagetext function
        'This function will aggregate the notifications and present the summary as text
        ' An instance method cannot be handed to the base constructor, so it is set right after.
        MyBase.New(name, Nothing)
        GetMessageText = AddressOf GetAllMessagesAsText

        'Set properties
        Me.Haeder = haeder
        Me.ShowStatistics = showStatistics

        'Save name
        msStatName = name

    End Sub

    ''' <summary>
    ''' Turns the level name stored in a body row back into the enum. The generic TryParse overload
    ''' used here matches names case-sensitively and also accepts numeric strings.
    ''' </summary>
    Private Function GetMessageTypeEnum(ByVal levelName As String) As IMessage.MessageLevel
        Dim lt As IMessage.MessageLevel
        ' If levelName does not parse, TryParse leaves lt at the enum's zero value, so an unknown
        ' level name is silently mapped rather than raising an error.
        System.Enum.TryParse(Of IMessage.MessageLevel)(levelName, lt)
        Return lt
    End Function

    ''' <summary>
    ''' Returns a new list built from dtBody on each call, so changing the list does not change the
    ''' protocol table.
    ''' </summary>
    Public Function Items() As IList Implements INotifications.Items
        Try
            ' Each row becomes a Notification. Id and level come from the columns named by
            ' INotifications.Notifications, the number from nr0, the text from msg0 and the link
            ' from msg1. A DBNull in nr0 becomes an empty Integer?, while a stored 42 stays 42.
            Return Me.dtBody.Rows.Cast(Of DataRow) _
                        .Select(Function(row) New Notification With {.Id = row.Item( _
                                                                                   INotifications.Notifications.id.ToString),
                                                                     .Level = GetMessageTypeEnum(row.Item( _
                                                                                   INotifications.Notifications.level.ToString)),
                                                                     .MsgNo = CType(IIf(IsDBNull(row.Item("nr0")),
                                                                                    Nothing,
                                                                                         row.Item("nr0")), Integer?),
                                                                     .Message = row.Item("msg0"),
                                                                     .Link = row.Item("msg1")}) _
                                                                     .ToList
        Catch ex As Exception
            ' The bare Throw rethrows with the original stack trace, so a missing column or a
            ' failed cast reaches the caller unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks up one entry by id, using the same row mapping as Items. When no row matches,
    ''' FirstOrDefault returns Nothing. If two rows shared an id, the first in table order would be
    ''' returned.
    ''' </summary>
    Public Function Item(id As Integer) As INotification Implements INotifications.Item
        Try
            Return Me.dtBody.Rows.Cast(Of DataRow) _
                        .Where(Function(row) row.Item(INotifications.Notifications.id.ToString) = id) _
                        .Select(Function(row) New Notification With {.Id = row.Item( _
                                                                                   INotifications.Notifications.id.ToString),
                                                                     .Level = GetMessageTypeEnum(row.Item( _
                                                                                   INotifications.Notifications.level.ToString)),
                                                                     .MsgNo = CType(IIf(IsDBNull(row.Item("nr0")),
                                                                                    Nothing,
                                                                                         row.Item("nr0")), Integer?),
                                                                     .Message = row.Item("msg0"),
                                                                     .Link = row.Item("msg1")}) _
                                                                     .FirstOrDefault
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the statistics text with one line per level that has entries. The lines always follow
    ''' the fixed order Trace, Debug, Info, Warning, Error, Critical, Fatal, whatever order the
    ''' entries were added in.
    ''' </summary>
    Private Function GetAllMessagesAsText() As String
        Try
            Dim Msgs As StringBuilder
            Dim trc As Integer
            ' Each of these seven counts calls Items again, and each call rebuilds the whole list
            ' from dtBody, so the rows are read seven times per summary.
            trc = (From obj In Items
                     Where obj.Level = IMessage.MessageLevel.Trace
                     Select obj).Count
            Dim Dbg As Integer
            Dbg = (From obj In Items
                   Where obj.Level = IMessage.MessageLevel.Debug
                   Select obj).Count

            Dim inf As Integer
            inf = (From obj In Items
                   Where obj.Level = IMessage.MessageLevel.Info
                   Select obj).Count

            Dim wrn As Integer
            wrn = (From obj In Items
                   Where obj.Level = IMessage.MessageLevel.Warning
                   Select obj).Count

            Dim err As Integer
            err = (From obj In Items
                   Where obj.Level = IMessage.MessageLevel.Error
                   Select obj).Count

            Dim crit As Integer
            crit = (From obj In Items
                           Where obj.Level = IMessage.MessageLevel.Critical
                           Select obj).Count

            Dim flt As Integer
            flt = (From obj In Items
                           Where obj.Level = IMessage.MessageLevel.Fatal
                           Select obj).Count

            ' A level line is written only when its count is above zero, so levels that have no
            ' entries are left out of the summary.
            Msgs = New StringBuilder

            ' With two Warning entries and one Error entry, only the Warning and Error blocks
            ' below append, giving "Warning: 2 messages" and then "Error: 1 messages". The plural
            ' wording is fixed even for a count of one.
            If trc > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Trace.ToString + _
                    ": " + trc.ToString + " messages")

            End If

            If Dbg > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Debug.ToString + _
                                    ": " + Dbg.ToString + " messages")

            End If

            If inf > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Info.ToString + _
                                    ": " + inf.ToString + " messages")

            End If

            If wrn > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Warning.ToString + _
                    ": " + wrn.ToString + " messages")

            End If

            If err > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Error.ToString + _
                     ": " + err.ToString + " messages")

            End If

            If crit > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Critical.ToString + _
                     ": " + crit.ToString + " messages")

            End If

            If flt > 0 Then
                Msgs.AppendLine(IMessage.MessageLevel.Fatal.ToString + _
                     ": " + flt.ToString + " messages")

            End If

            ' AppendLine leaves a line break after the last level line, and Trim strips it. When
            ' the body has no entries, every count is zero and the result is an empty string.
            Return Msgs.ToString.Replace(vbNewLine, vbCrLf).Trim

        Catch ex As Exception
            ' Any failure while counting yields an empty summary instead of an exception, so
            ' building the footer does not fail because of the statistics.
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Write-only: callers can switch statistics on or off, but they cannot read the current
    ''' setting back through this type.
    ''' </summary>
    Public WriteOnly Property ShowStatistics As Boolean Implements INotifications.ShowStatistics
        Set(value As Boolean)
            Me.mbShowStatistics = value
        End Set
    End Property

    ''' <summary>
    ''' All level methods go through this path. args(0) is the link and is converted with CStr. The
    ''' message with its number becomes the first ProtocolItem, read back as nr0 and msg0. The link
    ''' becomes the second one, read back as nr1 and msg1. Items and Item depend on this layout.
    ''' </summary>
    Private Sub Add(ByVal level As IMessage.MessageLevel, _
                    ByVal messageInfo As String, _
                    ByVal msgNo_orMsgShort As Integer?, _
                    ByVal message As String, _
                    ByVal args As Object())
        Try
            'Set functions
            If GetFooter Is Nothing Then
                ' The header function is installed as the footer only when no footer function is
                ' set yet, so an earlier assignment is kept. The check runs on every Add, not only
                ' in the constructor.
                GetFooter = AddressOf GetHaederFunc
            End If

            'Add protocol entry
            MyBase.Add(IProtocol.MsgRegion.bodyText, _
                           messageInfo, _
                           level, _
                           True, _
                           Nothing, _
                           {New ProtocolItem(msgNo_orMsgShort, message), _
                            New ProtocolItem(Nothing, CStr(args(0)))})

            'Exit if rows were already added to the dt
            If Me.dtBody.Rows.Count > 1 Then Exit Sub

            'Do customizing
            With MyBase.ColProperties(IProtocol.MsgRegion.bodyText, "Source")
                ' The source column is hidden, and the message column (msg0) shows the text
                ' instead.
                .Caption = IMessage.MessageColProp.msgText.ToString
                'Makes body text invisible
                .Visible = False
            End With


            ' This is the visible message-number column; the number column of the link item (nr1)
            ' below is kept hidden.
            With MyBase.ColProperties(IProtocol.MsgRegion.bodyText, "nr0")
                ' The number column is fixed at 50 wide and right-aligned. Its key is the body
                ' region name, the same key as the hidden nr1 column below.
                .Caption = NotificationCol.msgNo.ToString
                .Key = IProtocol.MsgRegion.bodyText.ToString
                .Visible = True
                .Width = 50
                .TextAlign = IProtocol.TextAlign.RightCenter
            End With

            ' msg0 carries the message text and is the only visible text column. It is keyed by
            ' NotificationCol.text.
            With MyBase.ColProperties(IProtocol.MsgRegion.bodyText, "msg0")
                .Caption = IMessage.MessageColProp.msgText.ToString
                .Key = NotificationCol.text.ToString
                .Visible = True
            End With


            ' The link item is created without a number, so its number column has no caption and
            ' stays hidden. It keeps the same width and alignment as nr0.
            With MyBase.ColProperties(IProtocol.MsgRegion.bodyText, "nr1")
                .Caption = String.Empty
                .Key = IProtocol.MsgRegion.bodyText.ToString
                .Visible = False
                .Width = 50
                .TextAlign = IProtocol.TextAlign.RightCenter
            End With


            ' msg1 holds the link. It stays in the table for Items and Item to read but is hidden
            ' from display.
            With MyBase.ColProperties(IProtocol.MsgRegion.bodyText, "msg1")
                .Caption = NotificationCol.ref.ToString
                .Key = NotificationCol.ref.ToString
                .Visible = False
            End With
        Catch
            Throw
        End Try
    End Sub

    Private Shared Function GetFooterFunc(ByVal row As Integer, ByVal value As String) As String
        Return value
    End Function

    ''' <summary>
    ''' Produces the footer text: the creation timestamp, then the header text, then, if enabled,
    ''' "Statistics:" followed directly by the summary, as in "Statistics:Warning: 2 messages".
    ''' Because IIf evaluates both branches, GetAllMessagesAsText runs even when statistics are off,
    ''' and its result is then discarded.
    ''' </summary>
    Private Function GetHaederFunc(
                  ByVal protocol As IProtocol) As String

        Try
            Dim strText As String

            ' ShowStatistics and Haeder are read when the header is built, not when they are set,
            ' so a change takes effect on the next header.
            strText = Format(Me.Created, "dd-MMM-yyyy HH:mm:ss") + vbNewLine + _
                                msHaeder + vbNewLine + _
                                IIf(mbShowStatistics, _
                                    "Statistics:" + Me.GetAllMessagesAsText, _
                                    String.Empty)

            ' Trim drops the trailing line breaks left when the header text and the statistics are
            ' empty, so such a footer holds only the timestamp.
            Return strText.Trim
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Write-only. The value is read only by GetHaederFunc when the footer text is produced.
    ''' </summary>
    Public WriteOnly Property Haeder As String Implements INotifications.Haeder
        Set(value As String)
            msHaeder = value
        End Set
    End Property

    ''' <summary>
    ''' Each level has two overloads: one with a message number and one without, which passes
    ''' Nothing for it.
    ''' </summary>
    Public Sub Critical(ByVal msgNo As Integer, ByVal message As String, _
                        Optional ByVal link As String = "") Implements INotifications.Critical
        Try
            ' The Integer number is widened to Integer? on the way into Add. The default empty
            ' link is still stored as the second item, so every row has a msg1 value.
            Me.Add(IMessage.MessageLevel.Critical, _
                        Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Critical(
                    ByVal message As String,
                    Optional ByVal link As String = "") Implements INotifications.Critical
        Try
            ' Passing Nothing as the number leaves the Integer? empty. That is the only difference
            ' from the numbered overload.
            Me.Add(IMessage.MessageLevel.Critical, _
                        Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Debug entries are counted in the summary like every other level. Nothing filters them out
    ''' when they are added.
    ''' </summary>
    Public Sub Debug(ByVal msgNo As Integer, ByVal message As String, _
                    Optional ByVal link As String = "") Implements INotifications.Debug
        Try
            Me.Add(IMessage.MessageLevel.Debug, _
                        Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Debug(ByVal message As String,
                    Optional ByVal link As String = "") Implements INotifications.Debug
        Try
            Me.Add(IMessage.MessageLevel.Debug, _
                        Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub [Error](ByVal msgNo As Integer, ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Error
        Try
            ' Error is bracketed because it is a Visual Basic keyword. The level passed on is the
            ' enum's Error member.
            Me.Add(IMessage.MessageLevel.Error, _
                        Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub [Error](ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Error
        Try
            Me.Add(IMessage.MessageLevel.Error, _
                        Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fatal is the last line in the summary order, even if Fatal entries are added first.
    ''' </summary>
    Public Sub Fatal(ByVal msgNo As Integer, ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Fatal
        Try
            Me.Add(IMessage.MessageLevel.Fatal, _
                       Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Fatal(ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Fatal
        Try
            Me.Add(IMessage.MessageLevel.Fatal, _
                       Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Info(ByVal msgNo As Integer, ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Info
        Try
            Me.Add(IMessage.MessageLevel.Info, _
                       Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Info(ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Info
        Try
            Me.Add(IMessage.MessageLevel.Info, _
                       Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Warn(ByVal msgNo As Integer, ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Warn
        Try
            ' Warn records at the Warning level, so the summary line for these entries reads
            ' "Warning", not "Warn".
            Me.Add(IMessage.MessageLevel.Warning, _
                       Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Warn(ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Warn
        Try
            Me.Add(IMessage.MessageLevel.Warning, _
                       Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Trace is the first line in the summary order.
    ''' </summary>
    Public Sub Trace(ByVal msgNo As Integer, ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Trace
        Try
            Me.Add(IMessage.MessageLevel.Trace, _
                       Nothing, msgNo, message, {link})
        Catch
            Throw
        End Try
    End Sub

    Public Sub Trace(ByVal message As String,
                        Optional ByVal link As String = "") Implements INotifications.Trace
        Try
            Me.Add(IMessage.MessageLevel.Trace, _
                       Nothing, Nothing, message, {link})
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Counts the rows in dtBody, which is the same set that Items returns.
    ''' </summary>
    Public Function Count() As Integer Implements INotifications.Count
        ' Reads the row count directly without building Notification objects, so it avoids the
        ' per-row mapping that Items().Count would do.
        Return Me.dtBody.Rows.Count
    End Function
End Class
