' Checks an outline-number mask (OZ mask) for one of several GAEB-style exchange formats, builds a
' 1-based table of mask levels with their type, length and label, and works out whether each level
' is filled with blanks or zeros. Create must run first, because it binds the document structure
' and format type and sets the maximum number of outline levels. Update then resets all counters,
' runs the checker for the format, and marks the mask valid only if a quantity level exists. Both
' checkers append levels through addLVGliedStruct, which enforces the order in which level types
' may follow each other. GetCurrentFillChars reads that level table to cut the document's OZ
' values into per-level pieces.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml
Imports PrileTix.Contracts
Imports log4net
Imports PrileTix.Import.Contracts
Imports EOZMaskeTyp = PrileTix.Import.Contracts.IOZMaske.EOZMaskeTyp
Imports ELVGliedTyp = PrileTix.Import.Contracts.IOZMaske.ELVGliedTyp
Imports ELevelFillChars = PrileTix.Import.Contracts.IOZMaske.ELevelFillChars
Imports TLVGlied = PrileTix.Import.Contracts.IOZMaske.TLVGlied
Imports ObjectFactory.Contracts

Public Class OZMaske
	Implements IOZMaske

	'''<summary>
	'''Dokumentenstructur
	'''</summary>
	Private xDocStruct As IDocumentStructure

	Private enTyp As EOZMaskeTyp

	''' <summary>
	''' Level table, indexed from 1. Slot 0 stays an empty placeholder, so after Update the upper
	''' bound equals _intLevelCount.
	''' </summary>
	Private aLVGliedStruct() As TLVGlied

	''' <summary>
	'''Maskenpruefung positiv?
	''' </summary>
    Private mValid As Boolean
    ''' <summary>
    ''' Anzahl Stufen
    ''' </summary>
    Private _intLevelCount As Integer
    ''' <summary>
    ''' Anzahl Gliederungsnummern
    ''' </summary>
    Private _intGSCount As Integer

    ''' <summary>
    ''' Maximale Anzahl Gliederungsnummern
    ''' </summary>
    Private _intMaxGSCount As Integer

    ''' <summary>
    ''' StufenIdx der ersten LV-Position
    ''' </summary>
    Private _intBELevelIndex As Integer

    ''' <summary>
    ''' Total mask width, summed from every level length added during Update.
    ''' </summary>
    Private _Len As Integer
    ''' <summary>
    ''' There is min. one BG Level
    ''' </summary>
    Private _isBGMax As Boolean

    ''' <summary>
    ''' BFLevel
    ''' </summary>
    ''' <remarks>There is e BG in one level</remarks>
    Private _isBFLevel As Boolean

    ''' <summary>
    ''' FillChars for level
    ''' </summary>
    Private _aLevelFillChars() As ELevelFillChars

    Dim _afCurOZExtractFields(6) As String

    Private _Core As ICore
    Private _Factory As IObjectFactory
    Protected _Log As ILog = Nothing

    ''' <summary>
    ''' The ICore instance resolved here supplies the XML text helpers used by the checkers and by
    ''' GetCurrentFillChars. If resolving it fails, the error is logged and rethrown.
    ''' </summary>
    Public Sub New(ByVal factory As IObjectFactory)

        Try

            _Log = LogManager.GetLogger(GetType(OZMaske))

            ReDim aLVGliedStruct(0)
            enTyp = Nothing
            mValid = False
            _Factory = factory


            _Core = _Factory.Resolve(Of ICore)("Core", New Object() {})

        Catch e As Exception
            _Log.Warn(e.Message)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Bindet das Maskenobjekt an ein Dokument und initialisiert die Maske
    ''' fuer das Format mit Typ enTyp
    ''' </summary>
    Public Sub Create(ByRef Struct As IDocumentStructure, ByVal enTyp As EOZMaskeTyp) Implements IOZMaske.Create
        Me.xDocStruct = Struct
        Me.enTyp = enTyp

        ' The limit is read by addLVGliedStruct when it admits outline levels. Types not listed
        ' get 0, so no outline level after the first is accepted for them.
        Select Case enTyp
            Case EOZMaskeTyp.GAEB83
                _intMaxGSCount = 4
            Case EOZMaskeTyp.GAEB90, EOZMaskeTyp.GAEB85, EOZMaskeTyp.GAEB82
                _intMaxGSCount = 5
            Case EOZMaskeTyp.GAEBDA
                _intMaxGSCount = 6
            Case Else
                _intMaxGSCount = 0
        End Select

    End Sub

    Public ReadOnly Property LVGliedLevels() As TLVGlied() Implements IOZMaske.LVGliedLevels
        Get
            Return Me.aLVGliedStruct
        End Get
    End Property

    Public ReadOnly Property LVGliedLevelCount() As Integer Implements IOZMaske.LVGliedLevelCount
        Get
            ' UBound of the level table, which counts the filled levels because slot 0 is never
            ' used.
            Return UBound(Me.aLVGliedStruct)
        End Get
    End Property

    ''' <summary>
    '''Maskenpruefung positiv?
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public ReadOnly Property IsValid() As Boolean Implements IOZMaske.IsValid
        Get
            Return Me.mValid
        End Get
    End Property

    ''' <summary>
    '''Maskenlaenge
    ''' </summary>
    ''' <returns>Integer</returns>
    Public ReadOnly Property Length() As Integer Implements IOZMaske.Length
        Get
            Return _Len
        End Get
    End Property

    ''' <summary>
    '''Gesamtzahl vordefinierter Stufen
    ''' </summary>
    ''' <returns>Integer</returns>
    Public ReadOnly Property LevelCount() As Integer Implements IOZMaske.LevelCount
        Get
            Return _intLevelCount
        End Get
    End Property

    ''' <summary>
    '''Gesamtzahl der Gliederungsnummern
    ''' </summary>
    ''' <returns>Integer</returns>
    Public ReadOnly Property GSCount() As Integer Implements IOZMaske.GSCount
        Get
            Return _intGSCount
        End Get
    End Property

    ''' <summary>
    ''' Maske ueberpruefen und aufbauen
    ''' </summary>
    Public Sub Update() Implements IOZMaske.Update
        ' Every count is reset and the table is cut back to the placeholder, so repeated calls
        ' rebuild the mask from scratch and do not append to it.
        Try
            ReDim aLVGliedStruct(0)
            _intLevelCount = 0
            _intGSCount = 0
            _intBELevelIndex = 0
            _isBFLevel = False
            _Len = 0

            ' Only GAEB83 and GAEB90 have a checker here. Every other type leaves the mask
            ' invalid, although the quantity lookup below still runs.
            Select Case enTyp
                Case EOZMaskeTyp.GAEB83
                    mValid = IsValid_GAEB83_85()
                Case EOZMaskeTyp.GAEB90
                    mValid = IsValid_GAEB90()
                Case Else
                    mValid = False
            End Select

            ' A mask counts as valid only when it also holds a quantity level. getLVGliedTypeIndex
            ' returns 0 when no such level exists, which fails the test on the next line.
            _intBELevelIndex = getLVGliedTypeIndex(ELVGliedTyp.LV_MENGE)

            mValid = (mValid And _intBELevelIndex > 0)

        Catch e As Exception
            mValid = False
            _Log.Warn(e)
        End Try

    End Sub

    ''' <summary>
    ''' Positionsmaske aufbauen
    ''' </summary>
    ''' <returns>
    ''' True, wenn keine Fehler gefunden wurden, sonst FALSE
    ''' </returns>
    ''' <remarks>
    ''' Struktur der Positionsmaske ueberpruefen und ggf. aufbauen. Die
    ''' erste LY-Position (positionssatz, wahlpos, bedarfspos) enthaelt alle
    ''' vorbelegten Maskenelemente der LY-Positionen
    ''' </remarks>
    Private Function IsValid_GAEB83_85() As Boolean

        ' Builds levels from a character mask in which each run of equal characters is one level.
        ' For example, three equal characters in a row give a single level of length 3: the first
        ' character adds a level of length 1 and each repeat adds 1.
        Try

            Dim strLastFieldValue As String = String.Empty

            Dim strFieldValue As String

            Dim enGliedTyp As ELVGliedTyp

            IsValid_GAEB83_85 = True

            ' The VB XML Value extension returns the value of the first match, or Nothing when no
            ' field has that value. A match adds a leading text level of width 2 before the mask
            ' characters are read.
            If (From xLVGlied As XElement In xDocStruct.Doc.Descendants(XNAME_FIELD)
                                                    Where xLVGlied.Value = FIELD5 Select xLVGlied).Value IsNot Nothing Then

                addLVGliedStruct(ELVGliedTyp.LV_TEXT, 2, String.Empty)
            End If

            Dim q As IEnumerable(Of XElement) = _
                 From xLVGlied As XElement In xDocStruct.Doc.Descendants(XNAME_POSITIONMASKE) Select xLVGlied

            ' Only the first position-mask element is read. The mask must be exactly 9 characters
            ' long, but parsing goes on even when it is not.
            strFieldValue = q.Value

            IsValid_GAEB83_85 = IsValid_GAEB83_85 And (Len(strFieldValue) = 9)
            Dim intLastStufe As Integer = 0

            ''Maske aufbauen
            For index As Integer = 1 To Len(strFieldValue)
                Dim strCurFieldValue As String = Mid(strFieldValue, index, 1)
                ' A repeated character widens the current level. Both the level length and _Len
                ' grow by one, because addLVGliedStruct is not called in this branch.
                If strCurFieldValue = strLastFieldValue Then
                    aLVGliedStruct(_intLevelCount).Laenge = aLVGliedStruct(_intLevelCount).Laenge + 1
                    _Len += 1
                Else
                    Select Case strCurFieldValue

                        Case FIELD1, FIELD6, FIELD7, FIELD8
                            enGliedTyp = ELVGliedTyp.LV_GLIED
                            ' Outline digits must rise by exactly one from level to level,
                            ' starting from 1 because intLastStufe starts at 0. A skipped or
                            ' reversed digit makes the mask invalid.
                            IsValid_GAEB83_85 = IsValid_GAEB83_85 And (CInt(strCurFieldValue) = (intLastStufe + 1))
                            intLastStufe = CInt(strCurFieldValue)
                        Case FIELD2
                            enGliedTyp = ELVGliedTyp.LV_MENGE
                        Case FIELD3
                            enGliedTyp = ELVGliedTyp.EP
                        Case FIELD4
                            enGliedTyp = ELVGliedTyp.LV_TOTAL

                        Case Else
                            enGliedTyp = ELVGliedTyp.UNDEFINED
                            IsValid_GAEB83_85 = False

                    End Select

                    ' The level is appended even when a check has already failed, so the table
                    ' still reflects the whole mask.
                    IsValid_GAEB83_85 = IsValid_GAEB83_85 And addLVGliedStruct(enGliedTyp, 1, String.Empty)

                End If
                strLastFieldValue = strCurFieldValue
            Next index

            ''Bezeichnungen zuordnen
            addLVGliedBez(xDocStruct.Doc.Root.Element(XNAME_FIELD9), 1)

            ' Labels were attached by the recursive walk from the root's FIELD9 element. Its
            ' return code is ignored, so this result reflects only the mask checks.
            Return IsValid_GAEB83_85

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Declare level identifier and Bezeichnung
    ''' </summary>
    Private Function addLVGliedBez(ByRef xNode As XElement, ByVal Level As Integer) As Integer

        ' Walks the document tree in step with the level table, starting at the given level. It
        ' returns -1 when it runs past the table or meets a level that is neither text nor
        ' outline, and -2 when a node is missing.
        Try

            If Level > UBound(aLVGliedStruct) Then Return -1
            If xNode Is Nothing Then Return -2

            Dim xChild As XElement
            ' A text level only moves one element deeper. An outline level also copies the
            ' long-text label of its child element into the table.
            Select Case aLVGliedStruct(Level).Typ
                Case ELVGliedTyp.LV_TEXT
                    xChild = xNode.Element(XNAME_FIELD)
                    Level = Level + 1

                Case ELVGliedTyp.LV_GLIED
                    xChild = xNode.Element(XNAME_LV_GLIED)
                    If xChild IsNot Nothing Then
                        Dim xBez As XElement = xChild.Element(XNAME_BEZ)
                        If xBez IsNot Nothing Then
                            aLVGliedStruct(Level).Bez = _Core.XML.ChildNodeText(xBez, XNAME_LANGTEXT)
                        End If
                    End If
                    Level = Level + 1

                Case Else
                    Return -1
            End Select

            ' The child element found for this level becomes the node for the next level, so tree
            ' nesting and level order must match.
            addLVGliedBez = addLVGliedBez(xChild, Level)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    '''Positionsmaske aufbauen
    ''' </summary>
    ''' <returns>
    ''' True, wenn keine Fehler gefunden wurden, sonst FALSE
    ''' </returns>
    ''' <remarks>
    '''Struktur der Positionsmaske ueberpruefen und ggf. aufbauen. Die
    '''erste LV-Position (positionssatz, wahlpos, bedarfspos) enthaelt alle
    '''vorbelegten Maskenelemente der LV-Positionen
    '''</remarks>
    Private Function IsValid_GAEB90() As Boolean
        ' One PRG element under the root is one level. Its type comes from the lower-cased TYP
        ' text, its label from the short-name element and its width from the POS text.
        Try

            Dim enGliedTyp As ELVGliedTyp
            Dim strFieldValue As String
            Dim strBezKurz As String
            Dim strFieldAttr As String
            Dim intFieldLen As Integer
            Dim bIsValid As Boolean

            bIsValid = True

            For Each xLvGliedStruct As XElement In
                     xDocStruct.Doc.Root.Elements(XNAME_PRG)
                strFieldAttr = LCase(_Core.XML.NodeText(_Core.XML.ChildNodeByName(xLvGliedStruct, XNAME_TYP)))

                Select Case strFieldAttr
                    Case PRG_LV_TEXT
                        enGliedTyp = ELVGliedTyp.LV_TEXT
                    Case PRG_LV_GLIED
                        enGliedTyp = ELVGliedTyp.LV_GLIED
                    Case PRG_LV_MENGE
                        enGliedTyp = ELVGliedTyp.LV_MENGE
                    Case PRG_EP
                        enGliedTyp = ELVGliedTyp.EP
                    Case Else
                        enGliedTyp = ELVGliedTyp.UNDEFINED
                End Select

                strBezKurz = _Core.XML.NodeText(xLvGliedStruct.Element(XNAME_LVGLIED_BEZ))
                strFieldValue = _Core.XML.NodeText(xLvGliedStruct.Element(XNAME_POS))

                ' A non-numeric width makes the mask invalid. PRG_LV_MENGE is then used in its
                ' place, so the level is still appended.
                If Not IsNumeric(strFieldValue) Then
                    bIsValid = False
                    strFieldValue = PRG_LV_MENGE
                End If

                intFieldLen = CInt(strFieldValue)

                ' Levels are added in document order. The type-order rules in addLVGliedStruct
                ' therefore depend on the order of the PRG elements.
                bIsValid = bIsValid And addLVGliedStruct(enGliedTyp, intFieldLen, strBezKurz)

            Next xLvGliedStruct

            Return bIsValid
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    '''Element zur Strukturinformation hinzufuegen
    ''' </summary>
    ''' <param name="enGliedTyp">TYPE OF LVGLied</param>
    ''' <param name="intFieldLen">LENGTH of Cells</param>
    ''' <param name="strBezKurz">Bezeichnung</param>
    ''' <returns>
    ''' True, wenn keine Fehler gefunden wurden, sonst FALSE
    ''' </returns>
    Private Function addLVGliedStruct(ByVal enGliedTyp As ELVGliedTyp, ByVal intFieldLen As Integer, ByVal strBezKurz As String) As Boolean

        ' Appends one level and reports whether it may follow the level before it. _Len grows by
        ' the level width even when the level is rejected.
        Dim ctCurLVGlied As TLVGlied
        Dim enLastTyp As ELVGliedTyp

        ctCurLVGlied.Typ = enGliedTyp
        ctCurLVGlied.Laenge = intFieldLen
        ctCurLVGlied.Bez = strBezKurz
        _Len += intFieldLen

        ' With no levels yet, the previous type counts as UNDEFINED. A price or total level can
        ' therefore never come first.
        If _intLevelCount > 0 Then
            enLastTyp = aLVGliedStruct(_intLevelCount).Typ
        Else
            enLastTyp = ELVGliedTyp.UNDEFINED
        End If

        Select Case enGliedTyp
            Case ELVGliedTyp.LV_TEXT

                addLVGliedStruct = (_intLevelCount = 0)
                _isBGMax = True
            Case ELVGliedTyp.LV_GLIED
                If _intLevelCount = 0 Then
                    addLVGliedStruct = True
                Else
                    ' For example, with GAEB83 the limit is 4: a fifth outline level sees
                    ' _intGSCount = 4, and 4 < 4 is false. _intMaxGSCount is set only by Create,
                    ' which assigns 0, 4, 5 or 6.
                    addLVGliedStruct = ((enLastTyp = ELVGliedTyp.LV_TEXT Or enLastTyp = ELVGliedTyp.LV_GLIED) And (_intMaxGSCount < 0 Or _intGSCount < _intMaxGSCount))
                End If

                ' The outline count grows even when the level is rejected.
                _intGSCount = _intGSCount + 1
            Case ELVGliedTyp.LV_MENGE

                If _intLevelCount = 0 Then
                    addLVGliedStruct = True
                Else
                    ' Only GAEBDA allows one quantity level to follow another. The other formats
                    ' need a text or outline level in front.
                    If Not enTyp = EOZMaskeTyp.GAEBDA Then
                        addLVGliedStruct = (enLastTyp = ELVGliedTyp.LV_TEXT Or enLastTyp = ELVGliedTyp.LV_GLIED)
                    Else
                        addLVGliedStruct = (enLastTyp = ELVGliedTyp.LV_GLIED Or enLastTyp = ELVGliedTyp.LV_MENGE)
                    End If
                End If

            Case ELVGliedTyp.EP

                _isBFLevel = True

                ' A price level must directly follow a quantity level and be exactly one character
                ' wide.
                addLVGliedStruct = (enLastTyp = ELVGliedTyp.LV_MENGE And ctCurLVGlied.Laenge = 1)

            Case ELVGliedTyp.LV_TOTAL
                addLVGliedStruct = (enLastTyp = ELVGliedTyp.LV_MENGE Or enLastTyp = ELVGliedTyp.EP)

            Case Else
                addLVGliedStruct = False
        End Select

        ' A zero or negative width always rejects the level, whatever its type.
        addLVGliedStruct = addLVGliedStruct And (intFieldLen > 0)
        _intLevelCount = _intLevelCount + 1
        ' ReDim Preserve grows the table by one slot each call and keeps the existing entries, so
        ' the new level sits at index _intLevelCount.
        ReDim Preserve aLVGliedStruct(_intLevelCount)
        With aLVGliedStruct(_intLevelCount)
            .Typ = ctCurLVGlied.Typ
            .Laenge = ctCurLVGlied.Laenge
            .Bez = ctCurLVGlied.Bez
        End With

    End Function

    ''' <summary>
    '''Index der ersten Stufe eines bestimmten Typs ermitteln
    ''' </summary>
    ''' <param name="enGliedTyp">Gliedtyp</param>
    ''' <returns>
    ''' Integer = Stufenindex des ersten Glieds vom Typ enGliedTyp, 0 wenn keins
    ''' </returns>
    Private Function getLVGliedTypeIndex(ByVal enGliedTyp As ELVGliedTyp) As Integer

        ' Scans from index 1, because slot 0 is the placeholder. A result of 0 therefore always
        ' means that no level of the type exists.
        Try
            For index As Integer = 1 To _intLevelCount
                If aLVGliedStruct(index).Typ = enGliedTyp Then
                    getLVGliedTypeIndex = index
                    Exit Function
                End If

            Next index

            getLVGliedTypeIndex = 0
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    '''Get FillChars for the cell
    ''' </summary>
    Public Function GetCurrentFillChars() As ELevelFillChars() Implements IOZMaske.GetCurrentFillChars
        ' Counts, for each level, how many OZ values start that level's piece with a blank and how
        ' many start it with "0". The frequency arrays are 1-based like the level table, while the
        ' result is 0-based.
        Try
            Dim strLastCellValue As String = Nothing
            Dim strCellValue As String

            Dim aiFillCharFreq() As Integer
            Dim aiFillCharGSFreq() As Integer
            Dim aEnFillChars() As ELevelFillChars

            ' With no levels, a one-element array holding the enum's default value is returned and
            ' no OZ values are read.
            If _intLevelCount > 0 Then
                ReDim aiFillCharFreq(_intLevelCount), aiFillCharGSFreq(_intLevelCount)
            Else
                ReDim aEnFillChars(0)
                Return aEnFillChars
            End If

            Dim xOZList As IEnumerable(Of XElement) = xDocStruct.Doc.Root.Descendants(XNAME_OZ)

            For i2 As Integer = 0 To xOZList.Count - 1

                ' Trailing blanks are cut off before the value is split. Empty OZ values add to no
                ' count.
                strLastCellValue = RTrim(_Core.XML.NodeText(xOZList.ElementAtOrDefault(i2)))

                If Len(strLastCellValue) > 0 Then

                    Dim its() As String = Nothing

                    ' OZ-Wert in einzelne Feldwerte zerlegen
                    If enTyp = EOZMaskeTyp.GAEB80 Or enTyp = EOZMaskeTyp.GAEB82 Then
                        ' GAEB80 and GAEB82 values are split at dots, one piece per level. All
                        ' other types are cut into fixed-width pieces using the level lengths.
                        its = Split(strLastCellValue, ".")
                    End If

                    Dim intZahlstart As Integer = 1

                    For iLevel As Integer = 1 To _intLevelCount

                        If enTyp = EOZMaskeTyp.GAEB80 Or enTyp = EOZMaskeTyp.GAEB82 Then
                            ' The loop stops when the value has fewer dot-separated pieces than
                            ' there are levels.
                            If (iLevel - 1) > UBound(its) Then Exit For
                            strCellValue = its(iLevel - 1)
                        Else
                            ' Mid is 1-based. For example, with level widths 2 and 3, level 1
                            ' reads characters 1–2 and level 2 reads characters 3–5.
                            strCellValue = Mid(strLastCellValue, intZahlstart, aLVGliedStruct(iLevel).Laenge)
                        End If

                        ' Pieces that hold only blanks add to neither count. For example, " 12"
                        ' counts as blank-filled and "012" counts as zero-filled.
                        If Len(Trim(strCellValue)) <> 0 Then
                            If Left(strCellValue, 1) = " " Then
                                aiFillCharFreq(iLevel) = aiFillCharFreq(iLevel) + 1
                            ElseIf Left(strCellValue, 1) = "0" Then
                                aiFillCharGSFreq(iLevel) = aiFillCharGSFreq(iLevel) + 1
                            End If
                        End If

                        ' The start moves past this level's width. Once the start lies beyond the
                        ' trimmed text, the remaining levels are skipped for this value.
                        If Not enTyp = EOZMaskeTyp.GAEB80 And Not enTyp = EOZMaskeTyp.GAEB82 Then
                            intZahlstart = intZahlstart + aLVGliedStruct(iLevel).Laenge
                            If Len(strLastCellValue) < intZahlstart Then Exit For
                        End If

                    Next iLevel

                End If

            Next i2

            ' The result has one entry per level. Entry i belongs to level i + 1 of the table.
            ReDim aEnFillChars(_intLevelCount - 1)

            For index As Integer = 0 To _intLevelCount - 1
                ' The result is Blank when the blank count is at least the "0" count. Ties, and
                ' levels with no data at all, therefore come out as Blank.
                If aiFillCharFreq(index + 1) >= aiFillCharGSFreq(index + 1) Then
                    aEnFillChars(index) = ELevelFillChars.Blank
                Else
                    aEnFillChars(index) = ELevelFillChars.Zero
                End If

            Next index

            Return aEnFillChars
        Catch
            Throw
        End Try

    End Function
End Class
