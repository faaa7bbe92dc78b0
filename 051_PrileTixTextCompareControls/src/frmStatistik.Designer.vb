<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatistik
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
        Me.pBtns = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.plgChart = New PrileTix.TextCompare.Controls.ctrlChartPie()
        Me.pBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'pBtns
        '
        Me.pBtns.BackColor = System.Drawing.Color.White
        Me.pBtns.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pBtns.Controls.Add(Me.btnOK)
        Me.pBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pBtns.Location = New System.Drawing.Point(0, 137)
        Me.pBtns.Name = "pBtns"
        Me.pBtns.Size = New System.Drawing.Size(373, 37)
        Me.pBtns.TabIndex = 4
        '
        'btnOK
        '
        Me.btnOK.AutoSize = True
        Me.btnOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnOK.Location = New System.Drawing.Point(233, 5)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(111, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "Starte Dia-Show"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'plgChart
        '
        Me.plgChart.BackColor = System.Drawing.Color.Transparent
        Me.plgChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.plgChart.Dock = System.Windows.Forms.DockStyle.Top
        Me.plgChart.Location = New System.Drawing.Point(0, 0)
        Me.plgChart.Margin = New System.Windows.Forms.Padding(0)
        Me.plgChart.Name = "plgChart"
        Me.plgChart.Size = New System.Drawing.Size(373, 141)
        Me.plgChart.TabIndex = 0
        '
        'frmStatistik
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(373, 174)
        Me.Controls.Add(Me.pBtns)
        Me.Controls.Add(Me.plgChart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStatistik"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Vergleichsstatistik"
        Me.TopMost = True
        Me.pBtns.ResumeLayout(False)
        Me.pBtns.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents plgChart As PrileTix.TextCompare.Controls.ctrlChartPie
    Friend WithEvents pBtns As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
