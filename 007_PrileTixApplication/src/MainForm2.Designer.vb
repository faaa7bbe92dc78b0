<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class MainForm2
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing AndAlso components IsNot Nothing Then
          components.Dispose()
        End If
      Finally
        MyBase.Dispose(disposing)
      End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.ContentPanel = New LicenceInstallInfo()
    Me.StatusLabel = New System.Windows.Forms.Label()
    Me.CountdownTimer = New System.Windows.Forms.Timer(Me.components)
    Me.HelpLink = New System.Windows.Forms.LinkLabel()
    Me.SuspendLayout()
    '
    'ContentPanel
    '
    Me.ContentPanel.Location = New System.Drawing.Point(3, 28)
    Me.ContentPanel.Name = "ucCaption"
    Me.ContentPanel.Size = New System.Drawing.Size(722, 420)
    Me.ContentPanel.TabIndex = 0
    '
    'StatusLabel
    '
    Me.StatusLabel.AutoSize = True
    Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.StatusLabel.Location = New System.Drawing.Point(12, 12)
    Me.StatusLabel.Name = "Label1"
    Me.StatusLabel.Size = New System.Drawing.Size(306, 13)
    Me.StatusLabel.TabIndex = 1
    Me.StatusLabel.Text = "Demoversion - Testinstanz bis zum 21.02.1978 vorhanden!"
    '
    'CountdownTimer
    '
    Me.CountdownTimer.Interval = 1000
    '
    'HelpLink
    '
    Me.HelpLink.AutoSize = True
    Me.HelpLink.Location = New System.Drawing.Point(587, 12)
    Me.HelpLink.Name = "linkEula"
    Me.HelpLink.Size = New System.Drawing.Size(123, 13)
    Me.HelpLink.TabIndex = 2
    Me.HelpLink.TabStop = True
    Me.HelpLink.Text = "Endbenutzerlizenzvertrag"
    Me.HelpLink.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'MainForm2
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(722, 446)
    Me.Controls.Add(Me.HelpLink)
    Me.Controls.Add(Me.StatusLabel)
    Me.Controls.Add(Me.ContentPanel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ProductInformation"
    Me.Text = "Produktinformationen"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ContentPanel As LicenceInstallInfo
  Friend WithEvents StatusLabel As Label
  Friend WithEvents CountdownTimer As Timer
  Friend WithEvents HelpLink As LinkLabel
End Class
