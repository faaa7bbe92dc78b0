<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlWorkSpace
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlWorkSpace))
        Me.OuterSplit = New System.Windows.Forms.SplitContainer()
        Me.LeftTree = New FastTree.FastTree()
        Me.LeftNavPanel = New System.Windows.Forms.Panel()
        Me.LeftLastButton = New System.Windows.Forms.Button()
        Me.LeftFirstButton = New System.Windows.Forms.Button()
        Me.LeftNextButton = New System.Windows.Forms.Button()
        Me.LeftPrevButton = New System.Windows.Forms.Button()
        Me.InnerSplit = New System.Windows.Forms.SplitContainer()
        Me.DiffTextControl = New PrileTix.Compare.Controls.TextDiffControl()
        Me.RightTree = New FastTree.FastTree()
        Me.RightNavPanel = New System.Windows.Forms.Panel()
        Me.RightFirstButton = New System.Windows.Forms.Button()
        Me.RightLastButton = New System.Windows.Forms.Button()
        Me.RightNextButton = New System.Windows.Forms.Button()
        Me.RightPrevButton = New System.Windows.Forms.Button()
        Me.IconImages = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.OuterSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OuterSplit.Panel1.SuspendLayout()
        Me.OuterSplit.Panel2.SuspendLayout()
        Me.OuterSplit.SuspendLayout()
        Me.LeftNavPanel.SuspendLayout()
        CType(Me.InnerSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InnerSplit.Panel1.SuspendLayout()
        Me.InnerSplit.Panel2.SuspendLayout()
        Me.InnerSplit.SuspendLayout()
        Me.RightNavPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OuterSplit
        '
        Me.OuterSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplit.Location = New System.Drawing.Point(0, 0)
        Me.OuterSplit.Name = "mSplitContainerLV"
        '
        'OuterSplit.Panel1
        '
        Me.OuterSplit.Panel1.AutoScroll = True
        Me.OuterSplit.Panel1.Controls.Add(Me.LeftTree)
        Me.OuterSplit.Panel1.Controls.Add(Me.LeftNavPanel)
        Me.OuterSplit.Panel1MinSize = 0
        '
        'OuterSplit.Panel2
        '
        Me.OuterSplit.Panel2.Controls.Add(Me.InnerSplit)
        Me.OuterSplit.Panel2MinSize = 0
        Me.OuterSplit.Size = New System.Drawing.Size(1199, 594)
        Me.OuterSplit.SplitterDistance = 263
        Me.OuterSplit.SplitterWidth = 2
        Me.OuterSplit.TabIndex = 0
        '
        'LeftTree
        '
        Me.LeftTree.AutoScroll = True
        Me.LeftTree.AutoScrollMinSize = New System.Drawing.Size(0, 59)
        Me.LeftTree.BackColor = System.Drawing.SystemColors.Control
        Me.LeftTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeftTree.ImageCheckBoxOff = CType(resources.GetObject("mTvLefT.ImageCheckBoxOff"), System.Drawing.Image)
        Me.LeftTree.ImageCheckBoxOn = CType(resources.GetObject("mTvLefT.ImageCheckBoxOn"), System.Drawing.Image)
        Me.LeftTree.ImageCollapse = CType(resources.GetObject("mTvLefT.ImageCollapse"), System.Drawing.Image)
        Me.LeftTree.ImageDefaultIcon = CType(resources.GetObject("mTvLefT.ImageDefaultIcon"), System.Drawing.Image)
        Me.LeftTree.ImageEmptyExpand = CType(resources.GetObject("mTvLefT.ImageEmptyExpand"), System.Drawing.Image)
        Me.LeftTree.ImageExpand = CType(resources.GetObject("mTvLefT.ImageExpand"), System.Drawing.Image)
        Me.LeftTree.IsEditMode = False
        Me.LeftTree.Location = New System.Drawing.Point(0, 0)
        Me.LeftTree.Name = "mTvLefT"
        Me.LeftTree.ShowExpandBoxes = True
        Me.LeftTree.Size = New System.Drawing.Size(263, 558)
        Me.LeftTree.TabIndex = 1
        '
        'LeftNavPanel
        '
        Me.LeftNavPanel.Controls.Add(Me.LeftLastButton)
        Me.LeftNavPanel.Controls.Add(Me.LeftFirstButton)
        Me.LeftNavPanel.Controls.Add(Me.LeftNextButton)
        Me.LeftNavPanel.Controls.Add(Me.LeftPrevButton)
        Me.LeftNavPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LeftNavPanel.Location = New System.Drawing.Point(0, 558)
        Me.LeftNavPanel.Name = "mpnlTvLeft"
        Me.LeftNavPanel.Size = New System.Drawing.Size(263, 36)
        Me.LeftNavPanel.TabIndex = 0
        '
        'LeftLastButton
        '
        Me.LeftLastButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LeftLastButton.Location = New System.Drawing.Point(170, 8)
        Me.LeftLastButton.Name = "m_btnDelLeft"
        Me.LeftLastButton.Size = New System.Drawing.Size(30, 20)
        Me.LeftLastButton.TabIndex = 5
        Me.LeftLastButton.Tag = "10201070"
        Me.LeftLastButton.Text = ">|"
        Me.LeftLastButton.UseVisualStyleBackColor = True
        '
        'LeftFirstButton
        '
        Me.LeftFirstButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LeftFirstButton.Location = New System.Drawing.Point(62, 8)
        Me.LeftFirstButton.Name = "m_btnNextLeft"
        Me.LeftFirstButton.Size = New System.Drawing.Size(30, 20)
        Me.LeftFirstButton.TabIndex = 2
        Me.LeftFirstButton.Tag = ""
        Me.LeftFirstButton.Text = ">"
        Me.LeftFirstButton.UseVisualStyleBackColor = True
        '
        'LeftNextButton
        '
        Me.LeftNextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LeftNextButton.Location = New System.Drawing.Point(134, 8)
        Me.LeftNextButton.Name = "m_btnPrevLeft"
        Me.LeftNextButton.Size = New System.Drawing.Size(30, 20)
        Me.LeftNextButton.TabIndex = 4
        Me.LeftNextButton.Tag = "10201070"
        Me.LeftNextButton.Text = "<"
        Me.LeftNextButton.UseVisualStyleBackColor = True
        '
        'LeftPrevButton
        '
        Me.LeftPrevButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LeftPrevButton.Location = New System.Drawing.Point(98, 8)
        Me.LeftPrevButton.Name = "m_btnRootLeft"
        Me.LeftPrevButton.Size = New System.Drawing.Size(30, 20)
        Me.LeftPrevButton.TabIndex = 3
        Me.LeftPrevButton.Tag = "10201070"
        Me.LeftPrevButton.Text = "|<"
        Me.LeftPrevButton.UseVisualStyleBackColor = True
        '
        'InnerSplit
        '
        Me.InnerSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerSplit.Location = New System.Drawing.Point(0, 0)
        Me.InnerSplit.Name = "mSplitContainerTVs"
        '
        'InnerSplit.Panel1
        '
        Me.InnerSplit.Panel1.Controls.Add(Me.DiffTextControl)
        Me.InnerSplit.Panel1MinSize = 0
        '
        'InnerSplit.Panel2
        '
        Me.InnerSplit.Panel2.AutoScroll = True
        Me.InnerSplit.Panel2.Controls.Add(Me.RightTree)
        Me.InnerSplit.Panel2.Controls.Add(Me.RightNavPanel)
        Me.InnerSplit.Panel2MinSize = 0
        Me.InnerSplit.Size = New System.Drawing.Size(934, 594)
        Me.InnerSplit.SplitterDistance = 675
        Me.InnerSplit.SplitterWidth = 2
        Me.InnerSplit.TabIndex = 1
        '
        'DiffTextControl
        '
        Me.DiffTextControl.BackColor = System.Drawing.SystemColors.Control
        Me.DiffTextControl.ChangeWordWrap = True
        Me.DiffTextControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DiffTextControl.LineHeight = 0.0R
        Me.DiffTextControl.Location = New System.Drawing.Point(0, 0)
        Me.DiffTextControl.Name = "mTextDiffControl"
        Me.DiffTextControl.plainText = True
        Me.DiffTextControl.Size = New System.Drawing.Size(675, 594)
        Me.DiffTextControl.SyncScroll = True
        Me.DiffTextControl.TabIndex = 0
        Me.DiffTextControl.TextLeft = Nothing
        Me.DiffTextControl.TextPreview = False
        Me.DiffTextControl.TextRight = Nothing
        '
        'RightTree
        '
        Me.RightTree.AutoScroll = True
        Me.RightTree.AutoScrollMinSize = New System.Drawing.Size(0, 59)
        Me.RightTree.BackColor = System.Drawing.SystemColors.Control
        Me.RightTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightTree.ImageCheckBoxOff = CType(resources.GetObject("mTvRight.ImageCheckBoxOff"), System.Drawing.Image)
        Me.RightTree.ImageCheckBoxOn = CType(resources.GetObject("mTvRight.ImageCheckBoxOn"), System.Drawing.Image)
        Me.RightTree.ImageCollapse = CType(resources.GetObject("mTvRight.ImageCollapse"), System.Drawing.Image)
        Me.RightTree.ImageDefaultIcon = CType(resources.GetObject("mTvRight.ImageDefaultIcon"), System.Drawing.Image)
        Me.RightTree.ImageEmptyExpand = CType(resources.GetObject("mTvRight.ImageEmptyExpand"), System.Drawing.Image)
        Me.RightTree.ImageExpand = CType(resources.GetObject("mTvRight.ImageExpand"), System.Drawing.Image)
        Me.RightTree.IsEditMode = False
        Me.RightTree.Location = New System.Drawing.Point(0, 0)
        Me.RightTree.Name = "mTvRight"
        Me.RightTree.ShowExpandBoxes = True
        Me.RightTree.Size = New System.Drawing.Size(257, 558)
        Me.RightTree.TabIndex = 5
        '
        'RightNavPanel
        '
        Me.RightNavPanel.Controls.Add(Me.RightFirstButton)
        Me.RightNavPanel.Controls.Add(Me.RightLastButton)
        Me.RightNavPanel.Controls.Add(Me.RightNextButton)
        Me.RightNavPanel.Controls.Add(Me.RightPrevButton)
        Me.RightNavPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RightNavPanel.Location = New System.Drawing.Point(0, 558)
        Me.RightNavPanel.Name = "mpnlTvRight"
        Me.RightNavPanel.Size = New System.Drawing.Size(257, 36)
        Me.RightNavPanel.TabIndex = 4
        '
        'RightFirstButton
        '
        Me.RightFirstButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.RightFirstButton.Location = New System.Drawing.Point(59, 8)
        Me.RightFirstButton.Name = "m_btnNextRight"
        Me.RightFirstButton.Size = New System.Drawing.Size(30, 20)
        Me.RightFirstButton.TabIndex = 6
        Me.RightFirstButton.Tag = "10201070"
        Me.RightFirstButton.Text = ">"
        Me.RightFirstButton.UseVisualStyleBackColor = True
        '
        'RightLastButton
        '
        Me.RightLastButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.RightLastButton.Location = New System.Drawing.Point(167, 8)
        Me.RightLastButton.Name = "m_btnPrevRight"
        Me.RightLastButton.Size = New System.Drawing.Size(30, 20)
        Me.RightLastButton.TabIndex = 9
        Me.RightLastButton.Tag = "10201070"
        Me.RightLastButton.Text = ">|"
        Me.RightLastButton.UseVisualStyleBackColor = True
        '
        'RightNextButton
        '
        Me.RightNextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.RightNextButton.Location = New System.Drawing.Point(131, 8)
        Me.RightNextButton.Name = "m_btnRootRight"
        Me.RightNextButton.Size = New System.Drawing.Size(30, 20)
        Me.RightNextButton.TabIndex = 8
        Me.RightNextButton.Tag = "10201070"
        Me.RightNextButton.Text = "<"
        Me.RightNextButton.UseVisualStyleBackColor = True
        '
        'RightPrevButton
        '
        Me.RightPrevButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.RightPrevButton.Location = New System.Drawing.Point(95, 8)
        Me.RightPrevButton.Name = "m_btnDelRight"
        Me.RightPrevButton.Size = New System.Drawing.Size(30, 20)
        Me.RightPrevButton.TabIndex = 7
        Me.RightPrevButton.Tag = "10201070"
        Me.RightPrevButton.Text = "|<"
        Me.RightPrevButton.UseVisualStyleBackColor = True
        '
        'IconImages
        '
        Me.IconImages.ImageStream = CType(resources.GetObject("mIl.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImages.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImages.Images.SetKeyName(0, "leaf.PNG")
        Me.IconImages.Images.SetKeyName(1, "NotAvailable.Ico")
        Me.IconImages.Images.SetKeyName(2, "exclamation.Ico")
        Me.IconImages.Images.SetKeyName(3, "minus_small.Ico")
        Me.IconImages.Images.SetKeyName(4, "delete.Ico")
        Me.IconImages.Images.SetKeyName(5, "add.Ico")
        Me.IconImages.Images.SetKeyName(6, "accept.Ico")
        '
        'ctrlWorkSpace
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.OuterSplit)
        Me.Name = "ctrlWorkSpace"
        Me.Size = New System.Drawing.Size(1199, 594)
        Me.OuterSplit.Panel1.ResumeLayout(False)
        Me.OuterSplit.Panel2.ResumeLayout(False)
        CType(Me.OuterSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OuterSplit.ResumeLayout(False)
        Me.LeftNavPanel.ResumeLayout(False)
        Me.InnerSplit.Panel1.ResumeLayout(False)
        Me.InnerSplit.Panel2.ResumeLayout(False)
        CType(Me.InnerSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InnerSplit.ResumeLayout(False)
        Me.RightNavPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OuterSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents LeftNextButton As System.Windows.Forms.Button
    Friend WithEvents LeftPrevButton As System.Windows.Forms.Button
    Friend WithEvents IconImages As System.Windows.Forms.ImageList
    Friend WithEvents LeftLastButton As System.Windows.Forms.Button
    Friend WithEvents LeftFirstButton As System.Windows.Forms.Button
    Friend WithEvents LeftNavPanel As System.Windows.Forms.Panel
    Friend WithEvents InnerSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents RightNavPanel As System.Windows.Forms.Panel
    Friend WithEvents RightLastButton As System.Windows.Forms.Button
    Friend WithEvents RightNextButton As System.Windows.Forms.Button
    Friend WithEvents RightPrevButton As System.Windows.Forms.Button
    Friend WithEvents RightFirstButton As System.Windows.Forms.Button
    Friend WithEvents LeftTree As FastTree.FastTree
    Friend WithEvents RightTree As FastTree.FastTree
    Friend WithEvents DiffTextControl As PrileTix.Compare.Controls.TextDiffControl

End Class
