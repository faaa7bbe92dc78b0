<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextViewerForm
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.ContentBox = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'ContentBox
        '
        Me.ContentBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ContentBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentBox.Location = New System.Drawing.Point(0, 0)
        Me.ContentBox.Name = "RichTextBox1"
        Me.ContentBox.Size = New System.Drawing.Size(526, 316)
        Me.ContentBox.TabIndex = 0
        Me.ContentBox.Text = ""
        '
        'TextViewerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 316)
        Me.Controls.Add(Me.ContentBox)
        Me.Name = "frmErrReport"
        Me.Text = "frmErrReport"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContentBox As System.Windows.Forms.RichTextBox
End Class
