' Looks up a string by key in a dictionary and returns a caller-supplied default when the key is
' missing or the lookup throws.
Imports Microsoft.SqlServer.Server
Imports System.Data.SqlClient
Imports PrileTix.SqlConnector.Contracts
Imports PrileTix.SqlConnector.LocalDb

Module SqlConnect

    Private Function GetValue(dict As IDictionary(Of String, String), key As String, [default] As String) As String

        Try
            If dict.ContainsKey(key) Then Return dict(key) Else Return [default]
        Catch ex As Exception
            Return [default]
        End Try

    End Function

End Module
