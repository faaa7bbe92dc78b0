Option Compare Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class OptionsControl
  Inherits System.Windows.Forms.UserControl

  'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
    Me.PrimaryCheckBox = New System.Windows.Forms.CheckBox()
    Me.DebugModeCheckBox = New System.Windows.Forms.CheckBox()
    Me.SecondaryCheckBox = New System.Windows.Forms.CheckBox()
    Me.HintLabel = New System.Windows.Forms.Label()
    Me.PathComboBox = New System.Windows.Forms.ComboBox()
    Me.SeparatorPanel = New System.Windows.Forms.Panel()
    Me.LogfileCheckBox = New System.Windows.Forms.CheckBox()
    Me.SuspendLayout()
    '
    'chkBe2000
    '
    Me.PrimaryCheckBox.AutoSize = True
    Me.PrimaryCheckBox.Location = New System.Drawing.Point(22, 35)
    Me.PrimaryCheckBox.Name = "chkBe2000"
    Me.PrimaryCheckBox.Size = New System.Drawing.Size(235, 17)
    Me.PrimaryCheckBox.TabIndex = 0
    Me.PrimaryCheckBox.Text = "Angebot nach DA11 ausschreiben (*.X50)"
    Me.PrimaryCheckBox.UseVisualStyleBackColor = True
    '
    'chkBe83
    '
    Me.DebugModeCheckBox.AutoSize = True
    Me.DebugModeCheckBox.Location = New System.Drawing.Point(22, 170)
    Me.DebugModeCheckBox.Name = "chkBe83"
    Me.DebugModeCheckBox.Size = New System.Drawing.Size(190, 17)
    Me.DebugModeCheckBox.TabIndex = 1
    Me.DebugModeCheckBox.Text = "Mengenermittlungs-Dialog (*.LPX)"
    Me.DebugModeCheckBox.UseVisualStyleBackColor = True
    '
    'chkBe86
    '
    Me.SecondaryCheckBox.AutoSize = True
    Me.SecondaryCheckBox.Location = New System.Drawing.Point(22, 53)
    Me.SecondaryCheckBox.Name = "chkBe86"
    Me.SecondaryCheckBox.Size = New System.Drawing.Size(288, 17)
    Me.SecondaryCheckBox.TabIndex = 2
    Me.SecondaryCheckBox.Text = "Angebotsabgabe nach DA12 ausschreiben (*.X55)"
    Me.SecondaryCheckBox.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.HintLabel.AutoSize = True
    Me.HintLabel.Location = New System.Drawing.Point(19, 111)
    Me.HintLabel.Name = "Label1"
    Me.HintLabel.Size = New System.Drawing.Size(245, 13)
    Me.HintLabel.TabIndex = 3
    Me.HintLabel.Text = "Ergänzung Datei-Endung des Ausgabedokuments"
    '
    'cbxBeType
    '
    Me.PathComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.PathComboBox.FormattingEnabled = True
    Me.PathComboBox.Location = New System.Drawing.Point(22, 127)
    Me.PathComboBox.Name = "cbxBeType"
    Me.PathComboBox.Size = New System.Drawing.Size(281, 21)
    Me.PathComboBox.TabIndex = 4
    '
    'Panel1
    '
    Me.SeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDark
    Me.SeparatorPanel.Location = New System.Drawing.Point(22, 165)
    Me.SeparatorPanel.Name = "Panel1"
    Me.SeparatorPanel.Size = New System.Drawing.Size(280, 2)
    Me.SeparatorPanel.TabIndex = 5
    '
    'chkLogfile
    '
    Me.LogfileCheckBox.AutoSize = True
    Me.LogfileCheckBox.Location = New System.Drawing.Point(22, 76)
    Me.LogfileCheckBox.Name = "chkLogfile"
    Me.LogfileCheckBox.Size = New System.Drawing.Size(121, 17)
    Me.LogfileCheckBox.TabIndex = 6
    Me.LogfileCheckBox.Text = "Logdatei schreiben"
    Me.LogfileCheckBox.UseVisualStyleBackColor = True
    Me.LogfileCheckBox.Visible = False
    '
    'LpDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.LogfileCheckBox)
    Me.Controls.Add(Me.SeparatorPanel)
    Me.Controls.Add(Me.PathComboBox)
    Me.Controls.Add(Me.HintLabel)
    Me.Controls.Add(Me.SecondaryCheckBox)
    Me.Controls.Add(Me.DebugModeCheckBox)
    Me.Controls.Add(Me.PrimaryCheckBox)
    Me.Name = "LpDialog"
    Me.Size = New System.Drawing.Size(509, 283)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents PrimaryCheckBox As CheckBox
  Friend WithEvents DebugModeCheckBox As CheckBox
  Friend WithEvents SecondaryCheckBox As CheckBox
  Friend WithEvents HintLabel As Label
  Friend WithEvents PathComboBox As ComboBox
  Friend WithEvents SeparatorPanel As Panel
  Friend WithEvents LogfileCheckBox As CheckBox
End Class
