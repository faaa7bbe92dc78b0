Imports System.Windows.Forms
Imports System.Collections

''' <summary>
''' Keeps one binder per data member next to the BindingSource. Each Add method builds a binder
''' for a control and registers it under its DataMember.
''' </summary>
Public Class Bindings
  Inherits BindingSource

  ' ************************************************************************************************************************************************
#Region "Members and Properties"

  ''' <summary>
  ''' Keyed by DataMember. Hashtable.Add throws on a duplicate or Nothing key, so each data member
  ''' can be bound to only one control.
  ''' </summary>
  Private m_hash As New Hashtable

  ''' <summary>
  ''' Returns the live table, not a copy. Clear puts a new table in its place, so a reference
  ''' taken earlier still holds the old binders.
  ''' </summary>
  Public ReadOnly Property Binders As Hashtable
    Get
      Return m_hash
    End Get
  End Property

  ''' <summary>
  ''' Returns the current DataSource object
  ''' </summary>
  Public Shadows Property DataSource As Object
    Get
      Return MyBase.DataSource
    End Get

    Set(ByVal value As Object)
      ' Holds the key of the binder being updated so the error message names the failing data
      ' member. It is still empty if the base assignment itself throws.
      Dim iKey As String = String.Empty
      Try
        MyBase.DataSource = value
        For Each myEntry As DictionaryEntry In m_hash
          iKey = CStr(myEntry.Key)
          ' Binders are updated in hash order, not insertion order. A throw stops the loop:
          ' binders before it are on the new source and those after it are untouched.
          CType(myEntry.Value, IBinder).DataSource = Nothing
          CType(myEntry.Value, IBinder).DataSource = value
        Next
      Catch
        ' Any failure becomes an ArgumentException whose message starts with that key. The
        ' original exception is not attached as the inner exception.
        Throw New ArgumentException(iKey & Global.WinForms.Binding.My.Resources.Messages.DataSource)
      End Try
    End Set
  End Property

#End Region
  ' ************************************************************************************************************************************************

  ' ****************************************************************************************
  ' Binder-Methoden
  ' ****************************************************************************************
#Region "Binder Methoden"

  ''' <summary>
  ''' Here Clear means unbinding: every binder and control binding is detached and all binders are
  ''' forgotten.
  ''' </summary>
  Public Overrides Sub Clear()
    ' This goes through the shadowed DataSource setter, so the base source and every binder get
    ' Nothing before the control bindings are removed.
    DataSource = Nothing
    For Each myEntry As DictionaryEntry In m_hash
      CType(myEntry.Value, IBinder).Ctrl.DataBindings.Clear()
      CType(myEntry.Value, IBinder).DataSource = Nothing
    Next
    ' The new table is assigned after the loop because the table cannot change while For Each
    ' enumerates it.
    m_hash = New Hashtable
  End Sub

  ''' <summary>
  ''' Add a Binder for a TextBox
  ''' </summary>
  ''' <typeparam name="T">NullValue Type</typeparam>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <returns>IBinder</returns>
  Public Function AddTextBox(Of T)(ByVal Ctrl As TextBox, _
                                   ByVal DataMember As String, _
                                   ByVal NullValue As T) As IBinder

    Dim myB As New Binder(Of T)(Me)
    myB.Ctrl = Ctrl
    myB.ControlType = GetType(TextBox)
    myB.PropertyName = "Text"
    myB.DataMember = DataMember
    myB.NullValue = NullValue
    AddTextBox = myB
    ' Registration comes last. A duplicate DataMember makes Add throw, so the caller gets the
    ' exception instead of a binder.
    m_hash.Add(DataMember, myB)
  End Function

  ''' <summary>
  ''' Add a Binder for a TextBox
  ''' </summary>
  ''' <typeparam name="T">NullValue Type</typeparam>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <param name="Formatter">Reference to a BindingFormatter Object</param>
  ''' <returns>IBinder</returns>
  Public Function AddTextBox(Of T)(ByVal Ctrl As TextBox, _
                                   ByVal DataMember As String, _
                                   ByVal NullValue As T, _
                                   ByVal Formatter As IBindingFormatter) As IBinder


    Dim myB As New Binder(Of T)(Me)
    myB.Ctrl = Ctrl
    myB.ControlType = GetType(TextBox)
    myB.PropertyName = "Text"
    myB.DataMember = DataMember
    myB.NullValue = NullValue
    myB.Formatter = Formatter
    AddTextBox = myB
    m_hash.Add(DataMember, myB)
  End Function

  ''' <summary>
  ''' Add a Binder for a TextBox-Mask (Name; Title; Format)
  ''' </summary>
  ''' <typeparam name="T">NullValue Type</typeparam>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <param name="FormatMask">Format String</param>
  ''' <returns>IBinder</returns>
  Public Function AddMaskTextBox(Of T)(ByVal Ctrl As MaskedTextBox, _
                                       ByVal DataMember As String, _
                                       ByVal NullValue As T, _
                                       ByVal FormatMask As String) As IBinder

    ' Unlike the other Add methods, any failure here returns Nothing instead of throwing,
    ' including an invalid mask or a duplicate DataMember. The mask stays set on the control
    ' even then.
    Try
      Ctrl.Mask = FormatMask
      Dim myB As New Binder(Of T)(Me)
      myB.Ctrl = Ctrl
      myB.ControlType = GetType(MaskedTextBox)
      myB.PropertyName = "Text"
      myB.DataMember = DataMember
      myB.NullValue = NullValue
      AddMaskTextBox = myB
      m_hash.Add(DataMember, myB)
    Catch
      AddMaskTextBox = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Add a Binder for a CheckBox
  ''' </summary>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <returns>IBinder</returns>
  Public Function AddCheckBox(ByVal Ctrl As CheckBox, _
                              ByVal DataMember As String, _
                              Optional ByVal NullValue As Boolean = False) As IBinder

    ' Two-state only, so Checked maps onto a Boolean. The box starts out showing NullValue.
    Ctrl.ThreeState = False : Ctrl.Checked = NullValue
    Dim myB As New Binder(Of Boolean)(Me)
    myB.Ctrl = Ctrl
    myB.ControlType = GetType(CheckBox)
    myB.PropertyName = "Checked"
    myB.DataMember = DataMember
    myB.NullValue = NullValue
    AddCheckBox = myB
    m_hash.Add(DataMember, myB)
  End Function

  ''' <summary>
  ''' Add a Binder for a RadioButton
  ''' </summary>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <returns>IBinder</returns>
  Public Function AddRadioButton(ByVal Ctrl As RadioButton, _
                                 ByVal DataMember As String) As IBinder

    Dim myB As New Binder(Of Integer)(Me)
    myB.Ctrl = Ctrl
    myB.ControlType = GetType(RadioButton)
    myB.PropertyName = "Checked"
    myB.DataMember = DataMember
    myB.NullValue = False
    AddRadioButton = myB
    m_hash.Add(DataMember, myB)
  End Function

  ''' <summary>
  ''' Add a Binder for a ComboBox
  ''' </summary>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <param name="Style">FlatStyle</param>
  ''' <returns>BindedComboBox</returns>
  Public Function AddComboBox(Of T)(ByVal Ctrl As ComboBox, _
                                     ByVal DataMember As String, _
                                     ByVal NullValue As T, _
                                     Optional ByVal Style As FlatStyle = FlatStyle.Flat) As BindedComboBox

    Try
      Ctrl.FlatStyle = Style

      ' The binder targets the wrapper's Value property, not the ComboBox. The wrapper gets the
      ' binder and member name before registration and is what the caller receives.
      Dim myCombo As New BindedComboBox(Ctrl)
      Dim myB As New Binder(Of T)(Me)
      myB.Ctrl = myCombo
      myB.ControlType = GetType(BindedComboBox)
      myB.PropertyName = "Value"
      myB.DataMember = DataMember
      myB.NullValue = NullValue
      Dim myBinder As IBinder = myB
      myCombo.SetBinder(myBinder)
      myCombo.SetMemberName(DataMember)
      m_hash.Add(DataMember, myB)
      AddComboBox = myCombo
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Add a Binder for a ComboBox
  ''' </summary>
  ''' <param name="Ctrl">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <param name="Formatter">Reference to a BindingFormatter Object</param>
  ''' <param name="Style">FlatStyle</param>
  ''' <returns>BindedComboBox</returns>
  Public Function AddComboBox(Of T)(ByVal Ctrl As ComboBox, _
                                     ByVal DataMember As String, _
                                     ByVal NullValue As T, _
                                     ByVal Formatter As IBindingFormatter, _
                                     Optional ByVal Style As FlatStyle = FlatStyle.Flat) As BindedComboBox

    Try
      Ctrl.FlatStyle = Style

      Dim myCombo As New BindedComboBox(Ctrl)
      Dim myB As New Binder(Of T)(Me)
      myB.Ctrl = myCombo
      myB.ControlType = GetType(BindedComboBox)
      myB.PropertyName = "Value"
      myB.DataMember = DataMember
      myB.Formatter = Formatter
      myB.NullValue = NullValue
      Dim myBinder As IBinder = myB
      myCombo.SetBinder(myBinder)
      myCombo.SetMemberName(DataMember)
      m_hash.Add(DataMember, myB)
      AddComboBox = myCombo
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Add a Binder for a OptionGroup-Box
  ''' </summary>
  ''' <param name="OptionGroupBox">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <returns>IBinder</returns>
  Public Function AddOptionGroup(ByVal OptionGroupBox As OptionGroup, _
                                 ByVal DataMember As String) As IBinder

    ' Uses the group's NullValue as it is at the time of the call. Later changes to
    ' OptionGroup.NullValue do not reach this binder.
    Return AddOptionGroup(OptionGroupBox, DataMember, OptionGroupBox.NullValue)
  End Function

  ''' <summary>
  ''' Add a Binder for a OptionGroup-Box
  ''' </summary>
  ''' <param name="OptionGroupBox">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <returns>IBinder</returns>
  Public Function AddOptionGroup(ByVal OptionGroupBox As OptionGroup, _
                                 ByVal DataMember As String, _
                                 ByVal NullValue As Integer) As IBinder

    Dim myB As New Binder(Of Integer)(Me)
    myB.Ctrl = OptionGroupBox
    myB.ControlType = GetType(OptionGroup)
    myB.PropertyName = "Value"
    myB.DataMember = DataMember
    myB.NullValue = NullValue
    AddOptionGroup = myB
    m_hash.Add(DataMember, myB)
  End Function

  ''' <summary>
  ''' Add a Binder for a TrackBar
  ''' </summary>
  ''' <param name="TrackBar">Related Ctrl Object</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <returns>IBinder</returns>
  Public Function AddTrackBar(ByVal TrackBar As TrackBar, _
                              ByVal DataMember As String, _
                              ByVal NullValue As Integer) As IBinder

    Try
      Dim myB As New Binder(Of Integer)(Me)
      myB.Ctrl = TrackBar
      myB.ControlType = GetType(TrackBar)
      myB.PropertyName = "Value"
      myB.DataMember = DataMember
      myB.NullValue = NullValue
      AddTrackBar = myB
      m_hash.Add(DataMember, myB)
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Add a Control-Binder for an foreign Property
  ''' </summary>
  ''' <typeparam name="T">Property Type</typeparam>
  ''' <param name="Target">Target Object</param>
  ''' <param name="PropertyName">Property name</param>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <param name="NullValue">NullValue</param>
  ''' <returns>IBinder</returns>
  Public Function AddProperty(Of T)(ByVal Target As Object, _
                                    ByVal PropertyName As String, _
                                    ByVal DataMember As String, _
                                    ByVal NullValue As T) As IBinder

    Try
      Dim myProp As New PropertyBinding(Of T)(Target, PropertyName, NullValue)
      Dim myB As Binder(Of T) = Nothing
      myB = New Binder(Of T)(Me)
      myB.Ctrl = myProp
      myB.ControlType = GetType(Control)
      myB.PropertyName = "Value"
      myB.DataMember = DataMember
      ' NullValue comes from the wrapper rather than from the argument, which was handed to the
      ' PropertyBinding constructor.
      myB.NullValue = myProp.GetStoredValue()
      AddProperty = myB
      m_hash.Add(DataMember, myB)
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' find a Ctrl object to a given DataMember
  ''' </summary>
  ''' <param name="DataMember">Related DataMember</param>
  ''' <returns>Ctrl object</returns>
  Friend Function FindControl(ByVal DataMember As String) As Control

    ' An unknown DataMember yields Nothing from the table, so reading Ctrl throws and the catch
    ' returns Nothing. A Nothing key ends the same way.
    Try
      FindControl = CType(m_hash(DataMember), IBinder).Ctrl
    Catch
      FindControl = Nothing
    End Try
  End Function

#End Region
  ' ************************************************************************************************************************************************

#Region "Date Nullvalue"

  ''' <summary>
  ''' Returns a NullValue for 'Nothing'
  ''' </summary>
  ''' <returns>NullValue for 'Nothing'</returns>
  Public Function NullValueDate() As Date
    ' Sentinel for 'no date'. It is the largest value DateTimePicker accepts, so a picker can
    ' still show it, but a real date equal to it cannot be told apart from it.
    NullValueDate = DateTimePicker.MaximumDateTime
  End Function

#End Region

End Class
