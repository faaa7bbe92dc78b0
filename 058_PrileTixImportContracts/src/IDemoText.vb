''' <summary>
''' Maps one input string to one output string through a single Make call.
''' </summary>
Public Interface IDemoText
    Function Make(ByVal text As String) As String
End Interface
