' Runs a work delegate once on a BackgroundWorker that the constructor starts, handing the
' argument array through DoWork to that delegate. On completion, the terminator delegate receives
' the raw completion arguments first. Then one of the two events is raised with this task as
' sender.
Option Explicit On
Imports System.ComponentModel

Public Class BackgroundTask
    Implements IBackgroundTask

    Private mBackgroundWorker As BackgroundWorker = Nothing
    Private mWorker As IBackgroundTask.DoWork = Nothing
    Private mTerminator As IBackgroundTask.Completed = Nothing

    Public Sub New(ByVal worker As IBackgroundTask.DoWork, ByVal terminator As IBackgroundTask.Completed, ByVal arguments() As Object)
        mWorker = worker
        mTerminator = terminator
        mBackgroundWorker = New BackgroundWorker With {.WorkerSupportsCancellation = True, .WorkerReportsProgress = False}
        AddHandler mBackgroundWorker.DoWork, AddressOf Run
        AddHandler mBackgroundWorker.RunWorkerCompleted, AddressOf Terminated
        mBackgroundWorker.RunWorkerAsync(arguments)
    End Sub

    Public Event OnCancled As IBackgroundTask.OnCancledEventHandler Implements IBackgroundTask.OnCancled
    Public Event OnCompleted As IBackgroundTask.OnCompletedEventHandler Implements IBackgroundTask.OnCompleted

    Public Sub Run(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        mWorker(CType(e.Argument, Object()))
    End Sub

    Private Sub Terminated(ByVal e As Object, ByVal f As RunWorkerCompletedEventArgs)
        mTerminator(f)
        ' A delegate that throws leaves Cancelled False, so a failed run raises OnCompleted; the
        ' terminator can check Error.
        If f.Cancelled Then
            RaiseEvent OnCancled(Me)
        Else
            RaiseEvent OnCompleted(Me)
        End If
    End Sub

End Class
