' Stand-in for the ComponentOne task dialog (C1.Win.C1Win7Pack: C1TaskDialog, C1CustomButton,
' C1RadioButton and their enums): a plain modal WinForms dialog with the instruction, content,
' details, radio buttons, custom and common buttons and a check box. Called members only. The
' enum values follow the callers' own INotifier enums, which the callers cast to and from.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Win7Pack

    <Flags()>
    Public Enum TaskDialogCommonButtons
        None = 0
        OK = 1
        Yes = 2
        No = 4
        Cancel = 8
        Retry = 16
        Close = 32
        ' Second name of Close that NotificationDialogs uses.
        CloseButton = Close
    End Enum

    ' Second names (ErrorIcon, ...) are the ones NotificationDialogs uses; MainForm uses the first.
    Public Enum TaskDialogCommonIcon
        None = 0
        Shield = &HFFFC
        Information = &HFFFD
        [Error] = &HFFFE
        Warning = &HFFFF
        ShieldIcon = Shield
        InformationIcon = Information
        ErrorIcon = [Error]
        WarningIcon = Warning
    End Enum

    Public Enum TaskDialogResult
        None = 0
        Ok = 1
        Cancel = 2
        Retry = 3
        Yes = 4
        No = 5
        Close = 6
    End Enum

    Public Class C1CustomButton
        Public Property Name As String
        Public Property Text As String
    End Class

    Public Class C1RadioButton
        Public Property Name As String
        Public Property Text As String
    End Class

    Public Class C1TaskDialog
        Public Property WindowTitle As String
        Public Property MainInstruction As String
        Public Property Content As String
        Public Property ExpandedInformation As String
        Public Property ExpandedControlText As String
        Public Property FooterText As String
        Public Property CommonButtons As TaskDialogCommonButtons
        Public Property MainCommonIcon As TaskDialogCommonIcon
        Public Property FooterCommonIcon As TaskDialogCommonIcon
        Public Property CheckBoxText As String
        Public Property SizeToContent As Boolean
        Public ReadOnly Property CustomButtons As New List(Of C1CustomButton)
        Public ReadOnly Property RadioButtons As New List(Of C1RadioButton)
        Public ReadOnly Property ClickedCustomButton As C1CustomButton
        Public ReadOnly Property SelectedRadioButton As C1RadioButton
        Public ReadOnly Property CheckBoxChecked As Boolean

        Public ReadOnly Property SelectedRadioIndex As Integer
            Get
                Return RadioButtons.IndexOf(SelectedRadioButton)
            End Get
        End Property

        ''' <summary>
        ''' Shows the dialog modally. A common button returns its result; a custom button is
        ''' remembered in ClickedCustomButton and confirms the dialog (Ok).
        ''' </summary>
        Public Function Show() As TaskDialogResult
            _ClickedCustomButton = Nothing
            _SelectedRadioButton = Nothing
            _CheckBoxChecked = False
            Dim result = TaskDialogResult.Cancel
            Using f As New Form() With {.Text = WindowTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                        .MinimizeBox = False, .MaximizeBox = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
                Dim body As New FlowLayoutPanel() With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(10)}
                f.Controls.Add(body)
                Dim addText = Sub(t As String, bold As Boolean)
                                  If String.IsNullOrEmpty(t) Then Return
                                  body.Controls.Add(New Label() With {.Text = t, .AutoSize = True, .MaximumSize = New Size(480, 0),
                                                    .Font = If(bold, New Font(f.Font, FontStyle.Bold), f.Font)})
                              End Sub
                addText(MainInstruction, True)
                addText(Content, False)
                If Not String.IsNullOrEmpty(ExpandedInformation) Then
                    Dim details As New TextBox() With {.Text = ExpandedInformation, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Size = New Size(480, 120), .Visible = False}
                    Dim toggle As New CheckBox() With {.Text = If(String.IsNullOrEmpty(ExpandedControlText), "...", ExpandedControlText), .AutoSize = True}
                    AddHandler toggle.CheckedChanged, Sub() details.Visible = toggle.Checked
                    body.Controls.Add(toggle)
                    body.Controls.Add(details)
                End If
                Dim radios As New Dictionary(Of RadioButton, C1RadioButton)
                For Each rb In RadioButtons
                    Dim r As New RadioButton() With {.Text = rb.Text, .Name = rb.Name, .AutoSize = True}
                    radios.Add(r, rb)
                    body.Controls.Add(r)
                Next
                For Each cb In CustomButtons
                    Dim b As New Button() With {.Text = cb.Text, .Name = cb.Name, .AutoSize = True}
                    Dim clicked = cb
                    AddHandler b.Click, Sub()
                                            _ClickedCustomButton = clicked
                                            result = TaskDialogResult.Ok
                                            f.Close()
                                        End Sub
                    body.Controls.Add(b)
                Next
                Dim check As CheckBox = Nothing
                If Not String.IsNullOrEmpty(CheckBoxText) Then
                    check = New CheckBox() With {.Text = CheckBoxText, .AutoSize = True}
                    body.Controls.Add(check)
                End If
                Dim row As New FlowLayoutPanel() With {.AutoSize = True}
                Dim common = CommonButtons
                If common = TaskDialogCommonButtons.None AndAlso CustomButtons.Count = 0 Then common = TaskDialogCommonButtons.OK
                For Each pair In New(TaskDialogCommonButtons, TaskDialogResult)() {
                        (TaskDialogCommonButtons.OK, TaskDialogResult.Ok), (TaskDialogCommonButtons.Yes, TaskDialogResult.Yes),
                        (TaskDialogCommonButtons.No, TaskDialogResult.No), (TaskDialogCommonButtons.Retry, TaskDialogResult.Retry),
                        (TaskDialogCommonButtons.Cancel, TaskDialogResult.Cancel), (TaskDialogCommonButtons.Close, TaskDialogResult.Close)}
                    If (common And pair.Item1) = 0 Then Continue For
                    Dim b As New Button() With {.Text = pair.Item1.ToString(), .AutoSize = True}
                    Dim r = pair.Item2
                    AddHandler b.Click, Sub()
                                            result = r
                                            f.Close()
                                        End Sub
                    row.Controls.Add(b)
                Next
                body.Controls.Add(row)
                addText(FooterText, False)
                f.ShowDialog()
                For Each kv In radios
                    If kv.Key.Checked Then _SelectedRadioButton = kv.Value
                Next
                _CheckBoxChecked = check IsNot Nothing AndAlso check.Checked
            End Using
            Return result
        End Function
    End Class

End Namespace
