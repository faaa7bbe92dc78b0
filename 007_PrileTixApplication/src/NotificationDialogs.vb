' Turns log4net events into user dialogs and also shows general-purpose task dialogs. LogEvent
' maps the level to a LogSeverity and either forwards a specially marked message through
' Program.Core.IPClient or passes it to ShowLogDialog. ShowMessage wraps ShowTaskDialog and falls
' back to a plain MessageBox when that throws. Both dialog methods reuse one module-level
' C1TaskDialog and rewrite its text, icons and button lists before each show. When the user ticks
' the checkbox, a hash of the message goes into Program.Cache, and later messages with a cached
' hash are not shown.
Option Compare Text

Imports C1.Win
Imports C1.Win.C1Win7Pack
Imports PrileTix

Module NotificationDialogs

    ''' <summary>
    ''' Severities in ascending order; None leads to no dialog at all.
    ''' </summary>
    Friend Enum LogSeverity
        None
        Info
        Warning
        [Error]
        Fault
    End Enum

    ''' <summary>
    ''' Shared instance, so each use clears RadioButtons and CustomButtons; otherwise entries from
    ''' the previous call would remain.
    ''' </summary>
    Private m_TaskDialog As New C1TaskDialog

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Friend Sub LogEvent(loggingEvent As log4net.Core.LoggingEvent)
        Try
            ' Levels other than Info, Warn, Error and Fatal, such as Debug, stay None, and
            ' ShowLogDialog displays nothing for them.
            Dim msgTyp As LogSeverity = LogSeverity.None
            If (loggingEvent.Level = log4net.Core.Level.Info) Then
                msgTyp = LogSeverity.Info
            ElseIf (loggingEvent.Level = log4net.Core.Level.Warn) Then
                msgTyp = LogSeverity.Warning
            ElseIf (loggingEvent.Level = log4net.Core.Level.Error) Then
                msgTyp = LogSeverity.Error
            ElseIf (loggingEvent.Level = log4net.Core.Level.Fatal) Then
                msgTyp = LogSeverity.Fault
            End If
            Dim windowTitle As String = String.Empty
            Dim msgTitle As String = My.Application.Info.ProductName
            Dim msgSource As String = loggingEvent.LoggerName
            Dim msgText As String = loggingEvent.MessageObject.ToString
            Dim msgInternalText As String = String.Empty
            Dim msgFrom As String = String.Empty
            If (loggingEvent.ExceptionObject IsNot Nothing) Then
                windowTitle = loggingEvent.ExceptionObject.GetType.Name
                ' The stack trace is read only when the exception reports a Source; without one,
                ' both the origin text and the details text stay empty.
                If (loggingEvent.ExceptionObject.Source IsNot Nothing) Then
                    msgFrom = loggingEvent.ExceptionObject.Source
                    msgInternalText = loggingEvent.ExceptionObject.StackTrace.ToString
                End If
            End If
            ' A message that starts with three tabs is a record of the form "action:mode:params",
            ' which is sent on instead of displayed. Parts after the second colon are joined
            ' without their colons, so "Open:Fast:a:b" gives action Open, mode Fast and paras
            ' "ab". A message with no colon fails at rexArray(1), and the outer catch drops it.
            If (msgText.Length >= 3 AndAlso msgText.Substring(0, 3) = Constants.vbTab + Constants.vbTab + Constants.vbTab) Then
                msgText = msgText.Substring(3)
                Dim rexArray As String() = msgText.Split(":")
                Dim action As String = rexArray(0)
                Dim mode As String = rexArray(1)
                Dim paras As New System.Text.StringBuilder

                For index = 2 To rexArray.Length - 1
                    paras.Append(rexArray(index))
                Next
                With Program.Core.Security
                    ' Each of the eight fields goes through ToBase64, and the results are joined
                    ' with double tabs in this order: level, logger, exception type, stack trace,
                    ' source, action, mode, parameters. Empty fields still keep their place.
                    msgText = .ToBase64(loggingEvent.Level.ToString.ToUpper) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(msgSource) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(If(loggingEvent.ExceptionObject Is Nothing, String.Empty, loggingEvent.ExceptionObject.GetType.Name)) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(msgInternalText) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(msgFrom) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(action) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(mode) + Constants.vbTab + Constants.vbTab +
                        .ToBase64(paras.ToString)
                End With
                Try
                    ' Send failures are ignored, as is any other failure in this method, so
                    ' logging raises nothing into the caller.
                    Program.Core.IPClient.SendMessage(2301, msgText)
                Catch ex As Exception

                End Try
            Else
                ' msgTitle, the product name, arrives in ShowLogDialog as its window title.
                ShowLogDialog(msgTitle, msgSource, msgTyp, msgText, msgInternalText, msgFrom)
            End If

        Catch ex2 As Exception
        End Try
    End Sub

    Friend Sub ShowLogDialog(windowTitle As String, msgSource As String, msgTyp As LogSeverity, msgText As String, msgInternalText As String, msgFrom As String)
        Dim taskTypeIcon As PrileTix.Contracts.INotifier.TaskDialogIcons = Nothing
        Dim msgBoxIcon As System.Windows.Forms.MessageBoxIcon = Nothing
        Dim hash As Integer = 0
        Dim showTaskBox, showCheckbox As Boolean
        showCheckbox = False
        showTaskBox = False
        Try
            ' Only Info and Warning offer the checkbox for hiding repeats; Error and Fault appear
            ' every time they pass the checks below.
            Select Case msgTyp
                Case LogSeverity.None
                    showTaskBox = False
                    showCheckbox = False
                    taskTypeIcon = Nothing
                    msgBoxIcon = Nothing
                Case LogSeverity.Info
                    showTaskBox = True
                    showCheckbox = True
                    taskTypeIcon = Contracts.INotifier.TaskDialogIcons.ShieldIcon
                    msgBoxIcon = MessageBoxIcon.Information
                Case LogSeverity.Warning
                    showTaskBox = True
                    showCheckbox = True
                    taskTypeIcon = Contracts.INotifier.TaskDialogIcons.TaskDialogWarningIcon
                    msgBoxIcon = MessageBoxIcon.Warning
                Case LogSeverity.Error
                    showTaskBox = True
                    showCheckbox = False
                    taskTypeIcon = Contracts.INotifier.TaskDialogIcons.BalloonError
                    msgBoxIcon = MessageBoxIcon.Error
                Case LogSeverity.Fault
                    showTaskBox = True
                    showCheckbox = False
                    taskTypeIcon = Contracts.INotifier.TaskDialogIcons.BalloonError
                    msgBoxIcon = MessageBoxIcon.Error
            End Select

            ' The key joins source, origin and text with double tabs, so the same text from
            ' another logger hashes separately.
            Dim hashText As String = msgSource + Constants.vbTab + Constants.vbTab + msgFrom + Constants.vbTab + Constants.vbTab + msgText
            If (showCheckbox AndAlso Program.Security IsNot Nothing AndAlso Program.Cache IsNot Nothing) Then
                hash = Program.Security.GetIntHash(hashText)
                ' A message whose hash is cached is suppressed; the lookup is skipped when
                ' Security or Cache is Nothing, so in that case nothing is filtered.
                showTaskBox = showTaskBox And Not Program.Cache.ContainsKey(hash)
            End If
            If (Program.Core IsNot Nothing AndAlso Program.Core.Notifier IsNot Nothing) Then
                ' The dialog appears only when the current notifier is a GUINotifier; this test is
                ' skipped when Core or its Notifier is Nothing.
                showTaskBox = showTaskBox And TypeOf (Program.Core.Notifier) Is PrileTix.Application.GUINotifier
            End If
            If (showTaskBox) Then
                With m_TaskDialog
                    .WindowTitle = windowTitle
                    .MainInstruction = msgSource
                    .Content = msgText
                    .ExpandedInformation = msgInternalText
                    .ExpandedControlText = "Details anzeigen"

                    .CommonButtons = TaskDialogCommonButtons.CloseButton
                    .MainCommonIcon = taskTypeIcon

                    If (showCheckbox) Then
                        .CheckBoxText = Program.Core.MsgText("GOGUIERROR", "GOGUIERRORIG")
                    Else
                        .CheckBoxText = String.Empty
                    End If

                    .RadioButtons.Clear()
                    .CustomButtons.Clear()
                    ' The button that opens the details viewer is added only when there is stack
                    ' trace text to show.
                    If Not String.IsNullOrEmpty(msgInternalText) Then
                        .CustomButtons.Add(New C1Win7Pack.C1CustomButton With {.Name = "CustomButtonContactMyself",
                                            .Text = Program.Core.MsgText("GOGUIERROR", "GOGUIERRORCUSTBUT")
                                            })
                    End If

                End With

                m_TaskDialog.Show()
                ' At most one custom button exists here, so any click opens the stack trace in a
                ' TextViewerForm titled with the logger name.
                If (m_TaskDialog.ClickedCustomButton IsNot Nothing) Then
                    Dim errReport As New TextViewerForm(m_TaskDialog.MainInstruction, msgInternalText)
                    errReport.Show()
                End If
                If (showCheckbox AndAlso Program.Security IsNot Nothing AndAlso Program.Cache IsNot Nothing AndAlso m_TaskDialog.CheckBoxChecked) Then
                    ' The dialog was shown only because the hash was absent from the cache, so
                    ' this Add never meets an existing key.
                    Program.Cache.Add(hash, hashText)
                End If
            End If
        Catch ex As Exception
            ' Any failure while preparing or showing the task dialog ends in a plain message box;
            ' for None the icon is Nothing, which equals MessageBoxIcon.None.
            System.Windows.Forms.MessageBox.Show(msgText, windowTitle, MessageBoxButtons.OK, msgBoxIcon)
        End Try
    End Sub

    Friend Function ShowTaskDialog(windowTitle As String, instruction As String, content As String, expandedInformation As String, expandedControlText As String,
    footerText As String, commonButtons As PrileTix.Contracts.INotifier.TaskDialogButtons, mainCommonIcon As PrileTix.Contracts.INotifier.TaskDialogIcons,
    footerCommonIcon As PrileTix.Contracts.INotifier.TaskDialogIcons, checkBoxText As String, radioButtonCaptions As String,
    customButtonsCaptions As String) As Contracts.INotifier.TaskDialogResults

        Try

            Dim result As Contracts.INotifier.TaskDialogResults
            ' The hiding key uses only the window title and the expanded information, so dialogs
            ' that differ only in content share one key.
            Dim hashString As Integer = Program.Security.GetIntHash(windowTitle + Constants.vbTab + Constants.vbTab + expandedInformation)
            ' When the key is cached the dialog is skipped, and the caller gets the defaults set
            ' below: no result, indexes of -1 and an unchecked box.
            Dim showDialog As Boolean = Not Program.Cache.ContainsKey(hashString)
            result.Result = Nothing
            result.SelectedButtonIndex = -1
            ' für rückgabetests belegen
            result.SelectedRadioIndex = -1

            result.CheckBoxChecked = False

            With m_TaskDialog
                .WindowTitle = windowTitle
                .MainInstruction = instruction
                .Content = content
                .ExpandedInformation = expandedInformation
                .ExpandedControlText = expandedControlText
                .FooterText = footerText
                .CommonButtons = commonButtons
                .MainCommonIcon = mainCommonIcon
                .FooterCommonIcon = footerCommonIcon
                .CheckBoxText = checkBoxText
                .SizeToContent = False
                .RadioButtons.Clear()
                .CustomButtons.Clear()

                ' Radio Button nach Array überprüfen 
                Dim splitList As String() = radioButtonCaptions.Split(CChar("|"))
                For Index As Integer = 0 To splitList.Count - 1
                    If (Not String.IsNullOrEmpty(splitList(Index))) Then
                        .RadioButtons.Add(New C1Win7Pack.C1RadioButton With {.Name = "rb" + Index.ToString, .Text = splitList(Index)})
                    End If
                Next

                ' CustomButtons iterativ überprüfen
                splitList = customButtonsCaptions.Split(CChar("|"))
                For Index As Integer = 0 To splitList.Count - 1
                    If (Not String.IsNullOrEmpty(splitList(Index))) Then
                        ' The number after the "rb" prefix is read back as SelectedButtonIndex, so
                        ' with captions "A||B" a click on B gives 2.
                        .CustomButtons.Add(New C1Win7Pack.C1CustomButton With {.Name = "rb" + Index.ToString, .Text = splitList(Index)})
                    End If
                Next

                If (showDialog) Then
                    Dim taskResult As Contracts.INotifier.TaskDialogResult = .Show()
                    result.Result = taskResult
                    Select Case taskResult
                        ' Selections and the checkbox are read only for OK and Cancel results; any
                        ' other result keeps the -1 indexes and False.
                        Case Contracts.INotifier.TaskDialogResult.ButtonOK, Contracts.INotifier.TaskDialogResult.ButtonCancel

                            ' Suchen welcher Radiobutton gedrückt wurde
                            If (.RadioButtons.Count > 0) Then
                                If (.SelectedRadioButton IsNot Nothing) Then
                                    result.SelectedRadioIndex = .SelectedRadioIndex
                                End If
                            End If

                            ' Auswertung CustomButtons 
                            If (.CustomButtons.Count > 0) Then
                                If (.ClickedCustomButton IsNot Nothing) Then
                                    result.SelectedButtonIndex = Integer.Parse(.ClickedCustomButton.Name.Substring(2))
                                End If
                            End If

                            result.CheckBoxChecked = .CheckBoxChecked
                            If (.CheckBoxChecked) Then
                                ' Later calls with the same title and expanded information then
                                ' skip the dialog.
                                Program.Cache.Add(hashString, hashString)
                            End If

                    End Select
                End If

            End With
            Return result

        Catch ex As Exception

            ' Errors reach the caller, which is how ShowMessage knows to switch to its message
            ' box.
            Throw

        End Try

    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Friend Function ShowMessage(title As String, instruction As String, commonButtons As C1Win7Pack.TaskDialogCommonButtons,
    mainCommonIcon As C1Win7Pack.TaskDialogCommonIcon) As Contracts.INotifier.TaskDialogResult
        Try
            ' title becomes the content and instruction the main instruction, under the
            ' application title; no footer, checkbox or extra buttons are passed.
            Return ShowTaskDialog(My.Application.Info.Title, instruction, title, String.Empty, String.Empty, String.Empty, commonButtons, mainCommonIcon,
             Contracts.INotifier.TaskDialogIcons.None, String.Empty, String.Empty, String.Empty).Result
        Catch ex As Exception
            Dim msgIcon As System.Windows.Forms.MessageBoxIcon = MessageBoxIcon.None
            ' Any icon without a case here leaves the message box with no icon.
            Select Case mainCommonIcon
                Case C1Win7Pack.TaskDialogCommonIcon.ErrorIcon
                    msgIcon = MessageBoxIcon.Error

                Case C1Win7Pack.TaskDialogCommonIcon.InformationIcon
                    msgIcon = MessageBoxIcon.Information

                Case C1Win7Pack.TaskDialogCommonIcon.None
                    msgIcon = MessageBoxIcon.None

                Case C1Win7Pack.TaskDialogCommonIcon.WarningIcon
                    msgIcon = MessageBoxIcon.Warning

            End Select
            Dim msgStr = title
            If (Not String.IsNullOrEmpty(instruction)) Then
                ' The fallback places the instruction on the first line and the title below it,
                ' with a single OK button.
                msgStr = instruction + Constants.vbCrLf + msgStr
            End If

            Return System.Windows.Forms.MessageBox.Show(msgStr, My.Application.Info.ProductName, MessageBoxButtons.OK, msgIcon)

        End Try

    End Function

End Module
