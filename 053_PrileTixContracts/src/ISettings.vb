' Settings surface: a read-write current user and recent-file limit, plus a read-only public
' document path, IP client port, config reader and the All and User entity stores.
Imports ObjectFactory.Contracts
Imports Security.Contracts
Imports ConfigReader.Contracts
Imports EntityStore.Contracts

Public Interface ISettings


    Property CurrentUser() As String
    ReadOnly Property PublicDocumentPath As String
    ReadOnly Property IPClientPort As Integer
    ReadOnly Property Config As IConfigReader
    ReadOnly Property All As IEntityStore
    ReadOnly Property User As IEntityStore


    Property MaxRecentFiles As Integer


End Interface
