''' <summary>
''' Declares a contract for querying data by column name: checking a column exists, counting
''' entries, and reading a string by start index and length. The finder methods return integer index
''' lists for a field under a cont value, and those lists fit SelectValues' keyList argument.
''' </summary>
Public Interface IDataQuery

#Region "Methods"

	Function Exists(ByVal columnName As [String]) As Boolean

	Function Count() As Integer

	Function ReadRange(ByVal startIndex As Int32, ByVal length As Int32) As [String]

	Function FindIndexes(ByVal cont As Int32, ByVal [field] As String, ByVal throwException As Boolean) As System.Collections.Generic.IList(Of Int32)

	Function FindIndexesMatching(ByVal cont As Int32, ByVal [field] As String, ByVal throwException As Boolean, ByVal useSelectedItems As Boolean) As System.Collections.Generic.IList(Of Int32)

	Function SelectValues(ByVal cont As Int32, ByVal keyList As System.Collections.Generic.IList(Of Int32), ByVal throwException As Boolean) As System.Collections.Generic.IList(Of [String])

#End Region

End Interface
