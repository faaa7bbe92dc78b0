Imports System.Windows.Forms

Public Class DecimalFormatter
  Implements IBindingFormatter

  ' ************************************************************************************************************************************************
#Region "Members and Properties"

  ''' <summary>
  ''' Initialize and set the Format
  ''' </summary>
  ''' <param name="Format">Format String</param>
  Public Sub New(ByVal Format As String)

    m_format = Format
  End Sub

  Private m_format As String = String.Empty

#End Region
  ' ************************************************************************************************************************************************

  ''' <summary>
  ''' Convert the Value to a given Format and more
  ''' </summary>
  ''' <param name="Value">Value implicite</param>
  ''' <returns>Modified Value</returns>
  Public Function Format(ByVal Value As Object) As String Implements IBindingFormatter.Format

    ' Non-numeric values, including Nothing, format as Nothing. With format "#,##0.00" under an
    ' en-US culture, 1234.5 becomes "1,234.50".
    If IsNumeric(Value) Then
      Return Strings.Format(Value, m_format)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Convert the Value to a given Format and more
  ''' </summary>
  ''' <param name="Value">String implizite</param>
  ''' <returns>Modified Value (Object)</returns>
  Public Function Parse(ByVal Value As String) As Object Implements IBindingFormatter.Parse

    ' CDec parses with the current culture and keeps decimal digits exact, so "0.1" is stored as
    ' 0.1. Non-numeric text passes through as a String.
    If IsNumeric(Value) Then
      Return CDec(Value)
    Else
      Return Value
    End If
  End Function
End Class
