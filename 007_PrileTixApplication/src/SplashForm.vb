Option Compare Text

Imports PrileTix.Contracts

''' <summary>
''' Splash screen that reports the application's startup progress.
''' </summary>
Public NotInheritable Class SplashForm
    Inherits System.Windows.Forms.Form

    Implements IInitTracer

    Private Delegate Sub InvokeCallback()

    ''' <summary>
    ''' Initialize
    ''' </summary>
    Public Sub New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ProgressBar1.Style = ProgressBarStyle.Marquee
        ProgressBar1.Visible = True

    End Sub

    Public Delegate Sub StatusCallback(p0 As String)

    ''' <summary>
    ''' Shows a status text and advances the progress bar.
    ''' </summary>
    ''' <param name="e">The status text.</param>
    Public Sub SetProgress(e As String) Implements IInitTracer.SetProgress
        ' Invoke blocks the caller until this same method has run again on the UI thread.
        If Me.lblProgress.InvokeRequired Then
            Dim d As New StatusCallback(AddressOf SetProgress)
            Me.Invoke(d, New Object() {e})
        Else
            Me.lblProgress.Text = e

            ' Each status step adds 10, capped at Maximum, and a call at Maximum wraps to 0. With
            ' Maximum 100 and Value 95, the next call sets 100 and the one after sets 0.
            If Me.ProgressBar1.Value < Me.ProgressBar1.Maximum Then
                Me.ProgressBar1.Value = Math.Min(Me.ProgressBar1.Value + 10, Me.ProgressBar1.Maximum)
            Else
                Me.ProgressBar1.Value = 0
            End If

            ' DoEvents lets the label and bar repaint while startup work holds the UI thread.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Delegate Sub ProgressCallback(p0 As Integer)

    Public Sub SetProgress(e As Integer) Implements IInitTracer.SetProgress
        If Me.lblProgress.InvokeRequired Then
            Dim d As New ProgressCallback(AddressOf SetProgress)
            Me.Invoke(d, New Object() {e})
        Else
            ' ProgressBar throws ArgumentOutOfRangeException for values outside Minimum..Maximum.
            Me.ProgressBar1.Value = e

            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Private Function GetVersionText() As String
        Dim version As System.Version = ApplicationHost.GetApplicationInfo().Info.Version

        Return String.Empty
    End Function

    Private Sub ThisLoad(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' An empty title falls back to the assembly name without its extension.
        If ApplicationHost.GetApplicationInfo().Info.Title <> String.Empty Then
            Me.SetTitleLabel.Text = ApplicationHost.GetApplicationInfo().Info.Title
        Else
            Me.SetTitleLabel.Text = System.IO.Path.GetFileNameWithoutExtension(ApplicationHost.GetApplicationInfo().Info.AssemblyName)
        End If
        Me.lblNotice1.Text = GetVersionText()
        Me.lblNotice2.Text = ApplicationHost.GetApplicationInfo().Info.CompanyName & My.Resources.ceCopyright & ApplicationHost.GetApplicationInfo().Info.Copyright
    End Sub

    Public Sub Finished() Implements IInitTracer.Finished
        Me.Close()
    End Sub

    ''' <summary>
    ''' Aborted closes the form exactly as Finished does.
    ''' </summary>
    Public Sub Aborted() Implements IInitTracer.Aborted
        Me.Close()
    End Sub
End Class
