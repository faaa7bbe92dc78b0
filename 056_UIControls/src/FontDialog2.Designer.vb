<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FontDialog2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FontDialog2))
        Me.FontNameBox = New System.Windows.Forms.TextBox()
        Me.FontSizeBox = New System.Windows.Forms.TextBox()
        Me.FirstButton = New System.Windows.Forms.Button()
        Me.ForeColorButton = New System.Windows.Forms.Button()
        Me.BackColorButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FontNameBox
        '
        Me.FontNameBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontNameBox.Location = New System.Drawing.Point(1, 2)
        Me.FontNameBox.Name = "CurrentFont"
        Me.FontNameBox.ReadOnly = True
        Me.FontNameBox.Size = New System.Drawing.Size(124, 22)
        Me.FontNameBox.TabIndex = 0
        '
        'FontSizeBox
        '
        Me.FontSizeBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSizeBox.Location = New System.Drawing.Point(1, 24)
        Me.FontSizeBox.Name = "CurrentFontSize"
        Me.FontSizeBox.ReadOnly = True
        Me.FontSizeBox.Size = New System.Drawing.Size(49, 22)
        Me.FontSizeBox.TabIndex = 1
        '
        'FirstButton
        '
        Me.FirstButton.Image = CType(resources.GetObject("cmdFontSelection.Image"), System.Drawing.Image)
        Me.FirstButton.Location = New System.Drawing.Point(52, 23)
        Me.FirstButton.Name = "cmdFontSelection"
        Me.FirstButton.Size = New System.Drawing.Size(24, 24)
        Me.FirstButton.TabIndex = 2
        Me.FirstButton.UseVisualStyleBackColor = True
        '
        'ForeColorButton
        '
        Me.ForeColorButton.Image = CType(resources.GetObject("cmdTextBorderDialog.Image"), System.Drawing.Image)
        Me.ForeColorButton.Location = New System.Drawing.Point(77, 23)
        Me.ForeColorButton.Name = "cmdTextBorderDialog"
        Me.ForeColorButton.Size = New System.Drawing.Size(24, 24)
        Me.ForeColorButton.TabIndex = 3
        Me.ForeColorButton.UseVisualStyleBackColor = True
        '
        'BackColorButton
        '
        Me.BackColorButton.Image = CType(resources.GetObject("cmdTextFontColor.Image"), System.Drawing.Image)
        Me.BackColorButton.Location = New System.Drawing.Point(102, 23)
        Me.BackColorButton.Name = "cmdTextFontColor"
        Me.BackColorButton.Size = New System.Drawing.Size(24, 24)
        Me.BackColorButton.TabIndex = 4
        Me.BackColorButton.UseVisualStyleBackColor = True
        '
        'FontDialog2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BackColorButton)
        Me.Controls.Add(Me.ForeColorButton)
        Me.Controls.Add(Me.FirstButton)
        Me.Controls.Add(Me.FontSizeBox)
        Me.Controls.Add(Me.FontNameBox)
        Me.Name = "FontDialog2"
        Me.Size = New System.Drawing.Size(127, 49)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FontNameBox As System.Windows.Forms.TextBox
    Friend WithEvents FontSizeBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstButton As System.Windows.Forms.Button
    Friend WithEvents ForeColorButton As System.Windows.Forms.Button
    Friend WithEvents BackColorButton As System.Windows.Forms.Button

End Class
