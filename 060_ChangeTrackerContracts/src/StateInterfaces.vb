''' <summary>
''' Friend contracts for obtaining a tracked state, resetting, and snapshotting or committing
''' pending changes.
''' </summary>
Friend Interface IStateProvider
    Function GetState() As ITrackedState
End Interface

Friend Interface IResettable
    Sub Reset()
End Interface

Friend Interface ITrackedState
    Function HasPendingChanges() As Boolean
    Function Snapshot() As Object
    Sub Commit()
End Interface
