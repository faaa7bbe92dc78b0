Friend Interface ITextBuffer

    Sub Append(ByVal text As String)

    Function Label() As String

    Sub Label(ByVal value As String)

    Function Contains(ByVal text As String, ByVal start As Integer, ByVal length As Integer) As Boolean

    Sub SetEnabled(ByVal value As Boolean)

    Function Enabled() As Boolean

    Sub Enabled(ByVal value As Boolean)

    Sub Insert(ByVal text As String)

    ''' <summary>
    ''' items is ByRef, so an implementation may replace the caller's Collection instead of only
    ''' filling it.
    ''' </summary>
    Sub Fill(ByRef items As Collection, ByVal start As Integer, ByVal count As Integer)

    Function Replace(ByVal oldText As String, ByVal newText As String) As String

End Interface
