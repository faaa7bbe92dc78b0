<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NotificationsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.C1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.C1FlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1FlexGrid
        '
        Me.C1FlexGrid.ColumnInfo = "10,2,2,1,CHXAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA" &
    "AAAAAAAAAA"
        Me.C1FlexGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGrid.Location = New System.Drawing.Point(0, 0)
        Me.C1FlexGrid.Name = "C1FlexGrid"
        Me.C1FlexGrid.Rows.DefaultSize = 19
        Me.C1FlexGrid.Size = New System.Drawing.Size(335, 213)
        Me.C1FlexGrid.TabIndex = 0
        '
        'ProtocolControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.C1FlexGrid)
        Me.Name = "ProtocolControl"
        Me.Size = New System.Drawing.Size(335, 213)
        CType(Me.C1FlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents C1FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
End Class
