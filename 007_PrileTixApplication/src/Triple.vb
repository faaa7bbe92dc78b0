' Holds three values of independent types that callers read and replace through paired Get and Set
' methods, and renders all three as one line of text in ToString.
Option Compare Text

Imports System.Text

Friend NotInheritable Class Triple(Of T1, T2, T3)

#Region "Attributes"

  Private _value1 As T1
  Private _value2 As T2
  Private _value3 As T3

#End Region

#Region "ctor"

  Public Sub New(value1 As T1, value2 As T2, value3 As T3)
    _value1 = value1
    _value2 = value2
    _value3 = value3
  End Sub

#End Region

#Region "Properties"

  Public Overrides Function ToString() As String
    Dim sb As StringBuilder = New StringBuilder("Singleton: {")
    ' Each value is appended as Name: 'value' with nothing in between, so values 1, 2 and 3 give
    ' Singleton: {Value1: '1'Value2: '2'Value3: '3'}.
    sb.AppendFormat("{0}: '{1}'", "Value1", _value1)
    sb.AppendFormat("{0}: '{1}'", "Value2", _value2)
    sb.AppendFormat("{0}: '{1}'", "Value3", _value3)
    sb.Append("}"c)
    Return sb.ToString()
  End Function

  Public Function GetFirst() As T1
    Return _value1
  End Function

  Public Sub SetFirst(value As T1)
    _value1 = value
  End Sub

  Public Function GetSecond() As T2
    Return _value2
  End Function

  Public Sub SetSecond(value As T2)
    _value2 = value
  End Sub

  Public Function GetThird() As T3
    Return _value3
  End Function

  Public Sub SetThird(value As T3)
    _value3 = value
  End Sub

#End Region

End Class
