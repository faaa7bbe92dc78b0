''' <summary>
''' What the hidden document form does for the converters: load a text in one format, save it in
''' another. The converters name the formats ANSI, XHTML and RTF; the form handles them as Html
''' (saved as the editor's plain text), XmlXhtml and Rtf.
''' </summary>
Friend Interface ConversionKind

    Enum DocumentFormat
        Html
        XmlXhtml
        Rtf
        ANSI = Html
        XHTML = XmlXhtml
    End Enum

    Function LoadDocument(sourceType As DocumentFormat, text As String) As Boolean

    Function SaveDocument(targetType As DocumentFormat, ByRef text As String) As Boolean

End Interface
