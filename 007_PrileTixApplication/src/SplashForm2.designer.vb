<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashForm2
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashForm2))
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.CopyrightLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.BodyPanel = New System.Windows.Forms.Panel()
        Me.FooterPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FooterPanel
        '
        Me.FooterPanel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.FooterPanel.Controls.Add(Me.ProgressLabel)
        Me.FooterPanel.Controls.Add(Me.ProgressBar)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterPanel.Location = New System.Drawing.Point(0, 105)
        Me.FooterPanel.Name = "panel8"
        Me.FooterPanel.Size = New System.Drawing.Size(422, 21)
        Me.FooterPanel.TabIndex = 12
        '
        'ProgressLabel
        '
        Me.ProgressLabel.AutoSize = True
        Me.ProgressLabel.Location = New System.Drawing.Point(87, 4)
        Me.ProgressLabel.Name = "label34"
        Me.ProgressLabel.Size = New System.Drawing.Size(72, 13)
        Me.ProgressLabel.TabIndex = 8
        Me.ProgressLabel.Text = "License Info"
        Me.ProgressLabel.ForeColor = System.Drawing.Color.Gray
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(3, 4)
        Me.ProgressBar.Name = "progressBar1"
        Me.ProgressBar.Size = New System.Drawing.Size(78, 13)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar.TabIndex = 7
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.CopyrightLabel)
        Me.HeaderPanel.Controls.Add(Me.TitleLabel)
        Me.HeaderPanel.Controls.Add(Me.FooterPanel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "panel9"
        Me.HeaderPanel.Size = New System.Drawing.Size(422, 107)
        Me.HeaderPanel.TabIndex = 14
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CopyrightLabel.BackColor = System.Drawing.Color.Transparent
        Me.CopyrightLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CopyrightLabel.Location = New System.Drawing.Point(125, 84)
        Me.CopyrightLabel.Name = "label35"
        Me.CopyrightLabel.Size = New System.Drawing.Size(331, 20)
        Me.CopyrightLabel.TabIndex = 17
        Me.CopyrightLabel.Text = "info.Copyright"
        Me.CopyrightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TitleLabel
        '
        Me.TitleLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(123, 53)
        Me.TitleLabel.Name = "label30"
        Me.TitleLabel.Size = New System.Drawing.Size(331, 31)
        Me.TitleLabel.TabIndex = 15
        Me.TitleLabel.Text = "label30"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.LogoPictureBox.Image = CType(resources.GetObject("pictureBox13.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoPictureBox.Name = "pictureBox13"
        Me.LogoPictureBox.Size = New System.Drawing.Size(117, 107)
        Me.LogoPictureBox.TabIndex = 14
        Me.LogoPictureBox.TabStop = False
        '
        'BodyPanel
        '
        Me.BodyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BodyPanel.Location = New System.Drawing.Point(0, 107)
        Me.BodyPanel.Name = "panel5"
        Me.BodyPanel.Size = New System.Drawing.Size(422, 0)
        Me.BodyPanel.TabIndex = 15
        '
        'SplashForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 126)
        Me.Controls.Add(Me.BodyPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Splash"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Splash"
        Me.FooterPanel.ResumeLayout(False)
        Me.FooterPanel.PerformLayout()
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents CopyrightLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents BodyPanel As System.Windows.Forms.Panel
End Class
