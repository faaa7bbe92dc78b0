Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserNamePanel
  Inherits System.Windows.Forms.UserControl
  
  Private components As System.ComponentModel.IContainer
  
  <System.Diagnostics.DebuggerNonUserCode()>  _
  Protected Overrides Sub Dispose(ByVal e As Boolean)
    Try
      If (e AndAlso (components IsNot Nothing)) Then
        components.Dispose
      End If
    Finally
      MyBase.Dispose(e)
    End Try
  End Sub
  
  <System.Diagnostics.DebuggerStepThrough()>  _
  Private Sub InitializeComponent()
    Me.MainPanel = New System.Windows.Forms.Panel
    Me.HelpLink = New System.Windows.Forms.LinkLabel
    Me.UserNameBox = New System.Windows.Forms.TextBox
    Me.TitleLabel = New System.Windows.Forms.Label
    Me.PasswordBox = New System.Windows.Forms.TextBox
    Me.HintLabel = New System.Windows.Forms.Label
    Me.NameLabel = New System.Windows.Forms.Label
    Me.MainPanel.SuspendLayout
    Me.SuspendLayout
    '
    'MainPanel
    '
    Me.MainPanel.Controls.Add(Me.HelpLink)
    Me.MainPanel.Controls.Add(Me.UserNameBox)
    Me.MainPanel.Controls.Add(Me.TitleLabel)
    Me.MainPanel.Controls.Add(Me.PasswordBox)
    Me.MainPanel.Controls.Add(Me.HintLabel)
    Me.MainPanel.Controls.Add(Me.NameLabel)
    Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MainPanel.Location = New System.Drawing.Point(0, 0)
    Me.MainPanel.Name = "Panel1"
    Me.MainPanel.Size = New System.Drawing.Size(416, 166)
    Me.MainPanel.TabIndex = 0
    '
    'HelpLink
    '
    Me.HelpLink.AutoSize = true
    Me.HelpLink.Location = New System.Drawing.Point(20, 128)
    Me.HelpLink.Name = "lnkWin7Pwd"
    Me.HelpLink.Size = New System.Drawing.Size(105, 13)
    Me.HelpLink.TabIndex = 12
    Me.HelpLink.TabStop = true
    Me.HelpLink.Text = "Windows-Password"
    '
    'UserNameBox
    '
    Me.UserNameBox.Location = New System.Drawing.Point(98, 95)
    Me.UserNameBox.Name = "txtPassword"
    Me.UserNameBox.Size = New System.Drawing.Size(262, 20)
    Me.UserNameBox.TabIndex = 11
    Me.UserNameBox.Text = "Text3"
    '
    'TitleLabel
    '
    Me.TitleLabel.AutoSize = true
    Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.TitleLabel.Location = New System.Drawing.Point(83, 15)
    Me.TitleLabel.Name = "Label21"
    Me.TitleLabel.Size = New System.Drawing.Size(268, 18)
    Me.TitleLabel.TabIndex = 10
    Me.TitleLabel.Text = "Melden Sie sich mit Ihrer Windows-Identität an"
    '
    'PasswordBox
    '
    Me.PasswordBox.AcceptsTab = true
    Me.PasswordBox.Location = New System.Drawing.Point(98, 54)
    Me.PasswordBox.Name = "txtUserId"
    Me.PasswordBox.Size = New System.Drawing.Size(262, 20)
    Me.PasswordBox.TabIndex = 9
    '
    'HintLabel
    '
    Me.HintLabel.AutoSize = true
    Me.HintLabel.Location = New System.Drawing.Point(20, 98)
    Me.HintLabel.Name = "Label20"
    Me.HintLabel.Size = New System.Drawing.Size(40, 13)
    Me.HintLabel.TabIndex = 8
    Me.HintLabel.Text = "Kennw."
    '
    'NameLabel
    '
    Me.NameLabel.AutoSize = true
    Me.NameLabel.Location = New System.Drawing.Point(20, 57)
    Me.NameLabel.Name = "Label1"
    Me.NameLabel.Size = New System.Drawing.Size(38, 13)
    Me.NameLabel.TabIndex = 7
    Me.NameLabel.Text = "Name"
    '
    'UserNamePanel
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Controls.Add(Me.MainPanel)
    Me.Name = "ChangeUser"
    Me.Size = New System.Drawing.Size(416, 166)
    Me.MainPanel.ResumeLayout(false)
    Me.MainPanel.PerformLayout
    Me.ResumeLayout(false)
  End Sub
  Friend WithEvents MainPanel As System.Windows.Forms.Panel
  Friend WithEvents NameLabel As System.Windows.Forms.Label
  Friend WithEvents HelpLink As System.Windows.Forms.LinkLabel
  Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
  Friend WithEvents TitleLabel As System.Windows.Forms.Label
  Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
  Friend WithEvents HintLabel As System.Windows.Forms.Label
  
End Class
