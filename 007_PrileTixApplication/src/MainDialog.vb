Imports System.Drawing

Public NotInheritable Partial Class MainDialog

#Region "Properties"
    Dim _core As PrileTix.Contracts.ICore = Nothing
    Dim _settings As PrileTix.Contracts.ISettings = Nothing

    ''' <summary>
    ''' The owner must be a PrileTix.Application.MainForm, because the centring step casts it to
    ''' that type.
    ''' </summary>
    Public Sub ShowCentered(owner As System.Windows.Forms.IWin32Window, core As PrileTix.Contracts.ICore)

        _core = core
        _settings = _core.Settings

        Dim info = My.Application.Info
        Text = info.Title & " - Version: " & _core.InstallInfo & " " & _core.Version
        info = Nothing

        ContentPanel.OnPluginSelected(_core.PluginController.SelectedPlugin)

        Try
            MyBase.Show(owner)
        Catch ex As Exception
            Debugger.Break()
        End Try

        If Not _settings Is Nothing Then
            Size = _settings.User.LoadOrDefault(Me.Name & "_Size", Size)
            Dim n As Integer = _settings.User.LoadOrDefault(UIControls.Contracts.Extensions.FullName(CType(ContentPanel.ElementHostSplitContainer, Control)) & "_SplitterDistance", ContentPanel.ElementHostSplitContainer.SplitterDistance)
            ' Stored splitter distances below 150 are raised to 150, so a saved 40 restores as
            ' 150.
            If n < 150 Then
                n = 150
            End If
            ContentPanel.ElementHostSplitContainer.SplitterDistance = n
        End If

        ' Centring runs after the saved size is applied, so it uses the restored size. Example:
        ' owner Left 100, Width 1200 and dialog Width 835 give 282.5, which CInt rounds to 282.
        With CType(owner, PrileTix.Application.MainForm)
            Left = CInt(.Left + .Width / 2 - Me.Width / 2)
            Top = CInt(.Top + .Height / 2 - Me.Height / 2)
        End With
    End Sub

    Private Sub MainDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not _settings Is Nothing Then
            _settings.User.Store(Size, UIControls.Contracts.Extensions.FullName(CType(Me, Control)) & "_Size")
            _settings.User.Store(ContentPanel.ElementHostSplitContainer.SplitterDistance, UIControls.Contracts.Extensions.FullName(CType(ContentPanel.ElementHostSplitContainer, Control)) & "_SplitterDistance")
            ' The owner's plugins button is re-enabled only when settings were loaded.
            CType(Me.Owner, PrileTix.Application.MainForm).PluginsButton.Enabled = True
        End If
    End Sub

    Private Sub MainDialog_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Escape : ContentPanel.Close(True)
                Case Keys.Enter : ContentPanel.Close(False)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ApplyStyle(ui As UIControls.Contracts.Extensions.UIStyle, backColor As Color, foreColor As Color)
        Try
            ContentPanel.ChangeButtonLayout(ui, backColor, foreColor)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
