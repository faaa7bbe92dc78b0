' Builds a TML XDocument from the "LV!" pattern and fills it by walking every descendant of the
' document structure's "Vershltnis" element. For each element that has text, or whose name is in
' isOnlyElement, it finds a catalog object in m_regelSaetze and applies that object's Rule.
' Absolute rules select a target under the Vorlage root by an XPath built from the term. Relative
' rules resolve containers under the top ImportFrame of a stack, push frames for object rules and
' pop frames when the ID levels drop. Values are written through GaebRuleProcessor, then
' placeholders and IDs are cleaned up. The constructor must run first because RunTmlImport relies
' on the plugin, notifier and core it resolves.
Option Strict On
Imports System.Xml.XPath
Imports System.Xml.Linq
Imports PrileTix.Import.Contracts
Imports log4net
Imports PrileTix.Contracts
Imports ObjectFactory.Contracts
Imports UIControls.Contracts

''' <summary>
''' Bürstet das TML
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class TmlImporter

    ''' <summary>
    ''' Akt. Import-Objekt
    ''' </summary>
    ''' <remarks></remarks>
    Private m_importObject As IImportObject

    ''' <summary>
    ''' Logger
    ''' </summary>
    ''' <remarks></remarks>
    Private M_Log As ILog = LogManager.GetLogger(GetType(TmlImporter))

    ''' <summary>
    ''' Zugriff auf die interne XML-Repräsentation der ERfassungs-Online-Datei
    ''' </summary>
    ''' <remarks></remarks>
    Private m_xml As IObjectCatalog

    ''' <summary>
    ''' Das TML
    ''' </summary>
    ''' <remarks></remarks>
    Private mapDocument As XDocument = Nothing

    ''' <summary>
    ''' Import-Objekt für Aufbau der Tml-Struktur
    ''' </summary>
    ''' <remarks></remarks>
    Private m_tmlSupport As ITMLSupport = Nothing

    ''' <summary>
    ''' Objekt-Fabrik
    ''' </summary>
    ''' <remarks></remarks>
    Friend _objectFactory As ObjectFactory.Contracts.IObjectFactory

    ''' <summary>
    ''' Die Online'-Regelsätze
    ''' </summary>
    ''' <remarks></remarks>
    Private m_regelSaetze As New SortedList(Of String, CatalogObject)

    ''' <summary>
    ''' Für den Fortschrittstrigger
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ProgressTrigger As IProgressTrigger

    ''' <summary>
    ''' The import resolved into M_Gaeb, cast to IPlugin; used for progress start, steps and
    ''' clearing, and for message texts.
    ''' </summary>
    Private m_plugin As IPlugin

    ''' <summary>
    ''' Resolved under the key "Core"; only used to build the header of the finished protocol.
    ''' </summary>
    Private m_core As ICore

    ''' <summary>
    ''' Angabe ob der erste Kopfabschnitt bereits vom TML-Aufbau 
    ''' berücksichtigt wurde
    ''' </summary>
    ''' <remarks></remarks>
    Private m_isFirstSectionReached As Boolean = False

    ''' <summary>
    ''' Import plugin resolved in the constructor; it supplies the TMLSupport used for GetTMLObject
    ''' and the protocol held in m_notifier.
    ''' </summary>
    Private M_Gaeb As IImport

    ''' <summary>
    ''' Protocol under the TmlImport key; receives error 4011 for terms not found in the template
    ''' and the final header.
    ''' </summary>
    Private m_notifier As INotifications = Nothing

    ''' <summary>
    ''' Source of both the elements walked (Doc) and the rule catalog (Catalog.Objects).
    ''' </summary>
    Private M_DOCSTRUCTURE As IDocumentStructure

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="p_ofa"></param>
    ''' <param name="p_io"></param>
    ''' <param name="p_oDocStruct"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_ofa As ObjectFactory.Contracts.IObjectFactory,
                   ByVal p_io As IImportObject,
                   ByVal p_oDocStruct As IDocumentStructure)

        ' A failure while resolving is only logged, so the object is still created and any field
        ' not yet reached keeps its default.
        Try

            _objectFactory = p_ofa
            m_importObject = p_io

            M_DOCSTRUCTURE = p_oDocStruct

            'Referenz auf Fortschritt
            m_ProgressTrigger = _objectFactory.Resolve(Of IProgressTrigger)("PrileTix.Core.ProgressTrigger")

            M_Gaeb = _objectFactory.Resolve(Of IImport)("PrileTix.Import.Contracts.IImport", p_ofa)
            m_tmlSupport = M_Gaeb.TMLSupport

            ' A direct cast, so the resolved import must also implement IPlugin, or the cast
            ' throws into the handler below.
            m_plugin = DirectCast(M_Gaeb, IPlugin)

            m_core = _objectFactory.Resolve(Of ICore)("Core")

            ' Taken from M_Gaeb.ImportObject rather than from p_io, so both must refer to the same
            ' protocol set for messages to reach the caller.
            m_notifier = M_Gaeb.ImportObject.ImportProtocols(IImportObject.ProtocolKeys.TmlImport)


            'Protokoll der Warnungen löschen
            m_notifier.Clear()

        Catch ex As Exception

            M_Log.Warn(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Rückgabe das TML
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDocument() As XDocument
        ' Stays Nothing until RunTmlImport has loaded the pattern; after a cancel it holds the
        ' partially filled document.
        Return mapDocument
    End Function

    ''' <summary>
    ''' Baut das TML aus dem Online-Katalog auf
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RunTmlImport() As IImportObject.MakeTMLResults

        ' The empty namespace makes the names below match unqualified element names.
        Dim nsp_ As XNamespace = XNamespace.Get(String.Empty)

        'Namen der Wurzelknoten
        Dim xnRoot As XName = nsp_.[GetName]("Vorlage")
        Dim xnGaeb As XName = nsp_.[GetName]("GAEB")
        Dim xnGaebInfo As XName = nsp_.[GetName]("GAEBInfo")
        Dim xnBereich As XName = nsp_.[GetName]("Kopf")
        Dim xnVersion As XName = nsp_.[GetName]("VersNummNachArchivVergabe")
        Dim xnDokVersion As XName = nsp_.[GetName]("Version")
        Dim xnVersionStruktur As XName = nsp_.[GetName]("Vershltnis")



        Dim datenteil As XElement
        Dim termOnlineElement As XElement
        Dim stackVorlageElementKnotenElement As Stack(Of ImportFrame)
        Dim konteiner As XElement
        Dim vorlageElementKnoten As XElement

        Dim ri As Integer
        Dim verarbeitet As Long


        Dim canceled As Boolean
        Dim positionOffen As Boolean

        ' Aktuelle Regel
        Dim aktRule As Rule
        Dim aktRuleTerm As String

        ' Aktueller Regelsatz
        Dim aktRegelsatz As CatalogObject

        ' Aktuelles Katalogobjekt
        Dim aktCatObject As CatalogObject

        Try

            'Verdrahtung herstellen.
            initRegelSaetze()

            ' Resolved without the factory argument; this instance supplies the object catalog,
            ' the pattern, the cleanup steps and the file name.
            Dim ImportPlugin As IImport = _objectFactory.Resolve(Of IImport)("PrileTix.Import.Contracts.IImport")

            'Erfolgreich?
            If DirectCast(m_importObject, ImportBase).MakeStructureState = IImportObject.MakeStructureResults.Error Then
                ' Only the Error state of the earlier structure step stops the run here, before
                ' any TML is loaded.
                Return IImportObject.MakeTMLResults.StructureError
            End If

            'Referenz auf die Version 7.1
            m_xml = ImportPlugin.ObjectCatalogs.GetObjectCatalog(IDocumentStructure.StructureType.f81Catalog)

            'Aufbau TML beginnen ... Wurzel legen
            mapDocument = ImportPlugin.TMLSupport.LoadFromPattern("LV!") ' Aufbau via Dokumentstruktur

            Try
                ' Each (0) takes the first match; if any level is missing, the exception is logged
                ' and the build goes on without writing the version value.
                mapDocument.Elements(xnRoot)(0).Elements(xnGaebInfo)(0).Elements(xnVersion)(0).Value = "B01"

            Catch ex As Exception

                M_Log.Warn("Die Version B01 konnte nicht aktiviert werden")

            End Try

            Dim tmlKopfAbschnitt As XElement
            Dim documentKopfAbschnitt As XElement

            Dim docXml = M_DOCSTRUCTURE.Doc

            ' True only when the Version text under Vershltnis/GAEB/Kopf equals exactly "2.1";
            ' unlike the step above, a missing element here ends the run with Error.
            m_isFirstSectionReached = (docXml.Elements(xnVersionStruktur)(0).Elements(xnGaeb)(0).Elements(xnBereich)(0).Elements(xnDokVersion)(0).Value = "2.1")
            tmlKopfAbschnitt = mapDocument.Elements(xnRoot)(0)
            ' The GAEB child of the Vorlage root is the template element of the bottom stack
            ' frame.
            documentKopfAbschnitt = tmlKopfAbschnitt.Elements(xnGaeb)(0)
            datenteil = docXml.Elements(xnVersionStruktur)(0)

            stackVorlageElementKnotenElement = New Stack(Of ImportFrame)
            ' The stack starts with one frame, and every relative rule reads its container from
            ' Peek; levels come from the ID attributes, 0 when absent.
            stackVorlageElementKnotenElement.Push(New ImportFrame(documentKopfAbschnitt, datenteil, getOponAttributeValue(documentKopfAbschnitt), getOponAttributeValue(datenteil)))

            vorlageElementKnoten = Nothing
            konteiner = Nothing

            M_Log.DebugFormat("Elementen mit Attribut : {0}", docXml.Descendants().Count)

            aktRule = Nothing
            aktRuleTerm = String.Empty
            aktRegelsatz = Nothing
            aktCatObject = Nothing


            ' The engine gets the rule sets and the Vorlage root; it performs each value write and
            ' the text block refresh after the loop.
            Dim engine = New GaebRuleProcessor(_objectFactory, M_DOCSTRUCTURE, m_regelSaetze, tmlKopfAbschnitt)


            ' One progress step per descendant, matching the loop below, which advances for every
            ' element including skipped ones.
            Dim summ As Long = datenteil.Descendants.Count
            Dim msgHeader As String = DirectCast(m_plugin, INotifier).MsgText("makeTML_TML_aufbau_Progresstrigger_msg_header", "AUFBAU TML", New Object() {})
            Dim msgLine1 As String = DirectCast(m_plugin, INotifier).MsgText("makeTML_TML_aufbau_Progresstrigger_msg_line1", "Elemente werden ausgewertet...", New Object() {})

            m_plugin.StartProgress(m_plugin, CInt(summ), 5, INotifier.CancelBy.Escape, msgHeader, True, True, msgLine1)


            ' Startzeiten merken
            Dim starta As System.Diagnostics.Stopwatch = Stopwatch.StartNew()

            ' Descendants come in document order, so a parent is always handled before its
            ' children; the frame pushes and pops depend on this.
            For Each gaebElement As XElement In datenteil.Descendants

                ri += 1

                '1 prüfen ob Element einen Inhalt hat
                Select Case gaebElement.Value.Trim.Length > 0 OrElse isOnlyElement(gaebElement)

                    ' Value includes all descendant text, so a parent whose only child holds "5"
                    ' counts as having content; isOnlyElement admits listed names even when empty.
                    Case True

                        'Aktueller Knoten identifizieren
                        If m_regelSaetze.ContainsKey(gaebElement.Name.ToString) AndAlso gaebElement.Elements.Count > 0 Then
                            ' A name found in the rule sets starts a new current rule set only if
                            ' the element has child elements; a leaf with that name, and every
                            ' other name, is looked up among the sub-objects of the rule set from
                            ' the last such element.
                            aktCatObject = m_regelSaetze.Item(gaebElement.Name.ToString)
                            aktRegelsatz = aktCatObject
                        Else
                            ' When this yields Nothing, the rule is cleared below and the element
                            ' writes nothing.
                            aktCatObject = CType(aktRegelsatz.SubObjects(gaebElement.Name.ToString), CatalogObject)

                        End If

                        'Regel?
                        If aktCatObject Is Nothing Then

                            'nein
                            aktRule = Nothing

                            'Protokoll eintrag anlegen
                            M_Log.Warn(String.Format("Es liegt keine Regel zur Ebene '{0}' vor.",
                                                     If(gaebElement Is Nothing, "<keine Regel>", gaebElement.Name.ToString)))

                        Else 'OK
                            ' With no catalog object, aktRuleTerm keeps its previous value, but
                            ' isExistENV(Nothing) is False, so that value is not used.
                            aktRule = aktCatObject.Rule
                            aktRuleTerm = aktRule.Term(1, -1)

                        End If

                        'Wert gesetzt?
                        If isExistENV(aktRule) Then

                            'Ja  
                            'Exporter:  AktWert oder Formel generieren
                            aktRule.Value = gaebElement.Value

                            'Union?
                            If Not aktRule.IsRelativ Then

                                'Option append oder Wert im Import-File?
                                If aktRule.ParameterAction = Rule.RuleParameterActions.append OrElse Not aktRule.Value.ToLower.Length = 0 Then
                                    ' Absolute rule: dots become slashes behind a "TMLObject"
                                    ' prefix, so a term ".A.B" selects "TMLObject/A/B" under the
                                    ' Vorlage root.
                                    termOnlineElement = tmlKopfAbschnitt.XPathSelectElement("TMLObject" & aktRuleTerm.Replace(Chr(46), Chr(47)))

                                    If termOnlineElement Is Nothing Then
                                    Else
                                        ' A missing target is skipped without a protocol entry,
                                        ' unlike the relative path, which reports error 4011.
                                        engine.ApplyRule(termOnlineElement, aktRule, aktCatObject.Format, gaebElement)
                                    End If

                                End If

                            Else  'Relativ

                                'Objekt öffnen oder Mengengruppe?
                                If aktRule.IsObject OrElse aktRuleTerm = "TextBlock" Then

                                    ' The parent's name decides how far the stack unwinds before
                                    ' the new container is resolved. Under Kopf nothing is popped.
                                    ' Under Langtexte and the four listed sections exactly one
                                    ' frame is popped. Under Versions and all other parents frames
                                    ' are popped by level.
                                    Select Case gaebElement.Parent.Name.ToString

                                        Case "Kopf"
                                        Case "Langtexte"
                                            stackVorlageElementKnotenElement.Pop()
                                        Case "Bedingungen", "AuftragsBedingungen", "Kundenanforderung", "Kopfdaten"
                                            stackVorlageElementKnotenElement.Pop()
                                        Case "Versions"
                                            'Ende stack verwalten
                                            While (getOponAttributeValue(gaebElement.Parent) < stackVorlageElementKnotenElement.Peek.GetSecondValue)

                                                stackVorlageElementKnotenElement.Pop()

                                            End While
                                        Case Else

                                            ' Pops while the parent's level is below the top
                                            ' frame's source level, and stops at a frame whose
                                            ' template element is named Vorlage; for example,
                                            ' parent level 1 with frames at 3 and 2 on top pops
                                            ' both.
                                            If stackVorlageElementKnotenElement.Peek IsNot Nothing Then 'Soll einen Crash verhindern


                                                ' Kurz-LangText der Gruppe kann Einrückungsflag enthalten incl. TxtBlock.
                                                'Daher o.k. so
                                                While getOponAttributeValue(gaebElement.Parent) < stackVorlageElementKnotenElement.Peek.GetSecondValue _
                                                           AndAlso stackVorlageElementKnotenElement.Peek.GetFirstElement.Name.ToString <> "Vorlage"


                                                    stackVorlageElementKnotenElement.Pop()

                                                End While
                                            End If

                                            ' Only the flag is reset here; a Position frame leaves
                                            ' the stack only if the level loop above popped it.
                                            If positionOffen Then
                                                positionOffen = False
                                            End If

                                    End Select


                                Else
                                    'Offene Position schließen?
                                    If gaebElement.Name <> CType("Kopf", XName) Then

                                        ' For a non-object rule, any element other than Kopf pops
                                        ' an open Position frame once, so it and the following
                                        ' elements resolve against the enclosing frame.
                                        If positionOffen Then
                                            stackVorlageElementKnotenElement.Pop()
                                            positionOffen = False
                                        End If

                                    End If

                                End If

                                'Vorlage Eintrag finden   
                                vorlageElementKnoten = stackVorlageElementKnotenElement.Peek.GetFirstElement
                                ' konteiner walks down one term segment per step, starting at the
                                ' top frame's template element.
                                konteiner = vorlageElementKnoten

                                ' All segments but the last are resolved through GetTMLObject;
                                ' with deep 3, segments 1 and 2 are resolved, and with deep 1 the
                                ' top frame's element is used as it stands.
                                For lti As Integer = 1 To aktRule.deep - 1 'Konteiner bis zum fast letzten Term aufbauen.

                                    vorlageElementKnoten = M_Gaeb.TMLSupport.GetTMLObject(konteiner,
                                                                                         aktRule.Term(lti, 1), False)

                                    konteiner = vorlageElementKnoten

                                Next

                                'Konkret benennen. 
                                If aktRule.IsObject Then

                                    ' Only an element named exactly Position opens a position,
                                    ' which a later non-object rule or a new object closes.
                                    If gaebElement.Name = CType("Position", XName) Then positionOffen = True

                                    ' The new frame pairs the reached template container with this
                                    ' source element, so its descendants build under it and later
                                    ' siblings compare against its ID level.
                                    stackVorlageElementKnotenElement.Push(New ImportFrame(vorlageElementKnoten, gaebElement, getOponAttributeValue(vorlageElementKnoten), getOponAttributeValue(gaebElement)))


                                Else

                                    ' Non-object rules write only with append, a non-blank value
                                    ' or one of the two block marker terms; those markers are
                                    ' applied even when empty.
                                    If aktRule.ParameterAction = Rule.RuleParameterActions.append OrElse Trim(aktRule.Value).Length <> 0 OrElse aktRuleTerm = "Blockkopfzeile" OrElse aktRuleTerm = "Blockendezeile" Then

                                        ' TextBlock terms write nothing in this loop.
                                        If aktRuleTerm <> "TextBlock" Then

                                            ' A term starting with ":" targets the container
                                            ' itself; any other term is an XPath relative to it.
                                            If aktRuleTerm.StartsWith(":") Then
                                                termOnlineElement = vorlageElementKnoten

                                            Else
                                                termOnlineElement = vorlageElementKnoten.XPathSelectElement(aktRuleTerm)

                                            End If


                                            '--------------------------------------------------------------
                                            ' Mehrfach Rules im TML für Langtextrellen
                                            ' [Langtexte/TextBlock]
                                            ' [LangtexteAngebot/TextBlock]
                                            ' [LangtexteAuftrag/TextBlock]
                                            '--------------------------------------------------------------


                                            If termOnlineElement Is Nothing Then
                                                ' The key doubles as fallback text; the last term
                                                ' segment fills it, and the element's ID, or an
                                                ' empty string, identifies the source.
                                                Dim msgD As String = "makeTML_Term_nicht_gefunden_msg_header_string_a"

                                                m_notifier.Error(4011,
                                                                 m_plugin.Core.MsgText(msgD, msgD, New Object() {aktRule.Term(aktRule.deep, 1)}),
                                                                 If(gaebElement.Attribute(CType("ID", XName)) Is Nothing, String.Empty, gaebElement.Attribute(CType("ID", XName)).Value))


                                                M_Log.Debug(String.Format(msgD, aktRule.Term(aktRule.deep, 1)))

                                            Else

                                                engine.ApplyRule(termOnlineElement, aktRule, aktCatObject.Format, gaebElement)

                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        End If


                    Case False
                End Select

                ' Counts every descendant, handled or not, so the progress total matches summ.
                verarbeitet += 1
                m_plugin.SuccProgress(m_plugin, canceled)

                ' A cancel returns at once: the cleanup steps after the loop do not run, while
                ' Finally still clears the progress.
                If canceled Then Return IImportObject.MakeTMLResults.Cancel
            Next

            starta.Stop()


            ' Order: text blocks are refreshed first, then placeholders are removed, then IDs are
            ' reset, then fixed assistant choices are set.
            engine.RefreshTextBlock()

            ImportPlugin.TMLSupport.CleanUpPlaceHolders(mapDocument)

            ImportPlugin.TMLSupport.ResetIDs(mapDocument)

            ImportPlugin.TMLSupport.MockInputAssistantChoice(mapDocument, "letzterLT", "keinKZZunterPositionen", "AuftragAnzeigeBieterProduktNeutralPaar", "kein_AuftraggeberBlock")
            ' The header names only the file part of the buffer's path.
            m_notifier.Haeder = m_core.MsgText("TML_Aufbau_fertig_header_string", "TML_Aufbau_fertig_header_string", New Object() {New IO.FileInfo(ImportPlugin.ImportObject.Buffer.FileName).Name})

            Return IImportObject.MakeTMLResults.Success

        Catch ex As Exception
            M_Log.Warn(ex)

            ' Any exception in the build, including a missing element in the structure lookups,
            ' ends as Error; Finally clears the progress on every exit.
            Return IImportObject.MakeTMLResults.Error

        Finally

            m_plugin.ClearProgress(m_plugin)
        End Try


    End Function

    ''' <summary>
    ''' Gibt den OON-Wert eines Elementes oder 0 zurück
    ''' </summary>
    ''' <param name="p_Knoten"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getOponAttributeValue(ByVal p_Knoten As XElement) As Long

        ' Three outcomes: no ID attribute gives 0, a non-numeric ID gives 0 through getLongValue,
        ' and an exception (for example a Nothing element) gives -1 after logging.
        Try

            Dim attr = p_Knoten.Attribute(XName.Get("ID"))

            If attr Is Nothing Then Return 0

            Return getLongValue(attr.Value, 0)


        Catch ex As Exception

            M_Log.Warn(ex)

        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Gibt den long-Wert eines Strings oder den Vorgabewert zurück
    ''' </summary>
    ''' <param name="p_str"></param>
    ''' <param name="p_defaultValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getLongValue(ByVal p_str As String, ByVal p_defaultValue As Long) As Long

        'Initialisiert einerseits immer auf einen wert und behandelt die exception
        Try

            ' Non-numeric text returns the default without an exception; numeric text that fails
            ' the conversion, such as an overflow, is logged and also yields the default.
            If Not IsNumeric(p_str) Then Return p_defaultValue

            Return CType(p_str, Long)

        Catch ex As Exception

            M_Log.Warn(ex)

        End Try

        Return p_defaultValue


    End Function

    ''' <summary>
    ''' Gibt zurück ob die Regel aktiv ist.
    ''' </summary>
    ''' <param name="p_rule"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isExistENV(ByVal p_rule As Rule) As Boolean

        Try


            ' A rule is inactive when it is Nothing or its full term is empty or a single space; a
            ' term of two spaces counts as active.
            Dim rtnVal = If(p_rule Is Nothing OrElse p_rule.Term(1, -1) = String.Empty OrElse p_rule.Term(1, -1) = " ", 0, 1)

            Return rtnVal = 1

        Catch ex As Exception

            M_Log.Warn(ex)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Gibt zurück ob es sich um einen Knoten handelt der auch ohne einen Wert 
    ''' vorhanden sein muss
    ''' </summary>
    ''' <param name="p_node"></param>
    ''' <returns></returns>
    ''' <remarks>Unscharf, unschön, Erweiterungsbedürtig da DocumentNodes.xml keine Rueles unterstützt</remarks>
    Private Function isOnlyElement(ByVal p_node As XElement) As Boolean
        ' The name comparison is case-sensitive, so "langtext" matches only that lowercase
        ' spelling.
        Select Case p_node.Name.ToString

            Case "MengenGruppe", "Menge", "KurzText", "Blockendezeile", "langtext", "Beschreibung", "Lohnkostensatz", "RTFTextFormatierung", "TextBlock"
                Return True

        End Select

        Return False
    End Function


    ''' <summary>
    ''' Aufbau eines Dicts zur Verlegung der Verdrahtung zur Doku-Node 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub initRegelSaetze()

        Try

            'Aktueller Stand der Rules
            Dim ActualStructure = M_DOCSTRUCTURE.Catalog.Objects


            ' Filled only on the first call, so later calls keep the first catalog's entries; a
            ' duplicate name makes Add throw, and the exception is logged while the entries added
            ' so far remain.
            If m_regelSaetze.Count = 0 Then

                For i As Integer = 0 To ActualStructure.Count - 1
                    m_regelSaetze.Add(ActualStructure.Values(i).Name.ToString, New CatalogObject(ActualStructure.Values(i)))
                Next

            End If

            ActualStructure = Nothing

        Catch ex As Exception
            M_Log.Warn(ex)
        End Try

    End Sub

End Class
