<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlTemplates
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlTemplates))
        Me.lbl_Templates = New System.Windows.Forms.Label()
        Me.templateList = New System.Windows.Forms.ComboBox()
        Me.btnSaveTemplate = New System.Windows.Forms.Button()
        Me.btnSaveTemplateAs = New System.Windows.Forms.Button()
        Me.optDiffMethod = New WinForms.Binding.OptionGroup()
        Me.optDiffCall = New System.Windows.Forms.RadioButton()
        Me.optDiffLcs = New System.Windows.Forms.RadioButton()
        Me.optDiffMyers = New System.Windows.Forms.RadioButton()
        Me.optWeighting = New WinForms.Binding.OptionGroup()
        Me.optWtFieldThreshold = New System.Windows.Forms.RadioButton()
        Me.optWtNone = New System.Windows.Forms.RadioButton()
        Me.optWtFields = New System.Windows.Forms.RadioButton()
        Me.optWtTextLength = New System.Windows.Forms.RadioButton()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.optWtAverage = New System.Windows.Forms.RadioButton()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.chkLogVariability = New System.Windows.Forms.CheckBox()
        Me.chkLcsOptimizationTextLength = New System.Windows.Forms.CheckBox()
        Me.chkSimilarText = New System.Windows.Forms.CheckBox()
        Me.chkOptimizationTextLength = New System.Windows.Forms.CheckBox()
        Me.chkOptimizationNone = New System.Windows.Forms.CheckBox()
        Me.chkOptimizationVariability = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.C1TrueDBGrid1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkAutoconvertUnits = New System.Windows.Forms.CheckBox()
        Me.ctrlReplaceUnit1 = New PrileTix.Compare.Controls.ctrlReplaceUnit()
        Me.optDiffMethod.SuspendLayout()
        Me.optWeighting.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.C1TrueDBGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl_Templates
        '
        Me.lbl_Templates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_Templates.BackColor = System.Drawing.Color.LightGray
        Me.lbl_Templates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Templates.Location = New System.Drawing.Point(0, 24)
        Me.lbl_Templates.Name = "lbl_Templates"
        Me.lbl_Templates.Size = New System.Drawing.Size(500, 24)
        Me.lbl_Templates.TabIndex = 12
        Me.lbl_Templates.Text = "Label13"
        Me.lbl_Templates.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'templateList
        '
        Me.templateList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.templateList.FormattingEnabled = True
        Me.templateList.Location = New System.Drawing.Point(42, 72)
        Me.templateList.Margin = New System.Windows.Forms.Padding(24)
        Me.templateList.MaxDropDownItems = 20
        Me.templateList.Name = "templateList"
        Me.templateList.Size = New System.Drawing.Size(168, 21)
        Me.templateList.TabIndex = 13
        '
        'btnSaveTemplate
        '
        Me.btnSaveTemplate.Location = New System.Drawing.Point(324, 70)
        Me.btnSaveTemplate.Margin = New System.Windows.Forms.Padding(24)
        Me.btnSaveTemplate.Name = "btnSaveTemplate"
        Me.btnSaveTemplate.Size = New System.Drawing.Size(60, 23)
        Me.btnSaveTemplate.TabIndex = 14
        Me.btnSaveTemplate.Text = "Save"
        Me.btnSaveTemplate.UseVisualStyleBackColor = True
        '
        'btnSaveTemplateAs
        '
        Me.btnSaveTemplateAs.Location = New System.Drawing.Point(411, 70)
        Me.btnSaveTemplateAs.Margin = New System.Windows.Forms.Padding(24)
        Me.btnSaveTemplateAs.Name = "btnSaveTemplateAs"
        Me.btnSaveTemplateAs.Size = New System.Drawing.Size(60, 23)
        Me.btnSaveTemplateAs.TabIndex = 15
        Me.btnSaveTemplateAs.Text = "Save as"
        Me.btnSaveTemplateAs.UseVisualStyleBackColor = True
        '
        'optDiffMethod
        '
        Me.optDiffMethod.Controls.Add(Me.optDiffCall)
        Me.optDiffMethod.Controls.Add(Me.optDiffLcs)
        Me.optDiffMethod.Controls.Add(Me.optDiffMyers)
        Me.optDiffMethod.Location = New System.Drawing.Point(29, 113)
        Me.optDiffMethod.Margin = New System.Windows.Forms.Padding(12)
        Me.optDiffMethod.Name = "optDiffMethod"
        Me.optDiffMethod.NullValue = 0
        Me.optDiffMethod.Size = New System.Drawing.Size(195, 112)
        Me.optDiffMethod.TabIndex = 16
        Me.optDiffMethod.TabStop = False
        Me.optDiffMethod.Text = "Compare method"
        Me.optDiffMethod.Value = 0
        '
        'optDiffCall
        '
        Me.optDiffCall.AutoSize = True
        Me.optDiffCall.Location = New System.Drawing.Point(16, 72)
        Me.optDiffCall.Name = "optDiffCall"
        Me.optDiffCall.Size = New System.Drawing.Size(81, 17)
        Me.optDiffCall.TabIndex = 8
        Me.optDiffCall.TabStop = True
        Me.optDiffCall.Text = "Word Call"
        Me.optDiffCall.UseVisualStyleBackColor = True
        '
        'optDiffLcs
        '
        Me.optDiffLcs.AutoSize = True
        Me.optDiffLcs.Location = New System.Drawing.Point(16, 48)
        Me.optDiffLcs.Name = "optDiffLcs"
        Me.optDiffLcs.Size = New System.Drawing.Size(75, 17)
        Me.optDiffLcs.TabIndex = 7
        Me.optDiffLcs.TabStop = True
        Me.optDiffLcs.Text = "LCS 1kon"
        Me.optDiffLcs.UseVisualStyleBackColor = True
        '
        'optDiffMyers
        '
        Me.optDiffMyers.AutoSize = True
        Me.optDiffMyers.Location = New System.Drawing.Point(16, 24)
        Me.optDiffMyers.Name = "optDiffMyers"
        Me.optDiffMyers.Size = New System.Drawing.Size(91, 17)
        Me.optDiffMyers.TabIndex = 6
        Me.optDiffMyers.TabStop = True
        Me.optDiffMyers.Text = "MYER'S Diff"
        Me.optDiffMyers.UseVisualStyleBackColor = True
        '
        'optWeighting
        '
        Me.optWeighting.Controls.Add(Me.optWtFieldThreshold)
        Me.optWeighting.Controls.Add(Me.optWtNone)
        Me.optWeighting.Controls.Add(Me.optWtFields)
        Me.optWeighting.Controls.Add(Me.optWtTextLength)
        Me.optWeighting.Controls.Add(Me.GroupBox7)
        Me.optWeighting.Controls.Add(Me.optWtAverage)
        Me.optWeighting.ForeColor = System.Drawing.Color.Black
        Me.optWeighting.Location = New System.Drawing.Point(263, 113)
        Me.optWeighting.Margin = New System.Windows.Forms.Padding(12)
        Me.optWeighting.Name = "optWeighting"
        Me.optWeighting.NullValue = 0
        Me.optWeighting.Size = New System.Drawing.Size(209, 112)
        Me.optWeighting.TabIndex = 17
        Me.optWeighting.TabStop = False
        Me.optWeighting.Text = "Weighting"
        Me.optWeighting.Value = 0
        '
        'optWtFieldThreshold
        '
        Me.optWtFieldThreshold.AutoSize = True
        Me.optWtFieldThreshold.ForeColor = System.Drawing.Color.Black
        Me.optWtFieldThreshold.Location = New System.Drawing.Point(16, 87)
        Me.optWtFieldThreshold.Name = "optWtFieldThreshold"
        Me.optWtFieldThreshold.Size = New System.Drawing.Size(62, 17)
        Me.optWtFieldThreshold.TabIndex = 14
        Me.optWtFieldThreshold.TabStop = True
        Me.optWtFieldThreshold.Text = "Schwelle"
        Me.optWtFieldThreshold.UseVisualStyleBackColor = True
        '
        'optWtNone
        '
        Me.optWtNone.AutoSize = True
        Me.optWtNone.ForeColor = System.Drawing.Color.Black
        Me.optWtNone.Location = New System.Drawing.Point(16, 70)
        Me.optWtNone.Name = "optWtNone"
        Me.optWtNone.Size = New System.Drawing.Size(40, 17)
        Me.optWtNone.TabIndex = 13
        Me.optWtNone.TabStop = True
        Me.optWtNone.Text = "Keine"
        Me.optWtNone.UseVisualStyleBackColor = True
        '
        'optWtFields
        '
        Me.optWtFields.AutoSize = True
        Me.optWtFields.ForeColor = System.Drawing.Color.Black
        Me.optWtFields.Location = New System.Drawing.Point(16, 19)
        Me.optWtFields.Name = "optWtFields"
        Me.optWtFields.Size = New System.Drawing.Size(72, 17)
        Me.optWtFields.TabIndex = 10
        Me.optWtFields.TabStop = True
        Me.optWtFields.Text = "Feldweise"
        Me.optWtFields.UseVisualStyleBackColor = True
        '
        'optWtTextLength
        '
        Me.optWtTextLength.AutoSize = True
        Me.optWtTextLength.ForeColor = System.Drawing.Color.Black
        Me.optWtTextLength.Location = New System.Drawing.Point(16, 36)
        Me.optWtTextLength.Name = "optWtTextLength"
        Me.optWtTextLength.Size = New System.Drawing.Size(113, 17)
        Me.optWtTextLength.TabIndex = 11
        Me.optWtTextLength.TabStop = True
        Me.optWtTextLength.Text = "In Textlänge(en)"
        Me.optWtTextLength.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Location = New System.Drawing.Point(135, 70)
        Me.GroupBox7.Margin = New System.Windows.Forms.Padding(12)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(73, 41)
        Me.GroupBox7.TabIndex = 19
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Durchschn"
        Me.GroupBox7.Visible = False
        '
        'optWtAverage
        '
        Me.optWtAverage.AutoSize = True
        Me.optWtAverage.ForeColor = System.Drawing.Color.Black
        Me.optWtAverage.Location = New System.Drawing.Point(16, 53)
        Me.optWtAverage.Name = "optWtAverage"
        Me.optWtAverage.Size = New System.Drawing.Size(82, 17)
        Me.optWtAverage.TabIndex = 12
        Me.optWtAverage.TabStop = True
        Me.optWtAverage.Text = "Average Value"
        Me.optWtAverage.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.chkLogVariability)
        Me.GroupBox8.Controls.Add(Me.chkLcsOptimizationTextLength)
        Me.GroupBox8.Controls.Add(Me.chkSimilarText)
        Me.GroupBox8.Controls.Add(Me.chkOptimizationTextLength)
        Me.GroupBox8.Controls.Add(Me.chkOptimizationNone)
        Me.GroupBox8.Controls.Add(Me.chkOptimizationVariability)
        Me.GroupBox8.Controls.Add(Me.CheckBox1)
        Me.GroupBox8.Location = New System.Drawing.Point(29, 249)
        Me.GroupBox8.Margin = New System.Windows.Forms.Padding(12)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(443, 112)
        Me.GroupBox8.TabIndex = 18
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Erweiterte Optionen"
        '
        'chkLogVariability
        '
        Me.chkLogVariability.AutoSize = True
        Me.chkLogVariability.Location = New System.Drawing.Point(16, 72)
        Me.chkLogVariability.Name = "chkLogVariability"
        Me.chkLogVariability.Size = New System.Drawing.Size(71, 17)
        Me.chkLogVariability.TabIndex = 22
        Me.chkLogVariability.Text = "LCS Log"
        Me.chkLogVariability.UseVisualStyleBackColor = True
        '
        'chkLcsOptimizationTextLength
        '
        Me.chkLcsOptimizationTextLength.AutoSize = True
        Me.chkLcsOptimizationTextLength.Location = New System.Drawing.Point(16, 24)
        Me.chkLcsOptimizationTextLength.Name = "chkLcsOptimizationTextLength"
        Me.chkLcsOptimizationTextLength.Size = New System.Drawing.Size(76, 17)
        Me.chkLcsOptimizationTextLength.TabIndex = 20
        Me.chkLcsOptimizationTextLength.Text = "LcsLength"
        Me.chkLcsOptimizationTextLength.UseVisualStyleBackColor = True
        '
        'chkSimilarText
        '
        Me.chkSimilarText.AutoSize = True
        Me.chkSimilarText.Location = New System.Drawing.Point(16, 48)
        Me.chkSimilarText.Name = "chkSimilarText"
        Me.chkSimilarText.Size = New System.Drawing.Size(70, 17)
        Me.chkSimilarText.TabIndex = 21
        Me.chkSimilarText.Text = "LevTS+M"
        Me.chkSimilarText.UseVisualStyleBackColor = True
        '
        'chkOptimizationTextLength
        '
        Me.chkOptimizationTextLength.AutoSize = True
        Me.chkOptimizationTextLength.Location = New System.Drawing.Point(249, 72)
        Me.chkOptimizationTextLength.Name = "chkOptimizationTextLength"
        Me.chkOptimizationTextLength.Size = New System.Drawing.Size(129, 17)
        Me.chkOptimizationTextLength.TabIndex = 16
        Me.chkOptimizationTextLength.Text = "Länge der Textlänge"
        Me.chkOptimizationTextLength.UseVisualStyleBackColor = True
        '
        'chkOptimizationNone
        '
        Me.chkOptimizationNone.AutoSize = True
        Me.chkOptimizationNone.Location = New System.Drawing.Point(249, 48)
        Me.chkOptimizationNone.Name = "chkOptimizationNone"
        Me.chkOptimizationNone.Size = New System.Drawing.Size(188, 17)
        Me.chkOptimizationNone.TabIndex = 17
        Me.chkOptimizationNone.Text = "keine / nur volle Übereinstimmung"
        Me.chkOptimizationNone.UseVisualStyleBackColor = True
        '
        'chkOptimizationVariability
        '
        Me.chkOptimizationVariability.AutoSize = True
        Me.chkOptimizationVariability.Location = New System.Drawing.Point(249, 24)
        Me.chkOptimizationVariability.Name = "chkOptimizationVariability"
        Me.chkOptimizationVariability.Size = New System.Drawing.Size(191, 17)
        Me.chkOptimizationVariability.TabIndex = 18
        Me.chkOptimizationVariability.Text = "Unbestimmtheit des Textvergleiches"
        Me.chkOptimizationVariability.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(126, 89)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(51, 17)
        Me.CheckBox1.TabIndex = 4
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Visible = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.LightGray
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 385)
        Me.Label2.Margin = New System.Windows.Forms.Padding(12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(500, 24)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Template value threshold"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.LightGray
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 640)
        Me.Label3.Margin = New System.Windows.Forms.Padding(12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(500, 24)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Unit replacements"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel4
        '
        Me.Panel4.AutoScroll = True
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.C1TrueDBGrid1)
        Me.Panel4.Controls.Add(Me.Panel1)
        Me.Panel4.Location = New System.Drawing.Point(29, 679)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(443, 189)
        Me.Panel4.TabIndex = 33
        '
        'C1TrueDBGrid1
        '
        Me.C1TrueDBGrid1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.C1TrueDBGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1TrueDBGrid1.Images.Add(CType(resources.GetObject("C1TrueDBGrid1.Images"), System.Drawing.Image))
        Me.C1TrueDBGrid1.Location = New System.Drawing.Point(0, 25)
        Me.C1TrueDBGrid1.Margin = New System.Windows.Forms.Padding(12)
        Me.C1TrueDBGrid1.Name = "C1TrueDBGrid1"
        '
        '
        '
        Me.C1TrueDBGrid1.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.C1TrueDBGrid1.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.C1TrueDBGrid1.PreviewInfo.ZoomFactor = 75.0R
        Me.C1TrueDBGrid1.PrintInfo.PageSettings = CType(resources.GetObject("C1TrueDBGrid1.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.C1TrueDBGrid1.PropBag = resources.GetString("C1TrueDBGrid1.PropBag")
        Me.C1TrueDBGrid1.Size = New System.Drawing.Size(441, 162)
        Me.C1TrueDBGrid1.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkAutoconvertUnits)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(441, 25)
        Me.Panel1.TabIndex = 0
        '
        'chkAutoconvertUnits
        '
        Me.chkAutoconvertUnits.Location = New System.Drawing.Point(248, 3)
        Me.chkAutoconvertUnits.Name = "chkAutoconvertUnits"
        Me.chkAutoconvertUnits.Size = New System.Drawing.Size(149, 17)
        Me.chkAutoconvertUnits.TabIndex = 1
        Me.chkAutoconvertUnits.Text = "Einheit automatisch wechseln"
        Me.chkAutoconvertUnits.UseVisualStyleBackColor = True
        '
        'ctrlReplaceUnit1
        '
        Me.ctrlReplaceUnit1.BackColor = System.Drawing.SystemColors.Control
        Me.ctrlReplaceUnit1.GridBackColor = System.Drawing.Color.White
        Me.ctrlReplaceUnit1.Location = New System.Drawing.Point(29, 424)
        Me.ctrlReplaceUnit1.Name = "ctrlReplaceUnit1"
        Me.ctrlReplaceUnit1.Plugin = Nothing
        Me.ctrlReplaceUnit1.Settings = Nothing
        Me.ctrlReplaceUnit1.Size = New System.Drawing.Size(443, 201)
        Me.ctrlReplaceUnit1.TabIndex = 21
        '
        'ctrlTemplates
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = True
        Me.Controls.Add(Me.ctrlReplaceUnit1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.optWeighting)
        Me.Controls.Add(Me.optDiffMethod)
        Me.Controls.Add(Me.btnSaveTemplateAs)
        Me.Controls.Add(Me.btnSaveTemplate)
        Me.Controls.Add(Me.templateList)
        Me.Controls.Add(Me.lbl_Templates)
        Me.Name = "ctrlTemplates"
        Me.Size = New System.Drawing.Size(500, 886)
        Me.optDiffMethod.ResumeLayout(False)
        Me.optDiffMethod.PerformLayout()
        Me.optWeighting.ResumeLayout(False)
        Me.optWeighting.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        CType(Me.C1TrueDBGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl_Templates As System.Windows.Forms.Label
    Friend WithEvents templateList As System.Windows.Forms.ComboBox
    Friend WithEvents btnSaveTemplate As System.Windows.Forms.Button
    Friend WithEvents btnSaveTemplateAs As System.Windows.Forms.Button
    Friend WithEvents optDiffMethod As WinForms.Binding.OptionGroup
    Friend WithEvents optDiffCall As System.Windows.Forms.RadioButton
    Friend WithEvents optDiffLcs As System.Windows.Forms.RadioButton
    Friend WithEvents optDiffMyers As System.Windows.Forms.RadioButton
    Friend WithEvents optWeighting As WinForms.Binding.OptionGroup
    Friend WithEvents optWtFieldThreshold As System.Windows.Forms.RadioButton
    Friend WithEvents optWtNone As System.Windows.Forms.RadioButton
    Friend WithEvents optWtFields As System.Windows.Forms.RadioButton
    Friend WithEvents optWtTextLength As System.Windows.Forms.RadioButton
    Friend WithEvents optWtAverage As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents chkOptimizationTextLength As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptimizationNone As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptimizationVariability As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents chkLcsOptimizationTextLength As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogVariability As System.Windows.Forms.CheckBox
    Friend WithEvents chkSimilarText As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ctrlReplaceUnit1 As PrileTix.Compare.Controls.ctrlReplaceUnit
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents C1TrueDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkAutoconvertUnits As System.Windows.Forms.CheckBox

End Class
