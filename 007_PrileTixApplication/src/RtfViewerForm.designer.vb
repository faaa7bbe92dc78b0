<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class RtfViewerForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.BorderPanel = New System.Windows.Forms.Panel()
        Me.RtfTextBox = New System.Windows.Forms.RichTextBox()
        Me.BorderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(412, 443)
        Me.CloseButton.Name = "Button1"
        Me.CloseButton.Size = New System.Drawing.Size(87, 31)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "OK"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'BorderPanel
        '
        Me.BorderPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BorderPanel.Controls.Add(Me.RtfTextBox)
        Me.BorderPanel.Location = New System.Drawing.Point(12, 12)
        Me.BorderPanel.Name = "Panel1"
        Me.BorderPanel.Size = New System.Drawing.Size(487, 425)
        Me.BorderPanel.TabIndex = 3
        '
        'RtfTextBox
        '
        Me.RtfTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtfTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtfTextBox.Location = New System.Drawing.Point(0, 0)
        Me.RtfTextBox.Name = "txtDisplay"
        Me.RtfTextBox.Size = New System.Drawing.Size(485, 423)
        Me.RtfTextBox.TabIndex = 2
        Me.RtfTextBox.Text = String.Empty
        '
        'RtfViewerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(511, 486)
        Me.Controls.Add(Me.BorderPanel)
        Me.Controls.Add(Me.CloseButton)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowIcon = False
        Me.BorderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BorderPanel As System.Windows.Forms.Panel
    Friend WithEvents RtfTextBox As System.Windows.Forms.RichTextBox

End Class
