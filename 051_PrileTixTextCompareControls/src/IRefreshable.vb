''' <summary>
''' Requires implementers, visible only within this assembly, to provide one parameterless Refresh
''' method.
''' </summary>
Friend Interface IRefreshable
    Sub Refresh()
End Interface
