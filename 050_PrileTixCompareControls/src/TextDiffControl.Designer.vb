<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextDiffControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.PlainTextCheckBox = New System.Windows.Forms.CheckBox()
        Me.WordWrapCheckBox = New System.Windows.Forms.CheckBox()
        Me.SyncScrollCheckBox = New System.Windows.Forms.CheckBox()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.LastRightButton = New System.Windows.Forms.Button()
        Me.FirstRightButton = New System.Windows.Forms.Button()
        Me.NextRightButton = New System.Windows.Forms.Button()
        Me.PrevRightButton = New System.Windows.Forms.Button()
        Me.FirstLeftButton = New System.Windows.Forms.Button()
        Me.LastLeftButton = New System.Windows.Forms.Button()
        Me.NextLeftButton = New System.Windows.Forms.Button()
        Me.PrevLeftButton = New System.Windows.Forms.Button()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.LeftTextBox = New System.Windows.Forms.RichTextBox()
        Me.LeftButtonsPanel = New System.Windows.Forms.Panel()
        Me.RightTextBox = New System.Windows.Forms.RichTextBox()
        Me.TopPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.LeftButtonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TopPanel.Controls.Add(Me.PlainTextCheckBox)
        Me.TopPanel.Controls.Add(Me.WordWrapCheckBox)
        Me.TopPanel.Controls.Add(Me.SyncScrollCheckBox)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "pnHeader"
        Me.TopPanel.Size = New System.Drawing.Size(889, 41)
        Me.TopPanel.TabIndex = 0
        '
        'PlainTextCheckBox
        '
        Me.PlainTextCheckBox.AutoSize = True
        Me.PlainTextCheckBox.Location = New System.Drawing.Point(433, 18)
        Me.PlainTextCheckBox.Name = "chWordWrap"
        Me.PlainTextCheckBox.Size = New System.Drawing.Size(73, 17)
        Me.PlainTextCheckBox.TabIndex = 2
        Me.PlainTextCheckBox.Text = "WordWrap"
        Me.PlainTextCheckBox.UseVisualStyleBackColor = True
        '
        'WordWrapCheckBox
        '
        Me.WordWrapCheckBox.AutoSize = True
        Me.WordWrapCheckBox.Location = New System.Drawing.Point(512, 18)
        Me.WordWrapCheckBox.Name = "chColor"
        Me.WordWrapCheckBox.Size = New System.Drawing.Size(77, 17)
        Me.WordWrapCheckBox.TabIndex = 1
        Me.WordWrapCheckBox.Text = "Farbanzeige"
        Me.WordWrapCheckBox.UseVisualStyleBackColor = True
        '
        'SyncScrollCheckBox
        '
        Me.SyncScrollCheckBox.AutoSize = True
        Me.SyncScrollCheckBox.Location = New System.Drawing.Point(595, 18)
        Me.SyncScrollCheckBox.Name = "chText"
        Me.SyncScrollCheckBox.Size = New System.Drawing.Size(133, 17)
        Me.SyncScrollCheckBox.TabIndex = 0
        Me.SyncScrollCheckBox.Text = "Text und Leerzeichen "
        Me.SyncScrollCheckBox.UseVisualStyleBackColor = True
        '
        'BottomPanel
        '
        Me.BottomPanel.BackColor = System.Drawing.SystemColors.Control
        Me.BottomPanel.Controls.Add(Me.LastRightButton)
        Me.BottomPanel.Controls.Add(Me.FirstRightButton)
        Me.BottomPanel.Controls.Add(Me.NextRightButton)
        Me.BottomPanel.Controls.Add(Me.PrevRightButton)
        Me.BottomPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 404)
        Me.BottomPanel.Name = "pnFooter"
        Me.BottomPanel.Size = New System.Drawing.Size(441, 29)
        Me.BottomPanel.TabIndex = 1
        '
        'LastRightButton
        '
        Me.LastRightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LastRightButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LastRightButton.Location = New System.Drawing.Point(259, 3)
        Me.LastRightButton.Name = "btShowNext"
        Me.LastRightButton.Size = New System.Drawing.Size(30, 20)
        Me.LastRightButton.TabIndex = 8
        Me.LastRightButton.Text = "»"
        Me.LastRightButton.UseVisualStyleBackColor = True
        '
        'FirstRightButton
        '
        Me.FirstRightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.FirstRightButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FirstRightButton.Location = New System.Drawing.Point(151, 3)
        Me.FirstRightButton.Name = "btShowLast"
        Me.FirstRightButton.Size = New System.Drawing.Size(30, 20)
        Me.FirstRightButton.TabIndex = 7
        Me.FirstRightButton.Text = "«"
        Me.FirstRightButton.UseVisualStyleBackColor = True
        '
        'NextRightButton
        '
        Me.NextRightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.NextRightButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.NextRightButton.Location = New System.Drawing.Point(223, 3)
        Me.NextRightButton.Name = "btShowPrev"
        Me.NextRightButton.Size = New System.Drawing.Size(30, 20)
        Me.NextRightButton.TabIndex = 4
        Me.NextRightButton.Text = "<"
        Me.NextRightButton.UseVisualStyleBackColor = True
        '
        'PrevRightButton
        '
        Me.PrevRightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.PrevRightButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PrevRightButton.Location = New System.Drawing.Point(187, 3)
        Me.PrevRightButton.Name = "btShowFirst"
        Me.PrevRightButton.Size = New System.Drawing.Size(30, 20)
        Me.PrevRightButton.TabIndex = 3
        Me.PrevRightButton.Text = "|<"
        Me.PrevRightButton.UseVisualStyleBackColor = True
        '
        'FirstLeftButton
        '
        Me.FirstLeftButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.FirstLeftButton.Location = New System.Drawing.Point(146, 5)
        Me.FirstLeftButton.Name = "btDown"
        Me.FirstLeftButton.Size = New System.Drawing.Size(30, 20)
        Me.FirstLeftButton.TabIndex = 6
        Me.FirstLeftButton.Text = "«"
        Me.FirstLeftButton.UseVisualStyleBackColor = True
        '
        'LastLeftButton
        '
        Me.LastLeftButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LastLeftButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LastLeftButton.Location = New System.Drawing.Point(254, 5)
        Me.LastLeftButton.Name = "btUp"
        Me.LastLeftButton.Size = New System.Drawing.Size(30, 20)
        Me.LastLeftButton.TabIndex = 5
        Me.LastLeftButton.Text = "»"
        Me.LastLeftButton.UseVisualStyleBackColor = True
        '
        'NextLeftButton
        '
        Me.NextLeftButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.NextLeftButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.NextLeftButton.Location = New System.Drawing.Point(218, 5)
        Me.NextLeftButton.Name = "btLast"
        Me.NextLeftButton.Size = New System.Drawing.Size(30, 20)
        Me.NextLeftButton.TabIndex = 2
        Me.NextLeftButton.Text = "<"
        Me.NextLeftButton.UseVisualStyleBackColor = True
        '
        'PrevLeftButton
        '
        Me.PrevLeftButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.PrevLeftButton.Location = New System.Drawing.Point(182, 5)
        Me.PrevLeftButton.Name = "btFirst"
        Me.PrevLeftButton.Size = New System.Drawing.Size(30, 20)
        Me.PrevLeftButton.TabIndex = 1
        Me.PrevLeftButton.Text = "|<"
        Me.PrevLeftButton.UseVisualStyleBackColor = True
        '
        'SplitContainer
        '
        Me.SplitContainer.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.SplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer.Cursor = System.Windows.Forms.Cursors.No
        Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer.IsSplitterFixed = True
        Me.SplitContainer.Location = New System.Drawing.Point(0, 41)
        Me.SplitContainer.Name = "scSplitResult"
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.SplitContainer.Panel1.Controls.Add(Me.LeftTextBox)
        Me.SplitContainer.Panel1.Controls.Add(Me.LeftButtonsPanel)
        Me.SplitContainer.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainer.Panel1MinSize = 100
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.BackColor = System.Drawing.Color.LightGray
        Me.SplitContainer.Panel2.Controls.Add(Me.RightTextBox)
        Me.SplitContainer.Panel2.Controls.Add(Me.BottomPanel)
        Me.SplitContainer.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainer.Panel2MinSize = 100
        Me.SplitContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitContainer.Size = New System.Drawing.Size(889, 437)
        Me.SplitContainer.SplitterDistance = 435
        Me.SplitContainer.SplitterWidth = 9
        Me.SplitContainer.TabIndex = 2
        '
        'LeftTextBox
        '
        Me.LeftTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.LeftTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeftTextBox.Location = New System.Drawing.Point(0, 0)
        Me.LeftTextBox.Name = "rtbLeft"
        Me.LeftTextBox.ReadOnly = True
        Me.LeftTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.LeftTextBox.Size = New System.Drawing.Size(431, 405)
        Me.LeftTextBox.TabIndex = 0
        Me.LeftTextBox.Text = ""
        Me.LeftTextBox.Visible = False
        Me.LeftTextBox.WordWrap = False
        '
        'LeftButtonsPanel
        '
        Me.LeftButtonsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.LeftButtonsPanel.Controls.Add(Me.FirstLeftButton)
        Me.LeftButtonsPanel.Controls.Add(Me.PrevLeftButton)
        Me.LeftButtonsPanel.Controls.Add(Me.NextLeftButton)
        Me.LeftButtonsPanel.Controls.Add(Me.LastLeftButton)
        Me.LeftButtonsPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LeftButtonsPanel.Location = New System.Drawing.Point(0, 405)
        Me.LeftButtonsPanel.Name = "pnLowerTitle"
        Me.LeftButtonsPanel.Size = New System.Drawing.Size(431, 28)
        Me.LeftButtonsPanel.TabIndex = 1
        '
        'RightTextBox
        '
        Me.RightTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.RightTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightTextBox.Location = New System.Drawing.Point(0, 0)
        Me.RightTextBox.Name = "rtbRight"
        Me.RightTextBox.ReadOnly = True
        Me.RightTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.RightTextBox.Size = New System.Drawing.Size(441, 404)
        Me.RightTextBox.TabIndex = 0
        Me.RightTextBox.Text = ""
        Me.RightTextBox.Visible = False
        Me.RightTextBox.WordWrap = False
        '
        'TextDiffControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.SplitContainer)
        Me.Controls.Add(Me.TopPanel)
        Me.Name = "TextDiffControl"
        Me.Size = New System.Drawing.Size(889, 478)
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        Me.BottomPanel.ResumeLayout(False)
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.LeftButtonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents LeftTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents RightTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents NextRightButton As System.Windows.Forms.Button
    Friend WithEvents PrevRightButton As System.Windows.Forms.Button
    Friend WithEvents NextLeftButton As System.Windows.Forms.Button
    Friend WithEvents PrevLeftButton As System.Windows.Forms.Button
    Friend WithEvents PlainTextCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents WordWrapCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SyncScrollCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LastRightButton As System.Windows.Forms.Button
    Friend WithEvents FirstRightButton As System.Windows.Forms.Button
    Friend WithEvents FirstLeftButton As System.Windows.Forms.Button
    Friend WithEvents LastLeftButton As System.Windows.Forms.Button
    Friend WithEvents LeftButtonsPanel As System.Windows.Forms.Panel

End Class
