' Formats text by applying an optional letter case and then a mask, and parses text back by
' removing mask characters. The constructor records each mask character other than '?' as a
' literal in m_charHash. Format fills each '?' with the next character of the value. Parse drops
' any character that is found in that hash.
Imports System.Windows.Forms

Public Class StringFormatter
  Implements IBindingFormatter

  ' ************************************************************************************************************************************************
#Region "Members and Properties"

  Public Enum ECaseMode
    ToUpper
    ToLower
    Undef
  End Enum
  Private m_formatMask As String
  Private m_charHash As New Hashtable
  Private m_caseMode As ECaseMode = ECaseMode.Undef

  ''' <summary>
  ''' Initialize and Set the FormatMask
  ''' </summary>
  ''' <param name="FormatMask">FormatMask</param>
  Public Sub New(ByVal FormatMask As String)
    m_formatMask = FormatMask
    Dim s As String
    For i As Integer = 1 To m_formatMask.Length
      s = Mid(m_formatMask, i, 1)
      If s <> "?" Then
        If Not InHash(s) Then
          m_charHash.Add(s, True)
        End If
      End If
    Next
  End Sub

  Private Function InHash(ByVal ch As String) As Boolean

    ' Hashtable returns Nothing for a missing key, so a stored True means the character is a mask
    ' literal.
    Dim o = m_charHash(ch)
    If o IsNot Nothing Then Return True
    Return False
  End Function

  Public Property CaseMode() As ECaseMode
    Get
      Return m_caseMode
    End Get
    Set(ByVal value As ECaseMode)
      m_caseMode = value
    End Set
  End Property

#End Region
  ' ************************************************************************************************************************************************

  ''' <summary>
  ''' Format the Value
  ''' </summary>
  ''' <param name="Value">Object</param>
  ''' <returns>Formatted Value</returns>
  Public Function Format(ByVal Value As Object) As String Implements IBindingFormatter.Format

    ' Apply Letter Case
    Dim res As String = String.Empty
    ' A Nothing value leaves res empty, so the result holds only the literals that come before the
    ' first '?'.
    If Value IsNot Nothing Then
      Select Case m_caseMode
        Case ECaseMode.ToLower
          res = Value.ToString.ToLower
        Case ECaseMode.ToUpper
          res = Value.ToString.ToUpper
        Case Else
          res = Value.ToString
      End Select
    End If

    ' No Format Mask set
    If String.IsNullOrEmpty(m_formatMask) Then
      Return res
    End If


    ' Apply Format Mask
    Dim myString As New System.Text.StringBuilder
    Dim iFormat As Integer = 0, iValue As Integer = 0

    ' Mask "??-??" with value "abcde" gives "ab-cd", and the extra "e" is appended after the loop
    ' to give "ab-cde". With value "a", the second '?' finds nothing left and returns "a",
    ' dropping the '-'.
    For iFormat = 1 To m_formatMask.Length
      If Mid(m_formatMask, iFormat, 1) = "?" Then
        iValue += 1
        If iValue > res.Length Then
          Return myString.ToString
        Else
          myString.Append(Mid(res, iValue, 1))
        End If
      Else
        myString.Append(Mid(m_formatMask, iFormat, 1))
      End If
    Next
    If iValue < res.Length Then
      myString.Append(Mid(res, iValue + 1))
    End If
    Return myString.ToString
  End Function

  ''' <summary>
  ''' Removes all format characters
  ''' </summary>
  ''' <param name="Value">String</param>
  ''' <returns>String without format characters</returns>
  Public Function Parse(ByVal Value As String) As Object Implements IBindingFormatter.Parse

    Dim mValue As String = Value.ToString
    Dim myString As New System.Text.StringBuilder
    Dim s As String
    For i As Integer = 1 To mValue.Length
      s = Mid(mValue, i, 1)
      ' This removes every character that appears in the mask, including ones that belong to the
      ' data. With mask "??-??", the input "a-b" parses to "ab".
      If Not InHash(s) Then
        myString.Append(s)
      End If
    Next
    Return myString.ToString
  End Function
End Class
