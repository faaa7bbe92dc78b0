''' <summary>
''' The factory keys, buffer table names and XML names that Buffer, TMLSupport and OZMaske read by
''' these names (missing from the repo; written from their callers).
''' </summary>
Public Module Consts
    ' Buffer: the import plug-in (registered by Import.Initialize) and the progress trigger of Core.
    Public Const IFACE_GAEB_IMPORT As String = "PrileTix.Import.Contracts.IImport"
    Public Const IFACE_PROGRESS_TRIGGER As String = "PrileTix.Core.ProgressTrigger"
    Public Const IMPORT_BUFFER As String = "ImportBuffer"
    Public Const IMPORT_BUFFER_POS As String = "Pos"
    Public Const IMPORT_BUFFER_ROW As String = "Row"

    ' TMLSupport: the TML document, its patterns and the input assistant.
    Public Const XMLNAME_TML As String = "TML"
    Public Const XMLNAME_TML_Pattern As String = "Pattern"
    Public Const XMLNAME_TML_InputAssistant As String = "InputAssistant"
    Public Const XMLNAME_TEXT_format As String = "format"
    Public Const XMLNAME_TEXT_state As String = "state"
    Public Const XMLNAME_TEXT_strict_format As String = "strict_format"
    Public Const XMLNAME_TEXT_decimal_places As String = "decimal_places"
    Public Const XML_VERSION As String = "1.0"
    Public Const XML_ENCODING As String = "utf-8"
    Public Const XML_STANDALONE As String = "yes"
    Public Const ATTRIBUTE_TYPE As String = "Type"
    Public Const ATTRIBUTE_ID As String = "ID"
    Public Const TYPE_ENTRY As String = "entry"
    Public Const TYPE_MODEL As String = "model"

    ' OZMaske: the mask elements of the document structure, the mask characters (digit strings for
    ' the hierarchy levels, as IsValid_GAEB83_85 converts them with CInt) and the lower-case level
    ' types of a GAEB 90 mask.
    Public Const XNAME_FIELD As String = "Field"
    Public Const XNAME_FIELD9 As String = "Field9"
    Public Const XNAME_POSITIONMASKE As String = "Positionsmaske"
    Public Const XNAME_LV_GLIED As String = "LVGlied"
    Public Const XNAME_BEZ As String = "Bez"
    Public Const XNAME_LANGTEXT As String = "Langtext"
    Public Const XNAME_PRG As String = "PRG"
    Public Const XNAME_TYP As String = "Typ"
    Public Const XNAME_LVGLIED_BEZ As String = "LVGliedBez"
    Public Const XNAME_POS As String = "Pos"
    Public Const XNAME_OZ As String = "OZ"
    Public Const FIELD1 As String = "1"
    Public Const FIELD2 As String = "P"
    Public Const FIELD3 As String = "I"
    Public Const FIELD4 As String = "S"
    Public Const FIELD5 As String = "T"
    Public Const FIELD6 As String = "2"
    Public Const FIELD7 As String = "3"
    Public Const FIELD8 As String = "4"
    Public Const PRG_LV_TEXT As String = "lvtext"
    Public Const PRG_LV_GLIED As String = "lvglied"
    Public Const PRG_LV_MENGE As String = "5"
    Public Const PRG_EP As String = "ep"
End Module
