<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProxySettingsForm))
        Me.ProxyUrlLabel = New System.Windows.Forms.Label
        Me.UserNameLabel = New System.Windows.Forms.Label
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.ProxyUrlTextBox = New System.Windows.Forms.TextBox
        Me.UserNameTextBox = New System.Windows.Forms.TextBox
        Me.PasswordTextBox = New System.Windows.Forms.TextBox
        Me.ServiceNameLabel = New System.Windows.Forms.Label
        Me.ServiceNameTextBox = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.HostLabel = New System.Windows.Forms.Label
        Me.PortLabel = New System.Windows.Forms.Label
        Me.HostTextBox = New System.Windows.Forms.TextBox
        Me.PortTextBox = New System.Windows.Forms.TextBox
        Me.UseDefaultCredentialsCheckBox = New System.Windows.Forms.CheckBox
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.DefaultCredentialsLabel = New System.Windows.Forms.Label
        Me.SeparatorPanel = New System.Windows.Forms.Panel
        Me.ProxyCredentialsLabel = New System.Windows.Forms.Label
        Me.UseProxyCredentialsCheckBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'ProxyUrlLabel
        '
        Me.ProxyUrlLabel.AutoSize = True
        Me.ProxyUrlLabel.ForeColor = System.Drawing.Color.Black
        Me.ProxyUrlLabel.Location = New System.Drawing.Point(12, 167)
        Me.ProxyUrlLabel.Name = "Label6"
        Me.ProxyUrlLabel.Size = New System.Drawing.Size(68, 13)
        Me.ProxyUrlLabel.TabIndex = 1
        Me.ProxyUrlLabel.Text = "Proxy Port:"
        Me.ProxyUrlLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.ForeColor = System.Drawing.Color.Black
        Me.UserNameLabel.Location = New System.Drawing.Point(12, 112)
        Me.UserNameLabel.Name = "Label5"
        Me.UserNameLabel.Size = New System.Drawing.Size(77, 13)
        Me.UserNameLabel.TabIndex = 2
        Me.UserNameLabel.Text = "Proxy Address:"
        Me.UserNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.ForeColor = System.Drawing.Color.Black
        Me.PasswordLabel.Location = New System.Drawing.Point(12, 131)
        Me.PasswordLabel.Name = "Label1"
        Me.PasswordLabel.Size = New System.Drawing.Size(55, 13)
        Me.PasswordLabel.TabIndex = 3
        Me.PasswordLabel.Text = "User Name:"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProxyUrlTextBox
        '
        Me.ProxyUrlTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ProxyUrlTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ProxyUrlTextBox.Enabled = False
        Me.ProxyUrlTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProxyUrlTextBox.ForeColor = System.Drawing.Color.Black
        Me.ProxyUrlTextBox.Location = New System.Drawing.Point(113, 167)
        Me.ProxyUrlTextBox.Name = "txtProxyHostName"
        Me.ProxyUrlTextBox.Size = New System.Drawing.Size(271, 13)
        Me.ProxyUrlTextBox.TabIndex = 5
        Me.ProxyUrlTextBox.TabStop = False
        '
        'UserNameTextBox
        '
        Me.UserNameTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.UserNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UserNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameTextBox.ForeColor = System.Drawing.Color.Black
        Me.UserNameTextBox.Location = New System.Drawing.Point(114, 114)
        Me.UserNameTextBox.Name = "txtProxyPort"
        Me.UserNameTextBox.Size = New System.Drawing.Size(270, 13)
        Me.UserNameTextBox.TabIndex = 6
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.PasswordTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PasswordTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordTextBox.ForeColor = System.Drawing.Color.Black
        Me.PasswordTextBox.Location = New System.Drawing.Point(114, 133)
        Me.PasswordTextBox.Name = "txtProxyUserPassword"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.Size = New System.Drawing.Size(270, 13)
        Me.PasswordTextBox.TabIndex = 7
        '
        'ServiceNameLabel
        '
        Me.ServiceNameLabel.AutoSize = True
        Me.ServiceNameLabel.ForeColor = System.Drawing.Color.Black
        Me.ServiceNameLabel.Location = New System.Drawing.Point(12, 186)
        Me.ServiceNameLabel.Name = "Label4"
        Me.ServiceNameLabel.Size = New System.Drawing.Size(64, 13)
        Me.ServiceNameLabel.TabIndex = 8
        Me.ServiceNameLabel.Text = "User Domain:"
        Me.ServiceNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ServiceNameTextBox
        '
        Me.ServiceNameTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ServiceNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ServiceNameTextBox.Enabled = False
        Me.ServiceNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServiceNameTextBox.ForeColor = System.Drawing.Color.Black
        Me.ServiceNameTextBox.Location = New System.Drawing.Point(113, 186)
        Me.ServiceNameTextBox.Name = "txtProxyUrl"
        Me.ServiceNameTextBox.Size = New System.Drawing.Size(81, 13)
        Me.ServiceNameTextBox.TabIndex = 9
        Me.ServiceNameTextBox.TabStop = False
        '
        'OkButton
        '
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.Location = New System.Drawing.Point(312, 186)
        Me.OkButton.Name = "btnContinue"
        Me.OkButton.Size = New System.Drawing.Size(72, 23)
        Me.OkButton.TabIndex = 10
        Me.OkButton.Text = "Continue"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'HostLabel
        '
        Me.HostLabel.AutoSize = True
        Me.HostLabel.ForeColor = System.Drawing.Color.Black
        Me.HostLabel.Location = New System.Drawing.Point(12, 36)
        Me.HostLabel.Name = "Label2"
        Me.HostLabel.Size = New System.Drawing.Size(86, 13)
        Me.HostLabel.TabIndex = 11
        Me.HostLabel.Text = "Host Address:"
        Me.HostLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PortLabel
        '
        Me.PortLabel.AutoSize = True
        Me.PortLabel.ForeColor = System.Drawing.Color.Black
        Me.PortLabel.Location = New System.Drawing.Point(12, 55)
        Me.PortLabel.Name = "Label3"
        Me.PortLabel.Size = New System.Drawing.Size(58, 13)
        Me.PortLabel.TabIndex = 12
        Me.PortLabel.Text = "Host Port:"
        Me.PortLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HostTextBox
        '
        Me.HostTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.HostTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.HostTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HostTextBox.ForeColor = System.Drawing.Color.Black
        Me.HostTextBox.Location = New System.Drawing.Point(114, 36)
        Me.HostTextBox.Name = "txtHostFriendlyName"
        Me.HostTextBox.Size = New System.Drawing.Size(270, 13)
        Me.HostTextBox.TabIndex = 13
        '
        'PortTextBox
        '
        Me.PortTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.PortTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PortTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PortTextBox.ForeColor = System.Drawing.Color.Black
        Me.PortTextBox.Location = New System.Drawing.Point(114, 55)
        Me.PortTextBox.Name = "txtHostName"
        Me.PortTextBox.Size = New System.Drawing.Size(94, 13)
        Me.PortTextBox.TabIndex = 14
        '
        'UseDefaultCredentialsCheckBox
        '
        Me.UseDefaultCredentialsCheckBox.AutoSize = True
        Me.UseDefaultCredentialsCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UseDefaultCredentialsCheckBox.Location = New System.Drawing.Point(196, 95)
        Me.UseDefaultCredentialsCheckBox.Name = "chkHasCredentials"
        Me.UseDefaultCredentialsCheckBox.Size = New System.Drawing.Size(12, 11)
        Me.UseDefaultCredentialsCheckBox.TabIndex = 15
        Me.UseDefaultCredentialsCheckBox.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.InfoLabel.Location = New System.Drawing.Point(13, 5)
        Me.InfoLabel.Name = "Label7"
        Me.InfoLabel.Size = New System.Drawing.Size(371, 13)
        Me.InfoLabel.TabIndex = 16
        Me.InfoLabel.Text = "The Proxy Settings are incorrect. Please verify the following settings and try ag" & _
            "ain"
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DefaultCredentialsLabel
        '
        Me.DefaultCredentialsLabel.AutoSize = True
        Me.DefaultCredentialsLabel.Location = New System.Drawing.Point(12, 93)
        Me.DefaultCredentialsLabel.Name = "Label8"
        Me.DefaultCredentialsLabel.Size = New System.Drawing.Size(163, 13)
        Me.DefaultCredentialsLabel.TabIndex = 17
        Me.DefaultCredentialsLabel.Text = "Use default user name/password:"
        Me.DefaultCredentialsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SeparatorPanel
        '
        Me.SeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SeparatorPanel.Location = New System.Drawing.Point(15, 156)
        Me.SeparatorPanel.Name = "Panel2"
        Me.SeparatorPanel.Size = New System.Drawing.Size(369, 3)
        Me.SeparatorPanel.TabIndex = 18
        '
        'ProxyCredentialsLabel
        '
        Me.ProxyCredentialsLabel.AutoSize = True
        Me.ProxyCredentialsLabel.Location = New System.Drawing.Point(13, 74)
        Me.ProxyCredentialsLabel.Name = "lblErrorText"
        Me.ProxyCredentialsLabel.Size = New System.Drawing.Size(145, 13)
        Me.ProxyCredentialsLabel.TabIndex = 20
        Me.ProxyCredentialsLabel.Text = "User Name and/or password are incorrect"
        Me.ProxyCredentialsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UseProxyCredentialsCheckBox
        '
        Me.UseProxyCredentialsCheckBox.AutoSize = True
        Me.UseProxyCredentialsCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UseProxyCredentialsCheckBox.Location = New System.Drawing.Point(196, 76)
        Me.UseProxyCredentialsCheckBox.Name = "chkUsedefaultCredentials"
        Me.UseProxyCredentialsCheckBox.Size = New System.Drawing.Size(12, 11)
        Me.UseProxyCredentialsCheckBox.TabIndex = 19
        Me.UseProxyCredentialsCheckBox.UseVisualStyleBackColor = True
        '
        'ProxySettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(423, 221)
        Me.Controls.Add(Me.ProxyCredentialsLabel)
        Me.Controls.Add(Me.UseProxyCredentialsCheckBox)
        Me.Controls.Add(Me.SeparatorPanel)
        Me.Controls.Add(Me.DefaultCredentialsLabel)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.UseDefaultCredentialsCheckBox)
        Me.Controls.Add(Me.PortTextBox)
        Me.Controls.Add(Me.HostTextBox)
        Me.Controls.Add(Me.PortLabel)
        Me.Controls.Add(Me.HostLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ServiceNameTextBox)
        Me.Controls.Add(Me.ServiceNameLabel)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.UserNameTextBox)
        Me.Controls.Add(Me.ProxyUrlTextBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Controls.Add(Me.ProxyUrlLabel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProxySettingsDialog"
        Me.Padding = New System.Windows.Forms.Padding(9)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ProxySettingsDialog"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProxyUrlLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents ProxyUrlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ServiceNameLabel As System.Windows.Forms.Label
    Friend WithEvents ServiceNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HostLabel As System.Windows.Forms.Label
    Friend WithEvents PortLabel As System.Windows.Forms.Label
    Friend WithEvents HostTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PortTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UseDefaultCredentialsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents DefaultCredentialsLabel As System.Windows.Forms.Label
    Friend WithEvents SeparatorPanel As System.Windows.Forms.Panel
    Friend WithEvents ProxyCredentialsLabel As System.Windows.Forms.Label
    Friend WithEvents UseProxyCredentialsCheckBox As System.Windows.Forms.CheckBox
End Class
