' IBinder ties one control property to a data member, a null value and a source. IBindingFormatter
' turns values into display text and parses text back.
Imports System.Windows.Forms

Public Interface IBinder

  Property Ctrl() As Control
  Property PropertyName() As String
  Property DataMember() As String
  Property ControlType() As Type
  Property NullValue() As Object
  Property DataSource() As Object
  WriteOnly Property Formatter() As IBindingFormatter
  Sub Redraw()
End Interface

Public Interface IBindingFormatter

  Function Format(ByVal Value As Object) As String
  Function Parse(ByVal Value As String) As Object
End Interface
