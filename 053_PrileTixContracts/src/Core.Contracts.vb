' Supplies two UI helpers: RibbonOptionGroup, a ribbon group whose check boxes act as one set of
' radio options with each caption mapped to a value object, and UIControl, a record that ties a
' name and caption to any control object, a tag and named children. AddRadioButton registers each
' caption in two dictionaries and wires the click handler. That handler keeps only the clicked box
' checked and raises ValueChanged with the caption's value. SelectedValue reads or sets the choice
' by scanning the same dictionaries, which are keyed by caption and must stay in step with each
' box's Text.
Imports Localization.Contracts
Imports ObjectFactory.Contracts
Imports SqlConnector.Contracts
Imports TCPIPConnector.Contracts
Imports ttActivator.Contracts
Imports System.Windows.Forms

Public Class RibbonOptionGroup : Inherits C1.Win.C1Ribbon.RibbonGroup : Implements PrileTix.Contracts.IRibbonOptionGroup
    Public Event ValueChanged(ByVal SelectdedValue As Object) Implements IRibbonOptionGroup.ValueChanged
    ''' <summary>
    ''' Caption to value; filled only by AddRadioButton, always together with m_RadioButtons under
    ''' the same key.
    ''' </summary>
    Private m_Values As Generic.IDictionary(Of String, Object) = New Generic.Dictionary(Of String, Object)
    Private m_RadioButtons As Generic.IDictionary(Of String, C1.Win.C1Ribbon.RibbonCheckBox) = New Generic.Dictionary(Of String, C1.Win.C1Ribbon.RibbonCheckBox)

    Sub New(ByVal caption As String)
        MyBase.New(caption)
    End Sub

    ''' <summary>
    ''' Handles every box's Click. Only when the clicked box ends up checked does it set each box's
    ''' Checked to whether its Text equals the clicked Text, which leaves that one box checked, and
    ''' then raise ValueChanged. A click that leaves the box unchecked changes nothing else and
    ''' raises no event, so the group can be left with no selection. If a box's Text no longer
    ''' matches a caption key, the value lookup throws KeyNotFoundException.
    ''' </summary>
    Private Sub RadioButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rb As C1.Win.C1Ribbon.RibbonCheckBox = CType(sender, C1.Win.C1Ribbon.RibbonCheckBox)
            If rb.Checked Then
                For Each kv As KeyValuePair(Of String, C1.Win.C1Ribbon.RibbonCheckBox) In m_RadioButtons
                    kv.Value.Checked = kv.Value.Text = rb.Text
                Next
                RaiseEvent ValueChanged(m_Values(rb.Text))
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' m_Values.Add runs first. It throws ArgumentException on a caption already added and
    ''' ArgumentNullException on Nothing, before the box is stored, shown or wired, so both maps
    ''' stay in step. The new box starts unchecked and leaves the current selection as it was.
    ''' </summary>
    Public Sub AddRadioButton(ByVal caption As String, ByVal value As Object) Implements IRibbonOptionGroup.AddRadioButton
        Try
            Dim button As New C1.Win.C1Ribbon.RibbonCheckBox
            button.Name = caption
            button.Text = caption
            Dim LinkedButton = button

            m_Values.Add(caption, value)
            m_RadioButtons.Add(caption, LinkedButton)
            Items.Add(LinkedButton)
            AddHandler button.Click, AddressOf RadioButton_Click

            LinkedButton.Checked = False

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Get returns the value of the first checked box met while enumerating m_RadioButtons, or
    ''' Nothing when no box is checked.
    ''' </summary>
    Public Property SelectedValue() As Object Implements IRibbonOptionGroup.SelectedValue
        Get
            For Each kv As KeyValuePair(Of String, C1.Win.C1Ribbon.RibbonCheckBox) In m_RadioButtons
                If kv.Value.Checked Then
                    Return m_Values(kv.Key)
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As Object)
            ' Checks each box whose value equals value under VB's Object = comparison and unchecks
            ' the rest. A value with no match clears the group, and a value shared by several
            ' captions checks all of them; the setter itself raises no ValueChanged.
            For Each kv As KeyValuePair(Of String, Object) In m_Values
                m_RadioButtons(kv.Key).Checked = kv.Value = value
            Next
        End Set
    End Property


End Class

''' <summary>
''' The record in which the notifier hands out and takes back ribbon tabs, ribbon groups, tab pages
''' and nav-bar panels.
''' </summary>
Public Class UIControl
    Private m_strName As String
    Private m_strCaption As String
    Private m_objControl As Object
    Private m_objTag As Object
    Private m_dicChildren As IDictionary(Of String, UIControl) = Nothing

    ''' <summary>
    ''' Leaves Children as Nothing; only the name and caption constructor creates the empty child
    ''' dictionary, so code built on this constructor must not add children without first checking
    ''' Children.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal caption As String)
        Me.Name = name
        Me.Caption = caption
        m_dicChildren = New Dictionary(Of String, UIControl)
    End Sub


    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return m_strCaption
        End Get
        Set(ByVal value As String)
            m_strCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so a caller must cast it to the control type it expects.
    ''' </summary>
    Public Property Control() As Object
        Get
            Return m_objControl
        End Get
        Set(ByVal value As Object)
            m_objControl = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return m_objTag
        End Get
        Set(ByVal value As Object)
            m_objTag = value
        End Set
    End Property

    Public ReadOnly Property Children() As IDictionary(Of String, UIControl)
        Get
            Return m_dicChildren
        End Get
    End Property
End Class
