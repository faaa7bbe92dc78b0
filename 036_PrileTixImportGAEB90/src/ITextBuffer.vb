''' <summary>
''' Internal contract for a text container that can be appended to, searched, copied into a
''' Collection and read by index.
''' </summary>
Friend Interface ITextBuffer

    Sub Append(ByVal text As String)

    ''' <summary>
    ''' Label and Enabled are each a getter function paired with a setter sub of the same name,
    ''' since the interface uses methods rather than properties.
    ''' </summary>
    Function Label() As String

    Sub Label(ByVal value As String)

    Function Contains(ByVal text As String, Optional ByVal start As Integer = 1, Optional ByVal length As Integer = -1) As Boolean

    Sub SetEnabled(ByVal value As Boolean)

    Function Enabled() As Boolean

    Sub Enabled(ByVal value As Boolean)

    Sub Insert(ByVal text As String)

    Sub Fill(ByRef items As Collection, Optional ByVal start As Integer = 1, Optional ByVal count As Integer = -1)

    Function Replace(Optional ByVal oldText As String = ", ", Optional ByVal newText As String = " and ") As String

    ''' <summary>The number of items (GAEB90 counts and reads the lists through the interface).</summary>
    Function Count() As Integer

    Function GetItem(ByVal index As Integer) As String


End Interface
