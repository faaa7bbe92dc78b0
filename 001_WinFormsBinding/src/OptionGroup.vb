' Groups radio buttons under integer values and exposes the selected one as Value. AddRadioButton
' stores each button with its value in a table keyed by button name and hooks its Click event. A
' click goes through Radio_Click into the Value setter, which sets every button's Checked state
' and raises ValueChanged when the number changes.
Imports System.Windows.Forms
Imports System.Collections

Public Class OptionGroup
  Inherits GroupBox

  ' ************************************************************************************************************************************************
#Region "Members and Properties"

  Public Event ValueChanged(ByVal NewValue As Integer)

  Private RadioHash As New Hashtable
  Private m_NullValue As Integer = 0
  Private m_Value As Integer = 0

  ''' <summary>
  ''' Return Null Values from OptionGroup Box
  ''' </summary>
  Public Property NullValue() As Integer
    Get
      Return m_NullValue
    End Get
    Set(ByVal value As Integer)

      m_NullValue = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the current Selected Value in OptionGroup-Box
  ''' </summary>
  ''' <value>Selected Value in OptionGroup-Box</value>
  Public Property Value() As Integer
    Get
      Return m_Value
    End Get
    Set(ByVal value As Integer)

      For Each myEntry As DictionaryEntry In RadioHash
        Dim myRadio As OptionSelection = CType(myEntry.Value, OptionSelection)
        ' If no button holds the requested value, every button is unchecked and neither m_Value
        ' nor the event changes. For example, setting 7 when the buttons hold 1 and 2 clears both,
        ' but Value still returns the old number.
        If myRadio.GetIndex() = value Then
          myRadio.GetRadioButton().Checked = True
          If m_Value <> value Then
            m_Value = value : RaiseEvent ValueChanged(m_Value)
          End If
        Else
          myRadio.GetRadioButton().Checked = False
        End If
      Next
    End Set
  End Property

#End Region
  ' ************************************************************************************************************************************************

  Private Sub Radio_Click(ByVal sender As Object, ByVal e As EventArgs)

    ' E.G. Preventing Circle
    Dim myRadio As OptionSelection = CType(RadioHash(CType(sender, RadioButton).Name), OptionSelection)
    ' This skips a click on the button that already holds the current value, so the setter does
    ' not run again for it.
    If m_Value = myRadio.GetIndex() Then Exit Sub
    Value = myRadio.GetIndex()
  End Sub

  ''' <summary>
  ''' Add a RadioButton
  ''' </summary>
  ''' <param name="Button">RadioButton to add</param>
  ''' <param name="Value">Value represented by the RadioButton</param>
  Public Sub AddRadioButton(ByVal Button As RadioButton, ByVal Value As Integer)
    Dim myWrap As New OptionSelection
    myWrap.SetRadioButton(Button) : myWrap.SetIndex(Value)
    AddHandler Button.Click, AddressOf Radio_Click
    ' Hashtable.Add throws if a button with the same Name was already added, so each button needs
    ' a distinct Name. A button added after Value was set keeps its own Checked state until Value
    ' is set again.
    RadioHash.Add(Button.Name, myWrap)
  End Sub

End Class
