' Groups three empty nested text-format classes under Text, with an alias for the structure-type
' enumeration.
Imports StructureType = PrileTix.Import.Contracts.IDocumentStructure.StructureType

Public Class Text

    Public Class ANSI

    End Class

    Public Class RTF

    End Class

    Public Class XHTML

    End Class

End Class
