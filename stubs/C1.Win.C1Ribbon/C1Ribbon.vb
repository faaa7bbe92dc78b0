' Stand-in for the ComponentOne ribbon control (C1.Win.C1Ribbon.C1Ribbon, tabs, groups, the
' application menu, tool bars and the status bar): a panel docked at the top that shows its tabs as
' tab pages, each page a tool strip of its groups' items, under a bar with the application menu's
' drop-down at the left and the config tool bar's items at the right. Called members only.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Ribbon

    ''' <summary>A captioned set of items on a tab.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonGroup
        Inherits Component

        Private ReadOnly m_Items As RibbonItemCollection

        ''' <summary>Raised by the group's launcher button, shown beside its caption when handled.</summary>
        Public Event DialogLauncherClick As EventHandler

        Public Sub New()
            m_Items = New RibbonItemCollection(Me)
        End Sub

        Public Sub New(text As String)
            Me.New()
            Me.Text = text
        End Sub

        Public Property Name As String = String.Empty
        Public Property Text As String = String.Empty
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Image As Image

        Public Sub PerformDialogLauncherClick()
            RaiseEvent DialogLauncherClick(Me, EventArgs.Empty)
        End Sub

        Friend ReadOnly Property HasLauncher As Boolean
            Get
                Return DialogLauncherClickEvent IsNot Nothing
            End Get
        End Property
        Public Property ToolTip As String
        ''' <summary>The tab that holds the group; set when the group is added to a tab.</summary>
        Public Property Tab As RibbonTab

        Public ReadOnly Property Items As RibbonItemCollection
            Get
                Return m_Items
            End Get
        End Property
    End Class

    Public Class RibbonGroupCollection
        Inherits Collection(Of RibbonGroup)

        Private ReadOnly m_Tab As RibbonTab

        Public Sub New(tab As RibbonTab)
            m_Tab = tab
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As RibbonGroup
            Get
                For Each g In Me
                    If g.Name = name Then Return g
                Next
                Return Nothing
            End Get
        End Property

        Public Overloads Function Add(group As RibbonGroup) As Integer
            MyBase.Add(group)
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As RibbonGroup)
            item.Tab = m_Tab
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me.Items(index).Tab = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    ''' <summary>One tab of the ribbon: a list of groups.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonTab
        Inherits Component

        Private ReadOnly m_Groups As RibbonGroupCollection

        Public Sub New()
            m_Groups = New RibbonGroupCollection(Me)
        End Sub

        Public Sub New(text As String)
            Me.New()
            Me.Text = text
        End Sub

        Public Property Name As String = String.Empty
        Public Property Text As String = String.Empty
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property ToolTip As String
        ''' <summary>The ribbon that holds the tab; set when the tab is added to a ribbon.</summary>
        Public Property Ribbon As C1Ribbon

        Public ReadOnly Property Groups As RibbonGroupCollection
            Get
                Return m_Groups
            End Get
        End Property

        ''' <summary>True when this is the ribbon's selected tab; setting True selects it.</summary>
        Public Property Selected As Boolean
            Get
                Return Ribbon IsNot Nothing AndAlso Ribbon.SelectedTab Is Me
            End Get
            Set(value As Boolean)
                If value AndAlso Ribbon IsNot Nothing Then Ribbon.SelectedTab = Me
            End Set
        End Property
    End Class

    Public Class RibbonTabCollection
        Inherits Collection(Of RibbonTab)

        Private ReadOnly m_Ribbon As C1Ribbon

        Public Sub New(ribbon As C1Ribbon)
            m_Ribbon = ribbon
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As RibbonTab
            Get
                For Each t In Me
                    If t.Name = name Then Return t
                Next
                Return Nothing
            End Get
        End Property

        Public Overloads Function Add(tab As RibbonTab) As Integer
            MyBase.Add(tab)
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As RibbonTab)
            item.Ribbon = m_Ribbon
            MyBase.InsertItem(index, item)
            m_Ribbon.TabsChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me.Items(index).Ribbon = Nothing
            MyBase.RemoveItem(index)
            m_Ribbon.TabsChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each t In Me
                t.Ribbon = Nothing
            Next
            MyBase.ClearItems()
            m_Ribbon.TabsChanged()
        End Sub
    End Class

    ''' <summary>The application menu: a left pane of commands and a right pane (recent files).</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonApplicationMenu
        Inherits RibbonItem

        Public Sub New()
            LeftPaneItems = New RibbonItemCollection(Me)
            RightPaneItems = New RibbonItemCollection(Me)
        End Sub

        Public ReadOnly Property LeftPaneItems As RibbonItemCollection
        Public ReadOnly Property RightPaneItems As RibbonItemCollection

        ''' <summary>A drop-down button listing the left pane's items, then the right pane's.</summary>
        Protected Overrides Function CreateViewItem() As ToolStripItem
            Return WithItems(New ToolStripDropDownButton(), LeftPaneItems, RightPaneItems)
        End Function
    End Class

    ''' <summary>The tool bar at the ribbon's right end (language, log menus).</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonConfigToolBar
        Inherits RibbonMenu
    End Class

    ''' <summary>The quick access tool bar.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonQat
        Inherits RibbonMenu
    End Class

    ''' <summary>The ribbon: tabs of groups of items, shown as tab pages with a tool strip each, under
    ''' a bar with the application menu and the config tool bar.</summary>
    Public Class C1Ribbon
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_Tabs As RibbonTabCollection
        Private ReadOnly m_View As New TabControl() With {.Dock = DockStyle.Fill}
        Private ReadOnly m_Bar As New ToolStrip() With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        Private m_SelectedTab As RibbonTab
        Private m_ApplicationMenu As RibbonApplicationMenu
        Private m_ConfigToolBar As RibbonConfigToolBar
        Private m_Qat As RibbonQat
        Private m_UpdateCount As Integer
        Private m_Building As Boolean

        Public Event SelectedTabChanged As EventHandler

        Public Sub New()
            m_Tabs = New RibbonTabCollection(Me)
            Dock = DockStyle.Top
            Controls.Add(m_View)
            Controls.Add(m_Bar)
            AddHandler m_View.SelectedIndexChanged, AddressOf View_SelectedIndexChanged
        End Sub

        Public Property VisualStyle As VisualStyle = VisualStyle.Office2010Blue
        Public Property Selectable As Boolean = True

        Public ReadOnly Property Tabs As RibbonTabCollection
            Get
                Return m_Tabs
            End Get
        End Property

        Public Property ApplicationMenuHolder As RibbonApplicationMenu
            Get
                Return m_ApplicationMenu
            End Get
            Set(value As RibbonApplicationMenu)
                m_ApplicationMenu = value
            End Set
        End Property

        Public ReadOnly Property ApplicationMenu As RibbonApplicationMenu
            Get
                If m_ApplicationMenu Is Nothing Then m_ApplicationMenu = New RibbonApplicationMenu()
                Return m_ApplicationMenu
            End Get
        End Property

        Public Property ConfigToolBarHolder As RibbonConfigToolBar
            Get
                Return m_ConfigToolBar
            End Get
            Set(value As RibbonConfigToolBar)
                m_ConfigToolBar = value
            End Set
        End Property

        Public ReadOnly Property ConfigToolBar As RibbonConfigToolBar
            Get
                If m_ConfigToolBar Is Nothing Then m_ConfigToolBar = New RibbonConfigToolBar()
                Return m_ConfigToolBar
            End Get
        End Property

        Public Property QatHolder As RibbonQat
            Get
                Return m_Qat
            End Get
            Set(value As RibbonQat)
                m_Qat = value
            End Set
        End Property

        Public Property SelectedTab As RibbonTab
            Get
                Return m_SelectedTab
            End Get
            Set(value As RibbonTab)
                If value Is m_SelectedTab Then Return
                m_SelectedTab = value
                Dim i = m_Tabs.IndexOf(value)
                If i >= 0 AndAlso i < m_View.TabPages.Count AndAlso Not m_Building Then m_View.SelectedIndex = i
                RaiseEvent SelectedTabChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Like the ribbon, the stand-in sets its own height (the bar, the tab headers and one
        ''' tool strip), whatever height the designer gives.</summary>
        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            MyBase.SetBoundsCore(x, y, width, RibbonHeight, specified)
        End Sub

        Private Const RibbonHeight As Integer = 90

        Public Sub BeginUpdate()
            m_UpdateCount += 1
        End Sub

        Public Sub EndUpdate()
            If m_UpdateCount > 0 Then m_UpdateCount -= 1
            If m_UpdateCount = 0 Then RebuildView()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Friend Sub TabsChanged()
            If m_SelectedTab IsNot Nothing AndAlso Not m_Tabs.Contains(m_SelectedTab) Then m_SelectedTab = Nothing
            If m_SelectedTab Is Nothing AndAlso m_Tabs.Count > 0 Then SelectedTab = m_Tabs(0)
            If m_UpdateCount = 0 Then RebuildView()
        End Sub

        Public Overrides Sub Refresh()
            RebuildView()
            MyBase.Refresh()
        End Sub

        ''' <summary>Shows the application menu and the config tool bar's items (in their order, at the
        ''' right) on the bar, and every visible tab as a page; each page is a tool strip of its groups' items.</summary>
        Private Sub RebuildView()
            m_Building = True
            Try
                m_Bar.Items.Clear()
                If m_ApplicationMenu IsNot Nothing Then m_Bar.Items.Add(m_ApplicationMenu.GetView())
                If m_ConfigToolBar IsNot Nothing Then
                    For k = m_ConfigToolBar.Items.Count - 1 To 0 Step -1
                        Dim v = m_ConfigToolBar.Items(k).GetView()
                        v.Alignment = ToolStripItemAlignment.Right
                        m_Bar.Items.Add(v)
                    Next
                End If
                m_View.TabPages.Clear()
                For Each t In m_Tabs
                    Dim page As New TabPage(t.Text) With {.Name = t.Name, .Tag = t}
                    Dim strip As New ToolStrip() With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden}
                    For Each g In t.Groups
                        If strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator())
                        strip.Items.Add(New ToolStripLabel(g.Text) With {.Font = New Font(strip.Font, FontStyle.Bold), .Visible = g.Visible})
                        If g.HasLauncher Then
                            Dim grp = g
                            Dim launcher As New ToolStripButton("...") With {.Visible = g.Visible, .Enabled = g.Enabled}
                            AddHandler launcher.Click, Sub() grp.PerformDialogLauncherClick()
                            strip.Items.Add(launcher)
                        End If
                        For Each it In g.Items
                            Dim v = it.GetView()
                            If Not g.Visible Then v.Visible = False
                            If Not g.Enabled Then v.Enabled = False
                            strip.Items.Add(v)
                        Next
                    Next
                    page.Controls.Add(strip)
                    If t.Visible Then m_View.TabPages.Add(page)
                Next
                Dim i = m_Tabs.IndexOf(m_SelectedTab)
                Dim pi = If(m_SelectedTab Is Nothing, -1, m_View.TabPages.IndexOfKey(m_SelectedTab.Name))
                If pi >= 0 Then m_View.SelectedIndex = pi
            Finally
                m_Building = False
            End Try
        End Sub

        Private Sub View_SelectedIndexChanged(sender As Object, e As EventArgs)
            If m_Building OrElse m_View.SelectedTab Is Nothing Then Return
            SelectedTab = CType(m_View.SelectedTab.Tag, RibbonTab)
        End Sub
    End Class

    ''' <summary>The status bar: left and right panes of ribbon items on a status strip at the bottom.</summary>
    Public Class C1StatusBar
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_Strip As New StatusStrip() With {.Dock = DockStyle.Fill, .SizingGrip = False}

        Public Sub New()
            LeftPaneItems = New RibbonItemCollection(Me)
            RightPaneItems = New RibbonItemCollection(Me)
            Dock = DockStyle.Bottom
            Height = 22
            Controls.Add(m_Strip)
        End Sub

        Public ReadOnly Property LeftPaneItems As RibbonItemCollection
        Public ReadOnly Property RightPaneItems As RibbonItemCollection
        Public Property VisualStyle As VisualStyle = VisualStyle.Office2010Blue

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Refresh()
        End Sub

        Public Overrides Sub Refresh()
            m_Strip.Items.Clear()
            For Each it In LeftPaneItems
                m_Strip.Items.Add(it.GetView())
            Next
            For Each it In RightPaneItems
                Dim v = it.GetView()
                v.Alignment = ToolStripItemAlignment.Right
                m_Strip.Items.Add(v)
            Next
            MyBase.Refresh()
        End Sub
    End Class

End Namespace
