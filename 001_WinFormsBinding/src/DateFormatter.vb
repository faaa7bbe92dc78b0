Imports System.Windows.Forms

Public Class DateFormatter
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

    ' IsDate accepts Date values and strings the current culture can parse as dates. Anything
    ' else, including Nothing, formats as Nothing.
    If IsDate(Value) Then
      Return CDate(Value).ToString(m_format)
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

    ' Text that is not a date is returned unchanged as a String, so "abc" reaches the source as
    ' "abc".
    If IsDate(Value) Then
      Return CDate(Value)
    Else
      Return Value
    End If
  End Function
End Class
