' Turns a GAEB-style XML bill of quantities, held by a FileListItem, into a flat list of LVPos
' nodes sorted by Id, and exposes that list through ILV. LoadPosList first reads the longest OZ
' length and the GAEB version from the document. It then walks the first Award/BoQ/BoQBody/BoQCtgy
' element depth-first, creating one LVPos per Item element and raising progress events as it goes.
' For each Item, ConvertLVPos picks a field builder by the text of the item's first child. It
' derives the synchronization value, the category, a fixed-column preview text and a tree label,
' each shaped by flags of the current template (RTF stripping, line-break and whitespace cleanup,
' unit and umlaut replacement, lowercasing). The settings object passed to the constructor is
' shared with the caller and written back to, and PosList and RootNode read only what LoadPosList
' built.
Imports UIControls.Contracts
Imports PrileTix.Compare.Contracts
Imports ObjectFactory.Contracts
Imports log4net
Imports System.Text
Imports System.Xml
Imports System.Text.RegularExpressions

''' <summary>
''' Each instance owns one RichTextBox and one Static depth counter in ConvertToListSaver, and both
''' are shared by every call made on that instance.
''' </summary>
Public Class PositionList
    Implements ILV

#Region "Field"
    Private _Log As ILog = LogManager.GetLogger(GetType(PositionList))
    Private _ObjectFactory As IObjectFactory = Nothing
    Private _Plugin As PrileTix.Contracts.IPlugin = Nothing
    Private _OZFormatString As String = String.Empty
    ''' <summary>
    ''' Full result of ConvertToList, root node included, sorted by Id. PosList and RootNode query
    ''' it, and it stays Nothing until LoadPosList reaches a BoQCtgy element.
    ''' </summary>
    Private _LVPosList As IList(Of IListNode) = Nothing
    ''' <summary>
    ''' Number of Item elements in the whole document, set by LoadPosList. StartProgress reports the
    ''' same count.
    ''' </summary>
    Private _LVPosRowLength As Integer = 0
    ''' <summary>
    ''' Longest OZ text length as a string, e.g. "9". CombineLVText passes it to FormatText as the
    ''' width when an OZ or appText tree node has no NodeFormat.
    ''' </summary>
    Private _OZFormatLength As String = String.Empty
    Private _Random As New Random
    ''' <summary>
    ''' Shared with the caller. Its current template's flags steer every cleanup step below, and
    ''' GetOZFormatString writes OZFormatLength back into it.
    ''' </summary>
    Private _currentSettings As ISettings = Nothing
    ''' <summary>
    ''' Created once per instance and reused by ReplaceFonts for every RTF-to-plain-text conversion.
    ''' </summary>
    Private _richtextBox As System.Windows.Forms.RichTextBox = Nothing
    ''' <summary>
    ''' Maps single letters matched in ReplaceUmlauts to their replacements. When it is Nothing,
    ''' each builder skips umlaut replacement.
    ''' </summary>
    Private _umlautsDictionary As IDictionary(Of String, String) = Nothing
    Private _unitsDictionary As IDictionary(Of String, String) = Nothing
    Private _file As FileListItem
    ''' <summary>
    ''' Cache that the PosList getter refills on every read and ConvertToList clears.
    ''' </summary>
    Private _PosList As IList(Of IListNode) = Nothing
    Private _synchronize As ISettings.enSynchronize = ISettings.enSynchronize.NOT_DEFINED
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Instanziert die Klasse
    ''' </summary>
    Sub New(ByVal file As FileListItem, ByVal settings As ISettings, ByVal umlautsDictionary As IDictionary(Of String, String), ByVal unitsDictionary As IDictionary(Of String, String))
        ' Only stores the collaborators and creates the RichTextBox; no document is read until
        ' LoadPosList runs.
        Try
            _currentSettings = settings
            _richtextBox = New System.Windows.Forms.RichTextBox
            _umlautsDictionary = umlautsDictionary
            _unitsDictionary = unitsDictionary
            _file = file
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Contract ILV"
    ''' <summary>
    ''' Load Positions list
    ''' </summary>
    Public Sub LoadPosList() Implements ILV.LoadPosList
        Try
            ' A missing file, document or root element is only logged. _LVPosList then keeps its
            ' previous value, which is Nothing on a fresh instance, so RootNode returns Nothing.
            If _file IsNot Nothing Then
                Me.FileName = _file.name
                ' Keeps only the file name part, e.g. "dir\lv.xml" becomes "lv.xml". This value is
                ' passed to ConvertToList as the root node's Text.
                Me.FileName = IO.Path.GetFileName(_file.name)
                If _file.doc IsNot Nothing Then
                    ' Must run before ConvertToList, so that CombineLVText finds the OZ width. It
                    ' also stores that width in the shared settings.
                    _OZFormatLength = GetOZFormatString(_file.doc)
                    ' Writes the backing field of the LVTextType auto-property. GetGaebVersion
                    ' reads from the document node, so a document whose root is not GAEB with a
                    ' GAEBInfo child throws here and the exception leaves LoadPosList.
                    _LVTextType = GetGaebVersion(_file.doc)
                    If _file.doc.DocumentElement IsNot Nothing Then
                        ' The XPath steps carry no prefix, so they only match elements in no
                        ' namespace. SelectSingleNode returns the first match, so only the first
                        ' BoQCtgy under BoQBody is converted.
                        If _file.doc.DocumentElement.SelectSingleNode("Award/BoQ/BoQBody/BoQCtgy") IsNot Nothing Then
                            Dim boqBody As XmlNode = _file.doc.DocumentElement.SelectSingleNode("Award/BoQ/BoQBody/BoQCtgy")
                            If boqBody IsNot Nothing Then
                                ' Counts every Item in the document, not only those under this
                                ' BoQCtgy.
                                _LVPosRowLength = _file.doc.GetElementsByTagName("Item").Count
                                Try
                                    ' A conversion failure is logged and replaced by an empty
                                    ' list, so LoadPosList still completes; RootNode then returns
                                    ' Nothing and PosList is empty.
                                    _LVPosList = ConvertToList(boqBody, _currentSettings, _FileName)
                                Catch ex As Exception
                                    _Log.Error(ex.Message)
                                    _LVPosList = New List(Of IListNode)
                                End Try
                            Else
                                _Log.Warn(boqBody.ToString & " konnte " & _file.doc.DocumentElement.SelectSingleNode("Award/BoQ/BoQBody/BoQCtgy").ToString)
                            End If
                        Else
                            _Log.Warn("Kein 'Award/BoQ/BoQBody/BoQCtgy'-Element in " & _file.doc.DocumentElement.ToString & " vorhanden!")
                        End If
                    Else
                        _Log.Warn("_doc.DocumentElement in ConvertToList() ist " & _file.doc.ToString & "!")
                    End If
                Else
                    _Log.Warn("_daoXKOPosList.Datei " & _file.name & "!")
                End If
            Else
                _Log.Warn("Datei für " & _FileName & " nicht gefunden")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Set by LoadPosList to the file name without folders.
    ''' </summary>
    Public Property FileName As String = String.Empty Implements ILV.FileName

    ''' <summary>
    ''' Stays Short_Text until LoadPosList sets it from the GAEB VersDate.
    ''' </summary>
    Public Property LVTextType As IText.enTextType = IText.enTextType.Short_Text Implements ILV.LVTextType

    Public Property PosList As IList(Of IListNode) Implements ILV.PosList
        Get
            ' Rebuilt from _LVPosList on every read: the root node with ParentId 0 is left out and
            ' the rest is sorted by Id. _LVPosList must already be set by LoadPosList, and a value
            ' given to the setter is replaced on the next read.
            _PosList = (From posNode In _LVPosList Where posNode.ParentId <> 0 Select posNode Order By posNode.Id).ToList
            Return _PosList
        End Get
        Set(value As IList(Of IListNode))
            _PosList = value
        End Set
    End Property

    Public Property NotTrialList As IList(Of IListNode) Implements ILV.NotTrialList
    Public Property TrialList As IList(Of IListNode) Implements ILV.TrialList

    ''' <summary>
    ''' Wandelt z.B. einen Doublezeilenumbruch in 
    ''' einen Singlezeilenumbruch um
    ''' </summary>
    Private Function RemoveDoubleSpaceLines(ByVal strValue As String) As String
        Dim strText As String = String.Empty
        Dim strTextNeu As String = String.Empty
        Dim lngI As Long = 0
        Dim Antworten() As String = Nothing
        Try
            ' Nothing and empty input both return String.Empty, because Len(Nothing) is 0.
            If Len(strValue) = 0 Then
                RemoveDoubleSpaceLines = String.Empty
                Exit Function
            End If
            ' Works only on CRLF breaks, so a lone LF stays inside its line. Each line loses its
            ' leading spaces and then leading copies of the character in the literal below, and
            ' the lines are joined again with CRLF. Empty lines are kept, so "a" & CRLF & CRLF &
            ' "b" comes back unchanged.
            Antworten = Split(strValue, vbCrLf)
            For lngI = 0 To UBound(Antworten)
                strText = LTrim$(Antworten(lngI))
                ' The loop stops when one character remains, so a line made only of that character
                ' keeps one copy.
                While Len(strText) > 1
                    If Left(strText, 1) <> "­" Then
                        Exit While
                    Else
                        strText = Mid$(strText, 2)
                    End If
                End While
                strTextNeu = strTextNeu & strText & vbCrLf
            Next
            ' The last appended CRLF is dropped whole: "a" & CRLF & " b" becomes "a" & CRLF & "b".
            strTextNeu = Left$(strTextNeu, Len(strTextNeu) - Len(vbCrLf))
            RemoveDoubleSpaceLines = strTextNeu
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    Private Function RemoveDSpaces(ByVal text As String) As String
        ' Flattens line breaks into spaces and drops tabs. For example, "a" & CRLF & "b" & Tab &
        ' "c" gives "a bc".
        Try
            If text.Contains(vbCrLf) Then
                ' The pattern is the two characters CR and LF, which match themselves as a regular
                ' expression, so each CRLF pair becomes one space.
                text = System.Text.RegularExpressions.Regex.Replace(text, ControlChars.CrLf, " ")
            End If
            If text.Contains(vbLf) Then
                ' A lone LF becomes one space, like a CRLF pair above: "a" & LF & "b" gives "a b".
                text = text.Replace(vbLf, " ")
            End If
            ' After the LF step no LF is left, so only lone CRs reach this line, and each becomes
            ' an LF: "a" & CR & "b" gives "a" & LF & "b". The field builders later delete that LF
            ' from Content, leaving "ab".
            If text.Contains(ControlChars.Lf) OrElse text.Contains(ControlChars.Cr) Then
                text = text.Replace(ControlChars.Lf, vbCrLf).Replace(ControlChars.Cr, ControlChars.Lf)
            End If
            If text.Contains(ControlChars.Tab) Then
                text = Replace(text, ControlChars.Tab, String.Empty)
            End If
            Return text
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function RemoveSpaceLines(strText As String) As String
        Try
            ' Deletes every line break without putting anything in its place, so "a" & CRLF & "b"
            ' becomes "ab". CombineLVText follows this with RemoveDSpacesEx.
            Return strText.Replace(ControlChars.CrLf, String.Empty).Replace(ControlChars.Lf, String.Empty).Replace(ControlChars.Cr, String.Empty)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function RemoveDSpacesEx(ByVal s As String) As String
        Dim ret As String
        Try
            Dim strPattern As String = " "
            Dim newstring As String
            ' \s matches spaces, tabs, CR and LF, so any run of two or more becomes one space: "a
            ' " & CRLF & "b" gives "a b". A single whitespace character, such as a lone LF, is
            ' kept.
            Dim strRegEx As Regex = New Regex("\s\s+")
            newstring = strRegEx.Replace(s, strPattern)
            ret = newstring
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function RemoveWhiteSpaces(ByVal s As String) As String
        Dim ret As String
        Try
            Dim strRegEx As Regex = New Regex("")
            Dim newstring As String = strRegEx.Replace(s, " ")
            ret = newstring
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function RemoveDoubleSpaces(s As String) As String
        Dim ret As String
        Try
            Dim builder As New System.Text.StringBuilder
            Dim previousIsWhite As Boolean = False
            ' Keeps the first whitespace character of each run, skips the rest, then trims spaces
            ' at both ends: "  a" & Tab & " b " becomes "a" & Tab & "b". Unlike RemoveDSpacesEx,
            ' the kept character is not turned into a space.
            For i As Integer = 0 To s.Length - 1
                If (System.Char.IsWhiteSpace(s.Chars(i))) Then
                    If previousIsWhite Then
                        Continue For
                    End If
                    previousIsWhite = True
                    builder.Append(s.Chars(i))
                Else
                    previousIsWhite = False
                    builder.Append(s.Chars(i))
                End If
            Next
            ret = Trim(builder.ToString)
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function CombineLVTextTypeOZ(ByVal xmlNodeItem As XmlNode, ByVal template As ITemplate) As String
        Try
            Dim combinedOZText As String
            Dim strReturn As System.Text.StringBuilder = New System.Text.StringBuilder
            Dim OZ As String
            Dim text As String = String.Empty
            combinedOZText = String.Empty
            OZ = String.Empty
            ' The item must have an OZ child. Without one, SelectSingleNode returns Nothing, the
            ' call throws, and ConvertLVPos passes the exception on.
            OZ = xmlNodeItem.SelectSingleNode("OZ").InnerText
            ' In the two long-text sync modes, the key is prefixed with the parent's OZ and the
            ' literal "Suchbegriff": parent OZ "01" and OZ "0010" give "01Suchbegriff.0010". The
            ' parent element then needs its own OZ child too.
            Select Case template.Sync
                Case ISettings.enSynchronize.Langtext, ISettings.enSynchronize.Langtext_ShortText
                    text = xmlNodeItem.ParentNode.SelectSingleNode("OZ").InnerText
                    strReturn.Append(text)
                    strReturn.Append("Suchbegriff")
                    strReturn.Append("."c)
                    strReturn.Append(OZ)
                    combinedOZText = strReturn.ToString
                Case Else
                    combinedOZText = OZ
            End Select
            If template.CheckOZFormat = True Then
                combinedOZText = RemoveDoubleSpaceLines(combinedOZText)
                combinedOZText = RemoveDSpacesEx(combinedOZText)
            End If
            ' Trim removes spaces only. With CheckOZFormat, "0010" leaves this method as "0010".
            ' That value becomes SyncFieldValue and OZ.
            Return Trim(combinedOZText)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Die Positionstypenliste, die synchronisiert werden soll
    ''' </summary>
    ''' <param name="xmlNodeItem">Knoten aus dem XML-Dokument, der verarbeitet werden soll/wird</param>
    Private Function CombineLVTextType2(ByVal xmlNodeItem As XmlNode, template As ITemplate) As IList(Of ILVPosField)
        Dim ret As IList(Of ILVPosField)
        Try
            Dim allPosFieldList As IList(Of ILVPosField) = New List(Of ILVPosField)
            Dim posField As LVPosField = Nothing
            Dim posBlock As XmlNode = Nothing
            ' Builds one LVPosField per selected field setting whose element exists under the
            ' item, in PosFieldSettings order. Missing elements are skipped, so the list can be
            ' shorter than the selection or empty; ConvertLVPos only logs the empty case. On the
            ' LoadPosList path, the template argument and _currentSettings come from the same
            ' settings object.
            For Each fieldSetting In (From t In template.PosFieldSettings Where t.SelectedField = True Select t)
                ' FieldName is used as a relative XPath, so the first matching child element is
                ' read.
                posBlock = xmlNodeItem.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName)
                If posBlock IsNot Nothing Then
                    posField = New LVPosField
                    Select Case posBlock.Name
                        Case "OZ"
                            posField.Content = "Suchbegriff"
                            ' The OZ field gets the same combined key that ConvertLVPos stores as
                            ' SyncFieldValue. None of the RTF, umlaut or case steps below touch
                            ' it.
                            posField.Content = CombineLVTextTypeOZ(xmlNodeItem, template)
                        Case "Menge"
                            posField.Content = posBlock.InnerText
                            ' Unit replacement runs on the raw Menge text. The whitespace, umlaut
                            ' and case steps don't apply to Menge in this builder.
                            If _currentSettings.Templates.CurrentTemplate.ReplaceUnits Then
                                posField.Content = ReplaceUnits(posField.Content, _currentSettings.UnitReplacements)
                            End If
                        Case Else
                            posField.Content = posBlock.InnerText
                            If posField.Content IsNot Nothing Then
                                posField.Content = ReplaceFonts(posField.Content)
                            End If
                            ' Step order for all other fields: RTF to plain text, line breaks
                            ' flattened, whitespace runs collapsed, umlauts replaced, then
                            ' lowercased.
                            If _currentSettings.Templates.CurrentTemplate.SpaceLines AndAlso String.IsNullOrEmpty(posField.Content) = False Then
                                posField.Content = RemoveDSpaces(posField.Content)
                            End If
                            If _currentSettings.Templates.CurrentTemplate.DSpace Then
                                If String.IsNullOrEmpty(posField.Content) = False Then
                                    posField.Content = RemoveDSpacesEx(posField.Content)
                                End If
                                If String.IsNullOrEmpty(posField.Content) = False Then
                                    posField.Content = RemoveDoubleSpaces(posField.Content)
                                End If
                            End If
                            If _currentSettings.Templates.CurrentTemplate.ReplaceUmlauts Then
                                If _umlautsDictionary IsNot Nothing AndAlso String.IsNullOrEmpty(posField.Content) = False Then
                                    posField.Content = ReplaceUmlauts(posField.Content, _umlautsDictionary)
                                End If
                                ' CombinedText is assigned whenever ReplaceUmlauts is on, even
                                ' without a dictionary. When the flag is off, this builder does
                                ' not assign it.
                                posField.CombinedText = posField.Content
                            End If
                            ' When CaseSensitive is set, both texts are lowercased, e.g. "Beton
                            ' C25" becomes "beton c25".
                            If _currentSettings.Templates.CurrentTemplate.CaseSensitive Then
                                If posField.Content IsNot Nothing Then
                                    posField.Content = posField.Content.ToLower
                                End If
                                If posField.CombinedText IsNot Nothing Then
                                    posField.CombinedText = posField.CombinedText.ToLower
                                End If
                            End If
                    End Select
                    ' Any LF still present, such as one made from a lone CR by RemoveDSpaces, is
                    ' deleted from Content without a space. CombinedText keeps its LFs.
                    If posField.Content.Contains(vbLf) Then
                        posField.Content = posField.Content.Replace(vbLf, String.Empty)
                    End If
                    ' Every item needs a numeric id attribute; a missing or non-numeric one throws
                    ' here.
                    posField.PosId = CInt(xmlNodeItem.Attributes("id").Value)
                    posField.Threshold = CType(fieldSetting, PosFieldSetting).FieldThreshold
                    posField.FieldType = CType(fieldSetting, PosFieldSetting).FieldType
                    allPosFieldList.Add(posField)
                End If
            Next
            ret = allPosFieldList
        Catch
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Die Positionstypenliste, die synchronisiert werden soll
    ''' </summary>
    ''' <param name="xmlNodeItem">Knoten aus dem XML-Dokument, der verarbeitet werden soll/wird</param>
    Private Function CombineLVTextType(ByVal xmlNodeItem As XmlNode, template As ITemplate) As IList(Of ILVPosField)
        Dim ret As IList(Of ILVPosField)
        Try
            Dim allPosFieldList As IList(Of ILVPosField) = New List(Of ILVPosField)
            Dim posField As ILVPosField = Nothing
            Dim posBlock As XmlNode
            ' Uses the same selection and skipping rules as CombineLVTextType2, but Content always
            ' starts as the raw InnerText, OZ included. The steps run in this order: OZ cleanup,
            ' CombinedText, RTF, units, umlauts, SpaceLines, DSpace, lowercase.
            For Each fieldSetting In (From t In template.PosFieldSettings Where CType(t, PosFieldSetting).SelectedField = True Select t)
                posBlock = xmlNodeItem.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName)
                If posBlock IsNot Nothing Then
                    posField = New LVPosField
                    posField.Content = posBlock.InnerText
                    ' The OZ cleanup also applies to appText. With CheckOZFormat, " 0010  " & CRLF
                    ' & "x" becomes "0010  " & CRLF & "x" after RemoveDoubleSpaceLines, and "0010
                    ' x" after RemoveDSpacesEx.
                    If posBlock.Name = "OZ" Or posBlock.Name = "appText" Then
                        If String.IsNullOrEmpty(posField.Content) = False Then
                            If template.CheckOZFormat Then
                                posField.Content = RemoveDoubleSpaceLines(posField.Content)
                                posField.Content = RemoveDSpacesEx(posField.Content)
                            End If
                        End If
                    End If
                    ' leadText and appText each get a CombinedText holding both texts joined by
                    ' one space: leadText "Beton" and appText "C25" give "Beton C25" on both
                    ' fields. When one text is empty, the other alone is used. The sibling element
                    ' must exist, or reading its InnerText throws.
                    If posBlock.Name = "leadText" Then
                        If String.IsNullOrEmpty(posField.Content) = False Then
                            If String.IsNullOrEmpty(xmlNodeItem.SelectSingleNode("appText").InnerText) = False Then
                                posField.CombinedText = posField.Content & " " & xmlNodeItem.SelectSingleNode("appText").InnerText
                            Else
                                posField.CombinedText = posField.Content
                            End If
                        Else
                            If String.IsNullOrEmpty(xmlNodeItem.SelectSingleNode("appText").InnerText) = False Then
                                posField.CombinedText = xmlNodeItem.SelectSingleNode("appText").InnerText
                            End If
                        End If
                    End If
                    If posBlock.Name = "appText" Then
                        If String.IsNullOrEmpty(posField.Content) = False Then
                            If String.IsNullOrEmpty(xmlNodeItem.SelectSingleNode("leadText").InnerText) = False Then
                                posField.CombinedText = xmlNodeItem.SelectSingleNode("leadText").InnerText & " " & posField.Content
                            Else
                                posField.CombinedText = posField.Content
                            End If
                        Else
                            If String.IsNullOrEmpty(xmlNodeItem.SelectSingleNode("leadText").InnerText) = False Then
                                posField.CombinedText = xmlNodeItem.SelectSingleNode("leadText").InnerText
                            End If
                        End If
                    End If
                    ' Content loses its RTF here. CombinedText goes to ReplaceFonts only when it
                    ' contains the literal "cDSPACE", so other RTF CombinedText keeps its markup.
                    If posField.Content IsNot Nothing Then
                        posField.Content = ReplaceFonts(posField.Content)
                    End If
                    If posField.CombinedText IsNot Nothing Then
                        If posField.CombinedText.Contains("cDSPACE") Then
                            posField.CombinedText = ReplaceFonts(posField.CombinedText)
                        End If
                    End If
                    If posBlock.Name = "Menge" Then
                        If _currentSettings.Templates.CurrentTemplate.ReplaceUnits Then
                            If String.IsNullOrEmpty(posField.Content) = False Then
                                posField.Content = ReplaceUnits(posField.Content, _currentSettings.UnitReplacements)
                            End If
                        End If
                    End If
                    If _currentSettings.Templates.CurrentTemplate.ReplaceUmlauts Then
                        If _umlautsDictionary IsNot Nothing Then
                            If String.IsNullOrEmpty(posField.Content) = False Then
                                posField.Content = ReplaceUmlauts(posField.Content, _umlautsDictionary)
                            End If
                        End If
                    End If
                    If _currentSettings.Templates.CurrentTemplate.SpaceLines Then
                        If String.IsNullOrEmpty(posField.Content) = False Then
                            posField.Content = RemoveDSpaces(posField.Content)
                        End If
                    End If
                    If _currentSettings.Templates.CurrentTemplate.DSpace Then
                        If String.IsNullOrEmpty(posField.Content) = False Then
                            posField.Content = RemoveDSpacesEx(posField.Content)
                        End If
                        If String.IsNullOrEmpty(posField.Content) = False Then
                            posField.Content = RemoveDoubleSpaces(posField.Content)
                        End If
                    End If
                    ' Only Content is lowercased in this builder; CombinedText keeps its case.
                    If _currentSettings.Templates.CurrentTemplate.CaseSensitive Then
                        If posField.Content IsNot Nothing Then
                            posField.Content = posField.Content.ToLower
                        End If
                    End If
                    If posField.Content.Contains(vbLf) Then
                        posField.Content = posField.Content.Replace(vbLf, String.Empty)
                    End If
                    posField.PosId = CInt(xmlNodeItem.Attributes("id").Value)
                    posField.Threshold = CType(fieldSetting, PosFieldSetting).FieldThreshold
                    posField.FieldType = CType(fieldSetting, PosFieldSetting).FieldType
                    allPosFieldList.Add(posField)
                End If
            Next
            ret = allPosFieldList
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function GetSyncFieldValue(ByVal xmlNodeItem As XmlNode, template As ITemplate) As String
        Dim retVal As String
        Try
            Dim synchronizeFieldValue As String = String.Empty
            ' SyncFieldLeft wins when it is set; SyncFieldRight is used only when the left one is
            ' empty, and with both empty the result is String.Empty. The chosen name is read as a
            ' child XPath and must exist on the item, or the call throws.
            Select Case template.SyncFieldLeft
                Case String.Empty
                    Select Case template.SyncFieldRight
                        Case String.Empty
                        Case Else
                            synchronizeFieldValue = xmlNodeItem.SelectSingleNode(template.SyncFieldRight).InnerText
                            If template.SyncFieldRight.Equals("OZ") Then
                                If template.CheckOZFormat = True And Not synchronizeFieldValue = String.Empty Then
                                    ' Only RemoveDoubleSpaceLines runs on the OZ here; runs of
                                    ' spaces are kept.
                                    synchronizeFieldValue = RemoveDoubleSpaceLines(synchronizeFieldValue)
                                End If
                            End If
                    End Select
                Case Else
                    synchronizeFieldValue = xmlNodeItem.SelectSingleNode(template.SyncFieldLeft).InnerText
                    ' For a left OZ field, CheckOZFormat also strips only leading spaces per line:
                    ' "  0010" becomes "0010". Unlike CombineLVTextTypeOZ, no Trim follows, so
                    ' trailing spaces stay.
                    If template.SyncFieldLeft.Equals("OZ") Then
                        If template.CheckOZFormat = True And Not synchronizeFieldValue = String.Empty Then
                            synchronizeFieldValue = RemoveDoubleSpaceLines(synchronizeFieldValue)
                        End If
                    End If
            End Select
            retVal = synchronizeFieldValue
        Catch ex As Exception
            Throw
        End Try
        Return retVal
    End Function

    Private Function CombineLVTextTypeText(ByVal xmlNodeItem As XmlNode, template As ITemplate) As IList(Of ILVPosField)
        Dim allPosFieldList As IList(Of ILVPosField) = New List(Of ILVPosField)
        Dim posField As ILVPosField = Nothing
        Dim posBlock As XmlNode = Nothing
        Dim ret As IList(Of ILVPosField)
        Try
            ' Handles every Art not covered by the other two builders. All text steps are skipped
            ' for empty content. When ReplaceUmlauts is on, CombinedText holds the content after
            ' RTF, OZ cleanup, units and umlauts, but before any whitespace cleanup, so it keeps
            ' its line breaks.
            For Each fieldSetting In (From t In template.PosFieldSettings Where CType(t, PosFieldSetting).SelectedField = True Select t)
                posBlock = xmlNodeItem.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName)
                If posBlock IsNot Nothing Then
                    posField = New LVPosField
                    posField.Content = posBlock.InnerText
                    If posField.Content IsNot Nothing Then
                        If posField.Content <> String.Empty Then
                            posField.Content = ReplaceFonts(posField.Content)
                            ' RTF is converted before the OZ cleanup here, the reverse of
                            ' CombineLVTextType.
                            If posBlock.Name = "OZ" Or posBlock.Name = "appText" Then
                                If template.CheckOZFormat Then
                                    posField.Content = RemoveDoubleSpaceLines(posField.Content)
                                    posField.Content = RemoveDSpacesEx(posField.Content)
                                End If
                            End If
                            If posBlock.Name = "Menge" Then
                                If _currentSettings.Templates.CurrentTemplate.ReplaceUnits Then
                                    posField.Content = ReplaceUnits(posField.Content, _currentSettings.UnitReplacements)
                                End If
                            End If
                            If _currentSettings.Templates.CurrentTemplate.ReplaceUmlauts Then
                                If _umlautsDictionary IsNot Nothing Then
                                    posField.Content = ReplaceUmlauts(posField.Content, _umlautsDictionary)
                                End If
                                posField.CombinedText = posField.Content
                            End If
                            If _currentSettings.Templates.CurrentTemplate.CaseSensitive Then
                                If posField.Content IsNot Nothing Then
                                    posField.Content = posField.Content.ToLower
                                End If
                                If posField.CombinedText IsNot Nothing Then
                                    posField.CombinedText = posField.CombinedText.ToLower
                                End If
                            End If
                        End If
                        ' DSpace runs before SpaceLines here, the reverse of CombineLVTextType.
                        ' "a" & LF & "b" ends as "a b" here: RemoveDSpacesEx leaves the single LF
                        ' and RemoveDSpaces turns it into a space.
                        If _currentSettings.Templates.CurrentTemplate.DSpace Then
                            If String.IsNullOrEmpty(posField.Content) = False Then
                                posField.Content = RemoveDSpacesEx(posField.Content)
                            End If
                            If String.IsNullOrEmpty(posField.Content) = False Then
                                posField.Content = RemoveDoubleSpaces(posField.Content)
                            End If
                        End If
                        If _currentSettings.Templates.CurrentTemplate.SpaceLines Then
                            If String.IsNullOrEmpty(posField.Content) = False Then
                                posField.Content = RemoveDSpaces(posField.Content)
                            End If
                        End If
                    End If
                    ' Reached even for empty content, where the check finds nothing to remove.
                    If posField.Content.Contains(vbLf) Then
                        posField.Content = posField.Content.Replace(vbLf, String.Empty)
                    End If
                    posField.PosId = CInt(xmlNodeItem.Attributes("id").Value)
                    posField.Threshold = CType(fieldSetting, PosFieldSetting).FieldThreshold
                    posField.FieldType = CType(fieldSetting, PosFieldSetting).FieldType
                    allPosFieldList.Add(posField)
                End If
            Next
            ret = allPosFieldList
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function GetNodeValueType(ByVal xmlNodeItem As XmlNode) As ISettings.enPosCategory
        Dim returnValue As ISettings.enPosCategory
        Dim content As String = String.Empty
        Dim enType As ISettings.enPosCategory = ISettings.enPosCategory.NOT_DEFINED
        Try
            ' Needs a CTGY child. An empty CTGY is treated as "TextPara", which maps to POSITION.
            content = xmlNodeItem.SelectSingleNode("CTGY").InnerText
            If String.IsNullOrEmpty(content) Then
                TestTextParagraph(xmlNodeItem)
                content = "TextPara"
            End If
            ' Values not listed, e.g. "Foo", leave NOT_DEFINED. "Foto" maps to PARAGRAPH and
            ' "DeltaCtgy" to FORMULA.
            Select Case content
                Case "Hilfe", "TextDetailOrTable"
                    enType = ISettings.enPosCategory.DETAIL
                Case "Foto"
                    enType = ISettings.enPosCategory.PARAGRAPH
                Case "EvalGroup3BkDwnFormula", "DeltaCtgy"
                    enType = ISettings.enPosCategory.FORMULA
                Case "SalesTaxCtgy", "Nebenangebot", "Durchgriff", "Zeichnung", "EvalGroup4BkDwnFormula", String.Empty
                    enType = ISettings.enPosCategory.TABLE
                Case "Vorspann3", "Vorspann2", "Vorspann1", "Bezeichnung", "TextDetail90", "TextTable", "TextDetail", "EvalGroup5BkDwnFormula", "Suchbegriff", "Langtext", "Stichwort", "TextPara", "Item", "Pos"
                    enType = ISettings.enPosCategory.POSITION
            End Select
            returnValue = enType
        Catch ex As Exception
            Throw
        End Try
        Return returnValue
    End Function

    Private Sub ConvertLVPos(ByVal xmlNodeItem As XmlNode, lvPosItem As LVPos, ByVal settings As ISettings)
        Try
            With lvPosItem
                ' The Art is the text of the item's first child node, whatever that node is named,
                ' and it picks the field builder. A first child reading "Suchbegriff" selects
                ' CombineLVTextType2 and the combined OZ key.
                .Art = xmlNodeItem.FirstChild.InnerText
                Select Case .Art
                    Case "Suchbegriff"
                        .PosFieldList = CombineLVTextType2(xmlNodeItem, settings.Templates.CurrentTemplate)
                        .SyncFieldValue = CombineLVTextTypeOZ(xmlNodeItem, settings.Templates.CurrentTemplate)
                    Case "Foto", "EvalGroup3BkDwnFormula", "Hilfe", "Nebenangebot", "Durchgriff", "Zeichnung", "OZ"
                        .PosFieldList = CombineLVTextType(xmlNodeItem, settings.Templates.CurrentTemplate)
                        .SyncFieldValue = GetSyncFieldValue(xmlNodeItem, settings.Templates.CurrentTemplate)
                    Case Else
                        .PosFieldList = CombineLVTextTypeText(xmlNodeItem, settings.Templates.CurrentTemplate)
                        .SyncFieldValue = GetSyncFieldValue(xmlNodeItem, settings.Templates.CurrentTemplate)
                End Select
                ' For a "Suchbegriff" item in a long-text mode, OZ thus holds the combined key,
                ' not the raw OZ. For other items it holds the configured sync field, which need
                ' not be OZ.
                .OZ = .SyncFieldValue
                If .PosFieldList.Count = 0 Then
                    _Log.Debug("Keine ILVPosFields vorhanden.")
                End If
                .PosType = GetNodeValueType(xmlNodeItem)
                ' Only logged; the position is still converted.
                If settings.Templates.CurrentTemplate.Sync = ISettings.enSynchronize.Langtext And .PosType = ISettings.enPosCategory.NOT_DEFINED Then
                    _Log.Debug("Keine Textart angegeben.")
                End If
                .IconKey = String.Empty
                ' PosText is the fixed-column preview and Text the tree label. Both read the item
                ' again from the XML rather than from PosFieldList.
                .PosText = CombineLVTextOZText(xmlNodeItem, settings)
                .Text = CombineLVText(xmlNodeItem, settings)
            End With
        Catch
            Throw
        End Try
    End Sub

    Private Sub ConvertToListSaver(ByVal xmlNodeItem As XmlNode, ByVal settings As ISettings, ByVal allPosField As IList(Of IListNode))
        ' Depth counter kept as a Static local of an instance method, so it persists across calls
        ' and recursion on this instance. It is raised on entry and lowered after the loop. Direct
        ' Item children of the BoQCtgy get Level 1, their Item children Level 2, and so on.
        Static lvl As Integer = 0
        Try
            Dim isTrial As Boolean = False
            Dim posIndex As Integer = 0
            Dim cPos As Integer = 0
            ' The parent's id attribute, or 0 when the parent has none, is handed to the
            ' constructor of every child LVPos.
            Dim posId As String = CType(xmlNodeItem, XmlElement).GetAttribute("id")
            If Not String.IsNullOrEmpty(posId) Then
                cPos = CInt(posId)
            End If
            ' Only direct Item children are visited; other children such as OZ or CTGY are data,
            ' not list nodes.
            Dim lvPosList = xmlNodeItem.SelectNodes("Item")
            lvl += 1
            For Each xmlNodeItemPos As XmlElement In lvPosList
                ' Raised once per visited Item, before that Item is converted.
                RaiseEvent SuccProgress(Me, isTrial)
                Dim s As String = xmlNodeItemPos.GetAttribute("trial")
                ' Order is the 1-based position among sibling Items: the third Item under a node
                ' gets Order 3.
                posIndex += 1
                Dim l As New LVPos(xmlNodeItemPos, cPos)
                l.Order = posIndex
                l.Level = lvl
                ' Counts every child node, so the value is True for any Item with child elements
                ' such as OZ or CTGY, not only for Items with sub-items. For such an Item the
                ' recursion finds no Item children and only changes lvl.
                l.HasChildNodes = xmlNodeItemPos.ChildNodes.Count > 0
                Dim newPos = l
                ' Only the exact text "true" marks a trial, and any other non-empty value gives
                ' False. A missing attribute leaves Trial as the LVPos constructor set it.
                If Not String.IsNullOrEmpty(s) Then
                    newPos.Trial = If(s = "true", True, False)
                End If

                'Call recursivly 
                If xmlNodeItemPos.ChildNodes.Count > 0 Then
                    ' Children are converted and added before their parent, so the list grows
                    ' bottom-up. ConvertToList sorts it by Id afterwards.
                    ConvertToListSaver(xmlNodeItemPos, settings, allPosField)
                End If
                ConvertLVPos(xmlNodeItemPos, newPos, settings)
                allPosField.Add(newPos)
            Next
            lvl -= 1
            posIndex = 0
        Catch To_early_to_optimize As Exception
            Throw
        End Try
    End Sub

    Private Function ConvertToList(ByVal xmlNodeItem As XmlNode, ByVal settings As ISettings, ByVal rootNodeText As String) As IList(Of IListNode)
        Try
            Dim ret As New List(Of IListNode)
            ' Clears the PosList cache, so no list from an earlier document survives.
            _PosList = Nothing
            Dim returnValue As IList(Of IListNode) = ret
            ' The BoQCtgy element itself becomes the root, with parent id 0, Order 0 and Level 0.
            ' RootNode finds it through ParentId 0, and PosList leaves it out. Its Text is the
            ' name passed in, and its Caption is that name without folders.
            Dim rootPos As New LVPos(xmlNodeItem, 0)
            rootPos.Order = 0
            rootPos.Level = 0
            rootPos.HasChildNodes = xmlNodeItem.ChildNodes.Count > 0
            rootPos.Text = rootNodeText
            rootPos.Caption = System.IO.Path.GetFileName(rootNodeText)
            returnValue.Add(rootPos)

            ' The count covers every Item in the document, the same number LoadPosList stores in
            ' _LVPosRowLength.
            RaiseEvent StartProgress(Me, xmlNodeItem.OwnerDocument.GetElementsByTagName("Item").Count)
            ConvertToListSaver(xmlNodeItem, settings, ret)
            RaiseEvent ClearProgress()
            ' Returns a new list sorted by Id; the bottom-up build order is not kept.
            Return (From item In ret Select item Order By item.Id).ToList
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Bestimmt das OZ-Format aus dem GAEB-XML
    ''' </summary>
    ''' <param name="xmlDoc">XMLDokument</param>
    Private Function GetOZFormatString(ByVal xmlDoc As XmlDocument) As String
        Try
            If xmlDoc Is Nothing Then
                Return String.Empty
            End If
            Dim byteLength As Integer = 0
            Dim byteLengthMax As Integer = 0
            Dim boqBody As XmlNode = Nothing
            Dim OZnodes As XmlNodeList = Nothing
            Dim oz As XmlNode = Nothing

            ' Award/BoQ/BoQBody only has to exist. The scan itself covers every Item element in
            ' the document, because the second assignment below replaces the BoQBody-relative
            ' selection.
            boqBody = xmlDoc.DocumentElement.SelectSingleNode("Award/BoQ/BoQBody")
            If boqBody IsNot Nothing Then
                OZnodes = boqBody.SelectNodes("Item")
                OZnodes = xmlDoc.GetElementsByTagName("Item")
                For Each oz In OZnodes
                    Try
                        oz = oz.SelectSingleNode("OZ")
                    Catch ex As Exception
                        _Log.Debug("Kein OZ-Node in " & oz.ToString)
                    End Try
                    ' Items with a missing or empty OZ are skipped. For OZ texts "01.0010" and
                    ' "01.0020.A" the maximum is 9, returned as "9". With no usable OZ the result
                    ' is "0".
                    If oz IsNot Nothing AndAlso oz.InnerText <> String.Empty Then
                        byteLength = oz.InnerText.Length
                        If byteLengthMax < byteLength Then
                            byteLengthMax = byteLength
                        End If
                    End If
                Next
                ' The shared settings object keeps the same number as an Integer.
                _currentSettings.OZFormatLength = byteLengthMax
                Return byteLengthMax.ToString
            End If
            Return String.Empty
        Catch
            Throw
        End Try
    End Function

    Private Function GetGaebVersion(ByVal xmlDoc As XmlDocument) As IText.enTextType
        Dim versionNode As XmlNode = Nothing
        Dim textType As IText.enTextType = IText.enTextType.NOT_DEFINED
        Dim ret As IText.enTextType
        Try
            ' Queried from the document node, so the root element must be GAEB with a GAEBInfo
            ' child; otherwise versionNode is Nothing and the next line throws. A missing VersDate
            ' gives NOT_DEFINED, as does any value other than "1.5", "1995" or "2000".
            versionNode = xmlDoc.SelectSingleNode("GAEB/GAEBInfo")
            versionNode = versionNode.SelectSingleNode("VersDate")
            If versionNode IsNot Nothing Then
                Select Case versionNode.InnerText
                    Case "1.5"
                        textType = IText.enTextType.Short_Text
                    Case "1995"
                        textType = IText.enTextType.ANSI
                    Case "2000"
                        textType = IText.enTextType.UNICODE
                    Case Else
                        textType = IText.enTextType.NOT_DEFINED
                End Select
            End If
            ret = textType
        Catch
            Throw
        End Try
        Return ret
    End Function

    Public Function RootNode() As IListNode Implements ILV.RootNode
        Try
            Return GetLVRootNode()
        Catch
            Throw
        End Try
    End Function

    Private Function GetLVRootNode() As IListNode
        Try
            If _LVPosList IsNot Nothing Then
                ' Returns the first node with ParentId 0 by Id, which is the root made in
                ' ConvertToList after a normal load. An empty list after a failed conversion gives
                ' Nothing.
                Return (From item In _LVPosList Where item.ParentId = 0 Select item Order By item.Id).FirstOrDefault
            End If
            _Log.Warn("_LVPosList" & " ist nothing!")
            Return Nothing
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Textbausteinmodul"
    Private Function CombineLVTextOZText(ByVal xmlNodeItem As XmlNode, settings As ISettings) As String
        Const nl As String = vbNewLine
        Const cs As String = " | "
        Try
            Dim combinedOZText As String = System.String.Empty
            Dim text As String = System.String.Empty
            Dim descriptionText As String = System.String.Empty
            Dim ozidText As String = System.String.Empty
            Dim einheitspreisText As String = System.String.Empty
            Dim menge As String = System.String.Empty
            Dim langText As String = System.String.Empty
            Dim zusatzText As String = System.String.Empty
            Dim gesamtbetragText As String = System.String.Empty
            Dim preisText As String = System.String.Empty
            Dim pcText As String = System.String.Empty

            ' Header line of the preview. It ends with vbNewLine (CRLF), while the lines joined
            ' below use LF only.
            Dim ozFormatSample As String = "Ozzzzzzzzzzzz | descrip... | M | EP_______ | GB_______ | 19.00 | LP -------- | <- Zeilenenden ->" & nl

            If settings Is Nothing Then
                Return System.String.Empty
            End If
            ' Walks every field setting, selected or not; a field only counts when its element
            ' exists under the item. Selected fields fill a slot with cleaned, padded text, and
            ' unselected ones fill some slots with blanks so that the columns keep their width.
            For Each fieldSetting In settings.Templates.CurrentTemplate.PosFieldSettings
                Select Case CType(fieldSetting, PosFieldSetting).SelectedField
                    Case True
                        If xmlNodeItem.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName) IsNot Nothing Then
                            text = xmlNodeItem.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName).InnerText
                            If String.IsNullOrEmpty(text) = False Then
                                If text.Contains("cDSPACE") Then
                                    text = ReplaceFonts(text)
                                End If
                                ' Here DSpace runs only RemoveDoubleSpaces, so "a" & CRLF & CRLF &
                                ' "b" becomes "a" & CR & "b". SpaceLines then turns that CR into
                                ' an LF, giving "a" & LF & "b".
                                If _currentSettings.Templates.CurrentTemplate.DSpace = True Then
                                    text = RemoveDoubleSpaces(text)
                                End If
                                If _currentSettings.Templates.CurrentTemplate.SpaceLines = True Then
                                    If text.Contains(ControlChars.CrLf) OrElse text.Contains(ControlChars.Lf) OrElse text.Contains(ControlChars.Cr) Then
                                        text = RemoveDSpaces(text)
                                    End If
                                End If

                                Select Case CType(fieldSetting, PosFieldSetting).FieldName
                                    Case "OZ"
                                        If _currentSettings.Templates.CurrentTemplate.CheckOZFormat Then
                                            text = RemoveDoubleSpaceLines(text)
                                            text = RemoveDSpacesEx(text)
                                        End If
                                        ' OZ takes a 20-character left-aligned column: "0010"
                                        ' becomes "0010" followed by 16 spaces. Longer OZ values
                                        ' are not cut.
                                        ozidText = text.PadRight(20)
                                    Case "appText"
                                        If _currentSettings.Templates.CurrentTemplate.CheckOZFormat Then
                                            text = RemoveDoubleSpaceLines(text)
                                            text = RemoveDSpacesEx(text)
                                        End If
                                        text.PadRight(20)
                                        zusatzText = text
                                    Case "CTGY"
                                        ' CTGY values become short markers in the description
                                        ' slot, e.g. "Vorspann1" gives "<V1>" and "Langtext" gives
                                        ' "LT". Unlisted values leave the slot as it was.
                                        Select Case text
                                            Case "Vorspann3"
                                                descriptionText = "<V3>"
                                            Case "Vorspann2"
                                                descriptionText = "<V2>"
                                            Case "Vorspann1"
                                                descriptionText = "<V1>"
                                            Case "Bezeichnung"
                                                descriptionText = "AV"
                                            Case "TextDetail90"
                                                descriptionText = "<01>"
                                            Case "TextDetail"
                                                descriptionText = "<0 >"
                                            Case "TextTable"
                                                descriptionText = "<B >"
                                            Case "EvalGroup3BkDwnFormula"
                                                descriptionText = "<B >"
                                            Case "Langtext"
                                                descriptionText = "LT"
                                            Case "Stichwort"
                                                descriptionText = "<* >"
                                            Case "Nebenangebot"
                                                descriptionText = "<$ >"
                                            Case "Durchgriff"
                                                descriptionText = "<~ >"
                                            Case "Zeichnung"
                                                descriptionText = "<TZ>"
                                            Case "Foto"
                                                descriptionText = "<TF>"
                                            Case "Hilfe"
                                                descriptionText = "HIF"
                                            Case "Suchbegriff"
                                                descriptionText = "<? >"
                                                ' A search-term item also fills the OZ slot from its
                                                ' OZ element. Whichever of this and the OZ field
                                                ' comes later in PosFieldSettings decides ozidText,
                                                ' and an unselected OZ field sets it to 20 spaces.
                                                ozidText = xmlNodeItem.SelectSingleNode("OZ").InnerText
                                                If String.IsNullOrEmpty(ozidText) = False Then
                                                    If _currentSettings.Templates.CurrentTemplate.CheckOZFormat Then
                                                        ozidText = RemoveDoubleSpaceLines(ozidText)
                                                        ozidText = RemoveDSpacesEx(ozidText)
                                                    End If
                                                    ozidText = ozidText.PadRight(20)
                                                End If
                                            Case "EvalGroup5BkDwnFormula"
                                                descriptionText = "BK5"
                                            Case "OZ"
                                                descriptionText = "LV"
                                                descriptionText = text.PadRight(40)
                                        End Select
                                    Case "WkPrc"
                                        ' Price and amount columns are right-aligned: "12.50" in
                                        ' the 12-wide unit-price slot becomes seven spaces
                                        ' followed by "12.50".
                                        einheitspreisText = text.PadLeft(12)
                                    Case "Menge"
                                        If _currentSettings.Templates.CurrentTemplate.ReplaceUnits Then
                                            ' With ReplaceUnits on and no UnitReplacements,
                                            ' ReplaceUnits returns String.Empty, so the quantity
                                            ' slot is then six spaces.
                                            text = ReplaceUnits(text, _currentSettings.UnitReplacements)
                                        End If
                                        ' A 6-character left-aligned column: "5" becomes "5"
                                        ' followed by five spaces.
                                        menge = text.PadRight(6)
                                    Case "Description"
                                        gesamtbetragText = text.PadLeft(12)
                                    Case "up"
                                        preisText = text.PadLeft(13)
                                    Case "leadText"
                                        langText = text
                                    Case "appText"
                                        zusatzText = text
                                    Case "qu"
                                        text.PadRight(5)
                                    Case "un"
                                        text.PadRight(5)
                                    Case "rm"
                                        text.PadRight(5)
                                    Case "pi"
                                        text.PadRight(5)
                                    Case "pc"
                                        pcText = text
                                        Select Case text
                                            Case "true"
                                                pcText = ""
                                            Case Else
                                                pcText = ""
                                        End Select
                                    Case "ba"
                                        text.PadRight(9)
                                    Case "bd"
                                        text.PadRight(5)
                                    Case Else
                                        _Log.Warn(CType(fieldSetting, PosFieldSetting).FieldName & " not mapped")
                                End Select
                            End If
                        End If
                    Case Else
                        ' Unselected fields that are present on the item reserve blank columns,
                        ' e.g. 8 spaces for WkPrc, 4 for Menge and 40 for CTGY.
                        If xmlNodeItem.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName) IsNot Nothing Then
                            text = String.Empty
                            Select Case CType(fieldSetting, PosFieldSetting).FieldName
                                Case "CTGY"
                                    descriptionText = text.PadRight(40)
                                Case "OZ"
                                    ozidText = text.PadRight(20)
                                Case "appText"
                                    text.PadRight(20)
                                Case "WkPrc"
                                    einheitspreisText = text.PadRight(8)
                                Case "Menge"
                                    menge = text.PadRight(4)
                                Case "Description"
                                    gesamtbetragText = text.PadLeft(12)
                                Case "up"
                                    preisText = text.PadLeft(13)
                                Case "qu"
                                    text.PadRight(5)
                                Case "un"
                                    text.PadRight(5)
                                Case "rm"
                                    text.PadRight(5)
                                Case "pi"
                                    text.PadRight(5)
                                Case "ba"
                                    text.PadRight(9)
                                Case "bd"
                                    text.PadRight(5)
                            End Select
                        End If
                End Select
            Next
            ' The lines are joined with LF in this order: header, description marker, then one
            ' line with OZ column, unit price, a space, quantity, " | " and total, then the price
            ' line, the long text when it isn't blank, and the additional text.
            If Not String.IsNullOrWhiteSpace(langText) Then
                combinedOZText = ozFormatSample & vbLf & descriptionText & vbLf & ozidText & einheitspreisText & " " & menge & " | " & gesamtbetragText & pcText & vbLf & preisText & vbLf & langText & vbLf & zusatzText
            Else
                combinedOZText = ozFormatSample & vbLf & descriptionText & vbLf & ozidText & einheitspreisText & " " & menge & " | " & gesamtbetragText & pcText & vbLf & preisText & vbLf & zusatzText
            End If
            ' Umlaut replacement and lowercasing also reach the header line and the markers.
            ' Without an umlaut dictionary the replacement is skipped.
            If _currentSettings.Templates.CurrentTemplate.ReplaceUmlauts AndAlso _umlautsDictionary IsNot Nothing Then
                combinedOZText = ReplaceUmlauts(combinedOZText, _umlautsDictionary)
            End If
            If _currentSettings.Templates.CurrentTemplate.CaseSensitive Then
                combinedOZText = combinedOZText.ToLower
            End If
            ' With EOF set, a final LF, the " | " marker and a CRLF are appended.
            If _currentSettings.Templates.CurrentTemplate.EOF Then
                Return combinedOZText & vbLf & cs & nl
            End If
            Return combinedOZText
        Catch
            Throw
        End Try
    End Function

    Private Function ReplaceUnits(ByVal text As String, ByRef unitReplacements As IUnitReplacements) As String
        Try
            ' Returns String.Empty when no replacement table exists, so a Menge text is cleared in
            ' that case.
            If unitReplacements Is Nothing Then
                Return String.Empty
            End If
            If String.IsNullOrEmpty(text) Then
                Return String.Empty
            End If
            ' The whole field text is passed to ContainsUnit and Value. When ContainsUnit says no,
            ' the text comes back unchanged.
            If unitReplacements.ContainsUnit(text) Then
                _Log.Debug("Die Einheit [" & text & "] ist in der Einheitenceckliste enthalten und wird umgesetzt.")
                Dim replaced As String = unitReplacements.Value(text)
                _Log.Debug("Die Einheit [" & text & "] ist in der Einheitenceckliste enthalten und wurde in [" & replaced & "] umgesetzt.")
                text = replaced
            Else
                Return text
            End If
            Return text
        Catch
            Throw
        End Try
    End Function

    Private Function ReplaceUmlauts(ByVal str As String, dictionary As IDictionary(Of String, String)) As String
        Try
            If String.IsNullOrEmpty(str) Then
                Return String.Empty
            End If
            ' Only the letters in this pattern are candidates. Each match is looked up in the
            ' dictionary, and a hit replaces every occurrence of that letter: "Müller" with ü
            ' mapped to "ue" gives "Mueller". Letters without an entry stay.
            Dim strUmlautPattern As String = "ä|Ä|ü|Ü|ö|Ö|ß|à|á|â|ã|è|é|ê|ë|ì|í|î|ï|ò|ó|ô|õ|ù|ú|û"
            Dim regLeadingSpaces As New Regex(strUmlautPattern)
            If Regex.IsMatch(str, strUmlautPattern) Then
                Dim mc As MatchCollection = Regex.Matches(str, strUmlautPattern)
                For Each match As Object In mc
                    If dictionary.ContainsKey(match.ToString) Then
                        Dim replaced As String = dictionary(match.ToString)
                        ' Matches are collected from the input before any replacement. A letter
                        ' that occurs several times is replaced on its first match, and the later
                        ' passes find nothing. The dictionary value is used as a Regex replacement
                        ' pattern, in which "$" has special meaning.
                        str = Regex.Replace(str, match.ToString, replaced)
                    End If
                Next
            End If
            Return str
        Catch To_early_to_optimize As Exception
            Throw
        End Try
    End Function

    Private Function ReplaceFonts(ByVal str As String) As String
        Dim ret As String
        Try
            If String.IsNullOrEmpty(str) Then
                Return String.Empty
            End If
            ' Only text starting with "{\rtf1" is converted: the RichTextBox parses it, and its
            ' plain text, with spaces trimmed at both ends, is returned. Other text passes through
            ' unchanged, and a failure while parsing returns the input as it came.
            If str.StartsWith("{\rtf1") Then
                _richtextBox.Rtf = str
                ret = (Trim(_richtextBox.Text))
            Else
                ret = str
            End If
            Return ret
        Catch
            Return str
        End Try
    End Function

    Private Function CutAfterWords(ByVal text As String, ByVal wordCount As Integer) As String
        Dim ret As String
        Try
            ' Counts spaces rather than words and cuts the text just before the wordCount-th
            ' space, so "a b c d" with 2 gives "a b". Text without a space, or with fewer spaces
            ' than wordCount, comes back whole.
            Dim counter As Integer = wordCount
            If Not String.IsNullOrEmpty(text) Then
                If text.Contains(" ") Then
                    For i As Integer = 0 To text.Length - 1
                        If text.Chars(i) = " " Then
                            counter -= 1
                        End If
                        If counter = 0 Then
                            Return text.Substring(0, i)
                        End If
                    Next
                Else
                    Return text
                End If
            End If
            ret = text
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function FormatText(ByVal text As String, ByVal nodeFormat As String, ByVal alignment As ITreeNodeSetting.enAlignment) As String
        Dim ret As String
        Try
            Dim length As Integer = 0
            Dim textLength As Integer = 0
            ' Only a numeric format acts, and it gives a width; any other format returns the text
            ' untouched and untrimmed. With width 7, " 01.0010.A" is trimmed and cut to "01.0010".
            ' With left alignment, "0010" becomes "0010" followed by three spaces.
            If IsNumeric(nodeFormat) Then
                length = CInt(nodeFormat)
                text = text.Trim
                textLength = text.Length
                If length < textLength Then
                    text = text.Substring(0, length)
                    ' Line breaks are removed only from cut text, and the padding after it
                    ' restores the width they took.
                    text = text.Replace(vbCrLf, String.Empty)
                    text = text.Replace(vbLf, String.Empty)
                    If alignment = ITreeNodeSetting.enAlignment.Left Then
                        text = text.PadRight(length)
                    Else
                        text = text.PadLeft(length)
                    End If
                ElseIf alignment = ITreeNodeSetting.enAlignment.Left Then
                    text = text.PadRight(length)
                Else
                    text = text.PadLeft(length)
                End If
            End If
            ret = text
        Catch
            Throw
        End Try
        Return ret
    End Function

#End Region

#Region "Icon Management"
    Private Function TestTextParagraph(ByVal x As XmlNode) As String
        Dim HasMenge As Boolean = False
        Dim HasUnit As Boolean = False
        Dim HasWkPrc As Boolean = False
        Dim HasDescription As Boolean = False
        Dim ret As String = String.Empty
        Dim xmlPosNode As XmlNode = Nothing
        Try
            ' Walks all field settings, selected or not, and records which of Menge, QU, WkPrc and
            ' Description/appText have non-empty text. Description and appText share one flag, so
            ' whichever of the two comes later in the settings order decides it.
            For Each fieldSetting In (From t In _currentSettings.Templates.CurrentTemplate.PosFieldSettings Select t)
                xmlPosNode = x.SelectSingleNode(CType(fieldSetting, PosFieldSetting).FieldName)
                If xmlPosNode IsNot Nothing Then
                    Dim text As String = xmlPosNode.InnerText
                    Dim fieldName As String = CType(fieldSetting, PosFieldSetting).FieldName
                    Select Case fieldName
                        Case "Menge"
                            If String.IsNullOrEmpty(text) = False Then
                                HasMenge = True
                            Else
                                HasMenge = False
                            End If
                        Case "QU"
                            If String.IsNullOrEmpty(text) = False Then
                                HasUnit = True
                            Else
                                HasUnit = False
                            End If
                        Case "WkPrc"
                            If String.IsNullOrEmpty(text) = False Then
                                HasWkPrc = True
                            Else
                                HasWkPrc = False
                            End If
                        Case "Description", "appText"
                            If String.IsNullOrEmpty(text) = False Then
                                HasDescription = True
                            Else
                                HasDescription = False
                            End If
                    End Select
                End If
            Next
            ' Menge without QU and WkPrc gives "TextPara". No Menge, QU or WkPrc but a description
            ' also gives "TextPara". All four present gives "Pos", and any other mix gives
            ' String.Empty.
            If HasMenge = True AndAlso HasUnit = False AndAlso HasWkPrc = False AndAlso HasDescription = False Then
                ret = "TextPara"
            End If
            If HasMenge = True AndAlso HasUnit = False AndAlso HasWkPrc = False Then
                If HasDescription = True Then
                    ret = "TextPara"
                End If
            End If
            If HasMenge = False AndAlso HasUnit = False AndAlso HasWkPrc = False Then
                If HasDescription = True Then
                    ret = "TextPara"
                End If
            End If
            If HasMenge = True Then
                If HasUnit = True Then
                    If HasWkPrc = True Then
                        If HasDescription = True Then
                            ret = "Pos"
                        End If
                    End If
                End If
            End If
        Catch To_early_to_optimize As Exception
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Bestimmt die Beschreibung für das "Textbasteln"
    ''' </summary>
    ''' <param name="xmlNodeItem">Knoten aus dem XML-Dokument</param>
    ''' <param name="settings">verwendete Einstellungen</param>
    Private Function CombineLVText(ByVal xmlNodeItem As XmlNode, ByVal settings As ISettings) As String
        Dim ret As String
        Try
            Dim text As String = String.Empty
            Dim combinedOZText As String = String.Empty
            Dim combinedText As New StringBuilder
            Dim synchronizeFieldValue As String = String.Empty
            Dim reihenfolge As String
            ' Selected tree node settings, in their Order; each one adds one segment to the label.
            Dim treeNodeSettings As IList = (From t In settings.TreeNodeSettings Where t.IsSelected Select t Order By t.Order).ToList
            Dim getSeparators As List(Of String) = (From item In settings.TreeNodeSettings Where item.IsSelected Select sepValue = item.Separator).ToList
            Dim separator As String = (From item In settings.TreeNodeSettings Where item.IsSelected Select sepValue = item.Separator).FirstOrDefault

            If xmlNodeItem Is Nothing Then
                Return String.Empty
            End If
            ' An item whose usedFields attribute is exactly one space gets a short label instead:
            ' CTGY, a space, then OZ, so "Pos" and "0010" give "Pos 0010". Both child elements
            ' must exist.
            reihenfolge = CType(xmlNodeItem, System.Xml.XmlElement).GetAttribute("usedFields")
            If reihenfolge = " " Then
                If String.IsNullOrEmpty(xmlNodeItem.SelectSingleNode("CTGY").InnerText) = False Then
                    text = xmlNodeItem.SelectSingleNode("CTGY").InnerText
                End If
                If String.IsNullOrEmpty(xmlNodeItem.SelectSingleNode("OZ").InnerText) = False Then
                    text = text & " " & xmlNodeItem.SelectSingleNode("OZ").InnerText
                End If
                If String.IsNullOrEmpty(text) = False Then
                    text &= ""
                Else
                    text = " "
                End If
                Return text
            End If

            ' Each setting's NodeLabel is read as a child XPath. A missing element is logged and
            ' treated as empty text, which then goes through ConvertText.
            For Each node As ITreeNodeSetting In treeNodeSettings
                Try
                    text = xmlNodeItem.SelectSingleNode(CType(node, TreeNodeSetting).NodeLabel).InnerText
                Catch
                    _Log.Warn("Node not found: " & CType(node, TreeNodeSetting).NodeLabel)
                    text = String.Empty
                End Try
                If String.IsNullOrEmpty(text) = False Then
                    ' When the text mentions "Suchbegriff", the item's OZ is kept aside and
                    ' appended below as an extra segment.
                    If text.Contains("Suchbegriff") = True Then
                        synchronizeFieldValue = xmlNodeItem.SelectSingleNode("OZ").InnerText
                        If _currentSettings.Templates.CurrentTemplate.CheckOZFormat Then
                            synchronizeFieldValue = RemoveDoubleSpaceLines(synchronizeFieldValue)
                            synchronizeFieldValue = RemoveDSpacesEx(synchronizeFieldValue)
                        End If
                    End If
                    ' Only texts containing "Richtext" go to ReplaceFonts, which in turn converts
                    ' only those starting with "{\rtf1".
                    If text.Contains("Richtext") = True Then
                        text = ReplaceFonts(text)
                    End If
                    If String.IsNullOrEmpty(text) Then
                        text = ConvertText(xmlNodeItem, text, node)
                    End If
                    ' Line breaks are deleted outright and then whitespace runs are collapsed:
                    ' "Beton" & CRLF & "C25" becomes "BetonC25", while "Beton " & CRLF & " C25"
                    ' becomes "Beton C25".
                    If text.Contains(ControlChars.CrLf) OrElse text.Contains(ControlChars.Lf) OrElse text.Contains(ControlChars.Cr) Then
                        text = RemoveSpaceLines(text)
                        text = RemoveDSpacesEx(text)
                    End If
                    If CType(node, TreeNodeSetting).NodeLabel = "Menge" AndAlso _currentSettings.Templates.CurrentTemplate.ReplaceUnits Then
                        text = ReplaceUnits(text, _currentSettings.UnitReplacements)
                    End If
                    ' A Double column needs text that CDbl can parse in the current culture, or
                    ' the call throws. The number is then formatted with NodeFormat.
                    If CType(node, TreeNodeSetting).FormatType Is GetType(Double) Then
                        text = Format(CDbl(text), CType(node, TreeNodeSetting).NodeFormat)
                    ElseIf CType(node, TreeNodeSetting).NodeLabel = "OZ" OrElse CType(node, TreeNodeSetting).NodeLabel = "appText" Then
                        If Not String.IsNullOrEmpty(CType(node, TreeNodeSetting).NodeFormat) Then
                            text = FormatText(text, CType(node, TreeNodeSetting).NodeFormat, ITreeNodeSetting.enAlignment.Left)
                        Else
                            ' An empty NodeFormat on an OZ or appText column is formatted with the
                            ' longest OZ length of the current file from GetOZFormatString; the
                            ' shared tree node setting stays empty.
                            ' LoadPosList computes the length before ConvertToList; swapping the
                            ' two calls would pass an empty format and leave the column
                            ' unformatted.
                            text = FormatText(text, _OZFormatLength, ITreeNodeSetting.enAlignment.Left)
                        End If
                        ' With CheckOZFormat the padding just added is collapsed again. "0010" at
                        ' width 10 becomes "0010      ", and RemoveDSpacesEx turns the spaces into
                        ' one space, giving "0010 ".
                        If _currentSettings.Templates.CurrentTemplate.CheckOZFormat Then
                            text = RemoveDoubleSpaceLines(text)
                            text = RemoveDSpacesEx(text)
                        End If
                    Else
                        text = FormatText(text, CType(node, TreeNodeSetting).NodeFormat, ITreeNodeSetting.enAlignment.Left)
                    End If
                Else
                    text = ConvertText(xmlNodeItem, text, node)
                    If Not String.IsNullOrEmpty(text) AndAlso Not text.Contains("") Then
                        text = FormatText(text, CType(node, TreeNodeSetting).NodeFormat, ITreeNodeSetting.enAlignment.Left)
                    End If
                End If
                ' Each non-empty segment is followed by the node's separator, or by a space when
                ' it has none, so the label ends with a separator. With only a CTGY node whose
                ' NodeFormat is not numeric and whose separator is " - ", CTGY "Suchbegriff" and
                ' OZ "0010" give "Suchbegriff - 0010 - ".
                If String.IsNullOrEmpty(text) = False Then
                    combinedText.Append(text)
                    TextAppend(CType(node, TreeNodeSetting), combinedText)
                    If text.Contains("Suchbegriff") Then
                        combinedText.Append(synchronizeFieldValue)
                        TextAppend(CType(node, TreeNodeSetting), combinedText)
                    End If
                End If
            Next
            combinedOZText = combinedText.ToString
            ret = combinedOZText
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Function ConvertText(ByVal xmlNodeItem As XmlNode, ByVal text As String, ByVal n As ITreeNodeSetting) As String
        Dim retval As String
        Try
            ' Fallback for an empty segment: leadText borrows the trimmed appText, and appText the
            ' trimmed leadText. Other labels stay empty. The sibling element must exist.
            If String.IsNullOrEmpty(text) Then
                Select Case CType(n, TreeNodeSetting).NodeLabel
                    Case "leadText"
                        text = Trim(xmlNodeItem.SelectSingleNode("appText").InnerText)
                    Case "appText"
                        text = Trim(xmlNodeItem.SelectSingleNode("leadText").InnerText)
                End Select
                If String.IsNullOrEmpty(text) = False Then
                    If text.Contains("Richtext") Then
                        text = ReplaceFonts(text)
                    End If
                End If
            End If
            retval = text
        Catch
            Throw
        End Try
        Return retval
    End Function

    Private Sub TextAppend(ByVal n As ITreeNodeSetting, ByVal textBuilder As StringBuilder)
        Try
            If n Is Nothing Then
                Exit Sub
            Else
                ' A separator of Nothing is replaced by a single space.
                If Not (n.Separator Is Nothing) Then
                    textBuilder.Append(n.Separator)
                    Exit Sub
                Else
                    textBuilder.Append(" "c)
                    Exit Sub
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Daten Access Object"
    ''' <summary>
    ''' StartProgress carries the document's Item count, SuccProgress fires once per visited Item,
    ''' and ClearProgress follows a conversion that did not throw.
    ''' </summary>
    Public Event StartProgress(sender As Object, itemCount As Integer) Implements ILV.StartProgress
    Public Event SuccProgress(sender As Object, ByRef cancel As Boolean) Implements ILV.SuccProgress
    Public Event ClearProgress() Implements ILV.ClearProgress
#End Region


    Private Function PosNodeById(id As Integer) As IListNode
        Try
            ' Searches PosList, which rebuilds and re-sorts the list on every call and leaves out
            ' the root, so the root's id is never found. An unknown id gives Nothing.
            Dim ret = (From listNode In PosList Where listNode.Id = id Select listNode).FirstOrDefault
            If ret IsNot Nothing Then
                Return ret
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

End Class
