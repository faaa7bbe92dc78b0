Option Compare Text

Public Class TextView
    Public Sub New(ByVal title As String, ByVal text As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = title
        ' Assigning Text rather than Rtf shows the content as plain text.
        Me.txtViewer.Text = text
    End Sub
End Class
