' Stand-in for the ADO connection of the COM interop assembly ADODB (a Windows OLE DB host that
' Mono lacks): the one member that 054 SqlEdit reads and sets. Called members only.
Namespace ADODB

    ''' <summary>An OLE DB connection, as far as its connection string.</summary>
    Public Interface Connection
        Property ConnectionString As String
    End Interface

End Namespace
