''' <summary>
''' Returns the object catalog that belongs to a given document structure type.
''' </summary>
Public Interface IObjectCatalogs
  Function GetObjectCatalog(ByVal st As IDocumentStructure.StructureType) As IObjectCatalog
End Interface
