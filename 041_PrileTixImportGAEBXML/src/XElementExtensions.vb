Imports System.Runtime.CompilerServices

''' <summary>
''' The XML helpers that ImageExtractor and GaebXmlTransformer call (missing from the repo; written
''' from their callers).
''' </summary>
Friend Module XElementExtensions
    ''' <summary>The attribute's value, or an empty string when the element lacks it.</summary>
    <Extension()>
    Friend Function GetAttributeValue(node As XElement, name As XName) As String
        Dim attribute As XAttribute = node.Attribute(name)
        If attribute Is Nothing Then Return String.Empty
        Return attribute.Value
    End Function

    ''' <summary>Sets the value of the first of the elements; none leaves all unchanged.</summary>
    <Extension()>
    Friend Sub SetFirstValue(elements As IEnumerable(Of XElement), value As String)
        Dim first As XElement = elements.FirstOrDefault()
        If first IsNot Nothing Then first.Value = value
    End Sub
End Module
