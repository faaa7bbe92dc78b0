<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashForm))
        Me.lblNotice1 = New System.Windows.Forms.Label()
        Me.lblNotice2 = New System.Windows.Forms.Label()
        Me.SetTitleLabel = New System.Windows.Forms.Label()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.StatusPanel.SuspendLayout
        CType(Me.PictureBox2,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'lblNotice1
        '
        Me.lblNotice1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblNotice1.BackColor = System.Drawing.Color.Transparent
        Me.lblNotice1.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblNotice1.Location = New System.Drawing.Point(37, 190)
        Me.lblNotice1.Name = "lblNotice1"
        Me.lblNotice1.Size = New System.Drawing.Size(345, 20)
        Me.lblNotice1.TabIndex = 4
        Me.lblNotice1.Text = "Seamless integration of Microsoft® Word EVBEVAN Office"
        Me.lblNotice1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNotice2
        '
        Me.lblNotice2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblNotice2.BackColor = System.Drawing.Color.Transparent
        Me.lblNotice2.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblNotice2.Location = New System.Drawing.Point(37, 210)
        Me.lblNotice2.Name = "lblNotice2"
        Me.lblNotice2.Size = New System.Drawing.Size(345, 20)
        Me.lblNotice2.TabIndex = 5
        Me.lblNotice2.Text = "lblNotice2"
        Me.lblNotice2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.SetTitleLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SetTitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.SetTitleLabel.Font = New System.Drawing.Font("Segoe UI", 18!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.SetTitleLabel.Location = New System.Drawing.Point(37, 139)
        Me.SetTitleLabel.Name = "lblTitle"
        Me.SetTitleLabel.Size = New System.Drawing.Size(345, 31)
        Me.SetTitleLabel.TabIndex = 3
        Me.SetTitleLabel.Text = "EVBEVAN Office"
        Me.SetTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'StatusPanel
        '
        Me.StatusPanel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.StatusPanel.Controls.Add(Me.lblProgress)
        Me.StatusPanel.Controls.Add(Me.ProgressBar1)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusPanel.Location = New System.Drawing.Point(0, 250)
        Me.StatusPanel.Name = "StatusPanel"
        Me.StatusPanel.Size = New System.Drawing.Size(425, 21)
        Me.StatusPanel.TabIndex = 7
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = true
        Me.lblProgress.Location = New System.Drawing.Point(87, 4)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(72, 13)
        Me.lblProgress.TabIndex = 8
        Me.lblProgress.Text = "Initializing ..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Gray
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(78, 13)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 7
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"),System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(150, 37)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(118, 113)
        Me.PictureBox2.TabIndex = 8
        Me.PictureBox2.TabStop = false
        '
        'SplashForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(425, 271)
        Me.ControlBox = false
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.StatusPanel)
        Me.Controls.Add(Me.lblNotice2)
        Me.Controls.Add(Me.SetTitleLabel)
        Me.Controls.Add(Me.lblNotice1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "SplashForm"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = true
        Me.StatusPanel.ResumeLayout(false)
        Me.StatusPanel.PerformLayout
        CType(Me.PictureBox2,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents lblNotice1 As System.Windows.Forms.Label
    Friend WithEvents lblNotice2 As System.Windows.Forms.Label
    Friend WithEvents SetTitleLabel As System.Windows.Forms.Label
    Friend WithEvents StatusPanel As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox

End Class
