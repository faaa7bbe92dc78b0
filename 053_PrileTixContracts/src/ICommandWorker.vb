' Follows the BackgroundWorker pattern with its handler types: RunWorkerAsync with or without an
' argument, DoWork taking DoWorkEventArgs, progress and completion events, and IsBusy.
Imports System.ComponentModel
Public Interface ICommandWorker

    Event RunCompleted As RunWorkerCompletedEventHandler
    Event ProgressChanged As ProgressChangedEventHandler

    Property ReportsProgress As Boolean
    Property SupportsCancellation As Boolean


    Sub RunWorkerAsync()
    Sub RunWorkerAsync(ByVal argument As Object)
    Sub DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)


    ReadOnly Property IsBusy As Boolean
End Interface
