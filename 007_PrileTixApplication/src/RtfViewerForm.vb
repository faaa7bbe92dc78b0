' Shows RTF text as a modal dialog with the given caption, centred on its parent form and closed
' by its button.
Imports System.Windows.Forms

Partial Public NotInheritable Class RtfViewerForm

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub ShowRtfDialog(ByVal parent As Form, ByVal caption As String, ByVal rtfContent As String)
        Try
            Me.Text = caption
            ' Invalid RTF makes this setter throw, and the empty Catch then skips showing the
            ' dialog without any error.
            RtfTextBox.Rtf = rtfContent
            Me.CenterToParent()
            MyBase.ShowDialog(parent)
        Catch
        End Try
    End Sub

    Private Sub OKButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Close()
    End Sub

End Class
