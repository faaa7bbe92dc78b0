''' <summary>
''' Declares one method that yields a String of text from a FileInfo.
''' </summary>
Public Interface IFileReader
	Function ReadText(info As System.IO.FileInfo) As String
End Interface
