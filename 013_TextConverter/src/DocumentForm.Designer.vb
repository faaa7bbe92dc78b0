<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocumentForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainTabs As TabControl
    Friend WithEvents FirstTab As TabPage
    Friend WithEvents NotesBox As RichTextBox
    Friend WithEvents SecondTab As TabPage


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub Initialize()
        Me.MainTabs = New TabControl 
        Me.FirstTab = New TabPage
        Me.NotesBox = New RichTextBox
        Me.SecondTab = New TabPage
        Me.MainTabs.SuspendLayout
        Me.FirstTab.SuspendLayout
        Me.SuspendLayout
        '
        'MainTabs
        '
        Me.MainTabs.Controls.Add(Me.FirstTab)
        Me.MainTabs.Controls.Add(Me.SecondTab)
        Me.MainTabs.Dock = DockStyle.Fill
        Me.MainTabs.Location = New Global.System.Drawing.Point(0, 0)
        Me.MainTabs.Name = "TabPageText"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New Global.System.Drawing.Size(564, 327)
        Me.MainTabs.TabIndex = 3
        '
        'FirstTab
        '
        Me.FirstTab.Controls.Add(Me.NotesBox)
        Me.FirstTab.Location = New Global.System.Drawing.Point(4, 22)
        Me.FirstTab.Name = "TabPage1"
        Me.FirstTab.Padding = New Global.System.Windows.Forms.Padding(3)
        Me.FirstTab.Size = New Global.System.Drawing.Size(556, 301)
        Me.FirstTab.TabIndex = 0
        Me.FirstTab.Text = "RichText"
        Me.FirstTab.UseVisualStyleBackColor = True
        '
        'NotesBox
        '
        Me.NotesBox.Dock = DockStyle.Fill
        Me.NotesBox.Location = New Global.System.Drawing.Point(3, 3)
        Me.NotesBox.Name = "RichTextBox1"
        Me.NotesBox.Size = New Global.System.Drawing.Size(550, 295)
        Me.NotesBox.TabIndex = 3
        Me.NotesBox.Text = ""
        '
        'SecondTab
        '
        Me.SecondTab.Location = New Global.System.Drawing.Point(4, 22)
        Me.SecondTab.Name = "TabPage2"
        Me.SecondTab.Padding = New Global.System.Windows.Forms.Padding(3)
        Me.SecondTab.Size = New Global.System.Drawing.Size(556, 301)
        Me.SecondTab.TabIndex = 1
        Me.SecondTab.Text = "TextControl"
        '
        'DocumentForm
        '
        Me.AutoScaleDimensions = New Global.System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = Global.System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New Global.System.Drawing.Size(564, 327)
        Me.Controls.Add(Me.MainTabs)
        Me.Name = "EditView"
        Me.Text = "EditView"
        Me.MainTabs.ResumeLayout(false)
        Me.FirstTab.ResumeLayout(false)
        Me.ResumeLayout(false)

    End Sub

End Class
