Imports System.Windows.Forms

Public Class DoubleFormatter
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

    ' Non-numeric values, including Nothing, format as Nothing. The format string is applied
    ' through Strings.Format.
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

    ' CDbl parses with the current culture into a binary Double, so "0.1" becomes the nearest
    ' Double, not exactly 0.1. Non-numeric text passes through unchanged.
    If IsNumeric(Value) Then
      Return CDbl(Value)
    Else
      Return Value
    End If
  End Function
End Class
