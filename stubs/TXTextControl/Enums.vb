' Stand-in for the TX Text Control enums the text converter uses (namespace TXTextControl): the
' string formats of TextControl.Load/Save and the view mode. Called members only.
Namespace TXTextControl

    Public Enum StringStreamType
        RichTextFormat
        HTMLFormat
        XMLFormat
    End Enum

    Public Enum ViewMode
        PageView
        WebLayout
    End Enum

End Namespace
