' Stand-in for the Data Link dialog of the COM interop assembly MSDASC (a Windows OLE DB host that
' Mono lacks): the two members that 054 SqlEdit calls. Called members only.
Namespace MSDASC

    ''' <summary>Asks the user for a new connection, or edits a given one.</summary>
    Public Interface DataLinks
        Function PromptNew() As Object
        Function PromptEdit(ByRef connection As Object) As Boolean
    End Interface

End Namespace
