''' <summary>
''' One key with a text and an extension per language code; Text is the default property, so
''' msg(lng) reads it.
''' </summary>
Public Interface IMessage

	ReadOnly Property Key() As String
	Default Property Text(ByVal lng As String) As String
    Property Extension(ByVal lng As String) As String

End Interface
