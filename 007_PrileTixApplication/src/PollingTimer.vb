Imports System.Threading

''' <summary>timer</summary>
Public NotInheritable Class PollingTimer

#Region "private fields"

    ''' <summary>the timer thread</summary>
    Private tick_thread As Thread = Nothing

    ''' <summary>run the thread</summary>
    Private runThread As Boolean = False

    ''' <summary>the delegate interval</summary>
    Private intervalMilliseconds As Integer = 200

    ''' <summary>the delegate gets invoked by the timer thread</summary>
    Private iticker As TickHandler = Nothing

    ''' <summary>guards runThread and tick_thread between Start and the timer thread</summary>
    Private ReadOnly syncRoot As New Object()

#End Region

#Region "constructor"
    ''' <summary>creates a new instance, not started by default</summary>
    ''' <param name="t">the delegate to invoke by interval</param>
    Public Sub New(t As TickHandler)
        iticker = t
        ' runThread is still False here, so this thread leaves its loop at once and ends; Start
        ' must be called to begin ticking.
        tick_thread = New Thread(AddressOf _tick)
        tick_thread.Start()
    End Sub

    ''' <summary>creates a new instance, not started by default</summary>
    ''' <param name="seconds">the time interval</param>
    ''' <param name="t">the delegate to invoke by interval</param>
    Public Sub New(t As TickHandler, seconds As Integer)
        Me.New(t)
        ' The value is stored as milliseconds without conversion, so 1000 gives one tick per
        ' second.
        intervalMilliseconds = seconds
    End Sub
#End Region

#Region "thread"

    ''' <summary>the thread definition method</summary>
    Private Sub _tick()
        Dim dummy As Boolean = False
        While (KeepRunning())
            ' The first callback comes one interval after Start, 200 ms by default.
            Thread.Sleep(intervalMilliseconds)
            ' The callback runs on the timer thread, and the ByRef value it sets is discarded.
            iticker(dummy)
        End While
    End Sub

    ''' <summary>reads the flag; a thread that leaves its loop clears tick_thread</summary>
    Private Function KeepRunning() As Boolean
        SyncLock syncRoot
            If runThread Then Return True
            If tick_thread Is Thread.CurrentThread Then tick_thread = Nothing
            Return False
        End SyncLock
    End Function

    ''' <summary>start thread</summary>
    Public Sub Start()
        SyncLock syncRoot
            runThread = True
            ' A live thread is reused, so Stop then Start before the old loop checks the flag keeps
            ' one thread.
            If tick_thread Is Nothing OrElse Not tick_thread.IsAlive Then
                tick_thread = New Thread(AddressOf _tick)
                tick_thread.Start()
            End If
        End SyncLock
    End Sub

    ''' <summary>stop thread</summary>
    Public Sub [Stop]()
        ' The flag only ends the loop after the current sleep and callback, so one more tick can
        ' follow.
        runThread = False
    End Sub

    ''' <summary>
    ''' is thread running
    ''' </summary>
    ''' <returns>return true if the thread is enabled</returns>
    Public Function IsRunning() As Boolean
        Return runThread
    End Function
#End Region

    Public Delegate Sub TickHandler(ByRef p As Boolean)
End Class
