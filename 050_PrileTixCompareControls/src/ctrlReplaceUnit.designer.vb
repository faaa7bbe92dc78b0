<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlReplaceUnit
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlReplaceUnit))
    Me.pnlParent = New System.Windows.Forms.Panel()
    Me.GetGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
    Me.pnlParent.SuspendLayout()
    CType(Me.GetGrid, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'pnlParent
    '
    Me.pnlParent.Controls.Add(Me.GetGrid)
    Me.pnlParent.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlParent.Location = New System.Drawing.Point(0, 0)
    Me.pnlParent.Name = "pnlParent"
    Me.pnlParent.Size = New System.Drawing.Size(593, 342)
    Me.pnlParent.TabIndex = 0
    '
    'GetGrid
    '
    Me.GetGrid.AllowAddNew = True
    Me.GetGrid.AllowDelete = True
    Me.GetGrid.AllowDrag = True
    Me.GetGrid.AlternatingRows = True
    Me.GetGrid.BackColor = System.Drawing.SystemColors.Control
    Me.GetGrid.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GetGrid.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
    Me.GetGrid.Location = New System.Drawing.Point(0, 0)
    Me.GetGrid.Name = "grdReplaceUnits"
    Me.GetGrid.PreviewInfo.Location = New System.Drawing.Point(0, 0)
    Me.GetGrid.PreviewInfo.Size = New System.Drawing.Size(0, 0)
    Me.GetGrid.PreviewInfo.ZoomFactor = 75.0R
    Me.GetGrid.PrintInfo.PageSettings = CType(resources.GetObject("grdReplaceUnits.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
    Me.GetGrid.PropBag = resources.GetString("grdReplaceUnits.PropBag")
    Me.GetGrid.Size = New System.Drawing.Size(593, 342)
    Me.GetGrid.TabIndex = 0
    Me.GetGrid.VisualStyle = C1.Win.C1TrueDBGrid.VisualStyle.Office2010Silver
    '
    'ctrlReplaceUnit
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.Controls.Add(Me.pnlParent)
    Me.Name = "ctrlReplaceUnits"
    Me.Size = New System.Drawing.Size(593, 342)
    Me.pnlParent.ResumeLayout(False)
    CType(Me.GetGrid, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents pnlParent As System.Windows.Forms.Panel
  Friend WithEvents GetGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

End Class
