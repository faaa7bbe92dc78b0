<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProtocolView
    Inherits System.Windows.Forms.UserControl

#Region "Dispose"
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
#End Region

    Private components As System.ComponentModel.IContainer

#Region " Initializing "
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProtocolView))
        Me.ImList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ImList
        '
        Me.ImList.ImageStream = CType(resources.GetObject("ImList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImList.Images.SetKeyName(0, "bullet_ball_glass_grey.png")
        Me.ImList.Images.SetKeyName(1, "bullet_ball_glass_yellow.png")
        Me.ImList.Images.SetKeyName(2, "bullet_ball_glass_green.png")
        Me.ImList.Images.SetKeyName(3, "bullet_ball_glass_blue.png")
        '
        'ProtocolView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ProtocolView"
        Me.Size = New System.Drawing.Size(335, 213)
        Me.ResumeLayout(False)

    End Sub
#End Region

    Friend WithEvents ImList As System.Windows.Forms.ImageList

End Class
