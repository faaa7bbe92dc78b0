' Delegate and event shapes for a background job: DoWork takes the argument array, Completed takes
' RunWorkerCompletedEventArgs, and the task passes itself ByRef in OnCompleted and OnCancled.
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports System.ComponentModel

Public Interface IBackgroundTask


	Delegate Sub DoWork(ByVal arguments() As Object)
	Event OnCompleted(ByRef task As IBackgroundTask)
	Event OnCancled(ByRef task As IBackgroundTask)
	Delegate Sub Completed(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
	Delegate Sub Canceled()


End Interface
