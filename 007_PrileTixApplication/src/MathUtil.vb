''' <summary>
''' Returns the larger of two integers, or Y when they are equal.
''' </summary>
Module MathUtil
  Function Max(ByVal X As Integer, ByVal Y As Integer) As Integer
    If (X > Y) Then
      Return X
    End If
    Return Y
  End Function
End Module
