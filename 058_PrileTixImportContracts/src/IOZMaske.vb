' Declares the contract for an OZ mask object, with the enumerations and result structures its
' operations exchange. Create takes a document structure and a format type, and read-only
' properties then expose validity, length, level counts and a per-level description array. Several
' result structures pair an error code with the XElement node where the error occurred.
Imports System.xml.Linq

Public Interface IOZMaske
#Region "Konstanten"
    Enum EOZMaskeTyp
        mtUnknown       'Unbekannt
        mtGaeb90        'GAEB 90
        mtGaeb2k        'GAEB 2000
        mtGaebXML       'GAEB DA XML
        mtOENormB2063   'OENorm B 2063
        mtOENormA2063   'OENorm A 2063
        mtText          'GAEB DA XML Textdokument
        mtTT            'GAEB TargetTrader
        ' The names the importer (011) uses.
        Undefined = mtUnknown
        GAEB90 = mtGaeb90
        GAEBDA = mtGaebXML
        ''' <summary>
        ''' GAEB80 has no initializer, so it counts on from GAEBDA, which is mtGaebXML (3). GAEB80
        ''' through GAEB85 therefore become 4 to 7, equal to mtOENormB2063 through mtTT, and Katalog
        ''' to Artikel run from 8 to 13. Numeric comparisons cannot tell those pairs apart.
        ''' </summary>
        GAEB80
        GAEB82
        GAEB83
        GAEB85
        Katalog
        LV
        Bereich
        Gruppe
        Position
        Artikel
    End Enum

    Enum ECheckOZError
        coNone
        coCancel
        coUnsupportedFormat
        coUnknown
        coRootIsMissing
        coRootWithoutChilds
        coOZMaskeIsInvalid
        coMissingImportStructure
    End Enum

    Enum EEditOZMaskeError 'Diese Fehler treten bei der Bearbeitung einer OZ-Maske auf	
        eoNone
        eoUnknown
        eoUnsupportedFormat
        eoRootIsMissing
        eoInvalidSettings
    End Enum

    Enum ELevelFillChars
        lfcZero     'Leading Zeros
        lfcSpace    'Leading Spaces
        Zero = lfcZero
        Blank = lfcSpace
    End Enum

    Enum EValidateOZError
        ''' <summary>
        ''' voUnknown comes first and so is 0, the value an unset result holds. Success is voNone
        ''' (1).
        ''' </summary>
        voUnknown
        voNone
        voOZIsZeroLength
        voOZIsNotZeroLength
        voToManyLevels
        voNotEnoughLevels
        voInvalidLengthIndex
        voInvalidLengthLos
        voInvalidLengthGS
        voInvalidLengthPos
        voInvalidCharInLosLevel
        voInvalidCharInLVStufeLevel
        voInvalidCharInPosLevel
        voInvalidCharInIndexLevel
        voFormatedOZIsShorter
        voUnknownArt
    End Enum
    Enum ELVGliedTyp
        lvglos
        lvgLVBereich
        lvgPosition
        lvgPosIndex
        lvgNull
        lvgUndef
        ' The names the importer (011) uses.
        UNDEFINED = lvgUndef
        LV_TEXT
        LV_GLIED
        LV_MENGE
        LV_TOTAL
        EP
    End Enum
    Enum ELVPosTyp
        lvposLos
        lvposLVBereich
        lvposPosition
        lvposPositionVoidlyOZ
        lvposTextPosition
        lvposUnknown
    End Enum

Enum ERenumberOZError
    roNone
    roUnknown
    roInvalidSettings
    roUnsupportedFormat
    roRootMissing
    roCouldNotRenumberObject
    roOZMaskeLevelChanged
End Enum

    Enum EFillOZError
        foNone
        foUnknown
        foUnsupportedFormat
        foRootIsMissing
    End Enum
    Enum EReducedOZMaskeError
        rfNone
        rfUnknown
        rfUnsupportedFormat
        rfRootIsMissing
    End Enum

    Enum EGetOZMaskeFromStructureErr
        gmsNone = 0
        gmsUnknown
        gmsToManyLevels
        gmsRootIsMissing
        gmsMissingChilds
        gmsInvalidOZMask
    End Enum

Enum EGetOZMaskeFromOZError
  ''' <summary>
  ''' Every member is negative (-1 to -5), so a zero-initialised variable of this type holds no
  ''' named member, and even gmNone must be assigned explicitly.
  ''' </summary>
  gmNone = -1
  gmUnknown = -2
  gmUnsupportedFormat = -3
  gmRootIsMissing = -4
  gmFaildToGetProperOZMaske = -5
End Enum


#End Region

#Region "OZ Struktur"
    ''' <summary>
    ''' One entry of the LVGliedLevels array, holding a level's type together with Bez and Laenge.
    ''' </summary>
    Structure TLVGlied
        Dim Typ As ELVGliedTyp
        Dim Bez As String
        Dim Laenge As Integer
    End Structure

Structure TOZMatchArt
  Dim bMatch As Boolean
  Dim enOZLevelType As ELVGliedTyp
  Dim enArtLevelType As ELVPosTyp
End Structure

#End Region

#Region "Ergebnisse"
''' <summary>
''' A default instance reports voUnknown rather than voNone, because the first member of
''' EValidateOZError is 0.
''' </summary>
Structure TValidateOZResult
  Dim enError As EValidateOZError
  Dim sOZ As String
  Dim bFormatedOZ As Boolean
End Structure

''' <summary>
''' A default instance has rfNone and a Nothing ErrorNode. The edit, fill and renumber results
''' behave the same way, since their "None" member is also 0.
''' </summary>
Structure TReducedOZMaskeResult
  Dim enError As EReducedOZMaskeError
  Dim ErrorNode As XElement
End Structure

    Structure TFillOZLevel
        Dim bFill As Boolean
        Dim fcFillChar As ELevelFillChars
    End Structure
    Structure TRenumberOZLevel
        Dim bRenumber As Boolean
        Dim lStartValue As Integer
        Dim lStepValue As Integer
    End Structure

    ''' <summary>
    ''' Structure for handling errors during edit of OZ_Maske objects
    ''' </summary>
    ''' <remarks>When error occures during objects edit, enError provides the type of error and ErrorNode the respective OZ_Maske node</remarks>
    Structure TEditOZMaskeResult
        Dim enError As EEditOZMaskeError
        Dim ErrorNode As XElement
    End Structure

    Structure TFillOZResult
        Dim enError As EFillOZError
        Dim ErrorNode As XElement
    End Structure

    Structure TRenumberOZResult
        Dim enError As ERenumberOZError
        Dim ErrorNode As XElement
    End Structure

#End Region

#Region "Methods"
    ''' <summary>
    ''' Struct is ByRef, so an implementation may replace the caller's reference rather than only
    ''' read it.
    ''' </summary>
    Overloads Sub Create(ByRef Struct As IDocumentStructure, ByVal enTyp As EOZMaskeTyp)
    Sub Update()
    Function GetCurrentFillChars() As ELevelFillChars()
#End Region

#Region "Properties"
    ReadOnly Property IsValid() As Boolean
    ReadOnly Property Length() As Integer
    ReadOnly Property LevelCount() As Integer
    ReadOnly Property GSCount() As Integer
    ReadOnly Property LVGliedLevels() As TLVGlied()
ReadOnly Property LVGliedLevelCount() As Integer

#End Region

End Interface
