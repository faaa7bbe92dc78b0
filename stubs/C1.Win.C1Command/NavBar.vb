' Stand-in for the ComponentOne navigation bar (C1.Win.C1Command: C1NavBar, C1NavBarPanel,
' C1NavBarButton): a control with a row of buttons, one per panel; a button shows its panel and
' raises ButtonClick. Called members only.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

Namespace C1.Win.C1Command

    Public Enum ButtonArrangementEnum
        [Default] = 0
        Stacked = 1
    End Enum

    ''' <summary>The button of a navigation bar panel.</summary>
    Public Class C1NavBarButton
        Inherits Button

        Friend Sub New(panel As C1NavBarPanel)
            Me.Panel = panel
            Dock = DockStyle.Bottom
        End Sub

        Public ReadOnly Property Panel As C1NavBarPanel
        Public Property SmallImage As Image
        Public Property ImageTransparentColor As Color
    End Class

    ''' <summary>One page of the navigation bar, with its button.</summary>
    Public Class C1NavBarPanel
        Inherits Panel

        Public Sub New()
            Button = New C1NavBarButton(Me)
            Dock = DockStyle.Fill
        End Sub

        Public ReadOnly Property Button As C1NavBarButton
    End Class

    Public Class C1NavBarPanelCollection
        Inherits Collection(Of C1NavBarPanel)

        Private ReadOnly m_Bar As C1NavBar

        Friend Sub New(bar As C1NavBar)
            m_Bar = bar
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As C1NavBarPanel
            Get
                For Each p In Me
                    If p.Name = name Then Return p
                Next
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As C1NavBarPanel)
            MyBase.InsertItem(index, item)
            m_Bar.PanelAdded(item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim p = Me.Items(index)
            MyBase.RemoveItem(index)
            m_Bar.PanelRemoved(p)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each p In Me.ToArray()
                Remove(p)
            Next
        End Sub
    End Class

    ''' <summary>The navigation bar: the selected panel above the panels' buttons.</summary>
    Public Class C1NavBar
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_Panels As C1NavBarPanelCollection
        Private m_Selected As C1NavBarPanel

        Public Event ButtonClick As EventHandler

        Public Sub New()
            m_Panels = New C1NavBarPanelCollection(Me)
        End Sub

        Public Property Collapsed As Boolean
        Public Property PanelHeaderFont As Font
        Public Property PanelHeaderHeight As Integer
        Public Property ShowOptionsMenu As Boolean
        Public Property ButtonArrangement As ButtonArrangementEnum
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public ReadOnly Property Panels As C1NavBarPanelCollection
            Get
                Return m_Panels
            End Get
        End Property

        Public Property SelectedPanel As C1NavBarPanel
            Get
                Return m_Selected
            End Get
            Set(value As C1NavBarPanel)
                m_Selected = value
                For Each p In m_Panels
                    p.Visible = p Is value
                Next
            End Set
        End Property

        Public Property SelectedButton As C1NavBarButton
            Get
                Return If(m_Selected Is Nothing, Nothing, m_Selected.Button)
            End Get
            Set(value As C1NavBarButton)
                SelectedPanel = If(value Is Nothing, Nothing, value.Panel)
            End Set
        End Property

        Friend Sub PanelAdded(p As C1NavBarPanel)
            Controls.Add(p)
            Controls.Add(p.Button)
            AddHandler p.Button.Click, AddressOf Button_Click
            If m_Selected Is Nothing Then SelectedPanel = p Else p.Visible = False
        End Sub

        Friend Sub PanelRemoved(p As C1NavBarPanel)
            RemoveHandler p.Button.Click, AddressOf Button_Click
            Controls.Remove(p)
            Controls.Remove(p.Button)
            If m_Selected Is p Then SelectedPanel = If(m_Panels.Count > 0, m_Panels(0), Nothing)
        End Sub

        Private Sub Button_Click(sender As Object, e As EventArgs)
            SelectedButton = CType(sender, C1NavBarButton)
            RaiseEvent ButtonClick(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
