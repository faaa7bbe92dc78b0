''' <summary>
''' The catalogue attribute names that CatalogObject reads (the resource class is missing; each
''' text is made from its name).
''' </summary>
Friend NotInheritable Class lng
    Public Const CatalogItemAttribute_Format As String = "Format"
    Public Const CatalogItemAttribute_ValidationRule As String = "ValidationRule"
End Class
