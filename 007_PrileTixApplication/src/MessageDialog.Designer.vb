Option Compare Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageDialog))
        Me.m_pnlBottom = New System.Windows.Forms.Panel()
        Me.m_btnOK = New C1.Win.C1Input.C1Button()
        Me.m_btnCancel = New C1.Win.C1Input.C1Button()
        Me.m_ctlDataView = New UserNamePanel()
        Me.m_ctlMessage = New LicenceInstallInfo()
        Me.m_pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_pnlBottom
        '
        Me.m_pnlBottom.BackColor = System.Drawing.SystemColors.ControlDark
        Me.m_pnlBottom.Controls.Add(Me.m_btnOK)
        Me.m_pnlBottom.Controls.Add(Me.m_btnCancel)
        Me.m_pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.m_pnlBottom.Location = New System.Drawing.Point(0, 166)
        Me.m_pnlBottom.Name = "m_pnlBottom"
        Me.m_pnlBottom.Size = New System.Drawing.Size(516, 40)
        Me.m_pnlBottom.TabIndex = 1
        '
        'm_btnOK
        '
        Me.m_btnOK.Location = New System.Drawing.Point(291, 5)
        Me.m_btnOK.Name = "m_btnOK"
        Me.m_btnOK.Size = New System.Drawing.Size(127, 32)
        Me.m_btnOK.TabIndex = 5
        Me.m_btnOK.Text = "?Ok"
        Me.m_btnOK.UseVisualStyleBackColor = True
        '
        'm_btnCancel
        '
        Me.m_btnCancel.Location = New System.Drawing.Point(51, 6)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(127, 32)
        Me.m_btnCancel.TabIndex = 3
        Me.m_btnCancel.Text = "?Abbruch"
        Me.m_btnCancel.UseVisualStyleBackColor = True
        '
        'm_ctlDataView
        '
        Me.m_ctlDataView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.m_ctlDataView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_ctlDataView.SetEnteredName(String.Empty)
        Me.m_ctlDataView.Location = New System.Drawing.Point(0, 0)
        Me.m_ctlDataView.Name = "m_ctlDataView"
        Me.m_ctlDataView.Size = New System.Drawing.Size(516, 166)
        Me.m_ctlDataView.TabIndex = 2
        Me.m_ctlDataView.Visible = False
        '
        'm_ctlMessage
        '
        Me.m_ctlMessage.Location = New System.Drawing.Point(0, 0)
        Me.m_ctlMessage.Name = "m_ctlMessage"
        Me.m_ctlMessage.Size = New System.Drawing.Size(516, 10)
        Me.m_ctlMessage.TabIndex = 3
        Me.m_ctlMessage.Visible = False
        '
        'MessageBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(516, 206)
        Me.Controls.Add(Me.m_ctlMessage)
        Me.Controls.Add(Me.m_ctlDataView)
        Me.Controls.Add(Me.m_pnlBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 250)
        Me.Name = "MessageBox"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "?MessageBox"
        Me.TopMost = True
        Me.m_pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents m_pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents m_btnOK As C1.Win.C1Input.C1Button
    Friend WithEvents m_btnCancel As C1.Win.C1Input.C1Button
    Friend WithEvents m_ctlDataView As UserNamePanel
    Friend WithEvents m_ctlMessage As LicenceInstallInfo

End Class
