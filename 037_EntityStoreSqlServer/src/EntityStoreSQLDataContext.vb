' A LINQ to SQL data context bound to the GlobalSettings database that exposes the Settings entity
' as a queryable, change-tracked table. Rows read or added through Settings are tracked by this
' context until its changes are submitted.
Imports System.Data.Linq.Mapping
Imports System.Data.Linq
Imports System.ComponentModel

<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="GlobalSettings")>  _
Public Class EntityStoreSQLDataContext
    Inherits Global.System.Data.Linq.DataContext

    ''' <summary>
    ''' One attribute-based mapping is shared by every instance built through the first three
    ''' constructors.
    ''' </summary>
    Private Shared mappingSource As MappingSource = New AttributeMappingSource()

    Public Sub New()
        ' The parameterless form reads its connection string from the project's application
        ' settings.
        MyBase.New(Global.EntityStore.SqlServer.My.MySettings.Default.GlobalSettingsConnectionString, mappingSource)
    End Sub

    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
    End Sub

    Public Sub New(ByVal connection As IDbConnection)
        MyBase.New(connection, mappingSource)
    End Sub

    Public Sub New(ByVal connection As String, ByVal mappingSource As MappingSource)
        MyBase.New(connection, mappingSource)
    End Sub

    Public Sub New(ByVal connection As IDbConnection, ByVal mappingSource As MappingSource)
        MyBase.New(connection, mappingSource)
    End Sub

    Public ReadOnly Property Settings() As Global.System.Data.Linq.Table(Of Settings)
        Get
            Return Me.GetTable(Of Settings)()
        End Get
    End Property

End Class
