''' <summary>
''' Text content in several formats, tagged with a type.
''' </summary>
Public Interface IText

  Property Content() As String
  Property ContentHtml() As String
  Property ContentRTF() As String
  Property ContentTxt() As String

  Enum enTextType
    TXT = 1
    RTF
    HTML
    NOT_DEFINED = 0
    Plain = TXT
    ''' <summary>
    ''' Counts on from Plain = 1, so Short_Text = 2 and ANSI = 3 match RTF and HTML.
    ''' </summary>
    Short_Text
    ANSI
    UNICODE
    Normal
    Paragraph
    Petitions
  End Enum

  Property TextType() As enTextType

End Interface
