<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActionBarControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActionBarControl))
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.C1SuperTooltip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.ElementHostSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.C1TopicBar = New C1.Win.C1Command.C1TopicBar()
        Me.ElementHostPanel = New System.Windows.Forms.Panel()
        Me.flpnButtonBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnCancel = New C1.Win.C1Input.C1Button()
        Me.btnOK = New C1.Win.C1Input.C1Button()
        Me.btnApply = New C1.Win.C1Input.C1Button()
        Me.btnPrintData = New C1.Win.C1Input.C1Button()
        Me.btnEdit = New C1.Win.C1Input.C1Button()
        Me.btnDelete = New C1.Win.C1Input.C1Button()
        CType(Me.ElementHostSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ElementHostSplitContainer.Panel1.SuspendLayout()
        Me.ElementHostSplitContainer.Panel2.SuspendLayout()
        Me.ElementHostSplitContainer.SuspendLayout()
        CType(Me.C1TopicBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpnButtonBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "topicbarlink.gif")
        Me.ImageList.Images.SetKeyName(1, "topicbarlinkSelected.gif")
        '
        'ToolTip
        '
        Me.ToolTip.ToolTipTitle = "Hilfe"
        '
        'C1SuperTooltip
        '
        Me.C1SuperTooltip.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        '
        'ElementHostSplitContainer
        '
        Me.ElementHostSplitContainer.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ElementHostSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ElementHostSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHostSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ElementHostSplitContainer.Name = "ElementHostSplitContainer"
        '
        'ElementHostSplitContainer.Panel1
        '
        Me.ElementHostSplitContainer.Panel1.Controls.Add(Me.C1TopicBar)
        '
        'ElementHostSplitContainer.Panel2
        '
        Me.ElementHostSplitContainer.Panel2.Controls.Add(Me.ElementHostPanel)
        Me.ElementHostSplitContainer.Panel2.Controls.Add(Me.flpnButtonBar)
        Me.ElementHostSplitContainer.Size = New System.Drawing.Size(877, 505)
        Me.ElementHostSplitContainer.SplitterDistance = 159
        Me.ElementHostSplitContainer.SplitterWidth = 3
        Me.ElementHostSplitContainer.TabIndex = 10
        '
        'C1TopicBar
        '
        Me.C1TopicBar.Animation = C1.Win.C1Command.C1AnimationEnum.None
        Me.C1TopicBar.AutoScrollMinSize = New System.Drawing.Size(0, 15)
        Me.C1TopicBar.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.C1TopicBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1TopicBar.ImageList = Me.ImageList
        Me.C1TopicBar.Location = New System.Drawing.Point(0, 0)
        Me.C1TopicBar.Name = "C1TopicBar"
        Me.C1TopicBar.Padding = New System.Windows.Forms.Padding(5, 5, 5, 10)
        Me.C1TopicBar.PageOffset = 10
        Me.C1TopicBar.Size = New System.Drawing.Size(157, 503)
        Me.C1TopicBar.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.C1TopicBar.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2007Black
        '
        'ElementHostPanel
        '
        Me.ElementHostPanel.AutoScroll = True
        Me.ElementHostPanel.BackColor = System.Drawing.SystemColors.Window
        Me.ElementHostPanel.Location = New System.Drawing.Point(24, 50)
        Me.ElementHostPanel.Name = "ElementHostPanel"
        Me.ElementHostPanel.Size = New System.Drawing.Size(164, 68)
        Me.ElementHostPanel.TabIndex = 10
        '
        'flpnButtonBar
        '
        Me.flpnButtonBar.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.flpnButtonBar.Controls.Add(Me.btnCancel)
        Me.flpnButtonBar.Controls.Add(Me.btnOK)
        Me.flpnButtonBar.Controls.Add(Me.btnApply)
        Me.flpnButtonBar.Controls.Add(Me.btnPrintData)
        Me.flpnButtonBar.Controls.Add(Me.btnEdit)
        Me.flpnButtonBar.Controls.Add(Me.btnDelete)
        Me.flpnButtonBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.flpnButtonBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpnButtonBar.Location = New System.Drawing.Point(0, 460)
        Me.flpnButtonBar.Name = "flpnButtonBar"
        Me.flpnButtonBar.Size = New System.Drawing.Size(713, 43)
        Me.flpnButtonBar.TabIndex = 9
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(609, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(101, 35)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.TabStop = False
        Me.btnCancel.Text = "Abbrechen"
        Me.ToolTip.SetToolTip(Me.btnCancel, "Schließt das Bearbeitungsformular ohne zu Speichern")
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        Me.btnCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(502, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(101, 35)
        Me.btnOK.TabIndex = 6
        Me.btnOK.TabStop = False
        Me.btnOK.Text = "Speichern"
        Me.btnOK.UseVisualStyleBackColor = True
        Me.btnOK.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        Me.btnOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        '
        'btnApply
        '
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.Location = New System.Drawing.Point(395, 3)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(101, 35)
        Me.btnApply.TabIndex = 2
        Me.btnApply.TabStop = False
        Me.btnApply.Text = "Speichern und Neu"
        Me.btnApply.UseVisualStyleBackColor = True
        Me.btnApply.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        Me.btnApply.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        '
        'btnPrintData
        '
        Me.btnPrintData.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrintData.Location = New System.Drawing.Point(288, 3)
        Me.btnPrintData.Name = "btnPrintData"
        Me.btnPrintData.Size = New System.Drawing.Size(101, 35)
        Me.btnPrintData.TabIndex = 1
        Me.btnPrintData.TabStop = False
        Me.btnPrintData.Text = "Drucken"
        Me.btnPrintData.UseVisualStyleBackColor = True
        Me.btnPrintData.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        Me.btnPrintData.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        '
        'btnEdit
        '
        Me.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEdit.Location = New System.Drawing.Point(181, 3)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(101, 35)
        Me.btnEdit.TabIndex = 3
        Me.btnEdit.TabStop = False
        Me.btnEdit.Text = "Editieren"
        Me.btnEdit.UseVisualStyleBackColor = True
        Me.btnEdit.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        Me.btnEdit.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        '
        'btnDelete
        '
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(74, 3)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(101, 35)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Löschen"
        Me.btnDelete.UseVisualStyleBackColor = True
        Me.btnDelete.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        Me.btnDelete.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Black
        '
        'ActionBarControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.ElementHostSplitContainer)
        Me.Name = "ElementHostContainer"
        Me.Size = New System.Drawing.Size(877, 505)
        Me.ElementHostSplitContainer.Panel1.ResumeLayout(False)
        Me.ElementHostSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.ElementHostSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ElementHostSplitContainer.ResumeLayout(False)
        CType(Me.C1TopicBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpnButtonBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents C1SuperTooltip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Friend WithEvents ImageList As ImageList
    Friend WithEvents ElementHostSplitContainer As SplitContainer
    Friend WithEvents C1TopicBar As C1.Win.C1Command.C1TopicBar
    Friend WithEvents ElementHostPanel As Panel
    Friend WithEvents flpnButtonBar As FlowLayoutPanel
    Friend WithEvents btnCancel As C1.Win.C1Input.C1Button
    Friend WithEvents btnOK As C1.Win.C1Input.C1Button
    Friend WithEvents btnApply As C1.Win.C1Input.C1Button
    Friend WithEvents btnPrintData As C1.Win.C1Input.C1Button
    Friend WithEvents btnEdit As C1.Win.C1Input.C1Button
    Friend WithEvents btnDelete As C1.Win.C1Input.C1Button
End Class
