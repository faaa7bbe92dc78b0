<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctrlGenerals

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If components IsNot Nothing Then components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	Private components As System.ComponentModel.IContainer

#Region " Component Designer generated code "

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.tpnlParent = New System.Windows.Forms.Panel
		Me.tTxtCaptionSchieberValue = New System.Windows.Forms.TextBox
		Me.tCbDisplayDiffColumns = New System.Windows.Forms.CheckBox
		Me.tLblCaptionAutoCompareOptions = New System.Windows.Forms.Label
		Me.tCbSaveCurrentSettings = New System.Windows.Forms.CheckBox
		Me.tLblSecondsRight = New System.Windows.Forms.Label
		Me.tLblCaptionSecondsBer = New System.Windows.Forms.Label
		Me.tLblSecondsLeft = New System.Windows.Forms.Label
		Me.tSchieberSpeed = New System.Windows.Forms.TrackBar
		Me.tLblCaptionAutoDiaShow = New System.Windows.Forms.Label
		Me.tpnlParent.SuspendLayout()
		CType(Me.tSchieberSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'tpnlParent
		'
		Me.tpnlParent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.tpnlParent.AutoScroll = True
		Me.tpnlParent.Controls.Add(Me.tTxtCaptionSchieberValue)
		Me.tpnlParent.Controls.Add(Me.tCbDisplayDiffColumns)
		Me.tpnlParent.Controls.Add(Me.tLblCaptionAutoCompareOptions)
		Me.tpnlParent.Controls.Add(Me.tCbSaveCurrentSettings)
		Me.tpnlParent.Controls.Add(Me.tLblSecondsRight)
		Me.tpnlParent.Controls.Add(Me.tLblCaptionSecondsBer)
		Me.tpnlParent.Controls.Add(Me.tLblSecondsLeft)
		Me.tpnlParent.Controls.Add(Me.tSchieberSpeed)
		Me.tpnlParent.Controls.Add(Me.tLblCaptionAutoDiaShow)
		Me.tpnlParent.Location = New System.Drawing.Point(0, 0)
		Me.tpnlParent.Margin = New System.Windows.Forms.Padding(0)
		Me.tpnlParent.Name = "tpnlParent"
		Me.tpnlParent.Size = New System.Drawing.Size(500, 451)
		Me.tpnlParent.TabIndex = 0
		Me.tpnlParent.BorderStyle = System.Windows.Forms.BorderStyle.None
		'
		'tTxtCaptionSchieberValue
		'
		Me.tTxtCaptionSchieberValue.Location = New System.Drawing.Point(314, 230)
		Me.tTxtCaptionSchieberValue.Name = "tTxtCaptionSchieberValue"
		Me.tTxtCaptionSchieberValue.ReadOnly = True
		Me.tTxtCaptionSchieberValue.Size = New System.Drawing.Size(71, 13)
		Me.tTxtCaptionSchieberValue.TabIndex = 41
		'
		'tCbDisplayDiffColumns
		'
		Me.tCbDisplayDiffColumns.AutoSize = True
		Me.tCbDisplayDiffColumns.Location = New System.Drawing.Point(329, 157)
		Me.tCbDisplayDiffColumns.Margin = New System.Windows.Forms.Padding(6)
		Me.tCbDisplayDiffColumns.Name = "tCbDisplayDiffColumns"
		Me.tCbDisplayDiffColumns.Size = New System.Drawing.Size(165, 17)
		Me.tCbDisplayDiffColumns.TabIndex = 40
		Me.tCbDisplayDiffColumns.Text = "AutoSplitDiffinColumns"
		Me.tCbDisplayDiffColumns.UseVisualStyleBackColor = True
		Me.tCbDisplayDiffColumns.Visible = False
		'
		'tLblCaptionAutoCompareOptions
		'
		Me.tLblCaptionAutoCompareOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tLblCaptionAutoCompareOptions.BackColor = System.Drawing.Color.LightGray
		Me.tLblCaptionAutoCompareOptions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tLblCaptionAutoCompareOptions.Location = New System.Drawing.Point(0, 24)
		Me.tLblCaptionAutoCompareOptions.Margin = New System.Windows.Forms.Padding(24)
		Me.tLblCaptionAutoCompareOptions.Name = "tLblCaptionAutoCompareOptions"
		Me.tLblCaptionAutoCompareOptions.Size = New System.Drawing.Size(500, 24)
		Me.tLblCaptionAutoCompareOptions.TabIndex = 39
		Me.tLblCaptionAutoCompareOptions.Text = "Auto Compare Options"
		Me.tLblCaptionAutoCompareOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'tCbSaveCurrentSettings
		'
		Me.tCbSaveCurrentSettings.AutoSize = True
		Me.tCbSaveCurrentSettings.Location = New System.Drawing.Point(35, 73)
		Me.tCbSaveCurrentSettings.Margin = New System.Windows.Forms.Padding(6)
		Me.tCbSaveCurrentSettings.Name = "tCbSaveCurrentSettings"
		Me.tCbSaveCurrentSettings.Size = New System.Drawing.Size(325, 17)
		Me.tCbSaveCurrentSettings.TabIndex = 38
		Me.tCbSaveCurrentSettings.Text = "Save current rgCompare settings for next usage"
		Me.tCbSaveCurrentSettings.UseVisualStyleBackColor = True
		'
		'tLblSecondsRight
		'
		Me.tLblSecondsRight.AutoSize = True
		Me.tLblSecondsRight.Location = New System.Drawing.Point(409, 208)
		Me.tLblSecondsRight.Name = "tLblSecondsRight"
		Me.tLblSecondsRight.Size = New System.Drawing.Size(27, 13)
		Me.tLblSecondsRight.TabIndex = 35
		Me.tLblSecondsRight.Text = "100"
		'
		'tLblCaptionSecondsBer
		'
		Me.tLblCaptionSecondsBer.AutoSize = True
		Me.tLblCaptionSecondsBer.Location = New System.Drawing.Point(32, 233)
		Me.tLblCaptionSecondsBer.Margin = New System.Windows.Forms.Padding(12)
		Me.tLblCaptionSecondsBer.Name = "tLblCaptionSecondsBer"
		Me.tLblCaptionSecondsBer.Size = New System.Drawing.Size(267, 13)
		Me.tLblCaptionSecondsBer.TabIndex = 36
		Me.tLblCaptionSecondsBer.Text = "Seconds replacement time - if 'next' button was clicked"
		'
		'tLblSecondsLeft
		'
		Me.tLblSecondsLeft.AutoSize = True
		Me.tLblSecondsLeft.Location = New System.Drawing.Point(42, 208)
		Me.tLblSecondsLeft.Margin = New System.Windows.Forms.Padding(0)
		Me.tLblSecondsLeft.Name = "tLblSecondsLeft"
		Me.tLblSecondsLeft.Size = New System.Drawing.Size(28, 13)
		Me.tLblSecondsLeft.TabIndex = 34
		Me.tLblSecondsLeft.Text = "speed"
		'
		'tSchieberSpeed
		'
		Me.tSchieberSpeed.BackColor = System.Drawing.SystemColors.Control
		Me.tSchieberSpeed.Location = New System.Drawing.Point(35, 163)
		Me.tSchieberSpeed.Margin = New System.Windows.Forms.Padding(12)
		Me.tSchieberSpeed.Maximum = 3000
		Me.tSchieberSpeed.Name = "tSchieberSpeed"
		Me.tSchieberSpeed.Size = New System.Drawing.Size(389, 45)
		Me.tSchieberSpeed.TabIndex = 33
		Me.tSchieberSpeed.TickFrequency = 100
		Me.tSchieberSpeed.TickStyle = System.Windows.Forms.TickStyle.Both
		'
		'tLblCaptionAutoDiaShow
		'
		Me.tLblCaptionAutoDiaShow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tLblCaptionAutoDiaShow.BackColor = System.Drawing.Color.LightGray
		Me.tLblCaptionAutoDiaShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tLblCaptionAutoDiaShow.Location = New System.Drawing.Point(0, 115)
		Me.tLblCaptionAutoDiaShow.Margin = New System.Windows.Forms.Padding(12)
		Me.tLblCaptionAutoDiaShow.Name = "tLblCaptionAutoDiaShow"
		Me.tLblCaptionAutoDiaShow.Size = New System.Drawing.Size(500, 24)
		Me.tLblCaptionAutoDiaShow.TabIndex = 32
		Me.tLblCaptionAutoDiaShow.Text = "Auto Dia Show Options"
		Me.tLblCaptionAutoDiaShow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ctrlGenerals
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.Controls.Add(Me.tpnlParent)
		Me.Name = "ctrlGenerals"
		Me.Size = New System.Drawing.Size(500, 451)
		Me.tpnlParent.ResumeLayout(False)
		Me.tpnlParent.PerformLayout()
		CType(Me.tSchieberSpeed, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents tpnlParent As System.Windows.Forms.Panel
	Friend WithEvents tLblCaptionAutoDiaShow As System.Windows.Forms.Label
	Friend WithEvents tLblSecondsRight As System.Windows.Forms.Label
	Friend WithEvents tLblCaptionSecondsBer As System.Windows.Forms.Label
	Friend WithEvents tLblSecondsLeft As System.Windows.Forms.Label
	Friend WithEvents tSchieberSpeed As System.Windows.Forms.TrackBar
	Friend WithEvents tLblCaptionAutoCompareOptions As System.Windows.Forms.Label
	Friend WithEvents tCbSaveCurrentSettings As System.Windows.Forms.CheckBox
	Friend WithEvents tCbDisplayDiffColumns As System.Windows.Forms.CheckBox
	Friend WithEvents tTxtCaptionSchieberValue As System.Windows.Forms.TextBox

#End Region

End Class
