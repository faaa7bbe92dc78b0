Imports System.Data.SqlClient
Imports Localization
Imports SqlConnector.Contracts
Imports Xunit

Public Class LocalizationTests

    ''' <summary>
    ''' Core connects the language database through the SQL Server connector with a builder made
    ''' from the stored connection string, then creates the language on it. With no server at the
    ''' address, the connector reports the SqlException and keeps no connection, and the language
    ''' refuses a connector without one.
    ''' </summary>
    <Fact>
    Public Sub UnreachableServerIsReportedAndTheLanguageRefusesTheConnector()
        Dim lngDb As ISqlConnector = New SqlConnector.Server.Connector()
        Dim builder As New SqlConnectionStringBuilder("Data Source=127.0.0.1,1;Initial Catalog=Language;User ID=ptx;Password=ptx")

        Assert.ThrowsAny(Of SqlException)(Sub() lngDb.Connect(builder))
        Assert.Null(lngDb.Connection)

        Dim ex = Assert.Throws(Of ArgumentException)(Function() New SQLLanguage(lngDb, False))
        Assert.Equal("connector", ex.ParamName)
    End Sub

End Class
