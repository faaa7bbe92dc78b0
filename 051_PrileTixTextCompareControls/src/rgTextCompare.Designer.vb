<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rgTextCompare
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
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rgTextCompare))
        Me.SetRibbon = New C1.Win.C1Ribbon.C1Ribbon()
        Me.SetApplicationMenu = New C1.Win.C1Ribbon.RibbonApplicationMenu()
        Me.SetConfigToolBar = New C1.Win.C1Ribbon.RibbonConfigToolBar()
        Me.SetBtnHome = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetQuickAccessBar = New C1.Win.C1Ribbon.RibbonQat()
        Me.SetTabHome = New C1.Win.C1Ribbon.RibbonTab()
        Me.SetGrpFile = New C1.Win.C1Ribbon.RibbonGroup()
        Me.SetBtnOpen = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetBtnUndo = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetBtnCopy = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetGrpProtocol = New C1.Win.C1Ribbon.RibbonGroup()
        Me.SetTbEdit = New C1.Win.C1Ribbon.RibbonToolBar()
        Me.SetCmbSync = New C1.Win.C1Ribbon.RibbonComboBox()
        Me.SetSepProtocol = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetChkSynchronize = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetGrpClipboard = New C1.Win.C1Ribbon.RibbonGroup()
        Me.SetChkAutoCorrect = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetChkSpellCheck = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetChkLineNumbers = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetSepSettings = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetTbFormat = New C1.Win.C1Ribbon.RibbonToolBar()
        Me.SetTbModeView = New C1.Win.C1Ribbon.RibbonToolBar()
        Me.SetBtnHelp = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetCmbSortOrder = New C1.Win.C1Ribbon.RibbonComboBox()
        Me.SetTbClipboard = New C1.Win.C1Ribbon.RibbonToolBar()
        Me.SetBtnPaste = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetCmbFontFamily = New C1.Win.C1Ribbon.RibbonFontComboBox()
        Me.SetCmbTheme = New C1.Win.C1Ribbon.RibbonComboBox()
        Me.SetBtnFontColor = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetBtnSettings = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetGrpDialog = New C1.Win.C1Ribbon.RibbonGroup()
        Me.SetCmbZoom = New C1.Win.C1Ribbon.RibbonComboBox()
        Me.SetCmbLayout = New C1.Win.C1Ribbon.RibbonComboBox()
        Me.SetCmbPageSize = New C1.Win.C1Ribbon.RibbonComboBox()
        Me.SetSepEdit = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetChkBold = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetChkShowRuler = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetChkShowGrid = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetSepView = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetChkSpaceLine = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetChkItalic = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetChkUnderline = New C1.Win.C1Ribbon.RibbonCheckBox()
        Me.SetGrpView = New C1.Win.C1Ribbon.RibbonGroup()
        Me.SetBtnPrint = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetSepFile = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetBtnFaq = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetSepGrid = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetBtnExport = New C1.Win.C1Ribbon.RibbonButton()
        Me.SetSepRuler = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.SetBtnRedo = New C1.Win.C1Ribbon.RibbonButton()
        CType(Me.SetRibbon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SetRibbon
        '
        Me.SetRibbon.AllowDrop = True
        Me.SetRibbon.ApplicationMenuHolder = Me.SetApplicationMenu
        Me.SetRibbon.ConfigToolBarHolder = Me.SetConfigToolBar
        Me.SetRibbon.Location = New System.Drawing.Point(0, 0)
        Me.SetRibbon.Name = "RibbonRightLeftDocument"
        Me.SetRibbon.QatHolder = Me.SetQuickAccessBar
        Me.SetRibbon.Selectable = True
        Me.SetRibbon.Size = New System.Drawing.Size(1500, 129)
        Me.SetRibbon.Tabs.Add(Me.SetTabHome)
        Me.SetRibbon.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
        '
        'SetApplicationMenu
        '
        Me.SetApplicationMenu.Name = "RibbonApplicationMenu"
        Me.SetApplicationMenu.Visible = False
        '
        'SetConfigToolBar
        '
        Me.SetConfigToolBar.Items.Add(Me.SetBtnHome)
        Me.SetConfigToolBar.Name = "rgConfigToolbar"
        '
        'SetBtnHome
        '
        Me.SetBtnHome.Name = "RibbonButton1"
        Me.SetBtnHome.SmallImage = CType(resources.GetObject("SetBtnHome.SmallImage"), System.Drawing.Image)
        '
        'SetQuickAccessBar
        '
        Me.SetQuickAccessBar.Name = "RibbonQat"
        Me.SetQuickAccessBar.Visible = False
        '
        'SetTabHome
        '
        Me.SetTabHome.Groups.Add(Me.SetGrpFile)
        Me.SetTabHome.Groups.Add(Me.SetGrpProtocol)
        Me.SetTabHome.Groups.Add(Me.SetGrpClipboard)
        Me.SetTabHome.Groups.Add(Me.SetGrpDialog)
        Me.SetTabHome.Groups.Add(Me.SetGrpView)
        Me.SetTabHome.Name = "rgCrm"
        Me.SetTabHome.Text = "RibbonTabCrm"
        '
        'SetGrpFile
        '
        Me.SetGrpFile.Items.Add(Me.SetBtnOpen)
        Me.SetGrpFile.Items.Add(Me.SetBtnUndo)
        Me.SetGrpFile.Items.Add(Me.SetBtnCopy)
        Me.SetGrpFile.Name = "rgDocuments"
        Me.SetGrpFile.Text = "rgDocuments"
        '
        'SetBtnOpen
        '
        Me.SetBtnOpen.LargeImage = CType(resources.GetObject("SetBtnOpen.LargeImage"), System.Drawing.Image)
        Me.SetBtnOpen.Name = "Compare"
        Me.SetBtnOpen.Text = "BtnCompare"
        Me.SetBtnOpen.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnOpen.ToolTip = "BtnCompareToolTip"
        '
        'SetBtnUndo
        '
        Me.SetBtnUndo.LargeImage = CType(resources.GetObject("SetBtnUndo.LargeImage"), System.Drawing.Image)
        Me.SetBtnUndo.Name = "BtnPrintProtocol"
        Me.SetBtnUndo.Text = "BtnProtocol"
        Me.SetBtnUndo.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnUndo.ToolTip = "BtnPrintProtocolToolTip"
        '
        'SetBtnCopy
        '
        Me.SetBtnCopy.LargeImage = CType(resources.GetObject("SetBtnCopy.LargeImage"), System.Drawing.Image)
        Me.SetBtnCopy.Name = "BtnStatistik"
        Me.SetBtnCopy.Text = "BtnStatistic"
        Me.SetBtnCopy.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnCopy.ToolTip = "BtnStatisticToToolTip"
        '
        'SetGrpProtocol
        '
        Me.SetGrpProtocol.Items.Add(Me.SetTbEdit)
        Me.SetGrpProtocol.Items.Add(Me.SetCmbSync)
        Me.SetGrpProtocol.Items.Add(Me.SetSepProtocol)
        Me.SetGrpProtocol.Items.Add(Me.SetChkSynchronize)
        Me.SetGrpProtocol.Name = "rgProtocol"
        Me.SetGrpProtocol.Text = "rgFilter"
        Me.SetGrpProtocol.Visible = False
        '
        'SetTbEdit
        '
        Me.SetTbEdit.Name = "RibbonToolBar1"
        Me.SetTbEdit.Tag = "enEnable"
        Me.SetTbEdit.Visible = False
        '
        'SetCmbSync
        '
        Me.SetCmbSync.DropDownAlign = C1.Win.C1Ribbon.DropDownAlignment.AlignCenter
        Me.SetCmbSync.DropDownStyle = C1.Win.C1Ribbon.RibbonComboBoxStyle.DropDownList
        Me.SetCmbSync.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SetCmbSync.Name = "CmbSync"
        Me.SetCmbSync.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.SetCmbSync.ToolTip = "CmbSyncTootip"
        '
        'SetSepProtocol
        '
        Me.SetSepProtocol.Name = "rgView"
        Me.SetSepProtocol.Visible = False
        '
        'SetChkSynchronize
        '
        Me.SetChkSynchronize.Name = "CmbSynchronize"
        Me.SetChkSynchronize.Text = "BtnPrintProtocol"
        Me.SetChkSynchronize.Visible = False
        '
        'SetGrpClipboard
        '
        Me.SetGrpClipboard.Items.Add(Me.SetChkAutoCorrect)
        Me.SetGrpClipboard.Items.Add(Me.SetChkSpellCheck)
        Me.SetGrpClipboard.Items.Add(Me.SetChkLineNumbers)
        Me.SetGrpClipboard.Items.Add(Me.SetSepSettings)
        Me.SetGrpClipboard.Items.Add(Me.SetTbFormat)
        Me.SetGrpClipboard.Items.Add(Me.SetTbModeView)
        Me.SetGrpClipboard.Items.Add(Me.SetTbClipboard)
        Me.SetGrpClipboard.Name = "rgViewSetting"
        Me.SetGrpClipboard.Text = "rgFilter"
        '
        'SetChkAutoCorrect
        '
        Me.SetChkAutoCorrect.Name = "ChkLineBreak"
        Me.SetChkAutoCorrect.Tag = "enEnable"
        Me.SetChkAutoCorrect.Text = "ChkLineBreak"
        Me.SetChkAutoCorrect.ToolTip = "ChkLineBreakToolTip"
        '
        'SetChkSpellCheck
        '
        Me.SetChkSpellCheck.Name = "ChkSyncScroll"
        Me.SetChkSpellCheck.Tag = "enEnable"
        Me.SetChkSpellCheck.Text = "ChkSyncScroll"
        Me.SetChkSpellCheck.ToolTip = "ChkSyncScrollToolTip"
        '
        'SetChkLineNumbers
        '
        Me.SetChkLineNumbers.Name = "ChkEOFMarker"
        Me.SetChkLineNumbers.Tag = "enEnable"
        Me.SetChkLineNumbers.Text = "ChkEOFMarker"
        Me.SetChkLineNumbers.ToolTip = "ChkEOFMarkerDescription"
        '
        'SetSepSettings
        '
        Me.SetSepSettings.Name = "RibbonSeparator9"
        Me.SetSepSettings.Tag = "enEnable"
        Me.SetSepSettings.Visible = False
        '
        'SetTbFormat
        '
        Me.SetTbFormat.MarginBottom = 2
        Me.SetTbFormat.MarginTop = 2
        Me.SetTbFormat.Name = "rgProtokol"
        Me.SetTbFormat.Tag = "enEnable"
        Me.SetTbFormat.Visible = False
        '
        'SetTbModeView
        '
        Me.SetTbModeView.Items.Add(Me.SetBtnHelp)
        Me.SetTbModeView.Items.Add(Me.SetCmbSortOrder)
        Me.SetTbModeView.Name = "rgPrintCheck"
        Me.SetTbModeView.Tag = "enModeView"
        Me.SetTbModeView.ToolTip = "rgPrintCheckTooltip"
        '
        'SetBtnHelp
        '
        Me.SetBtnHelp.Name = "BtnModeView"
        Me.SetBtnHelp.SmallImage = CType(resources.GetObject("SetBtnHelp.SmallImage"), System.Drawing.Image)
        Me.SetBtnHelp.Tag = "enLicense"
        Me.SetBtnHelp.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnHelp.ToolTip = "rgPrintCheckTooltip"
        Me.SetBtnHelp.Visible = False
        '
        'SetCmbSortOrder
        '
        Me.SetCmbSortOrder.Name = "CmbModeView"
        Me.SetCmbSortOrder.Tag = "enEnable"
        Me.SetCmbSortOrder.ToolTip = "rgPrintCheckTooltip"
        Me.SetCmbSortOrder.Visible = False
        '
        'SetTbClipboard
        '
        Me.SetTbClipboard.Items.Add(Me.SetBtnPaste)
        Me.SetTbClipboard.Items.Add(Me.SetCmbFontFamily)
        Me.SetTbClipboard.Items.Add(Me.SetCmbTheme)
        Me.SetTbClipboard.Items.Add(Me.SetBtnFontColor)
        Me.SetTbClipboard.Items.Add(Me.SetBtnSettings)
        Me.SetTbClipboard.Name = "RibbonToolBar2"
        Me.SetTbClipboard.Tag = "enEnable"
        '
        'SetBtnPaste
        '
        Me.SetBtnPaste.Name = "BtnFontDialog"
        Me.SetBtnPaste.SmallImage = CType(resources.GetObject("SetBtnPaste.SmallImage"), System.Drawing.Image)
        Me.SetBtnPaste.Tag = "enEnable"
        Me.SetBtnPaste.ToolTip = "BtnFontDialogToolTip"
        Me.SetBtnPaste.Visible = False
        '
        'SetCmbFontFamily
        '
        Me.SetCmbFontFamily.DropDownAlign = C1.Win.C1Ribbon.DropDownAlignment.AlignLeft
        Me.SetCmbFontFamily.DropDownStyle = C1.Win.C1Ribbon.RibbonComboBoxStyle.DropDownList
        Me.SetCmbFontFamily.Name = "CmbFont"
        Me.SetCmbFontFamily.Tag = "enEnable"
        Me.SetCmbFontFamily.ToolTip = "CmbFontToolTip"
        Me.SetCmbFontFamily.Visible = False
        '
        'SetCmbTheme
        '
        Me.SetCmbTheme.DropDownAlign = C1.Win.C1Ribbon.DropDownAlignment.AlignLeft
        Me.SetCmbTheme.DropDownStyle = C1.Win.C1Ribbon.RibbonComboBoxStyle.DropDownList
        Me.SetCmbTheme.Name = "CmbfontSize"
        Me.SetCmbTheme.Tag = "enEnable"
        Me.SetCmbTheme.TextAreaWidth = 20
        Me.SetCmbTheme.ToolTip = "CmbfontSizeToolTip"
        Me.SetCmbTheme.Visible = False
        '
        'SetBtnFontColor
        '
        Me.SetBtnFontColor.Name = "BtnFontColor"
        Me.SetBtnFontColor.SmallImage = CType(resources.GetObject("SetBtnFontColor.SmallImage"), System.Drawing.Image)
        Me.SetBtnFontColor.Tag = "enEnable"
        Me.SetBtnFontColor.ToolTip = "BtnFontColorToolTip"
        Me.SetBtnFontColor.Visible = False
        '
        'SetBtnSettings
        '
        Me.SetBtnSettings.Name = "BtnBackGroundColor"
        Me.SetBtnSettings.SmallImage = CType(resources.GetObject("SetBtnSettings.SmallImage"), System.Drawing.Image)
        Me.SetBtnSettings.Tag = "enEnable"
        Me.SetBtnSettings.ToolTip = "BtnBackGroundColorToolTip"
        Me.SetBtnSettings.Visible = False
        '
        'SetGrpDialog
        '
        Me.SetGrpDialog.Items.Add(Me.SetCmbZoom)
        Me.SetGrpDialog.Items.Add(Me.SetCmbLayout)
        Me.SetGrpDialog.Items.Add(Me.SetCmbPageSize)
        Me.SetGrpDialog.Items.Add(Me.SetSepEdit)
        Me.SetGrpDialog.Items.Add(Me.SetChkBold)
        Me.SetGrpDialog.Items.Add(Me.SetChkShowRuler)
        Me.SetGrpDialog.Items.Add(Me.SetChkShowGrid)
        Me.SetGrpDialog.Items.Add(Me.SetSepView)
        Me.SetGrpDialog.Items.Add(Me.SetChkSpaceLine)
        Me.SetGrpDialog.Items.Add(Me.SetChkItalic)
        Me.SetGrpDialog.Items.Add(Me.SetChkUnderline)
        Me.SetGrpDialog.Name = "rgSyncFilter"
        Me.SetGrpDialog.Tag = "enEnable"
        Me.SetGrpDialog.Text = "rgSync"
        '
        'SetCmbZoom
        '
        Me.SetCmbZoom.DropDownAlign = C1.Win.C1Ribbon.DropDownAlignment.AlignLeft
        Me.SetCmbZoom.DropDownStyle = C1.Win.C1Ribbon.RibbonComboBoxStyle.DropDownList
        Me.SetCmbZoom.Label = "CmbTemplate"
        Me.SetCmbZoom.LabelWidth = 50
        Me.SetCmbZoom.MaxDropDownItems = 20
        Me.SetCmbZoom.Name = "CmbTemplate"
        Me.SetCmbZoom.Tag = "enLicense"
        Me.SetCmbZoom.ToolTip = "CmbTemplateToolTip"
        '
        'SetCmbLayout
        '
        Me.SetCmbLayout.DropDownAlign = C1.Win.C1Ribbon.DropDownAlignment.AlignLeft
        Me.SetCmbLayout.DropDownStyle = C1.Win.C1Ribbon.RibbonComboBoxStyle.DropDownList
        Me.SetCmbLayout.Label = "CmbMethod"
        Me.SetCmbLayout.LabelWidth = 50
        Me.SetCmbLayout.Name = "CmbMethod"
        Me.SetCmbLayout.Tag = "enEnable"
        Me.SetCmbLayout.ToolTip = "CmbMethodToolTip"
        '
        'SetCmbPageSize
        '
        Me.SetCmbPageSize.DropDownAlign = C1.Win.C1Ribbon.DropDownAlignment.AlignLeft
        Me.SetCmbPageSize.DropDownStyle = C1.Win.C1Ribbon.RibbonComboBoxStyle.DropDownList
        Me.SetCmbPageSize.Label = "CmbCriteria"
        Me.SetCmbPageSize.LabelWidth = 50
        Me.SetCmbPageSize.MaxDropDownItems = 6
        Me.SetCmbPageSize.Name = "CmbCriteria"
        Me.SetCmbPageSize.Tag = "enEnable"
        Me.SetCmbPageSize.ToolTip = "CmbCriteriaToolTip"
        '
        'SetSepEdit
        '
        Me.SetSepEdit.Name = "RibbonSeparator12"
        Me.SetSepEdit.Tag = "enEnable"
        '
        'SetChkBold
        '
        Me.SetChkBold.Name = "ChkOZFormat"
        Me.SetChkBold.Tag = "enEnable"
        Me.SetChkBold.Text = "ChkOZFormat"
        Me.SetChkBold.ToolTip = "ChkOZFormat"
        '
        'SetChkShowRuler
        '
        Me.SetChkShowRuler.Name = "ChkReplaceUnits"
        Me.SetChkShowRuler.Tag = "enEnable"
        Me.SetChkShowRuler.Text = "ChkReplaceUnits"
        Me.SetChkShowRuler.ToolTip = "ChkReplaceUnitsToolTip"
        '
        'SetChkShowGrid
        '
        Me.SetChkShowGrid.Name = "ChkReplaceUmlauts"
        Me.SetChkShowGrid.Tag = "enEnable"
        Me.SetChkShowGrid.Text = "ChkReplaceUmlauts"
        Me.SetChkShowGrid.ToolTip = "ChkReplaceUmlautsToolTip"
        '
        'SetSepView
        '
        Me.SetSepView.Name = "RibbonSeparator14"
        Me.SetSepView.Tag = "enEnable"
        '
        'SetChkSpaceLine
        '
        Me.SetChkSpaceLine.Name = "ChkSpaceLine"
        Me.SetChkSpaceLine.Tag = "enEnable"
        Me.SetChkSpaceLine.Text = "ChkSpaceLine"
        Me.SetChkSpaceLine.ToolTip = "ChkSpaceLineToolTip"
        '
        'SetChkItalic
        '
        Me.SetChkItalic.Name = "ChkDbSpace"
        Me.SetChkItalic.Tag = "enEnable"
        Me.SetChkItalic.Text = "ChkDbSpace"
        Me.SetChkItalic.ToolTip = "ChkDbSpaceToolTip"
        '
        'SetChkUnderline
        '
        Me.SetChkUnderline.Name = "ChkCaseSensitive"
        Me.SetChkUnderline.Tag = "enEnable"
        Me.SetChkUnderline.Text = "ChkCaseSensitive"
        Me.SetChkUnderline.ToolTip = "ChkCaseSensitiveToolTip"
        '
        'SetGrpView
        '
        Me.SetGrpView.Items.Add(Me.SetBtnPrint)
        Me.SetGrpView.Items.Add(Me.SetSepFile)
        Me.SetGrpView.Items.Add(Me.SetBtnFaq)
        Me.SetGrpView.Items.Add(Me.SetSepGrid)
        Me.SetGrpView.Items.Add(Me.SetBtnExport)
        Me.SetGrpView.Items.Add(Me.SetSepRuler)
        Me.SetGrpView.Items.Add(Me.SetBtnRedo)
        Me.SetGrpView.Name = "rgTrial"
        Me.SetGrpView.Text = "rgTrial"
        '
        'SetBtnPrint
        '
        Me.SetBtnPrint.LargeImage = CType(resources.GetObject("SetBtnPrint.LargeImage"), System.Drawing.Image)
        Me.SetBtnPrint.Name = "BtnHelp"
        Me.SetBtnPrint.Text = "BtnLocalHelp"
        Me.SetBtnPrint.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnPrint.ToolTip = "BtnHelpToolTip"
        '
        'SetSepFile
        '
        Me.SetSepFile.Name = "RibbonSeparator15"
        '
        'SetBtnFaq
        '
        Me.SetBtnFaq.LargeImage = CType(resources.GetObject("SetBtnFaq.LargeImage"), System.Drawing.Image)
        Me.SetBtnFaq.Name = "BtnFaq"
        Me.SetBtnFaq.SmallImage = CType(resources.GetObject("SetBtnFaq.SmallImage"), System.Drawing.Image)
        Me.SetBtnFaq.Text = "BtnFaq"
        Me.SetBtnFaq.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnFaq.ToolTip = "BtnFaqToolTip"
        '
        'SetSepGrid
        '
        Me.SetSepGrid.Name = "RibbonSeparator10"
        '
        'SetBtnExport
        '
        Me.SetBtnExport.Enabled = False
        Me.SetBtnExport.LargeImage = CType(resources.GetObject("SetBtnExport.LargeImage"), System.Drawing.Image)
        Me.SetBtnExport.Name = "BtnSettings"
        Me.SetBtnExport.SmallImage = CType(resources.GetObject("SetBtnExport.SmallImage"), System.Drawing.Image)
        Me.SetBtnExport.Text = "BtnSettings"
        Me.SetBtnExport.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnExport.ToolTip = "BtnSettingsToolTip"
        '
        'SetSepRuler
        '
        Me.SetSepRuler.Name = "RibbonSeparator13"
        Me.SetSepRuler.Tag = "enLicense"
        Me.SetSepRuler.Visible = False
        '
        'SetBtnRedo
        '
        Me.SetBtnRedo.LargeImage = CType(resources.GetObject("SetBtnRedo.LargeImage"), System.Drawing.Image)
        Me.SetBtnRedo.Name = "BtnBuyLizenz"
        Me.SetBtnRedo.SmallImage = CType(resources.GetObject("SetBtnRedo.SmallImage"), System.Drawing.Image)
        Me.SetBtnRedo.Text = "BtnBuyLizenz"
        Me.SetBtnRedo.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.SetBtnRedo.ToolTip = "BtnBuyLizenzToolTip"
        Me.SetBtnRedo.Visible = False
        '
        'rgTextCompare
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.SetRibbon)
        Me.Name = "rgTextCompare"
        Me.Size = New System.Drawing.Size(1500, 147)
        CType(Me.SetRibbon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SetRibbon As C1.Win.C1Ribbon.C1Ribbon
    Friend WithEvents SetApplicationMenu As C1.Win.C1Ribbon.RibbonApplicationMenu
    Friend WithEvents SetConfigToolBar As C1.Win.C1Ribbon.RibbonConfigToolBar
    Friend WithEvents SetQuickAccessBar As C1.Win.C1Ribbon.RibbonQat
    Friend WithEvents SetBtnHome As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetTabHome As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents SetGrpFile As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents SetBtnOpen As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetGrpView As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents SetBtnPrint As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetSepFile As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetBtnFaq As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetBtnExport As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetGrpDialog As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents SetCmbZoom As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents SetCmbLayout As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents SetCmbPageSize As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents SetChkBold As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetChkItalic As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetChkUnderline As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetSepView As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetSepEdit As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetGrpProtocol As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents SetTbEdit As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents SetCmbSync As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents SetBtnUndo As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetSepProtocol As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetChkSynchronize As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetChkShowRuler As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetChkShowGrid As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetSepRuler As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetSepGrid As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetBtnRedo As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetBtnCopy As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetGrpClipboard As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents SetTbClipboard As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents SetBtnPaste As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetCmbFontFamily As C1.Win.C1Ribbon.RibbonFontComboBox
    Friend WithEvents SetCmbTheme As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents SetBtnFontColor As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetBtnSettings As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetSepSettings As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SetChkAutoCorrect As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetChkSpellCheck As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetTbFormat As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents SetTbModeView As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents SetBtnHelp As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SetCmbSortOrder As C1.Win.C1Ribbon.RibbonComboBox
    Friend WithEvents SetChkLineNumbers As C1.Win.C1Ribbon.RibbonCheckBox
    Friend WithEvents SetChkSpaceLine As C1.Win.C1Ribbon.RibbonCheckBox
End Class
