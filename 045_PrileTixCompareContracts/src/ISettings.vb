' Declares the application settings, which raise property-change notifications and track changes
' through the inherited interfaces. They group display, text, tree and media options, hold the
' template collection and unit replacements, and define the enums that the other contracts use for
' position categories, fields, synchronisation, compare and weight methods. Save, SaveAs, Clone
' and ResetToDefaults act on the whole settings set.
Imports ChangeTracker.Contracts
Imports System.ComponentModel
Imports System.Drawing

Public Interface ISettings
  Inherits INotifyPropertyChanged
  Inherits IChangeTracker

  ReadOnly Property Name() As String
  ReadOnly Property Part() As String
  ReadOnly Property IsModified() As Boolean

  Property SaveCurrentSettings As Boolean
  Property AutoCompare As Boolean
  Property FilesCompared As Boolean
  Property OZFormatLength As Integer
  Property TemplateName As String
  Property ShowDiffItems As Boolean
  Property ColumnInfo As String
  Property ShowStatistic As Boolean
  Property ShowProtocol As Boolean
  Property WorkDirectory As String

  Property FilterIndex As Integer
  Property NavDiffItems As Boolean
  Property ProtocolRegion As enRegion
  ''' <summary>
  ''' Plain Integer beside the enRegion-typed ProtocolRegion; enRegion has Right = 0, Bottom = 1,
  ''' DefaultRegion = 2.
  ''' </summary>
  Property ProtRegion As Integer
  Property OverWriteProtocol As Boolean

  'Text settings
  Property PlainText As Boolean
  Property WordWrap As Boolean
  Property TextSyncScroll As Boolean
  Property Font As Font
  Property FontColor As Color
  Property BackGroundColor As Color

  'Treeview settings
  Property TreeFont As Font
  Property TreeFontColor As Color
  Property TreeBackColor As Color
  Property SelNodeForeColor As Color
  Property SelNodeBackColor As Color
  Property TreeNodeSettings As IList(Of ITreeNodeSetting)
  Property UnitReplacements As IUnitReplacements

  'Media Control settings
  Property Speed As Integer
  Property StartDiaShow As Boolean

  'Relations
  ReadOnly Property Templates As ITemplates

  'Enums
  Enum enMode
    Standard
    Expert
    CurrentUnit
    SettingGUI
    positionsvergleich
    schnell
  End Enum

  Enum enVersion
    Lite
    Pro
    CurrentVersion
    Others
    Stage1
  End Enum

  Property Modus() As enMode
  ReadOnly Property Version() As enVersion
  ReadOnly Property TrialMode() As Boolean

  ''' <summary>
  ''' None and NOT_DEFINED are 0. Numbering continues after NOT_DEFINED, so DETAIL through Titel get
  ''' 1 to 5 and share values with Position through AB; then Los = 6, Stoffgruppe = 7, Stoff = 8.
  ''' </summary>
  Enum enPosCategory
    Position = 1
    LVGruppe
    Hinweis
    VR
    AB
    None = 0
    NOT_DEFINED = None
    DETAIL
    PARAGRAPH
    FORMULA
    TABLE
    Titel
    Los
    Stoffgruppe
    Stoff
  End Enum

  'We don't want to have an alphabetical sorting of the enum entrys !
  Enum enPosFields
    ''' <summary>
    ''' Starts at 1, so 0 is no field. Each later entry counts up by one (ZeitAnsatz = 23, then
    ''' the fields from EP_Art on). Inserting or moving an entry shifts the value of every entry
    ''' after it.
    ''' </summary>
    Art = 1
    OZ
    FreieOZ
    Menge
    Einheit
    Kurztext
    Langtext
    EP
    GB
    Bezuschl
    Nachlass
    GrundNr
    AlternativNr
    ZuschlArt
    PositionEntfaellt
    EPAufgl
    EPAnteil1
    EPAnteil2
    EPAnteil3
    EPAnteil4
    EPAnteil5
    EPAnteil6
    ZeitAnsatz
    ''' <summary>
    ''' EP_Art = 24, counting on to ZEinheit = 43.
    ''' </summary>
    EP_Art
    Einheitspreis
    GesamtBetrag
    Z_BetragMatch
    Text
    PositionsCode
    Flags
    Start
    StartCode
    Ende
    EndeCode
    Zeile
    TextZeile
    GPU
    QuantityFactor
    Ref_Text
    StdLB
    SummeBedingung
    SummenFaktor
    ZEinheit
  End Enum

  Enum enDirection
    Left
    Right
    LeftToRight
  End Enum

  ''' <summary>
  ''' None, OnLVLeftChanged and OnLVRightChanged, like _1 and _2, alias null = 0, left = 1, right =
  ''' 2. AutoCompare continues after _2 as 3, AutoCompareRight as 4, Prepare as 5.
  ''' </summary>
  Enum enTrigger
    null
    left
    right
    None = null
    OnLVLeftChanged = left
    OnLVRightChanged = right
    _1 = left
    _2 = right
    AutoCompare
    AutoCompareRight
    Prepare
  End Enum

  Enum enSynchronize
    Accordance
    Logic
    Manual
    SelectedField
    Order
    NOT_DEFINED
    ''' <summary>
    ''' OrdinalNumber and ordnungszahl alias OrderNumber = 6. Langtext and LongText follow as 7,
    ''' Kurztext and ShortText are 8, and the rest count on to soll_ist = 22.
    ''' </summary>
    OrderNumber
    OrdinalNumber = OrderNumber
    ordnungszahl = OrderNumber
    Langtext
    LongText = Langtext
    Kurztext
    ShortText = Kurztext
    Langtext_ShortText
    Line
    byForcedPosCode
    ByContent
    ByIdent
    None
    Normal
    Auto
    All
    OZ
    differences
    filter_nachtrag
    ist_soll
    soll_ist
  End Enum

  Enum enCompareMethods
    ByChar
    ByWord
    ByLine
    ByCharacters = ByChar
    ByWords = ByWord
    ByLines = ByLine
    Zeichenbasiert = ByChar
    Wortbasiert = ByWord
    Zeilenbasiert = ByLine
    ''' <summary>
    ''' The aliases map onto ByChar = 0, ByWord = 1, ByLine = 2; Reality continues as 3,
    ''' AnhandLangtext as 4, diff_match_patch_improved as 5.
    ''' </summary>
    Reality
    AnhandLangtext
    diff_match_patch_improved
  End Enum

  Enum enRibbonTab
    CompareTab
    FindDuplicate
  End Enum

  Enum enWeightMethod
    TextLength
    FieldWeight
    length = TextLength
    LängeGewichtung = TextLength
    count = FieldWeight
    FaktorGewichtung = FieldWeight
    ''' <summary>
    ''' length and LängeGewichtung equal TextLength = 0, and count and FaktorGewichtung equal
    ''' FieldWeight = 1, so WeightPos is 2, gleich 3, None 4.
    ''' </summary>
    WeightPos
    gleich
    None
  End Enum

  Enum enRegion
    Right
    Bottom
    DefaultRegion
  End Enum

  ''' <summary>
  ''' Values count from Trial = 0 to Lizenziert_Free = 16.
  ''' </summary>
  Enum enLicense
    Trial
    LiteLicense
    ProLicense
    basic
    professional
    Demo
    Test
    testversion
    Full
    Student
    Read
    Write
    Advanced
    NotActivated
    ActivatedSimple
    ActivatedExtendet
    Lizenziert_Free
  End Enum
  ReadOnly Property License As enLicense

  Function LoadFieldSettings(currentTemplate As ITemplate) As IList(Of IPosFieldSetting)

  Sub Save()
  Sub SaveAs(name As String)
  Sub SetColVisible(colName As String, visible As Boolean)
  ''' <summary>
  ''' The name is bracketed because Default is a VB keyword.
  ''' </summary>
  Function GetColVisible(colName As String, ByVal [default] As Boolean) As Boolean
  Function Clone(name As String) As ISettings
  Sub ResetToDefaults()
  Sub ReleaseStore()

End Interface
