' Gathers the application's configuration: a config reader resolved from the object factory, the
' common documents path, an all-user store and a per-user store, plus a client port read lazily
' from an external ini file. Setting CurrentUser prefixes the name with the product name and
' pushes that key into the user store, which must be a UserSettings instance because the property
' casts to it. Change tracking is handed to an IChangeTracker that the factory creates on first
' use, with this object as its target.
Option Compare Text
Option Strict On
Option Explicit On

Imports ChangeTracker.Contracts
Imports ObjectFactory.Contracts
Imports ConfigReader.Contracts
Imports EntityStore.Contracts
Imports PrileTix.Contracts
Imports log4net

Public Class Settings
    Implements ISettings
    Implements System.ComponentModel.INotifyPropertyChanging
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements IChangeTracker

    Private logger As ILog = LogManager.GetLogger("PrileTix.Core.Settings")

    Private objectFactory As IObjectFactory = Nothing
    Private allUserStore As IEntityStore = Nothing
    Private userStore As IEntityStore = Nothing

    ''' <summary>
    ''' CurrentUser is set last, after userStore is assigned, because its setter casts to that store
    ''' and writes to it; until a caller sets a real user, user values go under the initial name.
    ''' </summary>
    Public Sub New(ByVal config As IO.FileInfo, ByVal factory As IObjectFactory,
                   ByVal allUserSetting As IEntityStore,
                   ByVal userSettings As IEntityStore,
                   ByVal commonDocuments As String)
        Try
            objectFactory = factory
            Me.configReader = objectFactory.Resolve(Of IConfigReader)("ConfigReader", config)
            Me.publicDocumentsPath = commonDocuments
            allUserStore = allUserSetting
            userStore = userSettings
            CurrentUser = "WRONGUSER"
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private publicDocumentsPath As String = String.Empty
    Private currentUserKey As String = String.Empty

    Public Property CurrentUser As String Implements ISettings.CurrentUser
        Set(value As String)
            ' With product name App and value U, the key becomes App.U, and UserSettings then
            ' turns partition P into App.U.P.
            currentUserKey = My.Application.Info.ProductName + "." + value
            CType(userStore, UserSettings).CurrentUser = currentUserKey
        End Set
        Get
            ' Returns the prefixed key held by the store, not the bare value that was passed to
            ' the setter.
            Return CType(userStore, UserSettings).CurrentUser
        End Get
    End Property

    Private clientPort As Integer = 0
    Public ReadOnly Property IPClientPort As Integer Implements ISettings.IPClientPort
        Get
            Return CheckSumPort()
        End Get
    End Property
    ''' <summary>
    ''' Resolves the port once: it looks for a fixed subfolder first under ProgramFiles and then
    ''' under ProgramFilesX86, reads SW-UNIQUE-ID from section PRO7 of outersw.ini there, and caches
    ''' the number in clientPort.
    ''' </summary>
    Private Function CheckSumPort() As Integer
        Try
            ' Zero means not yet read, so a missing folder, or a value that fails to parse
            ' (TryParse then leaves 0), returns 0 and the lookup runs again on the next call.
            If clientPort = 0 Then
                Dim Factory As New System.IO.DirectoryInfo(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                                                                                  "BrameRia\EnhPro7"))
                If Not Factory.Exists Then
                    Factory = New System.IO.DirectoryInfo(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86),
                                                                                 "BrameRia\EnhPro7"))
                End If
                If Factory.Exists Then
                    Dim outerSW As New System.IO.FileInfo(System.IO.Path.Combine(Factory.FullName, "outersw.ini"))
                    If outerSW.Exists Then
                        Dim Config As IConfigReader = objectFactory.Resolve(Of IConfigReader)("ConfigReader", outerSW)
                        Int32.TryParse(Config.GetValue("PRO7", "SW-UNIQUE-ID", "0"), clientPort)
                    Else
                        ' Reached only when the folder exists but outersw.ini does not; a missing
                        ' folder returns 0 without an exception.
                        Throw New ArgumentException("Der outersw.ini Konfigurationsdatei konnte nicht lokalisiert werden. Bitte wenden Siesich an Ihren Systemadminsitrator.",
                                                    outerSW.FullName)
                    End If
                End If
            End If
            Return clientPort
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private configReader As IConfigReader = Nothing
    Public ReadOnly Property Config As IConfigReader Implements ISettings.Config
        Get
            Return configReader
        End Get
    End Property
    Public ReadOnly Property PublicDocumentPath As String Implements ISettings.PublicDocumentPath
        Get
            Return publicDocumentsPath
        End Get
    End Property

    Public ReadOnly Property All As IEntityStore Implements ISettings.All
        Get
            Return allUserStore
        End Get
    End Property

    Public ReadOnly Property User As IEntityStore Implements ISettings.User
        Get
            Return userStore
        End Get
    End Property

    ''' <summary>
    ''' Stored through the user store without a partition, so it lands under the current user key;
    ''' reads give 4 when nothing has been stored.
    ''' </summary>
    Public Property MaxRecentFiles As Integer Implements ISettings.MaxRecentFiles
        Set(value As Integer)
            Me.User.Store(value, "CommandLine.MenuButtons.RecentListButton.Size")
        End Set
        Get
            Return Me.User.LoadOrDefault("CommandLine.MenuButtons.RecentListButton.Size", 4)
        End Get
    End Property

    Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private changeTracker As IChangeTracker = Nothing
    ''' <summary>
    ''' Created on the first change-tracking call, so the factory is asked for
    ''' ObservedPropertyChangeTracker only when tracking is used; every IChangeTracker member below
    ''' forwards to this one instance.
    ''' </summary>
    Private Function GetChangeTracker() As IChangeTracker
        If changeTracker Is Nothing Then
            changeTracker = objectFactory.Resolve(Of IChangeTracker)("ObservedPropertyChangeTracker", Me)
        End If
        Return changeTracker
    End Function
    ''' <summary>
    ''' Both raise helpers build event args that carry only the property name, so handlers must read
    ''' the new value from this object.
    ''' </summary>
    Private Sub RaisePropertyChanging(ByVal propertyName As String)
        RaiseEvent PropertyChanging(Me, New System.ComponentModel.PropertyChangingEventArgs(propertyName))
    End Sub

    Private Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
    ''' <summary>
    ''' One method serves both the custom interface and IChangeTracking, so both interfaces see the
    ''' same tracker state.
    ''' </summary>
    Public Sub AcceptChanges() Implements IChangeTracker.AcceptChanges, System.ComponentModel.IChangeTracking.AcceptChanges
        GetChangeTracker.AcceptChanges()
    End Sub
    Public Sub BeginEdit() Implements IChangeTracker.BeginEdit
        GetChangeTracker.BeginEdit()
    End Sub
    Public Function Buffer() As System.Collections.Generic.IList(Of System.Collections.Generic.KeyValuePair(Of String, Object)) Implements IChangeTracker.Buffer
        Return GetChangeTracker.Buffer
    End Function
    Public Sub EndEdit() Implements IChangeTracker.EndEdit
        GetChangeTracker.EndEdit()
    End Sub
    Public ReadOnly Property IsChanged() As Boolean Implements IChangeTracker.IsChanged, System.ComponentModel.IChangeTracking.IsChanged
        Get
            Return GetChangeTracker.IsChanged
        End Get
    End Property
    Public Function Redo() As Boolean Implements IChangeTracker.Redo
        Return GetChangeTracker.Redo
    End Function
    Public Sub RollbackChanges() Implements IChangeTracker.RollbackChanges
        GetChangeTracker.RollbackChanges()
    End Sub
    Public Function Undo() As Boolean Implements IChangeTracker.Undo
        Return GetChangeTracker.Undo
    End Function
    Public Function OrigValues() As System.Collections.Generic.IDictionary(Of String, Object) Implements IChangeTracker.OrigValues
        Return GetChangeTracker.OrigValues
    End Function
End Class
