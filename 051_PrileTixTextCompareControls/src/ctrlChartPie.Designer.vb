<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlChartPie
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Methode ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Me.chtPie = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.chkGroupPosText = New System.Windows.Forms.CheckBox()
        CType(Me.chtPie, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'chtPie
        '
        Me.chtPie.BackImageTransparentColor = System.Drawing.Color.Transparent
        Me.chtPie.BackSecondaryColor = System.Drawing.Color.Transparent
        ChartArea1.Area3DStyle.Enable3D = True
        ChartArea1.Name = "ChartArea1"
        Me.chtPie.ChartAreas.Add(ChartArea1)
        Me.chtPie.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chtPie.Location = New System.Drawing.Point(0, 0)
        Me.chtPie.Name = "chtPie"
        Me.chtPie.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.None
        Me.chtPie.PaletteCustomColors = New System.Drawing.Color() {System.Drawing.Color.ForestGreen, System.Drawing.Color.Gold, System.Drawing.Color.Red}
        Me.chtPie.Size = New System.Drawing.Size(559, 251)
        Me.chtPie.TabIndex = 0
        Me.chtPie.Text = "Chart1"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.btnRefresh)
        Me.Panel1.Controls.Add(Me.chkGroupPosText)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 214)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(559, 37)
        Me.Panel1.TabIndex = 3
        Me.Panel1.Visible = False
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(6, 6)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(119, 23)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        Me.btnRefresh.Visible = False
        '
        'chkGroupPosText
        '
        Me.chkGroupPosText.AutoSize = True
        Me.chkGroupPosText.Location = New System.Drawing.Point(131, 9)
        Me.chkGroupPosText.Name = "chkGroupPosText"
        Me.chkGroupPosText.Size = New System.Drawing.Size(189, 17)
        Me.chkGroupPosText.TabIndex = 0
        Me.chkGroupPosText.Text = "Gruppengleiche Positionstext"
        Me.chkGroupPosText.UseVisualStyleBackColor = True
        Me.chkGroupPosText.Visible = False
        '
        'ctrlChartPie
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.chtPie)
        Me.Name = "ctrlChartPie"
        Me.Size = New System.Drawing.Size(559, 251)
        CType(Me.chtPie, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chtPie As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents chkGroupPosText As System.Windows.Forms.CheckBox

End Class
