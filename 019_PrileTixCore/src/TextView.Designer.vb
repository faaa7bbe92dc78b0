Option Compare Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.txtViewer = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'txtViewer
        '
        Me.txtViewer.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewer.Location = New System.Drawing.Point(0, 0)
        Me.txtViewer.Name = "txtViewer"
        Me.txtViewer.Size = New System.Drawing.Size(526, 316)
        Me.txtViewer.TabIndex = 0
        Me.txtViewer.Text = String.Empty
        '
        'TextView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 316)
        Me.Controls.Add(Me.txtViewer)
        Me.Name = "TextView"
        Me.Text = "TextView"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtViewer As System.Windows.Forms.RichTextBox
End Class
