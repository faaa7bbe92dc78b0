' Keeps a ComboBox selection in two-way sync with a bound object through its item values. FillList
' loads the items and builds a table that maps each item's value text to its index, and the Value
' setter selects items through that table. When the user picks an item, Ctrl_OnIndexChange writes
' the selected value back under the member name set by SetMemberName. The bBind flag pauses both
' directions while the list is rebuilt.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class BindedComboBox
    Inherits Control

    Private WithEvents Ctrl As ComboBox
    ''' <summary>
    ''' Keys are "__#" plus the item value's text, and values are item indexes, so the values 10,
    ''' 20, 10 give "__#10"→0 and "__#20"→1.
    ''' </summary>
    Private dic As New Hashtable()
    Private bBind As Boolean = True

    Private propertyName As String = String.Empty


    Private myBinder As IBinder = Nothing


    Private data As Object = Nothing

    Sub New(Ctrl As ComboBox)
        Me.Ctrl = Ctrl

        AddHandler Me.Ctrl.SelectedIndexChanged, AddressOf Ctrl_OnIndexChange
    End Sub

    Friend Sub SetBinder(ByVal myBinder As IBinder)
        Me.myBinder = myBinder
    End Sub


    Friend Sub SetMemberName(ByVal sPropertyName As String)
        Me.propertyName = sPropertyName
    End Sub


    Friend Function ExposeComboBox() As ComboBox
        Return Me.Ctrl
    End Function

    Private Sub Ctrl_OnIndexChange(sender As Object, e As EventArgs)
        ' Only the first entry in this control's DataBindings is written to, and nothing is
        ' written while bBind is False.
        If bBind AndAlso DataBindings.Count > 0 Then
            Dim obj As Object = DataBindings.Item(0).DataSource
            Try
                PropertyAccess.SetPropertyValue(obj, propertyName, Value)
            Catch
                Throw
            End Try
        End If
    End Sub

    Public Sub FillList(ListSource As System.Collections.IList, DisplayMember As String, ValueMember As String,
                        Optional FormatInfo As IFormatProvider = Nothing)
        ' The SelectedIndexChanged events raised while the list is replaced and cleared must not
        ' write a cleared value into the bound object.
        bBind = False

        Ctrl.DataSource = Nothing
        dic.Clear()
        Ctrl.Items.Clear()
        Ctrl.DisplayMember = DisplayMember
        Ctrl.ValueMember = ValueMember
        Ctrl.DropDownStyle = ComboBoxStyle.DropDownList
        Ctrl.AutoCompleteSource = AutoCompleteSource.ListItems
        Ctrl.AutoCompleteMode = AutoCompleteMode.Suggest
        Ctrl.FormatInfo = FormatInfo

        Ctrl.DataSource = ListSource

        For i As Integer = 0 To Ctrl.Items.Count - 1
            Dim vCtrl As Object = PropertyAccess.GetPropertyValueOrDefault(Ctrl.Items(i), ValueMember, -1)
            ' A repeated value keeps the index of its first item.
            If Not dic.ContainsKey("__#" & vCtrl.ToString()) Then
                dic.Add("__#" & vCtrl.ToString(), i)
            End If
        Next

        Ctrl.SelectedIndex = -1
        bBind = True
    End Sub

    Public Property Value As Object
        Get
            Return Ctrl.SelectedValue
        End Get
        Set(value As Object)
            If bBind Then
                Try
                    Dim idx As Integer = -1
                    ' Nothing, DBNull and values whose text is empty all clear the selection with
                    ' index -1.
                    If Not value Is Nothing AndAlso Not value Is DBNull.Value AndAlso value.ToString() <> String.Empty Then
                        Try
                            idx = CInt(dic("__#" & value.ToString()))
                        Catch
                            idx = -1
                        End Try
                    End If
                    Ctrl.SelectedIndex = idx
                Catch
                    Ctrl.SelectedIndex = -1
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' SetBinder must be called first. Setting the binder's source to Nothing makes it drop its
    ''' bindings. ActivateBinding restores the stored object, which must implement
    ''' INotifyPropertyChanged to pass its cast.
    ''' </summary>
    Public Sub SuspendBinding()
        Me.data = myBinder.DataSource
        myBinder.DataSource = Nothing
    End Sub

    Public Sub ActivateBinding()
        myBinder.DataSource = DirectCast(Me.data, INotifyPropertyChanged)
    End Sub
End Class
'end of namespace
