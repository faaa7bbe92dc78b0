' Implements a splash screen that startup code drives through IInitTracer. Progress calls may come
' from a worker thread, so both SetProgress overloads re-invoke themselves on the UI thread.
' Finished or Aborted then closes the form. An optional browser control can fill the body, and the
' form then takes the given size.
Option Compare Text
Imports System.IO
Imports System.Windows.Forms
Imports PrileTix.Contracts

Public NotInheritable Class SplashForm2
    Implements IInitTracer
    Public Sub New(ByRef browser As WebBrowser.Contracts.IWebBrowser, ByRef size As System.Drawing.Size)

        InitializeComponent()

        ' With no browser, the form keeps its designer size.
        If Not browser Is Nothing Then
            Me.BodyPanel.Controls.Add(browser.Control)
            MyBase.Height = size.Height
            MyBase.Width = size.Width
        End If

        ' In Marquee style the bar animates continuously, so Value changes do not show as a filled
        ' amount.
        Me.ProgressBar.Style = ProgressBarStyle.Marquee
        Me.ProgressBar.Visible = True
    End Sub

    Public Sub SetProgress(ByVal title As String) Implements IInitTracer.setProgress
        If (Me.ProgressBar.InvokeRequired) Then
            ' Invoke blocks the caller until this same overload has run on the UI thread.
            Dim d = New SetCurrentProgressCallback(AddressOf SetProgress)
            Me.Invoke(d, New [Object]() {title})
        Else
            Me.ProgressBar.Text = title

            ' Each step adds 10, capped at Maximum. With Value 95 and Maximum 100, the result is
            ' 100, and the next call resets it to 0.
            If Me.ProgressBar.Value < Me.ProgressBar.Maximum Then
                Me.ProgressBar.Value = Math.Min(Me.ProgressBar.Value + 10, Me.ProgressBar.Maximum)
            Else
                Me.ProgressBar.Value = 0
            End If

            ' DoEvents lets the form repaint while the UI thread is busy with startup work.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Delegate Sub SetCurrentProgressCallback(ByVal title As String)

    Public Sub SetProgress(ByVal index As Integer) Implements IInitTracer.setProgress
        If (Me.ProgressBar.InvokeRequired) Then
            Dim d = New SetMaxProgressCallback(AddressOf SetProgress)
            Me.Invoke(d, New [Object]() {index})
        Else
            ' An index outside Minimum to Maximum makes this setter throw.
            Me.ProgressBar.Value = index
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Delegate Sub SetMaxProgressCallback(ByVal index As Integer)


    Private Sub Splash_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Hides the form at once while it is closing.
        Me.Visible = False
    End Sub

    Private Sub Splash_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With an empty title, the assembly name without its extension is shown instead.
        If My.Application.Info.Title <> "" Then
            Me.TitleLabel.Text = My.Application.Info.Title
        Else
            Me.TitleLabel.Text = Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.CopyrightLabel.Text = My.Application.Info.CompanyName & "    -    " & My.Application.Info.Copyright
    End Sub

    Public Sub Finished() Implements IInitTracer.Finished
        Me.Close()
    End Sub

    Public Sub Aborted() Implements IInitTracer.Aborted
        Me.Close()
    End Sub

    Private Sub Splash_Resize(sender As Object, e As EventArgs) Handles Me.[Resize]
        Me.TitleLabel.Left = Me.ProgressBar.Left + Me.ProgressBar.Width
        Me.CopyrightLabel.Left = Me.TitleLabel.Left
    End Sub
End Class
