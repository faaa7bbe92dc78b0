<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FontDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FontDialog))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.FontNameBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FontSizeBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FirstButton = New System.Windows.Forms.ToolStripButton()
        Me.ForeColorButton = New System.Windows.Forms.ToolStripButton()
        Me.BackColorButton = New System.Windows.Forms.ToolStripButton()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.BackColor = System.Drawing.SystemColors.Control
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FontNameBox, Me.FontSizeBox, Me.FirstButton, Me.ForeColorButton, Me.BackColorButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MainToolStrip.Size = New System.Drawing.Size(281, 25)
        Me.MainToolStrip.TabIndex = 0
        '
        'FontNameBox
        '
        Me.FontNameBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontNameBox.Name = "CurrentFont"
        Me.FontNameBox.ReadOnly = True
        Me.FontNameBox.Size = New System.Drawing.Size(150, 25)
        Me.FontNameBox.Text = "Font"
        '
        'FontSizeBox
        '
        Me.FontSizeBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSizeBox.Name = "CurrentFontSize"
        Me.FontSizeBox.ReadOnly = True
        Me.FontSizeBox.Size = New System.Drawing.Size(50, 25)
        Me.FontSizeBox.Text = "12"
        Me.FontSizeBox.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FirstButton
        '
        Me.FirstButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FirstButton.Image = CType(resources.GetObject("cmdFontSelection.Image"), System.Drawing.Image)
        Me.FirstButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FirstButton.Name = "cmdFontSelection"
        Me.FirstButton.Size = New System.Drawing.Size(23, 22)
        Me.FirstButton.Text = "ToolStripButton1"
        '
        'ForeColorButton
        '
        Me.ForeColorButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ForeColorButton.Image = CType(resources.GetObject("cmdTextBorderDialog.Image"), System.Drawing.Image)
        Me.ForeColorButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ForeColorButton.Name = "cmdTextBorderDialog"
        Me.ForeColorButton.Size = New System.Drawing.Size(23, 22)
        Me.ForeColorButton.Text = "ToolStripButton1"
        '
        'BackColorButton
        '
        Me.BackColorButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BackColorButton.Image = CType(resources.GetObject("cmdTextFontColor.Image"), System.Drawing.Image)
        Me.BackColorButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BackColorButton.Name = "cmdTextFontColor"
        Me.BackColorButton.Size = New System.Drawing.Size(23, 20)
        Me.BackColorButton.Text = "ToolStripButton1"
        '
        'FontDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainToolStrip)
        Me.Name = "FontDialog"
        Me.Size = New System.Drawing.Size(281, 54)
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents FontNameBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FontSizeBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FirstButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForeColorButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents BackColorButton As System.Windows.Forms.ToolStripButton

End Class
