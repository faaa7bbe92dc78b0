Public NotInheritable Class TextViewerForm
    Public Sub New(title As String, content As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Text = title
        ' Setting Text, not Rtf, shows the content as plain text.
        Me.ContentBox.Text = content
    End Sub
End Class
