' Base for background commands that runs a subclass's Work method on the inherited
' BackgroundWorker and relays its events under the ICommandWorker names. Each start attaches Work,
' a completion relay and, if progress reporting is on, a progress relay; the completion relay
' detaches them before raising RunCompleted. The factory and configuration file are only stored
' here for subclasses. ReportsProgress must not change between a start and its completion, because
' both sides test it to decide whether the progress relay is attached or removed.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Windows.Forms
Imports ObjectFactory.Contracts

''' <summary>
''' Subclasses supply Work. The handlers are attached at each start and detached on completion, so
''' a worker can be run again without receiving duplicate events.
''' </summary>
Public MustInherit Class CommandWorkerBase
    Inherits BackgroundWorker
    Implements ICommandWorker

    ''' <summary>
    ''' Shadows the base event, so listeners on this class get progress only through
    ''' ProgressChangedHandler; ReportProgress still raises the base event, which that relay
    ''' forwards.
    ''' </summary>
    Public Shadows Event ProgressChanged As System.ComponentModel.ProgressChangedEventHandler Implements ICommandWorker.ProgressChanged
    Public Event RunCompleted As System.ComponentModel.RunWorkerCompletedEventHandler Implements ICommandWorker.RunCompleted

    ''' <summary>
    ''' Set by the constructor for subclasses; this class itself never reads them.
    ''' </summary>
    Protected Factory As IObjectFactory = Nothing
    Protected ConfigFile As System.IO.FileInfo = Nothing
    ''' <summary>
    ''' This method is wired to MyBase.DoWork only while a run is active.
    ''' </summary>
    Public MustOverride Sub Work(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Implements ICommandWorker.DoWork

    Public Sub New(ByVal factory As IObjectFactory, ByVal configFile As System.IO.FileInfo)
        Try
            Me.Factory = factory
            Me.ConfigFile = configFile
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProgressChangedHandler(ByVal e As Object, ByVal f As System.ComponentModel.ProgressChangedEventArgs)
        RaiseEvent ProgressChanged(e, f)
    End Sub

    Private Sub CompletedChangedHandler(ByVal e As Object, ByVal f As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The handlers are detached before RunCompleted is raised, so a next run started from
        ' or after it re-attaches exactly one set.
        RemoveHandler MyBase.DoWork, AddressOf Me.Work
        RemoveHandler MyBase.RunWorkerCompleted, AddressOf CompletedChangedHandler
        If MyBase.WorkerReportsProgress Then RemoveHandler MyBase.ProgressChanged, AddressOf ProgressChangedHandler
        RaiseEvent RunCompleted(e, f)
    End Sub

    Public Overloads Sub RunWorkerAsync() Implements ICommandWorker.RunWorkerAsync
        Try
            AddHandler MyBase.DoWork, AddressOf Me.Work
            AddHandler MyBase.RunWorkerCompleted, AddressOf CompletedChangedHandler
            If MyBase.WorkerReportsProgress Then AddHandler MyBase.ProgressChanged, AddressOf ProgressChangedHandler
            ' If the base start throws, for example because a run is still busy, the catch removes
            ' the set just added, so an active run keeps exactly one set of handlers.
            MyBase.RunWorkerAsync()
        Catch
            RemoveHandler MyBase.DoWork, AddressOf Me.Work
            RemoveHandler MyBase.RunWorkerCompleted, AddressOf CompletedChangedHandler
            If MyBase.WorkerReportsProgress Then RemoveHandler MyBase.ProgressChanged, AddressOf ProgressChangedHandler
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same as the parameterless start, except that argument reaches Work as e.Argument.
    ''' </summary>
    Public Overloads Sub RunWorkerAsync(ByVal argument As Object) Implements ICommandWorker.RunWorkerAsync
        Try
            AddHandler MyBase.DoWork, AddressOf Me.Work
            AddHandler MyBase.RunWorkerCompleted, AddressOf CompletedChangedHandler
            If MyBase.WorkerReportsProgress Then AddHandler MyBase.ProgressChanged, AddressOf ProgressChangedHandler
            MyBase.RunWorkerAsync(argument)
        Catch
            RemoveHandler MyBase.DoWork, AddressOf Me.Work
            RemoveHandler MyBase.RunWorkerCompleted, AddressOf CompletedChangedHandler
            If MyBase.WorkerReportsProgress Then RemoveHandler MyBase.ProgressChanged, AddressOf ProgressChangedHandler
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overloads hides the base IsBusy by name so the interface member can bind here; the value is
    ''' the base worker's own.
    ''' </summary>
    Public Overloads ReadOnly Property IsBusy As Boolean Implements ICommandWorker.IsBusy
        Get
            Return MyBase.IsBusy
        End Get
    End Property

    ''' <summary>
    ''' Maps the interface name onto WorkerReportsProgress; set it before calling RunWorkerAsync.
    ''' </summary>
    Public Overloads Property ReportsProgress As Boolean Implements ICommandWorker.ReportsProgress
        Get
            Return MyBase.WorkerReportsProgress
        End Get
        Set(value As Boolean)
            MyBase.WorkerReportsProgress = value
        End Set
    End Property

    Public Overloads Property SupportsCancellation As Boolean Implements ICommandWorker.SupportsCancellation
        Get
            Return MyBase.WorkerSupportsCancellation
        End Get
        Set(value As Boolean)
            MyBase.WorkerSupportsCancellation = value
        End Set
    End Property

End Class
