Option Compare Text

''' <summary>
''' Empty user control; its designer sets only scaling, name and size.
''' </summary>
Public NotInheritable Class PlaceholderControl

#Region "Constructor"
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

End Class
