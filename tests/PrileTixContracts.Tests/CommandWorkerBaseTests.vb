Imports System.ComponentModel
Imports System.Threading
Imports PrileTix.Contracts
Imports Xunit

''' <summary>
''' Batch mode (007 PrileTix.Main) runs a CommandWorkerBase subclass through ICommandWorker: the
''' subclass's Work must run once per start (also on a second start), and RunCompleted reaches the
''' caller with Work's result.
''' </summary>
Public Class CommandWorkerBaseTests

    Private Class CountingWorker
        Inherits CommandWorkerBase

        Public Calls As Integer
        Public ReadOnly Gate As New ManualResetEvent(True)
        Public ReadOnly Entered As New ManualResetEvent(False)

        Public Sub New()
            MyBase.New(Nothing, Nothing)
        End Sub

        Public Overrides Sub Work(sender As Object, e As DoWorkEventArgs)
            Entered.Set()
            Gate.WaitOne()
            e.Result = Interlocked.Increment(Calls)
        End Sub
    End Class

    <Fact>
    Public Sub EachStartRunsWorkOnceAndReportsCompletion()
        Dim worker As New CountingWorker()
        Dim cmd As ICommandWorker = worker
        cmd.ReportsProgress = True
        Dim done As New AutoResetEvent(False)
        Dim results As New List(Of Object)
        AddHandler cmd.RunCompleted, Sub(s, e)
                                         results.Add(If(e.Error, e.Result))
                                         done.Set()
                                     End Sub

        For run As Integer = 1 To 2
            While cmd.IsBusy
                Thread.Sleep(10)
            End While
            cmd.RunWorkerAsync()
            Assert.True(done.WaitOne(10000))
        Next

        Assert.Equal(2, worker.Calls)
        Assert.Equal(New Object() {1, 2}, results.ToArray())
    End Sub

    <Fact>
    Public Sub AStartWhileBusyIsRefusedAndLeavesTheNextRunSingle()
        Dim worker As New CountingWorker()
        Dim cmd As ICommandWorker = worker
        Dim completed As Integer
        Dim done As New AutoResetEvent(False)
        AddHandler cmd.RunCompleted, Sub(s, e)
                                         Interlocked.Increment(completed)
                                         done.Set()
                                     End Sub

        worker.Gate.Reset()
        cmd.RunWorkerAsync()
        ' Refused while Work runs (once DoWork has begun).
        Assert.True(worker.Entered.WaitOne(10000))
        Assert.Throws(Of InvalidOperationException)(Sub() cmd.RunWorkerAsync())
        worker.Gate.Set()
        Assert.True(done.WaitOne(10000))
        While cmd.IsBusy
            Thread.Sleep(10)
        End While
        cmd.RunWorkerAsync()
        Assert.True(done.WaitOne(10000))
        Thread.Sleep(200)

        Assert.Equal(2, worker.Calls)
        Assert.Equal(2, completed)
    End Sub

End Class
