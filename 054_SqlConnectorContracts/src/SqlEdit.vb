' Shows the data link dialog (MSDASC.DataLinks) to create or edit a connection string and returns
' the result as a SqlConnectionStringBuilder. EditConnection drives the dialog through COM objects
' created from class IDs. ToSqlStringBuilder parses the semicolon-separated key=value text,
' reading each key through GetIfAvailable with a default.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Security

Public Class SqlEdit
    ''' <summary>
    ''' Returns def when the key is absent or the lookup throws, for example on a Nothing
    ''' dictionary; key matching is case-sensitive.
    ''' </summary>
    Private Shared Function GetIfAvailable(dictionary As IDictionary(Of String, String), key As String, def As String) As String
        Try
            If dictionary.ContainsKey(key) Then Return dictionary(key)
            Return def
        Catch
            Return def
        End Try
    End Function

    Private Shared Function ToSqlStringBuilder(connection As String) As SqlConnectionStringBuilder
        Try
            ' Each value is the text between an entry's first and second '='. An entry with no '='
            ' or a repeated key throws, and the method returns Nothing; the empty entry after a
            ' trailing ';' has no '=' and so also throws.
            Dim kv As IDictionary(Of String, String) = connection.Split(";").ToDictionary(Function(s) s.Split("=")(0),
                                                                                           Function(s) s.Split("=")(1))
            Dim password As String = GetIfAvailable(kv, "Password", String.Empty)
            ' An empty or missing Password selects integrated security with no user. Otherwise
            ' "User ID" is preferred over "UserID", e.g. "Data Source=s;Password=p;UserID=u" gives
            ' UserID u, IntegratedSecurity False and InitialCatalog master.
            Dim userID As String = IIf(String.IsNullOrEmpty(password), String.Empty, GetIfAvailable(kv, "User ID", GetIfAvailable(kv, "UserID", String.Empty)))
            Return New SqlConnectionStringBuilder With
            {
                .DataSource = GetIfAvailable(kv, "Data Source", String.Empty),
                .InitialCatalog = GetIfAvailable(kv, "Initial Catalog", "master"),
                .IntegratedSecurity = String.IsNullOrEmpty(password),
                .UserID = userID,
                .Password = password
                }
        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Function EditConnection(Optional connectionString As String = "") As SqlConnectionStringBuilder

        Try
            Dim conn As ADODB.Connection = Nothing
            Dim guid As New Guid("2206CDB2-19C1-11D1-89E0-00C04FD7A829")
            Dim pl As MSDASC.DataLinks = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(guid)), MSDASC.DataLinks)

            ' With no input, PromptNew opens a blank dialog, and a Nothing result returns Nothing.
            If String.IsNullOrEmpty(connectionString) Then
                conn = CType(pl.PromptNew(), ADODB.Connection)
                If conn Is Nothing Then Return Nothing
                connectionString = conn.ConnectionString

            Else
                guid = New Guid("00000514-0000-0010-8000-00AA006D2EA4")
                conn = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(guid)), ADODB.Connection)
                Dim kv As IDictionary(Of String, String) = connectionString.Split(";").ToDictionary(Function(s) s.Split("=")(0),
                                                                                              Function(s) s.Split("=")(1))
                ' The input is normalized through ToSqlStringBuilder before PromptEdit edits conn
                ' in place, and the edited string is then read back.
                conn.ConnectionString = ToSqlStringBuilder(connectionString).ConnectionString
                pl.PromptEdit(conn)
                connectionString = conn.ConnectionString

                guid = New Guid("00000514-0000-0010-8000-00AA006D2EA4")
                conn = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(guid)), ADODB.Connection)
                conn.ConnectionString = connectionString
            End If

            If conn Is Nothing Then Return Nothing
            Return ToSqlStringBuilder(connectionString)
        Catch
            Throw
        End Try
    End Function
End Class
