<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsControl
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsControl))
		Me.pnl_page = New System.Windows.Forms.Panel()
		Me.splc_Main = New System.Windows.Forms.SplitContainer()
		Me.HeaderPanel = New System.Windows.Forms.Panel()
		Me.c1b_UsrList = New C1.Win.C1Input.C1Button()
		Me.lv_Usr = New System.Windows.Forms.ListView()
		Me.ListSplit = New System.Windows.Forms.SplitContainer()
		Me.btn_Menu = New System.Windows.Forms.Button()
		Me.ctrl_u_EEinstellungen = New OptionsControl()
		Me.tdbg_Values = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
		Me.c1ch1 = New C1.Win.C1Command.C1CommandHolder()
		Me.c1c_Copy = New C1.Win.C1Command.C1Command()
		Me.C1CommandMenu1 = New C1.Win.C1Command.C1CommandMenu()
		Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink()
		Me.pnl_page.SuspendLayout()
		CType(Me.splc_Main, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.splc_Main.Panel1.SuspendLayout()
		Me.splc_Main.Panel2.SuspendLayout()
		Me.splc_Main.SuspendLayout()
		Me.HeaderPanel.SuspendLayout()
		CType(Me.ListSplit, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ListSplit.Panel1.SuspendLayout()
		Me.ListSplit.Panel2.SuspendLayout()
		Me.ListSplit.SuspendLayout()
		CType(Me.tdbg_Values, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.c1ch1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'pnl_page
		'
		Me.pnl_page.AutoScroll = True
		Me.pnl_page.AutoScrollMinSize = New System.Drawing.Size(290, 100)
		Me.pnl_page.BackColor = System.Drawing.Color.Transparent
		Me.pnl_page.Controls.Add(Me.splc_Main)
		Me.pnl_page.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnl_page.Location = New System.Drawing.Point(0, 0)
		Me.pnl_page.Name = "pnl_page"
		Me.pnl_page.Size = New System.Drawing.Size(688, 446)
		Me.pnl_page.TabIndex = 2
		'
		'splc_Main
		'
		Me.splc_Main.Dock = System.Windows.Forms.DockStyle.Fill
		Me.splc_Main.Location = New System.Drawing.Point(0, 0)
		Me.splc_Main.Name = "splc_Main"
		'
		'splc_Main.Panel1
		'
		Me.splc_Main.Panel1.Controls.Add(Me.HeaderPanel)
		Me.splc_Main.Panel1.Controls.Add(Me.lv_Usr)
		'
		'splc_Main.Panel2
		'
		Me.splc_Main.Panel2.Controls.Add(Me.ListSplit)
		Me.splc_Main.Size = New System.Drawing.Size(688, 446)
		Me.splc_Main.SplitterDistance = 228
		Me.splc_Main.TabIndex = 2
		'
		'HeaderPanel
		'
		Me.HeaderPanel.BackColor = System.Drawing.SystemColors.ControlDark
		Me.HeaderPanel.Controls.Add(Me.c1b_UsrList)
		Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
		Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
		Me.HeaderPanel.Name = "Panel1"
		Me.HeaderPanel.Size = New System.Drawing.Size(228, 22)
		Me.HeaderPanel.TabIndex = 3
		'
		'c1b_UsrList
		'
		Me.c1b_UsrList.Dock = System.Windows.Forms.DockStyle.Fill
		Me.c1b_UsrList.ForeColor = System.Drawing.Color.Maroon
		Me.c1b_UsrList.Location = New System.Drawing.Point(0, 0)
		Me.c1b_UsrList.Name = "c1b_UsrList"
		Me.c1b_UsrList.Size = New System.Drawing.Size(228, 22)
		Me.c1b_UsrList.TabIndex = 0
		Me.c1b_UsrList.Text = "Benutzerliste ein - / ausblenden"
		Me.c1b_UsrList.UseVisualStyleBackColor = True
		'
		'lv_Usr
		'
		Me.lv_Usr.AutoArrange = False
		Me.lv_Usr.CheckBoxes = True
		Me.lv_Usr.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.lv_Usr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lv_Usr.Location = New System.Drawing.Point(0, 225)
		Me.lv_Usr.Name = "lv_Usr"
		Me.lv_Usr.Size = New System.Drawing.Size(228, 221)
		Me.lv_Usr.TabIndex = 2
		Me.lv_Usr.UseCompatibleStateImageBehavior = False
		Me.lv_Usr.View = System.Windows.Forms.View.List
		'
		'ListSplit
		'
		Me.ListSplit.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListSplit.Location = New System.Drawing.Point(0, 0)
		Me.ListSplit.Name = "splc_WithGrid"
		Me.ListSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'ListSplit.Panel1
		'
		Me.ListSplit.Panel1.Controls.Add(Me.ctrl_u_EEinstellungen)
		Me.ListSplit.Panel1.Controls.Add(Me.btn_Menu)
		'
		'ListSplit.Panel2
		'
		Me.ListSplit.Panel2.Controls.Add(Me.tdbg_Values)
		Me.ListSplit.Size = New System.Drawing.Size(456, 446)
		Me.ListSplit.SplitterDistance = 239
		Me.ListSplit.TabIndex = 1
		'
		'btn_Menu
		'
		Me.btn_Menu.ForeColor = System.Drawing.Color.Maroon
		Me.btn_Menu.Location = New System.Drawing.Point(0, 0)
		Me.btn_Menu.Name = "btn_Menu"
		Me.btn_Menu.Size = New System.Drawing.Size(104, 22)
		Me.btn_Menu.TabIndex = 4
		Me.btn_Menu.Text = "Menüs"
		Me.btn_Menu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btn_Menu.UseVisualStyleBackColor = True
		'
		'ctrl_u_EEinstellungen
		'
		Me.ctrl_u_EEinstellungen.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ctrl_u_EEinstellungen.Location = New System.Drawing.Point(0, 0)
		Me.ctrl_u_EEinstellungen.Name = "ctrl_u_EEinstellungen"
		Me.ctrl_u_EEinstellungen.Size = New System.Drawing.Size(456, 239)
		Me.ctrl_u_EEinstellungen.TabIndex = 0
		'
		'tdbg_Values
		'
		Me.tdbg_Values.AlternatingRows = True
		Me.tdbg_Values.DataView = C1.Win.C1TrueDBGrid.DataViewEnum.GroupBy
		Me.tdbg_Values.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tdbg_Values.FilterBar = True
		Me.tdbg_Values.Location = New System.Drawing.Point(0, 0)
		Me.tdbg_Values.Name = "tdbg_Values"
		Me.tdbg_Values.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbg_Values.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbg_Values.PreviewInfo.ZoomFactor = 75.0R
		Me.tdbg_Values.PrintInfo.PageSettings = CType(resources.GetObject("tdbg_Values.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbg_Values.PropBag = resources.GetString("tdbg_Values.PropBag")
		Me.tdbg_Values.Size = New System.Drawing.Size(456, 203)
		Me.tdbg_Values.TabIndex = 1
		Me.tdbg_Values.Text = "C1TrueDBGrid1"
		Me.tdbg_Values.VisualStyle = C1.Win.C1TrueDBGrid.VisualStyle.Office2010Black
		'
		'c1ch1
		'
		Me.c1ch1.Commands.Add(Me.c1c_Copy)
		Me.c1ch1.Commands.Add(Me.C1CommandMenu1)
		Me.c1ch1.Owner = Me
		'
		'c1c_Copy
		'
		Me.c1c_Copy.Image = CType(resources.GetObject("c1c_Copy.Image"), System.Drawing.Image)
		Me.c1c_Copy.Name = "c1c_Copy"
		Me.c1c_Copy.ShortcutText = ""
		Me.c1c_Copy.Text = "Copy"
		'
		'C1CommandMenu1
		'
		Me.C1CommandMenu1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink1})
		Me.C1CommandMenu1.HideNonRecentLinks = False
		Me.C1CommandMenu1.Name = "C1CommandMenu1"
		Me.C1CommandMenu1.ShortcutText = ""
		Me.C1CommandMenu1.ShowToolTips = True
		Me.C1CommandMenu1.Text = "Menü"
		Me.C1CommandMenu1.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
		'
		'C1CommandLink1
		'
		Me.C1CommandLink1.Text = "Menüs"
		'
		'SettingsControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.pnl_page)
		Me.Name = "EEinstellungen"
		Me.Size = New System.Drawing.Size(688, 446)
		Me.pnl_page.ResumeLayout(False)
		Me.splc_Main.Panel1.ResumeLayout(False)
		Me.splc_Main.Panel2.ResumeLayout(False)
		CType(Me.splc_Main, System.ComponentModel.ISupportInitialize).EndInit()
		Me.splc_Main.ResumeLayout(False)
		Me.HeaderPanel.ResumeLayout(False)
		Me.ListSplit.Panel1.ResumeLayout(False)
		Me.ListSplit.Panel2.ResumeLayout(False)
		CType(Me.ListSplit, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ListSplit.ResumeLayout(False)
		CType(Me.tdbg_Values, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.c1ch1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents c1ch1 As C1.Win.C1Command.C1CommandHolder
	Friend WithEvents c1c_Copy As C1.Win.C1Command.C1Command
	Friend WithEvents C1CommandMenu1 As C1.Win.C1Command.C1CommandMenu
	Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
	Friend WithEvents pnl_page As System.Windows.Forms.Panel
	Friend WithEvents splc_Main As System.Windows.Forms.SplitContainer
	Friend WithEvents lv_Usr As System.Windows.Forms.ListView
	Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
	Friend WithEvents c1b_UsrList As C1.Win.C1Input.C1Button
	Friend WithEvents ListSplit As System.Windows.Forms.SplitContainer
	Friend WithEvents tdbg_Values As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	Friend WithEvents ctrl_u_EEinstellungen As OptionsControl
	Friend WithEvents btn_Menu As Button
End Class
