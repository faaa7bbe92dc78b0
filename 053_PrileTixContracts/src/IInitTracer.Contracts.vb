''' <summary>
''' Receives start-up progress as text or as a number, then ends with Finished or Aborted.
''' </summary>
Public Interface IInitTracer

	Sub SetProgress(ByVal value As String)
	Sub SetProgress(ByVal value As Integer)
	Sub Finished()
	Sub Aborted()

End Interface
