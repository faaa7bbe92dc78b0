<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.Ribbon = New C1.Win.C1Ribbon.C1Ribbon()
        Me.ApplicationMenu = New C1.Win.C1Ribbon.RibbonApplicationMenu()
        Me.LeftSplitButton = New C1.Win.C1Ribbon.RibbonSplitButton()
        Me.LeftSeparator = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.OpenButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.SaveButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.SaveAsButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.FirstSeparator = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.PrintButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.HelpMenuButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.ToolButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.ThirdSeparator = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.PluginsButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.SecondSeparator = New C1.Win.C1Ribbon.RibbonSeparator()
        Me.CloseButton = New C1.Win.C1Ribbon.RibbonButton()
        Me.RightPaneFirstItem = New C1.Win.C1Ribbon.RibbonListItem()
        Me.RightPaneSecondItem = New C1.Win.C1Ribbon.RibbonListItem()
        Me.ConfigToolBar = New C1.Win.C1Ribbon.RibbonConfigToolBar()
        Me.LanguageSplitButton = New C1.Win.C1Ribbon.RibbonSplitButton()
        Me.LanguageMenu = New C1.Win.C1Ribbon.RibbonMenu()
        Me.LogMenu = New C1.Win.C1Ribbon.RibbonMenu()
        Me.QuickAccessToolBar = New C1.Win.C1Ribbon.RibbonQat()
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBarControl = New C1.Win.C1Ribbon.C1StatusBar()
        Me.ProgressBar = New C1.Win.C1Ribbon.RibbonProgressBar()
        Me.StatusLabel = New C1.Win.C1Ribbon.RibbonLabel()
        Me.ProgressLabel = New C1.Win.C1Ribbon.RibbonLabel()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.TopDock = New C1.Win.C1Command.C1CommandDock()
        Me.BottomDock = New C1.Win.C1Command.C1CommandDock()
        Me.RightDock = New C1.Win.C1Command.C1CommandDock()
        Me.LeftDock = New C1.Win.C1Command.C1CommandDock()
        CType(Me.Ribbon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContentPanel.SuspendLayout()
        CType(Me.TopDock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomDock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RightDock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeftDock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Ribbon
        '
        Me.Ribbon.ApplicationMenuHolder = Me.ApplicationMenu
        Me.Ribbon.ConfigToolBarHolder = Me.ConfigToolBar
        Me.Ribbon.Location = New System.Drawing.Point(0, 0)
        Me.Ribbon.Name = StringResources.GetString(1793912506)
        Me.Ribbon.QatHolder = Me.QuickAccessToolBar
        Me.Ribbon.Size = New System.Drawing.Size(950, 48)
        Me.Ribbon.VisualStyle = CType(6, C1.Win.C1Ribbon.VisualStyle)
        '
        'ApplicationMenu
        '
        Me.ApplicationMenu.LeftPaneItems.Add(Me.LeftSplitButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.LeftSeparator)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.OpenButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.SaveButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.SaveAsButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.FirstSeparator)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.PrintButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.HelpMenuButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.ToolButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.ThirdSeparator)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.PluginsButton)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.SecondSeparator)
        Me.ApplicationMenu.LeftPaneItems.Add(Me.CloseButton)
        Me.ApplicationMenu.Name = StringResources.GetString(1793912459)
        Me.ApplicationMenu.RightPaneItems.Add(Me.RightPaneFirstItem)
        Me.ApplicationMenu.RightPaneItems.Add(Me.RightPaneSecondItem)
        '
        'LeftSplitButton
        '
        Me.LeftSplitButton.Name = StringResources.GetString(1793912552)
        Me.LeftSplitButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793912570)), System.Drawing.Image)
        Me.LeftSplitButton.Text = StringResources.GetString(1793912543)
        Me.LeftSplitButton.Visible = False
        '
        'LeftSeparator
        '
        Me.LeftSeparator.Name = StringResources.GetString(1793912362)
        Me.LeftSeparator.Visible = False
        '
        'OpenButton
        '
        Me.OpenButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793912324)), System.Drawing.Image)
        Me.OpenButton.Name = StringResources.GetString(1793912030)
        Me.OpenButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793912345)), System.Drawing.Image)
        Me.OpenButton.Text = StringResources.GetString(1793912446)
        '
        'SaveButton
        '
        Me.SaveButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793912393)), System.Drawing.Image)
        Me.SaveButton.Name = StringResources.GetString(1793911848)
        Me.SaveButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793912750)), System.Drawing.Image)
        Me.SaveButton.Text = StringResources.GetString(1793912707)
        '
        'SaveAsButton
        '
        Me.SaveAsButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793912729)), System.Drawing.Image)
        Me.SaveAsButton.Name = StringResources.GetString(1793911866)
        Me.SaveAsButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793912824)), System.Drawing.Image)
        Me.SaveAsButton.Text = StringResources.GetString(1793912799)
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = StringResources.GetString(1793912636)
        '
        'PrintButton
        '
        Me.PrintButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793912587)), System.Drawing.Image)
        Me.PrintButton.Name = StringResources.GetString(1793911830)
        Me.PrintButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793912683)), System.Drawing.Image)
        Me.PrintButton.Text = StringResources.GetString(1793912651)
        Me.PrintButton.Visible = False
        '
        'HelpMenuButton
        '
        Me.HelpMenuButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793908896)), System.Drawing.Image)
        Me.HelpMenuButton.Name = StringResources.GetString(1793911907)
        Me.HelpMenuButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793908864)), System.Drawing.Image)
        Me.HelpMenuButton.Text = StringResources.GetString(1793908960)
        '
        'ToolButton
        '
        Me.ToolButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793908984)), System.Drawing.Image)
        Me.ToolButton.Name = StringResources.GetString(1793911928)
        Me.ToolButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793908954)), System.Drawing.Image)
        Me.ToolButton.Text = StringResources.GetString(1793908740)
        '
        'ThirdSeparator
        '
        Me.ThirdSeparator.Name = StringResources.GetString(1793908763)
        '
        'PluginsButton
        '
        Me.PluginsButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793908850)), System.Drawing.Image)
        Me.PluginsButton.Name = StringResources.GetString(1793911895)
        Me.PluginsButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793908822)), System.Drawing.Image)
        Me.PluginsButton.Text = StringResources.GetString(1793912193)
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = StringResources.GetString(1793909162)
        '
        'CloseButton
        '
        Me.CloseButton.LargeImage = CType(resources.GetObject(StringResources.GetString(1793909121)), System.Drawing.Image)
        Me.CloseButton.Name = StringResources.GetString(1793912224)
        Me.CloseButton.SmallImage = CType(resources.GetObject(StringResources.GetString(1793909147)), System.Drawing.Image)
        Me.CloseButton.Text = StringResources.GetString(1793909245)
        '
        'RightPaneFirstItem
        '
        Me.RightPaneFirstItem.Name = StringResources.GetString(1793909187)
        '
        'RightPaneSecondItem
        '
        Me.RightPaneSecondItem.Name = StringResources.GetString(1793909209)
        '
        'ConfigToolBar
        '
        Me.ConfigToolBar.Items.Add(Me.LanguageSplitButton)
        Me.ConfigToolBar.Items.Add(Me.LanguageMenu)
        Me.ConfigToolBar.Items.Add(Me.LogMenu)
        Me.ConfigToolBar.Name = StringResources.GetString(1793909047)
        '
        'LanguageSplitButton
        '
        Me.LanguageSplitButton.Name = StringResources.GetString(1793909002)
        Me.LanguageSplitButton.Text = StringResources.GetString(1793909092)
        '
        'LanguageMenu
        '
        Me.LanguageMenu.Name = StringResources.GetString(1793909098)
        Me.LanguageMenu.Text = StringResources.GetString(1793909114)
        '
        'LogMenu
        '
        Me.LogMenu.Name = StringResources.GetString(1793909070)
        Me.LogMenu.SmallImage = CType(resources.GetObject(StringResources.GetString(1793909084)), System.Drawing.Image)
        '
        'QuickAccessToolBar
        '
        Me.QuickAccessToolBar.Name = StringResources.GetString(1793909429)
        '
        'IconList
        '
        Me.IconList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.IconList.ImageSize = New System.Drawing.Size(16, 16)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        '
        'StatusBarControl
        '
        Me.StatusBarControl.LeftPaneItems.Add(Me.ProgressBar)
        Me.StatusBarControl.LeftPaneItems.Add(Me.StatusLabel)
        Me.StatusBarControl.LeftPaneItems.Add(Me.ProgressLabel)
        Me.StatusBarControl.Location = New System.Drawing.Point(0, 589)
        Me.StatusBarControl.Name = StringResources.GetString(1793909382)
        Me.StatusBarControl.Size = New System.Drawing.Size(950, 22)
        Me.StatusBarControl.VisualStyle = CType(6, C1.Win.C1Ribbon.VisualStyle)
        '
        'ProgressBar
        '
        Me.ProgressBar.Name = StringResources.GetString(1793909399)
        Me.ProgressBar.Width = 150
        '
        'StatusLabel
        '
        Me.StatusLabel.Font = New System.Drawing.Font(StringResources.GetString(1793911019), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Name = StringResources.GetString(1793909474)
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Font = New System.Drawing.Font(StringResources.GetString(1793911019), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgressLabel.Name = StringResources.GetString(1793909501)
        Me.ProgressLabel.Text = StringResources.GetString(1793910965)
        '
        'ContentPanel
        '
        Me.ContentPanel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ContentPanel.Controls.Add(Me.TopDock)
        Me.ContentPanel.Controls.Add(Me.BottomDock)
        Me.ContentPanel.Controls.Add(Me.RightDock)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(161, 48)
        Me.ContentPanel.Name = StringResources.GetString(1793910944)
        Me.ContentPanel.Size = New System.Drawing.Size(789, 541)
        Me.ContentPanel.TabIndex = 6
        '
        'TopDock
        '
        Me.TopDock.AutoDockBottom = False
        Me.TopDock.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.TopDock.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopDock.FloatHide = CType(1, C1.Win.C1Command.FloatHide)
        Me.TopDock.Id = 54
        Me.TopDock.Location = New System.Drawing.Point(0, 0)
        Me.TopDock.Name = StringResources.GetString(1793909448)
        Me.TopDock.Size = New System.Drawing.Size(658, 451)
        '
        'BottomDock
        '
        Me.BottomDock.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BottomDock.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomDock.Id = 39
        Me.BottomDock.Location = New System.Drawing.Point(0, 451)
        Me.BottomDock.Name = StringResources.GetString(1793909286)
        Me.BottomDock.Size = New System.Drawing.Size(658, 90)
        '
        'RightDock
        '
        Me.RightDock.BackColor = System.Drawing.SystemColors.Control
        Me.RightDock.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightDock.Id = 39
        Me.RightDock.Location = New System.Drawing.Point(658, 0)
        Me.RightDock.Name = StringResources.GetString(1793909311)
        Me.RightDock.Size = New System.Drawing.Size(131, 541)
        Me.RightDock.Visible = False
        '
        'LeftDock
        '
        Me.LeftDock.BackColor = System.Drawing.SystemColors.ControlLight
        Me.LeftDock.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftDock.Id = 12
        Me.LeftDock.Location = New System.Drawing.Point(0, 48)
        Me.LeftDock.Name = StringResources.GetString(1793909271)
        Me.LeftDock.Size = New System.Drawing.Size(161, 541)
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(950, 611)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.LeftDock)
        Me.Controls.Add(Me.StatusBarControl)
        Me.Controls.Add(Me.Ribbon)
        Me.Icon = CType(resources.GetObject(StringResources.GetString(1793909358)), System.Drawing.Icon)
        Me.Name = StringResources.GetString(1793909375)
        Me.Text = StringResources.GetString(1793909326)
        CType(Me.Ribbon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContentPanel.ResumeLayout(False)
        CType(Me.TopDock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomDock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RightDock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeftDock, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Ribbon As C1.Win.C1Ribbon.C1Ribbon
    Friend WithEvents ApplicationMenu As C1.Win.C1Ribbon.RibbonApplicationMenu
    Friend WithEvents ConfigToolBar As C1.Win.C1Ribbon.RibbonConfigToolBar
    Friend WithEvents QuickAccessToolBar As C1.Win.C1Ribbon.RibbonQat
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents LanguageMenu As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents LanguageSplitButton As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents OpenButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SaveButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SaveAsButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents FirstSeparator As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents CloseButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents PluginsButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SecondSeparator As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RightPaneFirstItem As C1.Win.C1Ribbon.RibbonListItem
    Friend WithEvents RightPaneSecondItem As C1.Win.C1Ribbon.RibbonListItem
    Friend WithEvents LeftSplitButton As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents LeftSeparator As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents PrintButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents HelpMenuButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButton As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ThirdSeparator As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents StatusBarControl As C1.Win.C1Ribbon.C1StatusBar
    Friend WithEvents ProgressBar As C1.Win.C1Ribbon.RibbonProgressBar
    Friend WithEvents StatusLabel As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents ProgressLabel As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents RightDock As C1.Win.C1Command.C1CommandDock
    Friend WithEvents BottomDock As C1.Win.C1Command.C1CommandDock
    Friend WithEvents TopDock As C1.Win.C1Command.C1CommandDock
    Friend WithEvents LeftDock As C1.Win.C1Command.C1CommandDock
    Friend WithEvents LogMenu As C1.Win.C1Ribbon.RibbonMenu
End Class
