''' <summary>
''' Maps fixed field positions of the inherited DelimitedTextIndex. Position 0 backs GetName,
''' FindIndicesByName and LookupNamesByIndex. Position 1 backs GetAlias, FindIndicesByAlias and
''' LookupNamesExact. Position 2 backs GetCaption, FindIndicesExact and LookupAliasesExact. Get
''' methods pass the record index to ReadRange. Find methods pass the value and flags to
''' FindIndexesMatching, except FindIndicesExact, which uses FindIndexes. Lookup methods hand the
''' index list to SelectValues. LookupNamesByIndex forwards only option2 and does not use its
''' option1.
''' </summary>
Public NotInheritable Class LookupTable
    Inherits DelimitedTextIndex

    Public Function GetName(ByVal index As Integer) As String
        Return ReadRange(index, 0)
    End Function

    Public Function GetAlias(ByVal index As Integer) As String
        Return ReadRange(index, 1)
    End Function

    Public Function GetCaption(ByVal index As Integer) As String
        Return ReadRange(index, 2)
    End Function

    Public Function FindIndicesByName(ByVal value As String, ByVal option1 As Boolean, ByVal option2 As Boolean) As IList(Of Integer)
        Return FindIndexesMatching(0, value, option1, option2)
    End Function

    Public Function FindIndicesByAlias(ByVal value As String, ByVal option1 As Boolean, ByVal option2 As Boolean) As IList(Of Integer)
        Return FindIndexesMatching(1, value, option1, option2)
    End Function

    Public Function FindIndicesExact(ByVal value As String, ByVal option1 As Boolean) As IList(Of Integer)
        Return FindIndexes(2, value, option1)
    End Function

    Public Function LookupNamesByIndex(ByVal indexes As IList(Of Integer), ByVal option1 As Boolean, ByVal option2 As Boolean) As IList(Of String)
        Return SelectValues(0, indexes, option2)
    End Function

    Public Function LookupNamesExact(ByVal indexes As IList(Of Integer), ByVal option1 As Boolean) As IList(Of String)
        Return SelectValues(1, indexes, option1)
    End Function

    Public Function LookupAliasesExact(ByVal indexes As IList(Of Integer), ByVal option1 As Boolean) As IList(Of String)
        Return SelectValues(2, indexes, option1)
    End Function
End Class
