' Counts progress steps from a minimum to a maximum and raises ProgressStep with the current count
' whenever the rounded percentage reaches a new multiple of the trigger percent. The constructor
' validates and sets the range, and each SuccProgress call advances the count by one and decides
' whether to fire.
Option Compare Text
Imports PrileTix.Contracts

Public Class ProgressTrigger
    Implements PrileTix.Contracts.IProgressTrigger
    Public Event ProgressStep As Contracts.IProgressTrigger.ProgressStepEventHandler Implements Contracts.IProgressTrigger.ProgressStep
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(PrileTix.Core.ProgressTrigger))
    Public Sub New()

    End Sub
    Private minValue As Int64 = 0
    Private maxValue As Int64 = 100
    Private triggerStep As Integer = 20

    ''' <summary>
    ''' Requires min &gt;= 0, max &gt; min and triggerPercent from 1 to 100; min must also fit in an
    ''' Integer, because the counter is an Integer and CInt converts it.
    ''' </summary>
    Public Sub New(ByVal min As Int64, ByVal max As Int64, ByVal triggerPercent As Integer)
        Try
            If min < 0 Then
                Throw New ArgumentException("Die Eingabeparameter dürfen nicht Null sein.",
                                            "Eingabefehler")
            End If
            If max <= min Then
                Throw New ArgumentException("Eingabefehler. Der maximale Wert muss größer sein als " +
                                            min.ToString + ".",
                                            "Eingabefehler")
            End If
            If triggerPercent < 1 Or triggerPercent > 100 Then
                Throw New ArgumentException("Der Parameter triggerPercent muss einen Wert zwischen 1 und 100 haben.",
                                            "Eingabefehler")
            End If
            minValue = min
            maxValue = max
            triggerStep = triggerPercent
            currentValue = CInt(min)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private currentValue As Integer = 0
    Private lastPercent As Integer
    Public Sub SuccProgress() Implements Contracts.IProgressTrigger.SuccProgress
        Dim Cancel As Boolean = False
        Try
            If currentValue < maxValue Then currentValue += 1
            ' The division yields a Double and CInt rounds it to a whole percent, so with min 0,
            ' max 3 and step 20 the counts give 33, 67 and 100, and only 100 fires.
            Dim PercentState As Integer = CInt((currentValue - minValue) / (maxValue - minValue) * 100)
            ' lastPercent stops the same percentage from firing twice; once the counter stays at
            ' maxValue, later calls recompute 100 and raise nothing.
            If PercentState Mod triggerStep = 0 AndAlso lastPercent <> PercentState Then
                lastPercent = PercentState
                RaiseEvent ProgressStep(currentValue, Cancel)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
