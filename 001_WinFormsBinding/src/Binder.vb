' Binds one control property to one member of a data object and keeps the two in step, choosing
' behaviour by the name of ControlType. Setting DataSource tears down the previous source's
' binding and handlers, then builds a Windows Forms Binding and attaches handlers that write
' control changes back through PropertyAccess.SetPropertyValue. Setting it to Nothing resets the
' control to NullValue instead. Ctrl, ControlType, PropertyName, DataMember and NullValue must be
' set before DataSource.
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' T is the member's value type, used to cast parsed text and null values for the formatter-backed
''' control.
''' </summary>
Public Class Binder(Of T)
    Implements IBinder
    Private formBinding As Global.System.Windows.Forms.Binding = Nothing
    Private ownerBindings As Bindings = Nothing
    Private myFormatter As IBindingFormatter = Nothing
    Private WithEvents _Ctrl As Control = Nothing
    Public WriteOnly Property Formatter As IBindingFormatter Implements IBinder.Formatter
        Set(value As IBindingFormatter)
            myFormatter = value
        End Set
    End Property

    Sub New(ByVal Bindings As Bindings)
        Me.ownerBindings = Bindings
    End Sub

    Public Property Ctrl As Control Implements IBinder.Ctrl
        Get
            Return _Ctrl
        End Get
        Set(value As Control)
            _Ctrl = value
        End Set
    End Property
    Public Property PropertyName As String Implements IBinder.PropertyName
    Public Property DataMember As String Implements IBinder.DataMember
    Public Property ControlType As Type Implements IBinder.ControlType
    Public Property NullValue As Object Implements IBinder.NullValue

    Private WithEvents _DataSource As Object
    Public Property DataSource As Object Implements IBinder.DataSource
        Get
            Return _DataSource
        End Get
        Set(value As Object)
            Try
                ' Teardown happens before the new value is stored, so each change of source starts
                ' from a control with no binding; the removal cases mirror the attach cases below.
                Ctrl.DataBindings.Clear()
                If formBinding IsNot Nothing Then
                    RemoveHandler formBinding.Format, AddressOf DoFormat
                    RemoveHandler formBinding.Parse, AddressOf DoParse
                End If
                ' Matching uses the plain type name, so a control whose type has another name
                ' falls to no case and gets only the plain Binding.
                Select Case ControlType.Name
                    Case "CheckBox"
                        RemoveHandler DirectCast(Ctrl, CheckBox).Click, AddressOf DoCheckBoxClick
                    Case "OptionGroup"
                        RemoveHandler DirectCast(Ctrl, OptionGroup).ValueChanged, AddressOf DoFormat
                    Case "TrackBar"
                        RemoveHandler DirectCast(Ctrl, TrackBar).ValueChanged, AddressOf DoScroll
                    Case "TextBoxWithFormatter"
                        RemoveHandler DirectCast(Ctrl, INotifyPropertyChanged).PropertyChanged, AddressOf DoFormat
                End Select
                _DataSource = value

                If _DataSource IsNot Nothing Then
                    formBinding = New Global.System.Windows.Forms.Binding(PropertyName,
                                                                          _DataSource,
                                                                          DataMember)
                    ' Binding.NullValue is what the control shows when the member is null or
                    ' DBNull.
                    formBinding.NullValue = Me.NullValue

                    If formBinding IsNot Nothing Then
                        Select Case ControlType.Name
                            Case "CheckBox"
                                AddHandler DirectCast(Ctrl, CheckBox).Click, AddressOf DoCheckBoxClick
                            Case "RadioButton"
                            Case "OptionGroup"
                                AddHandler DirectCast(Ctrl, OptionGroup).ValueChanged, AddressOf DoFormat
                            Case "TrackBar"
                                AddHandler DirectCast(Ctrl, TrackBar).ValueChanged, AddressOf DoScroll
                            Case "TextBox"
                                AddHandler formBinding.Format, AddressOf DoFormat
                                AddHandler formBinding.Parse, AddressOf DoParse
                            Case "BindedComboBox"
                                ' The combo box selection is set directly from the member's
                                ' current value rather than left to the Binding.
                                DirectCast(Ctrl, BindedComboBox).Value = PropertyAccess.GetPropertyValueOrDefault(_DataSource, DataMember, NullValue)
                            Case "TextBoxWithFormatter"
                                Try
                                    'init formatter for first load
                                    PropertyAccess.SetPropertyValue(DirectCast(Ctrl, PropertyBinding(Of T)).GetSource(),
                                                                    DirectCast(Ctrl, PropertyBinding(Of T)).GetPropertyName(),
                                                                    PropertyAccess.GetPropertyValueOrDefault(_DataSource, DataMember, NullValue))
                                Catch
                                    Throw
                                End Try
                                AddHandler DirectCast(Ctrl, INotifyPropertyChanged).PropertyChanged, AddressOf DoFormat
                        End Select

                        Ctrl.DataBindings.Add(formBinding)
                    End If
                Else
                    ' With no source the control is reset by hand. CBool and CInt turn Nothing
                    ' into False and 0, so a Nothing NullValue unchecks a radio button and sets an
                    ' option group to 0, while a CheckBox is left untouched.
                    Select Case ControlType.Name
                        Case "TextBox"
                            CType(Ctrl, TextBox).Text = String.Empty
                        Case "CheckBox"
                        Case "RadioButton"
                            CType(Ctrl, RadioButton).Checked = CBool(NullValue)
                        Case "OptionGroup"
                            CType(Ctrl, OptionGroup).Value = CInt(NullValue)
                        Case "BindedComboBox"
                            DirectCast(Ctrl, BindedComboBox).Value = NullValue
                        Case "TextBoxWithFormatter"
                            DirectCast(Ctrl, PropertyBinding(Of T)).SetValue(CType(NullValue, T))
                    End Select
                End If
            Catch
                Throw
            End Try
        End Set
    End Property
    'fire on format of textbox
    Private Sub DoFormat(ByVal sender As Object, ByVal e As ConvertEventArgs)
        ' Without a formatter the value passes through as the Binding converted it; otherwise the
        ' formatter's output replaces the displayed value.
        If Not myFormatter Is Nothing Then
            Try
                e.Value = myFormatter.Format(e.Value)
            Catch
                Throw
            End Try
        End If
    End Sub

    'fire on parse of textbox
    Private Sub DoParse(ByVal sender As Object, e As ConvertEventArgs)
        If Not myFormatter Is Nothing Then
            Try
                ' Empty text becomes Nothing without reaching the formatter; any other text is
                ' parsed and then cast to T.
                If Not String.IsNullOrEmpty(e.Value.ToString()) Then
                    e.Value = CType(myFormatter.Parse(e.Value.ToString()), T)
                Else
                    e.Value = Nothing
                End If
            Catch
                Throw
            End Try
        End If
        ' The result is written to the source directly, whether or not a formatter ran.
        PropertyAccess.SetPropertyValue(_DataSource, DataMember, e.Value)
    End Sub
    'fire on click of checkbox
    Private Sub DoCheckBoxClick(ByVal sender As Object, e As EventArgs)
        PropertyAccess.SetPropertyValue(_DataSource, DataMember, DirectCast(sender, CheckBox).Checked)
    End Sub
    Private Sub DoScroll(ByVal dtpValue As Object)
        ' Only dates later than DateTimePicker.MinimumDateTime are stored; CDate throws if the
        ' argument cannot convert to a date.
        If Date.Compare(CDate(dtpValue), DateTimePicker.MinimumDateTime) > 0 Then
            PropertyAccess.SetPropertyValue(_DataSource, DataMember, dtpValue)
        End If
    End Sub
    'fire on option group
    Private Sub DoFormat(ByVal iValue As Integer)
        ' This Integer overload is the one matched to OptionGroup.ValueChanged, picked by delegate
        ' signature among the DoFormat overloads.
        PropertyAccess.SetPropertyValue(_DataSource, DataMember, iValue)
    End Sub

    'fire on scroll of trackbar
    Private Sub DoScroll(ByVal sender As Object, e As EventArgs)
        PropertyAccess.SetPropertyValue(_DataSource, DataMember, DirectCast(sender, TrackBar).Value)
    End Sub

    Private Sub DoSetValue(ByVal sValue As Object)
        PropertyAccess.SetPropertyValue(_DataSource, DataMember, sValue)
    End Sub

    Private Sub DoUpdateValue(ByVal sValue As Object)
        PropertyAccess.SetPropertyValue(_DataSource, DataMember, sValue)
    End Sub

    'fire on property change of formatter textbox
    Private Sub DoFormat(ByVal sender As Object, e As PropertyChangedEventArgs)
        ' Any property change on the formatter text box re-reads the source value through Redraw.
        Redraw()
    End Sub

    Public Sub Redraw() Implements IBinder.Redraw
        ' Only the two custom controls are refreshed here; other kinds rely on their Binding.
        Select Case ControlType.Name
            Case "TextBoxWithFormatter"
                DirectCast(Ctrl, PropertyBinding(Of T)).SetValue(CType(PropertyAccess.GetPropertyValueOrDefault(_DataSource, DataMember, NullValue), T))
            Case "BindedComboBox"
                DirectCast(Ctrl, BindedComboBox).Value = PropertyAccess.GetPropertyValueOrDefault(_DataSource, DataMember, NullValue)
        End Select
    End Sub

End Class

'end of namespace
