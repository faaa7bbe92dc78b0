' Stand-in for the ComponentOne topic bar and commands (C1.Win.C1Command: C1TopicBar, C1TopicPage,
' C1TopicLink, C1CommandHolder, C1Command, C1CommandMenu, C1CommandLink): the topic bar is a panel
' of captioned pages, each a list of link labels that raise LinkClick. Called members only.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command

    Public Enum C1AnimationEnum
        [Default] = 0
        None = 1
        System = 2
    End Enum

    Public Class C1TopicBarClickEventArgs
        Inherits EventArgs

        Public Sub New(page As C1TopicPage, link As C1TopicLink)
            Me.Page = page
            Me.Link = link
        End Sub

        Public ReadOnly Property Page As C1TopicPage
        Public ReadOnly Property Link As C1TopicLink
    End Class

    Public Delegate Sub C1TopicBarClickEventHandler(sender As Object, e As C1TopicBarClickEventArgs)

    ''' <summary>One link of a topic page.</summary>
    Public Class C1TopicLink
        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Property Text As String
        Public Property Tag As Object
        Public Property ImageIndex As Integer = -1
        Public Property Visible As Boolean = True
        Public Property Page As C1TopicPage

        Public ReadOnly Property Index As Integer
            Get
                Return If(Page Is Nothing, -1, Page.Links.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class C1TopicLinkCollection
        Inherits Collection(Of C1TopicLink)

        Private ReadOnly m_Page As C1TopicPage

        Friend Sub New(page As C1TopicPage)
            m_Page = page
        End Sub

        Public Overloads Function Add(link As C1TopicLink) As Integer
            MyBase.Add(link)
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As C1TopicLink)
            item.Page = m_Page
            MyBase.InsertItem(index, item)
            m_Page.Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me.Items(index).Page = Nothing
            MyBase.RemoveItem(index)
            m_Page.Changed()
        End Sub
    End Class

    ''' <summary>A captioned page of links on a topic bar.</summary>
    Public Class C1TopicPage
        Private m_Visible As Boolean = True
        Private m_Collapsed As Boolean

        Public Sub New()
            Links = New C1TopicLinkCollection(Me)
        End Sub

        Public Sub New(text As String)
            Me.New()
            Me.Text = text
        End Sub

        Public Sub New(text As String, toolTipText As String, imageIndex As Integer, tag As Object, collapsed As Boolean, links As IEnumerable(Of C1TopicLink))
            Me.New(text)
            Me.ToolTipText = toolTipText
            Me.ImageIndex = imageIndex
            Me.Tag = tag
            m_Collapsed = collapsed
            If links IsNot Nothing Then
                For Each l In links
                    Me.Links.Add(l)
                Next
            End If
        End Sub

        Public ReadOnly Property Links As C1TopicLinkCollection
        Public Property ToolTipText As String
        Public Property ImageIndex As Integer = -1
        Public Property Text As String
        Public Property Tag As Object
        Public Property ImageList As ImageList
        Public Property Bar As C1TopicBar

        Public Property PageVisible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                Changed()
            End Set
        End Property

        Public ReadOnly Property Collapsed As Boolean
            Get
                Return m_Collapsed
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return If(Bar Is Nothing, -1, Bar.Pages.IndexOf(Me))
            End Get
        End Property

        Public Sub Collapse()
            m_Collapsed = True
            Changed()
        End Sub

        Public Sub Expand()
            m_Collapsed = False
            Changed()
        End Sub

        Friend Sub Changed()
            If Bar IsNot Nothing Then Bar.RebuildView()
        End Sub
    End Class

    Public Class C1TopicPageCollection
        Inherits Collection(Of C1TopicPage)

        Private ReadOnly m_Bar As C1TopicBar

        Friend Sub New(bar As C1TopicBar)
            m_Bar = bar
        End Sub

        Public Overloads Function Add(page As C1TopicPage) As Integer
            MyBase.Add(page)
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As C1TopicPage)
            item.Bar = m_Bar
            MyBase.InsertItem(index, item)
            m_Bar.RebuildView()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me.Items(index).Bar = Nothing
            MyBase.RemoveItem(index)
            m_Bar.RebuildView()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each p In Me
                p.Bar = Nothing
            Next
            MyBase.ClearItems()
            m_Bar.RebuildView()
        End Sub
    End Class

    ''' <summary>The topic bar: its visible pages, top to bottom, each a caption and its links.</summary>
    Public Class C1TopicBar
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_List As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}

        Public Event LinkClick As C1TopicBarClickEventHandler

        Public Sub New()
            Pages = New C1TopicPageCollection(Me)
            Controls.Add(m_List)
        End Sub

        Public ReadOnly Property Pages As C1TopicPageCollection
        Public Property Animation As C1AnimationEnum
        Public Property ImageList As ImageList
        Public Property PageOffset As Integer
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Friend Sub RebuildView()
            m_List.Controls.Clear()
            For Each p In Pages
                If Not p.PageVisible Then Continue For
                m_List.Controls.Add(New Label() With {.Text = p.Text, .AutoSize = True, .Font = New Font(Font, FontStyle.Bold)})
                If p.Collapsed Then Continue For
                For Each l In p.Links
                    If Not l.Visible Then Continue For
                    Dim ll As New LinkLabel() With {.Text = l.Text, .AutoSize = True}
                    Dim page = p, link = l
                    AddHandler ll.LinkClicked, Sub() RaiseEvent LinkClick(Me, New C1TopicBarClickEventArgs(page, link))
                    m_List.Controls.Add(ll)
                Next
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A command: a named, captioned action with an image that raises Click.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class C1Command
        Inherits Component

        Public Event Click As EventHandler

        Public Property Name As String
        Public Property Text As String
        Public Property Image As Image
        Public Property ShortcutText As String
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True

        Public Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A link that places a command in a menu.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class C1CommandLink
        Inherits Component

        Public Property Text As String
        Public Property Command As C1Command
    End Class

    ''' <summary>A command that opens a menu of command links.</summary>
    Public Class C1CommandMenu
        Inherits C1Command

        Public ReadOnly Property CommandLinks As New List(Of C1CommandLink)
        Public Property HideNonRecentLinks As Boolean
        Public Property ShowToolTips As Boolean
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle
    End Class

    ''' <summary>Holds a form's commands.</summary>
    Public Class C1CommandHolder
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property Commands As New List(Of C1Command)
        Public Property Owner As Control

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
