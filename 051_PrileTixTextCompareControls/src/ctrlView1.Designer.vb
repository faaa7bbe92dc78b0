<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlView1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlView1))
        Me.FontButton = New System.Windows.Forms.Button()
        Me.SelNodeForeColorBox = New System.Windows.Forms.TextBox()
        Me.SelNodeForeColorButton = New System.Windows.Forms.Button()
        Me.SelNodeBackColorBox = New System.Windows.Forms.TextBox()
        Me.SelNodeBackColorButton = New System.Windows.Forms.Button()
        Me.FontColorBox = New System.Windows.Forms.TextBox()
        Me.FontColorButton = New System.Windows.Forms.Button()
        Me.FontNameBox = New System.Windows.Forms.TextBox()
        Me.NavDiffCheckBox = New System.Windows.Forms.CheckBox()
        Me.DiffGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.ProtocolNoteLabel = New System.Windows.Forms.Label()
        Me.StatisticCheckBox = New System.Windows.Forms.CheckBox()
        Me.ProtocolRegionComboBox = New System.Windows.Forms.ComboBox()
        Me.ProtocolCheckBox = New System.Windows.Forms.CheckBox()
        Me.DiffItemsCheckBox = New System.Windows.Forms.CheckBox()
        Me.DiffTitleLabel = New System.Windows.Forms.Label()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.ColorPanel = New System.Windows.Forms.Panel()
        Me.FontPanel = New System.Windows.Forms.Panel()
        Me.TitlePanel = New System.Windows.Forms.Panel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        CType(Me.DiffGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.ColorPanel.SuspendLayout()
        Me.FontPanel.SuspendLayout()
        Me.TitlePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'FontButton
        '
        Me.FontButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FontButton.Location = New System.Drawing.Point(12, 16)
        Me.FontButton.Margin = New System.Windows.Forms.Padding(6)
        Me.FontButton.Name = "btnRemoveAllPriorities"
        Me.FontButton.Size = New System.Drawing.Size(220, 23)
        Me.FontButton.TabIndex = 57
        Me.FontButton.Text = "Sortierung Rückgängig machen"
        Me.FontButton.UseVisualStyleBackColor = True
        Me.SelNodeForeColorBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'SelNodeForeColorBox
        '
        Me.SelNodeForeColorBox.Location = New System.Drawing.Point(238, 64)
        Me.SelNodeForeColorBox.Name = "txbSelNodeBackColor"
        Me.SelNodeForeColorBox.ReadOnly = True
        Me.SelNodeForeColorBox.Size = New System.Drawing.Size(24, 20)
        Me.SelNodeForeColorBox.TabIndex = 61
        '
        'SelNodeForeColorButton
        '
        Me.SelNodeForeColorButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SelNodeForeColorButton.Location = New System.Drawing.Point(12, 64)
        Me.SelNodeForeColorButton.Name = "btnSelNodeBackColor"
        Me.SelNodeForeColorButton.Size = New System.Drawing.Size(220, 23)
        Me.SelNodeForeColorButton.TabIndex = 60
        Me.SelNodeForeColorButton.Text = "Hintergrundfarbe aktiver Eigenschaft"
        Me.SelNodeForeColorButton.UseVisualStyleBackColor = True
        Me.SelNodeBackColorBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'SelNodeBackColorBox
        '
        Me.SelNodeBackColorBox.Location = New System.Drawing.Point(238, 88)
        Me.SelNodeBackColorBox.Name = "txbSelNodeForeColor"
        Me.SelNodeBackColorBox.ReadOnly = True
        Me.SelNodeBackColorBox.Size = New System.Drawing.Size(24, 20)
        Me.SelNodeBackColorBox.TabIndex = 63
        '
        'SelNodeBackColorButton
        '
        Me.SelNodeBackColorButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SelNodeBackColorButton.Location = New System.Drawing.Point(12, 88)
        Me.SelNodeBackColorButton.Name = "btnSelNodeForeColor"
        Me.SelNodeBackColorButton.Size = New System.Drawing.Size(220, 23)
        Me.SelNodeBackColorButton.TabIndex = 62
        Me.SelNodeBackColorButton.Text = "Schriftfarbe aktiver Eigenschaft"
        Me.SelNodeBackColorButton.UseVisualStyleBackColor = True
        Me.FontColorBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'FontColorBox
        '
        Me.FontColorBox.Location = New System.Drawing.Point(238, 40)
        Me.FontColorBox.Name = "txbFontColor"
        Me.FontColorBox.ReadOnly = True
        Me.FontColorBox.Size = New System.Drawing.Size(24, 20)
        Me.FontColorBox.TabIndex = 59
        '
        'FontColorButton
        '
        Me.FontColorButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FontColorButton.Location = New System.Drawing.Point(12, 40)
        Me.FontColorButton.Name = "btnFontColor"
        Me.FontColorButton.Size = New System.Drawing.Size(220, 23)
        Me.FontColorButton.TabIndex = 58
        Me.FontColorButton.Text = "Schriftfarbe"
        Me.FontColorButton.UseVisualStyleBackColor = True
        Me.FontNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        '
        'FontNameBox
        '
        Me.FontNameBox.Location = New System.Drawing.Point(241, 21)
        Me.FontNameBox.Name = "txbFormat"
        Me.FontNameBox.ReadOnly = True
        Me.FontNameBox.Size = New System.Drawing.Size(127, 13)
        Me.FontNameBox.TabIndex = 56
        '
        'NavDiffCheckBox
        '
        Me.NavDiffCheckBox.AutoSize = True
        Me.NavDiffCheckBox.Location = New System.Drawing.Point(16, 205)
        Me.NavDiffCheckBox.Margin = New System.Windows.Forms.Padding(12)
        Me.NavDiffCheckBox.Name = "btnFont"
        Me.NavDiffCheckBox.Size = New System.Drawing.Size(272, 17)
        Me.NavDiffCheckBox.TabIndex = 55
        Me.NavDiffCheckBox.Text = "Schriftart für Navigationseinträge ändern"
        Me.NavDiffCheckBox.UseVisualStyleBackColor = True
        '
        'DiffGrid
        '
        Me.DiffGrid.AlternatingRows = True
        Me.DiffGrid.ExpandColor = System.Drawing.Color.White
        Me.DiffGrid.LinesPerRow = 2
        Me.DiffGrid.Location = New System.Drawing.Point(9, 15)
        Me.DiffGrid.Margin = New System.Windows.Forms.Padding(6)
        Me.DiffGrid.Name = "c1TrueDBGrid1"
        Me.DiffGrid.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.DiffGrid.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.DiffGrid.PreviewInfo.ZoomFactor = 75.0R
        Me.DiffGrid.PrintInfo.PageSettings = CType(resources.GetObject("c1TrueDBGrid1.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.DiffGrid.PropBag = resources.GetString("c1TrueDBGrid1.PropBag")
        Me.DiffGrid.Size = New System.Drawing.Size(368, 172)
        Me.DiffGrid.TabIndex = 54
        Me.DiffGrid.Text = "C1TrueDBGrid1"
        '
        'ProtocolNoteLabel
        '
        Me.ProtocolNoteLabel.BackColor = System.Drawing.Color.LightGray
        Me.ProtocolNoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProtocolNoteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProtocolNoteLabel.Location = New System.Drawing.Point(0, 244)
        Me.ProtocolNoteLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.ProtocolNoteLabel.Name = "Label3"
        Me.ProtocolNoteLabel.Size = New System.Drawing.Size(500, 24)
        Me.ProtocolNoteLabel.TabIndex = 53
        Me.ProtocolNoteLabel.Text = "Datenquellen unterstrichene Elemente"
        Me.ProtocolNoteLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatisticCheckBox
        '
        Me.StatisticCheckBox.AutoSize = True
        Me.StatisticCheckBox.Location = New System.Drawing.Point(16, 4)
        Me.StatisticCheckBox.Margin = New System.Windows.Forms.Padding(12)
        Me.StatisticCheckBox.Name = "chkShowProtocol"
        Me.StatisticCheckBox.Size = New System.Drawing.Size(112, 17)
        Me.StatisticCheckBox.TabIndex = 41
        Me.StatisticCheckBox.Text = "Protokoll anzeigen"
        Me.StatisticCheckBox.UseVisualStyleBackColor = True
        '
        'ProtocolRegionComboBox
        '
        Me.ProtocolRegionComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProtocolRegionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ProtocolRegionComboBox.FormattingEnabled = True
        Me.ProtocolRegionComboBox.Location = New System.Drawing.Point(108, 10)
        Me.ProtocolRegionComboBox.Margin = New System.Windows.Forms.Padding(12)
        Me.ProtocolRegionComboBox.Name = "cmbProtocolRegion"
        Me.ProtocolRegionComboBox.Size = New System.Drawing.Size(87, 21)
        Me.ProtocolRegionComboBox.TabIndex = 39
        Me.ProtocolRegionComboBox.Visible = False
        '
        'ProtocolCheckBox
        '
        Me.ProtocolCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProtocolCheckBox.AutoSize = True
        Me.ProtocolCheckBox.Location = New System.Drawing.Point(16, 12)
        Me.ProtocolCheckBox.Margin = New System.Windows.Forms.Padding(12)
        Me.ProtocolCheckBox.Name = "chkShowStatistic"
        Me.ProtocolCheckBox.Size = New System.Drawing.Size(85, 17)
        Me.ProtocolCheckBox.TabIndex = 38
        Me.ProtocolCheckBox.Text = "Anzeigetext:"
        Me.ProtocolCheckBox.UseVisualStyleBackColor = True
        '
        'DiffItemsCheckBox
        '
        Me.DiffItemsCheckBox.AutoSize = True
        Me.DiffItemsCheckBox.Enabled = False
        Me.DiffItemsCheckBox.Location = New System.Drawing.Point(16, 36)
        Me.DiffItemsCheckBox.Margin = New System.Windows.Forms.Padding(12)
        Me.DiffItemsCheckBox.Name = "chkNavDiffItems"
        Me.DiffItemsCheckBox.Size = New System.Drawing.Size(288, 17)
        Me.DiffItemsCheckBox.TabIndex = 40
        Me.DiffItemsCheckBox.Text = "syntaktisch identische Texte gleich gruppieren"
        Me.DiffItemsCheckBox.UseVisualStyleBackColor = True
        Me.DiffItemsCheckBox.Visible = False
        '
        'DiffTitleLabel
        '
        Me.DiffTitleLabel.BackColor = System.Drawing.Color.LightGray
        Me.DiffTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DiffTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DiffTitleLabel.Location = New System.Drawing.Point(0, 15)
        Me.DiffTitleLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.DiffTitleLabel.Name = "Label1"
        Me.DiffTitleLabel.Size = New System.Drawing.Size(500, 24)
        Me.DiffTitleLabel.TabIndex = 37
        Me.DiffTitleLabel.Text = "Anzeige Protokoll"
        Me.DiffTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoScroll = True
        Me.LayoutPanel.ColumnCount = 1
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Me.DiffTitleLabel, 0, 1)
        Me.LayoutPanel.Controls.Add(Me.OptionsPanel, 0, 2)
        Me.LayoutPanel.Controls.Add(Me.ProtocolNoteLabel, 0, 7)
        Me.LayoutPanel.Controls.Add(Me.ColorPanel, 0, 6)
        Me.LayoutPanel.Controls.Add(Me.FontPanel, 0, 8)
        Me.LayoutPanel.Controls.Add(Me.TitlePanel, 0, 4)
        Me.LayoutPanel.Controls.Add(Me.StatusLabel, 0, 5)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "grpMessageType"
        Me.LayoutPanel.RowCount = 8
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 321.0!))
        Me.LayoutPanel.Size = New System.Drawing.Size(500, 599)
        Me.LayoutPanel.TabIndex = 1
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.ProtocolCheckBox)
        Me.OptionsPanel.Controls.Add(Me.DiffItemsCheckBox)
        Me.OptionsPanel.Controls.Add(Me.ProtocolRegionComboBox)
        Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 39)
        Me.OptionsPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.OptionsPanel.Name = "ctrlPanel1"
        Me.OptionsPanel.Size = New System.Drawing.Size(500, 31)
        Me.OptionsPanel.TabIndex = 38
        '
        'ColorPanel
        '
        Me.ColorPanel.Controls.Add(Me.FontButton)
        Me.ColorPanel.Controls.Add(Me.FontNameBox)
        Me.ColorPanel.Controls.Add(Me.SelNodeForeColorBox)
        Me.ColorPanel.Controls.Add(Me.FontColorButton)
        Me.ColorPanel.Controls.Add(Me.SelNodeForeColorButton)
        Me.ColorPanel.Controls.Add(Me.FontColorBox)
        Me.ColorPanel.Controls.Add(Me.SelNodeBackColorBox)
        Me.ColorPanel.Controls.Add(Me.SelNodeBackColorButton)
        Me.ColorPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorPanel.Location = New System.Drawing.Point(0, 119)
        Me.ColorPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ColorPanel.Name = "ctrlPanel2"
        Me.ColorPanel.Size = New System.Drawing.Size(500, 125)
        Me.ColorPanel.TabIndex = 44
        '
        'FontPanel
        '
        Me.FontPanel.Controls.Add(Me.NavDiffCheckBox)
        Me.FontPanel.Controls.Add(Me.DiffGrid)
        Me.FontPanel.Location = New System.Drawing.Point(3, 271)
        Me.FontPanel.Name = "ctrlPanel3"
        Me.FontPanel.Size = New System.Drawing.Size(481, 234)
        Me.FontPanel.TabIndex = 45
        '
        'TitlePanel
        '
        Me.TitlePanel.Controls.Add(Me.StatisticCheckBox)
        Me.TitlePanel.Location = New System.Drawing.Point(0, 70)
        Me.TitlePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TitlePanel.Name = "Panel1"
        Me.TitlePanel.Size = New System.Drawing.Size(500, 24)
        Me.TitlePanel.TabIndex = 43
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoEllipsis = True
        Me.StatusLabel.BackColor = System.Drawing.Color.LightGray
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(0, 94)
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.StatusLabel.Name = "Label2"
        Me.StatusLabel.Size = New System.Drawing.Size(500, 25)
        Me.StatusLabel.TabIndex = 54
        Me.StatusLabel.Text = "Navigationsstruktur"
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ctrlView1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.LayoutPanel)
        Me.Name = "ctrlView1"
        Me.Size = New System.Drawing.Size(500, 599)
        CType(Me.DiffGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutPanel.ResumeLayout(False)
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ColorPanel.ResumeLayout(False)
        Me.ColorPanel.PerformLayout()
        Me.FontPanel.ResumeLayout(False)
        Me.FontPanel.PerformLayout()
        Me.TitlePanel.ResumeLayout(False)
        Me.TitlePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StatisticCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ProtocolRegionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ProtocolCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DiffItemsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DiffTitleLabel As System.Windows.Forms.Label
    Friend WithEvents ProtocolNoteLabel As System.Windows.Forms.Label
    Friend WithEvents DiffGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents NavDiffCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FontButton As System.Windows.Forms.Button
    Friend WithEvents SelNodeForeColorBox As System.Windows.Forms.TextBox
    Friend WithEvents SelNodeForeColorButton As System.Windows.Forms.Button
    Friend WithEvents SelNodeBackColorBox As System.Windows.Forms.TextBox
    Friend WithEvents SelNodeBackColorButton As System.Windows.Forms.Button
    Friend WithEvents FontColorBox As System.Windows.Forms.TextBox
    Friend WithEvents FontColorButton As System.Windows.Forms.Button
    Friend WithEvents FontNameBox As System.Windows.Forms.TextBox
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents TitlePanel As System.Windows.Forms.Panel
    Friend WithEvents ColorPanel As System.Windows.Forms.Panel
    Friend WithEvents FontPanel As System.Windows.Forms.Panel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
End Class
