''' <summary>
''' Declares a parameterless Run procedure, visible only within this assembly.
''' </summary>
Friend Interface IRunnable
	Sub Run()
End Interface
