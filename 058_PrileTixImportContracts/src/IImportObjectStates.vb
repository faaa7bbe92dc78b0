''' <summary>
''' Exposes, to this assembly only, the last recorded MakeStructure and MakeTML results.
''' </summary>
Friend Interface IImportObjectStates
    ReadOnly Property MakeStructureState As PrileTix.Import.Contracts.IImportObject.MakeStructureResults
    ReadOnly Property MakeTMLState As PrileTix.Import.Contracts.IImportObject.MakeTMLResults
End Interface
