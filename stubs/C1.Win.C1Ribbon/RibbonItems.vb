' Stand-in for the ComponentOne ribbon items (C1.Win.C1Ribbon): plain components with the members
' that PrileTix calls. Each item shows itself as a ToolStrip item on the ribbon's tab page.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Ribbon

    Public Enum VisualStyle
        Custom = 0
        Office2007Blue = 1
        Office2007Black = 2
        Office2007Silver = 3
        Office2010Blue = 4
        Office2010Black = 5
        Office2010Silver = 6
        Windows7 = 7
        System = 8
    End Enum

    Public Enum TextImageRelation
        Overlay
        ImageBeforeText
        TextBeforeImage
        ImageAboveText
        TextAboveImage
    End Enum

    Public Enum DropDownAlignment
        AlignLeft
        AlignCenter
        AlignRight
    End Enum

    Public Enum RibbonComboBoxStyle
        [Default]
        DropDownList
    End Enum

    ''' <summary>Base of every ribbon item: a component with a name, text, images and a Click.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonItem
        Inherits Component

        Private m_Text As String = String.Empty
        Private m_Visible As Boolean = True
        Private m_Enabled As Boolean = True
        Private m_ToolTip As String = String.Empty
        Private m_SmallImage As Image
        Friend m_View As ToolStripItem

        Public Event Click As EventHandler
        Public Event MouseEnter As EventHandler

        Public Property Name As String = String.Empty
        Public Property Tag As Object
        Public Property LargeImage As Image
        Public Property Font As Font
        Public Property TextImageRelation As TextImageRelation
        Public Property Selected As Boolean
        Public Property MarginTop As Integer
        Public Property MarginBottom As Integer
        ''' <summary>The collection owner: a group, a tab's item, a menu or the application menu.</summary>
        Public Property Parent As Object

        Public Overridable Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = If(value, String.Empty)
                If m_View IsNot Nothing Then m_View.Text = m_Text
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_View IsNot Nothing Then m_View.Visible = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
                If m_View IsNot Nothing Then m_View.Enabled = value
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return m_ToolTip
            End Get
            Set(value As String)
                m_ToolTip = value
                If m_View IsNot Nothing Then m_View.ToolTipText = value
            End Set
        End Property

        Public Property SmallImage As Image
            Get
                Return m_SmallImage
            End Get
            Set(value As Image)
                m_SmallImage = value
                If m_View IsNot Nothing Then m_View.Image = value
            End Set
        End Property

        ''' <summary>Raises Click as a user's click on the item does.</summary>
        Public Overridable Sub PerformClick()
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>Creates the ToolStrip item that shows this item.</summary>
        Protected Overridable Function CreateViewItem() As ToolStripItem
            Dim b As New ToolStripButton()
            AddHandler b.Click, Sub() PerformClick()
            Return b
        End Function

        Friend Overridable Function GetView() As ToolStripItem
            m_View = CreateViewItem()
            m_View.Name = Name
            m_View.Text = Text
            m_View.Image = SmallImage
            m_View.ToolTipText = ToolTip
            m_View.Visible = Visible
            m_View.Enabled = Enabled
            AddHandler m_View.MouseEnter, Sub(s, e) RaiseEvent MouseEnter(Me, e)
            Return m_View
        End Function

        ''' <summary>Gives the drop-down the views of the panes' items, a separator between panes, and
        ''' lists them again each time it opens, so that items added or changed later show.</summary>
        Friend Shared Function WithItems(view As ToolStripDropDownItem, ParamArray panes As RibbonItemCollection()) As ToolStripDropDownItem
            Dim fill = Sub()
                           view.DropDownItems.Clear()
                           For Each pane In panes
                               If pane.Count > 0 AndAlso view.DropDownItems.Count > 0 Then view.DropDownItems.Add(New ToolStripSeparator())
                               For Each it In pane
                                   view.DropDownItems.Add(it.GetView())
                               Next
                           Next
                       End Sub
            fill()
            AddHandler view.DropDownOpening, Sub() fill()
            Return view
        End Function
    End Class

    ''' <summary>An ordered list of ribbon items that sets each item's Parent to its owner.</summary>
    Public Class RibbonItemCollection
        Inherits Collection(Of RibbonItem)

        Private ReadOnly m_Owner As Object

        Public Sub New(owner As Object)
            m_Owner = owner
        End Sub

        ''' <summary>Finds an item by name, also inside tool bars; throws when there is none.</summary>
        Default Public Overloads ReadOnly Property Item(name As String) As RibbonItem
            Get
                Dim found = Find(name)
                If found Is Nothing Then Throw New ArgumentOutOfRangeException(NameOf(name), name)
                Return found
            End Get
        End Property

        Friend Function Find(name As String) As RibbonItem
            For Each it In Me
                If it.Name = name Then Return it
                Dim tb = TryCast(it, RibbonToolBar)
                If tb IsNot Nothing Then
                    Dim inner = tb.Items.Find(name)
                    If inner IsNot Nothing Then Return inner
                End If
            Next
            Return Nothing
        End Function

        Public Function Contains(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Public Overloads Function Add(item As RibbonItem) As Integer
            MyBase.Add(item)
            Return Count - 1
        End Function

        ''' <summary>Adds a button with the text, as combo boxes list their entries.</summary>
        Public Overloads Function Add(text As String) As Integer
            Return Add(New RibbonButton(text))
        End Function

        Public Sub AddRange(items As RibbonItem())
            For Each it In items
                Add(it)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RibbonItem)
            item.Parent = m_Owner
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me.Items(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonItem

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Sub New(text As String, smallImage As Image)
            Me.Text = text
            Me.SmallImage = smallImage
        End Sub
    End Class

    ''' <summary>A toggle: a click flips Checked, then raises CheckedChanged and Click.</summary>
    Public Class RibbonCheckBox
        Inherits RibbonItem

        Private m_Checked As Boolean

        Public Event CheckedChanged As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Property Checked As Boolean
            Get
                Return m_Checked
            End Get
            Set(value As Boolean)
                If m_Checked = value Then Return
                m_Checked = value
                Dim b = TryCast(m_View, ToolStripButton)
                If b IsNot Nothing Then b.Checked = value
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Overrides Sub PerformClick()
            Checked = Not Checked
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Dim b As New ToolStripButton() With {.Checked = Checked}
            AddHandler b.Click, Sub() PerformClick()
            Return b
        End Function
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Return New ToolStripSeparator()
        End Function
    End Class

    Public Class RibbonLabel
        Inherits RibbonItem

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Return New ToolStripLabel()
        End Function
    End Class

    Public Class RibbonProgressBar
        Inherits RibbonItem

        Private m_Value As Integer

        Public Property Minimum As Integer
        Public Property Maximum As Integer = 100
        Public Property [Step] As Integer = 1
        Public Property Width As Integer = 100

        Public Property Value As Integer
            Get
                Return m_Value
            End Get
            Set(value As Integer)
                m_Value = value
                Dim p = TryCast(m_View, ToolStripProgressBar)
                If p IsNot Nothing Then p.Value = Math.Max(p.Minimum, Math.Min(p.Maximum, value))
            End Set
        End Property

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Return New ToolStripProgressBar() With {.Minimum = Minimum, .Maximum = Maximum, .Value = Math.Max(Minimum, Math.Min(Maximum, m_Value))}
        End Function
    End Class

    ''' <summary>A button with a drop-down list of items.</summary>
    Public Class RibbonMenu
        Inherits RibbonItem

        Private ReadOnly m_Items As RibbonItemCollection

        Public Sub New()
            m_Items = New RibbonItemCollection(Me)
        End Sub

        Public ReadOnly Property Items As RibbonItemCollection
            Get
                Return m_Items
            End Get
        End Property

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Return WithItems(New ToolStripDropDownButton(), m_Items)
        End Function
    End Class

    ''' <summary>A menu whose own part is a button that raises Click.</summary>
    Public Class RibbonSplitButton
        Inherits RibbonMenu

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Dim d As New ToolStripSplitButton()
            AddHandler d.ButtonClick, Sub() PerformClick()
            Return WithItems(d, Items)
        End Function
    End Class

    ''' <summary>A row of items inside a group.</summary>
    Public Class RibbonToolBar
        Inherits RibbonMenu
    End Class

    ''' <summary>An entry of a list (such as the application menu's right pane) that holds items.</summary>
    Public Class RibbonListItem
        Inherits RibbonMenu

        Public Sub New()
        End Sub

        Public Sub New(ParamArray items As RibbonItem())
            Me.Items.AddRange(items)
        End Sub

        Public Property AllowSelection As Boolean

        ''' <summary>The entry shows its first item (text, image, tool tip, MouseEnter); a click on it
        ''' raises the entry's Click.</summary>
        Friend Overrides Function GetView() As ToolStripItem
            Dim v = If(Items.Count > 0, Items(0).GetView(), New ToolStripButton())
            AddHandler v.Click, Sub() PerformClick()
            Return v
        End Function
    End Class

    ''' <summary>Hosts a WinForms control among the ribbon items.</summary>
    Public Class RibbonControlHost
        Inherits RibbonItem

        Public Sub New()
        End Sub

        Public Sub New(control As Control)
            Me.Control = control
        End Sub

        Public Property Control As Control

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Return New ToolStripControlHost(If(Control, New Control()))
        End Function
    End Class

    ''' <summary>A combo box item: a text box with a list of items to choose from.</summary>
    Public Class RibbonComboBox
        Inherits RibbonItem

        Private ReadOnly m_Items As RibbonItemCollection
        Private m_SelectedIndex As Integer = -1
        Private m_Syncing As Boolean

        Public Event SelectedIndexChanged As EventHandler
        Public Event TextChanged As EventHandler

        Public Sub New()
            m_Items = New RibbonItemCollection(Me)
        End Sub

        Public Property Label As String
        Public Property LabelWidth As Integer
        Public Property TextAreaWidth As Integer
        Public Property MaxDropDownItems As Integer = 8
        Public Property DropDownAlign As DropDownAlignment
        Public Property DropDownStyle As RibbonComboBoxStyle
        Public Property TextAlign As HorizontalAlignment
        Public Property [ReadOnly] As Boolean

        Public ReadOnly Property Items As RibbonItemCollection
            Get
                Return m_Items
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return m_SelectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= m_Items.Count Then Throw New ArgumentOutOfRangeException(NameOf(value))
                If value = m_SelectedIndex Then Return
                m_SelectedIndex = value
                If value >= 0 Then SetText(m_Items(value).Text)
                Dim c = TryCast(m_View, ToolStripComboBox)
                If c IsNot Nothing AndAlso Not m_Syncing Then c.SelectedIndex = value
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                SetText(value)
                Dim i = -1
                For k = 0 To m_Items.Count - 1
                    If m_Items(k).Text = MyBase.Text Then i = k : Exit For
                Next
                If i >= 0 Then SelectedIndex = i
            End Set
        End Property

        Private Sub SetText(value As String)
            If MyBase.Text = If(value, String.Empty) Then Return
            MyBase.Text = value
            RaiseEvent TextChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Function CreateViewItem() As ToolStripItem
            Dim c As New ToolStripComboBox()
            c.DropDownStyle = If(DropDownStyle = RibbonComboBoxStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            For Each it In m_Items
                c.Items.Add(it.Text)
            Next
            If m_SelectedIndex >= 0 Then c.SelectedIndex = m_SelectedIndex
            AddHandler c.SelectedIndexChanged, Sub()
                                                   m_Syncing = True
                                                   Try
                                                       SelectedIndex = c.SelectedIndex
                                                   Finally
                                                       m_Syncing = False
                                                   End Try
                                               End Sub
            Return c
        End Function
    End Class

    ''' <summary>A combo box that lists the installed font families.</summary>
    Public Class RibbonFontComboBox
        Inherits RibbonComboBox

        Public Sub New()
            For Each f In FontFamily.Families
                Items.Add(New RibbonButton(f.Name))
            Next
        End Sub
    End Class

End Namespace
