Imports PrileTix.Import.Contracts
Imports PrileTix.Contracts
Imports Security.Contracts
Imports System.Xml
Imports System.IO
Imports System.Text
Imports UIControls.Contracts

Public Class GAEB90
   Inherits ImportBase

   Private g_ocid As System.Guid
   Private _sKey As String = "GAEB90"

   Private g_losid As System.Guid
   Private g_blid As System.Guid
   Private g_flid As System.Guid
   Private g_velid As System.Guid
   Private g_musterid As System.Guid

   ' Pro-Objekt-Information und Aufbau referenzieren
   Private g_objdef() As ObjectLayout
   Private _Import As IImport
   Private _plugin As IPlugin
   Private _bRemoveOZInfo As Boolean
   Private _core As ICore
   Private g_elemdef() As ElementTemplate

   Private GAEB90_DataFields As Collection
   Private GAEB90_GeneralDataGroups As Collection
   Private GAEB90_DataFieldsState As Collection

   ' Protocoll level objects:
   Private Temp_OZMask As String = String.Empty
   Private Temp_OZMaskType As String = String.Empty
   ''' <summary>
   ''' Slot n holds the character width of OZ level n (1 to 4). Slot 0 is never set by a mask.
   ''' </summary>
   Private Temp_BevoIndex(4) As Integer
   ''' <summary>
   ''' Last level digit read from the current mask; 0 until a mask was read.
   ''' </summary>
   Private Temp_Index As Integer = 0
   ''' <summary>
   ''' OZ of the previous Position, compared level by level in ApplyOZMask.
   ''' </summary>
   Private Temp_lastBevoWord As String = String.Empty

   Private _MakeStructureState As IImportObject.MakeStructureResults
   Private _MakeGenericState As IImportObject.MakeGenericResults
   Private _MakeTMLState As IImportObject.MakeTMLResults
   Private _notification As UIControls.Contracts.INotifications

   ''' <summary>
   ''' Created by the import plug-in through the factory with its factory, the settings and itself
   ''' (Import.Create, "IPositionsImport").
   ''' </summary>
   Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal settings As PrileTix.Import.Contracts.ISettings, ByVal plugIn As IPlugin)
      MyBase.New(factory, settings)
      _Log = log4net.LogManager.GetLogger(GetType(GAEB90))
      _plugin = plugIn
      _Import = DirectCast(plugIn, IImport)
      _core = plugIn.Core
      _notification = GetProtocol(IImportObject.ProtocolKeys.Structure)
      ComponentHost.SetResolver(factory)
   End Sub

   ''' <summary>
   ''' Returns True for demo files or when the licence answer arrives with an empty result.
   ''' InfoFileName is ByRef: it is set to Nothing for demo files and replaced by the answer
   ''' otherwise.
   ''' </summary>
   Private Function OpenGAEBService(ByRef InfoFileName As String, u As System.Guid) As Boolean

      Dim sToken As String = String.Empty
      Dim result As String = String.Empty

      Try
         ' Is this a demo or a proven version?
         If IsDemoVersion() Then
            InfoFileName = Nothing
            Return True
         End If

         If Not String.IsNullOrEmpty(InfoFileName) Then
            Dim gQuestionId As System.Guid = Nothing
            Dim mysToken As String = _core.Security.WriteQuestion(u, Me._sKey, gQuestionId, "GAEB90", InfoFileName)

            sToken = _core.License.HandeCriticalFunctionCall(mysToken)
            If String.IsNullOrEmpty(sToken) Then
               _Log.Error("Can't open ISecurity.License.HandleCriticalFunctionCall()")
            Else
               InfoFileName = _core.Security.ReadAnswer(u, Me._sKey, gQuestionId, result, sToken)
               If InfoFileName IsNot Nothing Then
                  If result = vbNullString Then
                     Return True
                  End If
                  ' A result starting with ":?W " goes to the Structure protocol as a warning,
                  ' and the method still returns False.
                  If result.Substring(0, 4) = ":?W " Then
                     Me.GetProtocol(IImportObject.ProtocolKeys.Structure).Warn(result.Substring(0, result.Length - 4), String.Empty)
                  End If
               ElseIf result.Split(New String() {"|"}, 2, StringSplitOptions.None).Count > 1 Then
                  ' When the answer is Nothing, a result containing "|" is logged as an
                  ' overloaded calling area.
                  _Log.Debug(result)
                  _Log.Error(":?Der aufrufende Bereich (Produkt-ID) wurde überlastet.")
               Else
                  _Log.Error(result)
               End If
            End If
            Return False
         Else
            _Log.Error(":?Der aufrufende Bereich verwendet unzulässige Parameter.")
            Return False
         End If
      Catch ex As Exception
         _Log.Error(":!Die Lizenz konnte nicht angefordert worden.", ex)
         Return False
      End Try
   End Function

   Private Function IsDemoVersion() As Boolean
      Try
         Dim S As ISecurity = ComponentHost.Resolve(Of ISecurity)(_Log, "Security", New Object() {})
         Dim DemoHashValue As Integer
         Dim fName As String = _Import.ImportObject.Buffer.FileName
         Dim info As New FileInfo(fName)
         Dim FSize As Long = info.Length

         ' Only files of the listed sizes are read and hashed. Any other size is not a demo.
         Select Case FSize
            Case 20090L, 20500L, 22960L
               DemoHashValue = S.GetIntHash(S.ToBase64(S.GetHash(System.IO.File.ReadAllBytes(fName))))
            Case Else
               Return False
         End Select

         Select Case DemoHashValue
            Case 1478605, 1143764, 1162438, 1338977, 987063
               Return True
         End Select
      Catch ex As Exception
         ' Any failure counts as not a demo.
         _Log.Warn(ex)
      End Try
      Return False
   End Function

   Private Sub SetupProtocol()
      Try
         Dim n As UIControls.Contracts.INotifications = Me.ImportProtocols(IImportObject.ProtocolKeys.Import)
         n.Clear()

         n.Error(1, "Die Leistungsbeschreibung  ", String.Empty)
         n.Warn(10, "Die Leistungsbeschreibung", String.Empty)
         n.Info(101, "Die Versionsleistungsbeschreibung", String.Empty)
         n.Info(102, "Die Versions ", String.Empty)

         ' The counts are taken after the seed messages above, so the header includes them.
         Dim e As Integer = n.Count(UIControls.Contracts.IProtocol.MsgRegion.Import,
                                    UIControls.Contracts.IMessage.MessageLevel.Error)
         Dim w As Integer = n.Count(UIControls.Contracts.IProtocol.MsgRegion.Import,
                                    UIControls.Contracts.IMessage.MessageLevel.Warn)
         Dim i As Integer = n.Count(UIControls.Contracts.IProtocol.MsgRegion.Import,
                                    UIControls.Contracts.IMessage.MessageLevel.Info)

         n.Haeder = String.Format("{0} {1}<br/>Datei: {2}<br/> {3} Fehler,  {4} Warnungen,  {5} Infos",
                                  "Import",
                                  Now.ToString,
                                  Me.Buffer.FileName,
                                  e, w, i)
      Catch ex As Exception
         _Log.Error("SetupProtocol: " & ex.Message)
      End Try
   End Sub


   Private Sub SetupProtocolStructure()
      Dim n As UIControls.Contracts.INotifications = Me.ImportProtocols(IImportObject.ProtocolKeys.Structure)
      n.Clear()
      n.Info(101, "Die Versionsleistungsbeschreibung ", String.Empty)
      n.Info(102, "Die Versions ", String.Empty)
      n.Info(101, "Die Versionsleistungsbeschreibung ", String.Empty)
      n.Info(101, "Die Versionsleistungsbeschreibung ", String.Empty)
   End Sub


   ''' <summary>
   ''' Create the XML-Structure out of the GAEB90 rows
   ''' </summary>
   ''' <param name="SecurityToken">Security Key</param>
   ''' <returns>the state of the structure creation</returns>
   ''' <remarks></remarks>
   Public Overrides Function MakeStructure(ByRef SecurityToken As String) As IImportObject.MakeStructureResults
      If Not Buffer.Loaded Then
         ' this should not( but never mind ;-) happen
         Return SetMakeStructureState(IImportObject.MakeStructureResults.BadInput)
      End If

      Try

         Dim sw As Stopwatch = Stopwatch.StartNew
         Dim sProgressText As String = DirectCast(_plugin, INotifier).MsgText("Kapitel aus der RTF-Datei holen...", "RTF-Daten")
         Dim sCancelText As String = DirectCast(_plugin, INotifier).MsgText("aktuelles Kapitel wird aufbereitet..", "Abbruch der Kapitel auslesen")
         ' Two steps per row, one in the parsing pass and one in the tree pass, so 500 rows
         ' give 1000 steps.
         _plugin.StartProgress(Me._Import, Buffer.Count * 2, 5, INotifier.CancelBy.Object,
                               sProgressText,
                               True, True,
                               sCancelText)

         ' Layouts are read before any row is parsed, because AddBuffertextAsWords looks fields
         ' up in g_objdef.
         g_objdef = MakeStructure_GetFieldList()
         MyBase.Structure.Clear()
         Dim canceled As Boolean = False

         ' Keep the RTf positions
         Dim orgPositions(Buffer.Count - 1) As System.Xml.Linq.XElement

         For Each Line As String In Buffer.Rows
            ' 1-based row number, stored as info on the row and on its fields.
            Dim pos As String = (Buffer.BufferPos + 1).ToString
            ' The first two characters select the template Row_xx. An empty line gives the key
            ' "Row_".
            Dim ThisLine As String = Left(Line, 2)
            Dim inst As XElement = MyBase.Structure.Catalog.GetTemplateObject("Row_" & ThisLine)
            Dim TemplateCreated As Boolean
            If inst Is Nothing Then
               TemplateCreated = True
               ' the given Template is not Exists:
               If Val(ThisLine) > 69 And Val(ThisLine) < 90 Then
                  ' User settings
                  Dim BoQStyle As XElement = MyBase.Structure.Catalog.GetObject("StyleElement")
                  ' Row types 70 to 89 have no template of their own and are built from
                  ' StyleElement: first all its attributes, then its child nodes.
                  inst = New XElement("Row_" & ThisLine)
                  For Each attr As XAttribute In BoQStyle.Attributes
                     Dim attributeName As String = attr.Name.ToString
                     inst.SetAttributeValue(attributeName, Me.GetAttribute(BoQStyle, attributeName))
                  Next
                  For idx As Integer = 0 To BoQStyle.DescendantNodes.Count - 1
                     ' StyleElement's nodes already have a parent, so Add inserts copies and
                     ' the catalogue entry stays intact.
                     inst.Add(BoQStyle.Nodes()(idx))
                  Next
               ElseIf ThisLine = String.Empty Then
                  ' ignoring
                  If Buffer.Count > Buffer.BufferPos Then
                     Dim msg As String = ":?W Found Header in Buffer for Row: "
                     _notification.Error(4014, _plugin.Core.MsgText(msg, msg),
                                         _plugin.Core.XML.AttributeValue(inst, "ID"))
                  End If
               Else
                  ' Fallback
                  Dim msg As String = ":?W Found Header in Buffer for Row: "
                  _notification.Error(4014, _plugin.Core.MsgText(msg, msg),
                                      _plugin.Core.XML.AttributeValue(inst, "ID"))
               End If
            Else
               TemplateCreated = False
            End If
            ' A row without any template leaves its slot in orgPositions empty, and the tree
            ' pass skips it.
            If inst IsNot Nothing Then
               If TemplateCreated Then
                  Dim msg1 As String = ":?I Create Template for Line: {0}"
                  _notification.Info(4002, _plugin.Core.MsgText(msg1, msg1, ThisLine), _plugin.Core.XML.AttributeValue(inst, "ID"))
               End If
               ' IDs come from NextID in row order, and the row element gets its ID before its
               ' field children do.
               inst.SetAttributeValue("ID", MyBase.Structure.NextID)
               If _bRemoveOZInfo Then
                  inst.Attribute("info").Remove()
               Else
                  inst.SetAttributeValue("info", pos)  ' Original position stored
                  ' Cuts the row into field values. This runs only while info is kept, so with
                  ' _bRemoveOZInfo the fields stay empty.
                  Me.AddBuffertextAsWords(inst, Line, pos)
               End If
               ' Indexed by buffer position, so the tree pass sees the rows in file order.
               orgPositions(Buffer.BufferPos) = inst
            End If
            ' Call Progress with every finished line, if Progress running in Plugin
            _plugin.SuccProgress(Me._Import, canceled)
            ' SuccProgress sets the flag to True when cancelling was requested, and the import
            ' then stops at once with Canceled.
            If canceled Then
               _Log.Debug("Import Cancel requested.")
               Return SetMakeStructureState(IImportObject.MakeStructureResults.Canceled)
            End If

            inst = Nothing
         Next

         _plugin.ClearProgress(Me._Import)

         sw.Stop()
         _Log.Debug(String.Format("Secondary flags set in {0} Milliseconds", sw.ElapsedMilliseconds.ToString))
         _Log.Debug(String.Format("Structure created in {0} Milliseconds", sw.ElapsedMilliseconds.ToString))

         _Log.Debug(String.Format("Root objects created."))

         ' TMP zustand
         Temp_OZMask = String.Empty
         Temp_OZMaskType = String.Empty
         Temp_lastBevoWord = String.Empty
         ' OZ mask state from an earlier run must not reach ReadOZMask and ApplyOZMask in this
         ' pass.
         Temp_Index = 0
         For lngCnt = Temp_BevoIndex.GetLowerBound(0) To Temp_BevoIndex.GetUpperBound(0)
            Temp_BevoIndex(lngCnt) = 0
         Next

         _Log.Debug("NO JOIN OBJECT LINKS WITH RTF2STRUCTURE")

         ' Add Leistungsverzeichnis Node
         Call DefineFieldList()
         ' DefineFieldList has just filled the lookups that ConditionAvailableReached and
         ' ConditionParentChangeReached read, so it must stay before the loop.
         Dim BoQ As XElement = MyBase.Structure.Catalog.GetTemplateObject("LV")
         BoQ.SetAttributeValue("ID", MyBase.Structure.NextID)
         MyBase.Structure.Doc.Root.Add(BoQ)
         ' LV is the fixed top of the tree, and every climb below falls back to it.
         Dim BoQNode As XElement = MyBase.Structure.Doc.Root.Element("LV")
         Dim curElem As XElement = BoQNode
         If _bRemoveOZInfo Then
            curElem.Attribute("Datafield").Remove()
         End If
         Dim order As ITextBuffer = New DelimitedList()
         Dim lastDimension As String = String.Empty


         ' Loop throu the Elements
         _Log.DebugFormat("Iterate from 0 to {0} elements", (orgPositions.Count - 1).ToString)

         For iElem = 0 To orgPositions.Count - 1
            Dim nextDimension As String
            ' The next row's element name feeds "-" references. It is empty for the last row
            ' and when the next row had no template.
            If iElem = orgPositions.Count - 1 Then
               nextDimension = String.Empty
            Else
               If orgPositions(iElem + 1) IsNot Nothing Then
                  nextDimension = orgPositions(iElem + 1).Name.ToString
               Else
                  _Log.DebugFormat("Leistungsverzeichnis: RTF-Element {0} not exists!)", iElem.ToString)
                  nextDimension = String.Empty
               End If
            End If
            Dim sourceElem As XElement = orgPositions(iElem)
            Dim OZObject As XElement

            If sourceElem IsNot Nothing Then
               OZObject = MyBase.Structure.Catalog.GetObject(sourceElem.Name.ToString)
               ' Name ermitteln
               Dim setName As String = GetAttribute(OZObject, "FieldName")
               ' A row whose catalogue object names a FieldName belongs inside a group node of
               ' that name.
               If setName IsNot String.Empty Then
                  ' there is an Object, where which our source can added
                  If ConditionAvailableReached(setName, lastDimension, sourceElem.Name.ToString, nextDimension) Then
                     ' A new group is opened when the FieldName's link list is empty or when
                     ' one of its links does not match.
                     Dim orderElem As XElement = MyBase.Structure.Catalog.GetObject(setName)
                     order.Label(GetAttribute(orderElem, "order"))
                     ' Climbs until the group's order list names the current element or an
                     ' element marked "root" is reached.
                     While (MoveLevelCheck(curElem) And (Not order.Contains(curElem.Name.ToString, 1, -1)))
                        ' if found element is one Level higher or same level
                        curElem = curElem.Parent
                        If curElem Is Nothing Then
                           curElem = BoQNode
                        End If
                     End While
                     ' The new group comes from the catalogue template and becomes the
                     ' insertion point for the following rows.
                     Dim curNod As XElement = MyBase.Structure.Catalog.GetTemplateObject(setName)
                     curElem.Add(curNod)
                     curElem = curNod
                     If curElem Is Nothing Then
                        curElem = BoQNode
                     End If
                     curElem.SetAttributeValue("ID", MyBase.Structure.NextID)
                     If _bRemoveOZInfo Then
                        curElem.Attribute("Datafield").Remove()
                     End If
                  End If

                  ' A group keeps the info of the first row placed in it.
                  If (Not _bRemoveOZInfo) AndAlso (curElem.Attribute("info") Is Nothing) Then
                     curElem.SetAttributeValue("info", GetAttribute(sourceElem, "info"))
                  End If

                  curElem.Add(sourceElem)

               End If

               ' A copy attribute names an ancestor that receives the row. The climb stops at
               ' LV.
               Dim sourceCopyCheck As String = GetAttribute(OZObject, "copy")
               If sourceCopyCheck IsNot String.Empty Then
                  Dim InNode As XElement = curElem
                  While (sourceCopyCheck <> InNode.Name) And (InNode.Name <> "LV")
                     InNode = InNode.Parent
                     If InNode Is Nothing Then
                        InNode = BoQNode
                     End If
                  End While
                  ' Only a found ancestor becomes current. A row without FieldName is added
                  ' there; a row with one was already added above.
                  If InNode.Name = sourceCopyCheck Then
                     ' Found Target
                     curElem = InNode
                     If setName = String.Empty Then
                        curElem.Add(sourceElem)
                     End If
                     ' The found ancestor is left again when its GlobalFields links signal a
                     ' change of parent.
                     If ConditionParentChangeReached(curElem.Name.ToString, lastDimension, sourceElem.Name.ToString, nextDimension) Then
                        curElem = curElem.Parent
                        If curElem Is Nothing Then
                           curElem = BoQNode
                        End If
                     End If
                  Else
                     If setName = String.Empty Then
                        curElem.Add(sourceElem)
                     End If
                  End If
               End If
               If setName = String.Empty And sourceCopyCheck = String.Empty Then
                  ' Create and add the missing level if revers level step nacessary (the object is given at the before level)
                  order.Label(GetAttribute(OZObject, "level"))
                  ' The row's level list decides how far to climb. An empty list keeps the
                  ' current element.
                  While MoveLevelCheck(curElem) And Not (order.Count() = 0) And Not order.Contains(curElem.Name.ToString, 1, -1) And curElem.Name <> "LV"
                     curElem = curElem.Parent
                     If curElem Is Nothing Then
                        curElem = BoQNode
                     End If
                  End While

                  curElem.Add(sourceElem)

               End If


               ' Runs after the row is in the tree, because ApplyOZMask reads its parent and
               ' that parent's first child.
               HandleObjectFunctions(sourceElem)

               ' Only rows that were placed update the previous name used by "+" references.
               lastDimension = sourceElem.Name.ToString
            End If

            _plugin.SuccProgress(Me._Import, canceled)
            If canceled Then
               _Log.Info("Import Cancel requested.")
               Return SetMakeStructureState(IImportObject.MakeStructureResults.Canceled)
            End If

            sourceElem = Nothing
            OZObject = Nothing
         Next


         MyBase.Structure.OZMaske.Update()
         If Not MyBase.Structure.OZMaske.IsValid Then
            _Log.Warn(":?W Due to missing nodes in Structure the optimisation sequence are not finished.")
         End If


         SaveXMLDebug()
         Try
            _notification.Haeder = _core.MsgText("Die Struktur des Daten für {0} ist fertig.",
                                                 "Die Struktur des Daten für {0} ist fertig.",
                                                 New FileInfo(Buffer.FileName).Name)
         Catch ex As Exception
            _Log.Debug(ex)
         End Try

         _Log.Debug("The Object Tree was created.")

         Return SetMakeStructureState(IImportObject.MakeStructureResults.OK)

      Catch ex As Exception
         _Log.Error(ex.Message, ex)
         Return SetMakeStructureState(IImportObject.MakeStructureResults.DoneWithError)
      Finally
         _plugin.ClearProgress(Me._plugin)
      End Try
   End Function

   Private Sub SaveXMLDebug()
      ' save only in debug mode
      If Debugger.IsAttached Then
         Try
            Dim path As String = getDebugPath()
            If path.Length = 0 Then Exit Sub

            Dim xmlWriter As XmlWriter
            Dim xmlSettings As New XmlWriterSettings()
            ' Rows may hold control characters, so character checks are off to keep the dump
            ' from failing.
            xmlSettings.CheckCharacters = False
            xmlWriter = XmlWriter.Create(path, xmlSettings)
            MyBase.Structure.Doc.Save(xmlWriter)
            xmlWriter.Flush()
            xmlWriter.Close()
            xmlWriter = Nothing
         Catch ex As Exception
            _Log.Debug(ex)
         End Try
      End If

   End Sub


   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
   Private Function getDebugPath() As String
      Dim pathLower As String = ServiceAccessors.GetProjectState().Name.ToLower
      If pathLower.Contains("s_gaebsample") Then
         Return "D:\beltevikClient.NET\S_GAEBSample\bin\debug\media\Imp.xml"
      ElseIf pathLower.Contains("dklclient.net") Then
         Return "D:\beltevikClient.NET\beltevikClient\bin\debug\media\Imp.xml"
      Else
         Return System.IO.Path.Combine(ServiceAccessors.GetImportSettings().Info.DirectoryPath, "media\Imp.xml")
      End If
   End Function

   ' Diese Unterroutine liest die Datenfelder der Katalogobjekte in die Feldlisten ein
   Private Sub DefineFieldList()
      Try
         GAEB90_DataFields = New Collection
         GAEB90_GeneralDataGroups = New Collection
         GAEB90_DataFieldsState = New Collection

         ' Only objects with Datafield="yes" get entries, keyed by catalogue key. Each of them
         ' needs fieldname, GlobalFields and order attributes, otherwise Value throws.
         For Each pair As KeyValuePair(Of String, XElement) In MyBase.Structure.Catalog.Objects
            If pair.Value.Attribute("Datafield").Value = "yes" Then
               Dim OZObject As ITextBuffer = New DelimitedList()
               OZObject.Label(pair.Value.Attribute("fieldname").Value)
               GAEB90_DataFields.Add(OZObject, pair.Key, Nothing, Nothing)
               OZObject = New DelimitedList()
               OZObject.Label(pair.Value.Attribute("GlobalFields").Value)
               GAEB90_GeneralDataGroups.Add(OZObject, pair.Key, Nothing, Nothing)
               OZObject = New DelimitedList()
               OZObject.Label(pair.Value.Attribute("order").Value)
               GAEB90_DataFieldsState.Add(OZObject, pair.Key, Nothing, Nothing)
            End If
         Next
      Catch
         Throw
      End Try
   End Sub

   ''' <summary>
   ''' One layout per catalogue object, in enumeration order. Keys without an object leave empty
   ''' slots at the end of the array.
   ''' </summary>
   Private Function MakeStructure_GetFieldList() As ObjectLayout()

      Dim intTemp As Integer
      Dim array As ObjectLayout()

      Try

         array = Nothing
         intTemp = 0

         ReDim array(MyBase.Structure.Catalog.Objects.Count - 1)

         For Each pair As KeyValuePair(Of String, XElement) In MyBase.Structure.Catalog.Objects
            Dim element As XElement = MyBase.Structure.Catalog.GetObject(pair.Key.ToString)
            If element IsNot Nothing Then
               array(intTemp).ObjectName = element.Name.ToString
               array(intTemp).FormatFields = AddAttributes(element)
               intTemp += 1
            End If
         Next

         Return array

      Catch
         Throw
      End Try

   End Function

   ' Diese Unterroutine wandelt den angegebenen Format-String in numerische Länge um
   Public Function GetG90FormatLength(ByVal sFormat As String) As Integer

      Try

         ' Erweiterung der Formatdefinition wg. Textansicht
         sFormat = ExpandFormatStr(sFormat)

         ' "%" and "*" take no column, so "99%*" gives a length of 2 and "AB9(3" gives 5.
         If sFormat.Contains("%") Then sFormat = Replace(sFormat, "%", "")
         If sFormat.Contains("*") Then sFormat = Replace(sFormat, "*", "")

         Return Len(sFormat)
      Catch
         Throw
      End Try

   End Function


   ' Diese Unterroutine vervielfacht den Format-String
   Public Function ExpandFormatStr(ByVal sFormat As String) As String

      Try

         Dim bracketPos As Integer
         Dim repeatCnt As Integer
         Dim ch As Char
         Dim s As String
         Dim un As String

         ' Only one repeat group at the end is handled: the character before "(" is repeated by
         ' the count after it. For "AB9(3", bracketPos is 4, the count is 3, the character is
         ' "9", the prefix is "AB" and the result is "AB999". The repeated character is not
         ' kept in addition.
         bracketPos = InStr(sFormat, "(")
         ' A bracket in the first position has no character before it, so the format stays as
         ' it is.
         If bracketPos > 1 Then

            ' If IsNumeric rejects the whole text after the bracket, the format comes back
            ' unchanged.
            If IsNumeric(Mid(sFormat, bracketPos + 1)) Then

               ' repeat count found
               repeatCnt = CInt(sFormat.Substring(bracketPos))

               ' character to repeat
               ch = CChar(sFormat.Substring(bracketPos - 2, 1))

               ' unexpanded section of format string
               un = sFormat.Substring(0, bracketPos - 2)

               ' expanded section of format string
               s = String.Empty.PadRight(repeatCnt, ch)

               ' expanded format string
               sFormat = un & s

            End If

         End If

         Return sFormat

      Catch
         Throw
      End Try

   End Function


   ''' <summary>
   ''' Returns the sorted format fields for the requested Element
   ''' </summary>
   ''' <param name="OZElem">Table Object</param>
   ''' <returns>FormatField array</returns>
   ''' <remarks></remarks>
   Private Function AddAttributes(ByVal OZElem As XElement) As FormatField()

      Try
         ' Descendants covers every nesting level. Each field needs textformat and alignement
         ' attributes, and an element without children yields Nothing.
         Dim Children As IEnumerable(Of XElement) = OZElem.Descendants()
         If Children.Count = 0 Then
            Return Nothing
         End If
         Dim a(Children.Count - 1) As FormatField
         For i = 0 To Children.Count - 1
            With a(i)
               .FieldName = Children(i).Name.ToString
               .FormatString = Children(i).Attribute("textformat").Value
               .FieldPosition = CInt(Children(i).Attribute("alignement").Value)
               .FieldLength = GetG90FormatLength(.FormatString)
            End With
         Next
         ' Sort the Array
         SortFieldAray(a, -1, -1)
         Return a
      Catch
         Throw
      End Try
   End Function

   ''' <summary>
   ''' Load Attribute to ref Variable
   ''' </summary>
   ''' <param name="Elem">XElement</param>
   ''' <param name="sAttribute">Attribute to load</param>
   ''' <param name="sDefaultValue">default Value if Attribute not exists</param>
   ''' <returns>loaded Value</returns>
   ''' <remarks></remarks>
   Public Function GetAttribute(ByRef Elem As XElement, ByRef sAttribute As String, Optional ByRef sDefaultValue As String = "") As String

      Try

         If Elem Is Nothing Then
            Return sDefaultValue
         End If

         Dim a As XAttribute
         a = Elem.Attribute(sAttribute)
         If a Is Nothing Then
            Return sDefaultValue
         End If

         Return a.Value

      Catch
         Throw
      End Try

   End Function

   Private Function GAEB90_DataField(ByVal OZElem As XElement) As FormatField

      Try

         With GAEB90_DataField
            .FieldName = OZElem.Name.ToString
            .FormatString = OZElem.Attribute("textformat").Value
            .FieldPosition = CInt(OZElem.Attribute("alignement").Value)
            .FieldLength = GetG90FormatLength(.FormatString)
         End With

      Catch
         Throw
      End Try

   End Function

   ''' <summary>
   ''' Return the format values for the given data field
   ''' </summary>
   ''' <param name="OZElem">the data field element</param>
   ''' <param name="sFormatText">Writing here the format string</param>
   ''' <param name="iFormatLength">Writing here the field length</param>
   ''' <param name="iFormatPosition">Writing here the field position</param>
   ''' <returns>true if the field was found</returns>
   ''' <remarks></remarks>
   Private Function GetDBTextLength(ByVal OZElem As XElement, ByRef sFormatText As String,
           ByRef iFormatLength As Integer, ByRef iFormatPosition As Integer) As Boolean

      Try
         ' The row is found by the parent's name, then the field by its own name. On a miss the
         ' method returns False and leaves the ByRef values untouched.
         Dim i As Integer = _MaskGAEB90FieldsText(g_objdef, OZElem.Parent.Name.ToString, 0, -1)
         If i = -1 Then
            Return False
         End If
         With g_objdef(i)
            Dim j As Integer = _MaskGAEB90FieldsText(.FormatFields, OZElem.Name.ToString, 0, -1, False)
            If j = -1 Then
               Return False
            End If
            With .FormatFields(j)
               sFormatText = .FormatString
               iFormatLength = .FieldLength
               iFormatPosition = .FieldPosition
            End With
         End With
         Return True
      Catch
         Throw
      End Try

   End Function

   ''' <summary>
   ''' Binary search over ObjectName with case-insensitive text comparison. The range from
   ''' FieldStart to FieldEnd must be sorted the same way. Returns the index or -1, and a
   ''' negative FieldEnd means up to the last element.
   ''' </summary>
   Private Function _MaskGAEB90FieldsText(ByRef FieldList() As ObjectLayout, XName As String,
                                          FieldStart As Integer, FieldEnd As Integer) As Integer

      Try
         ' Store the range to var
         If FieldEnd < 0 Then
            FieldEnd = UBound(FieldList)
         End If
         Dim vgle As Integer
         ' Holder for the Comprasion result
         Dim fld As Integer = -1
         While fld < 0 And FieldStart <= FieldEnd
            ' Integer division keeps mitte inside the range: bounds 0 and 5 give 2.
            Dim mitte As Integer = (FieldStart + FieldEnd) \ 2
            vgle = StrComp(XName, FieldList(mitte).ObjectName, CompareMethod.Text)
            If vgle = 0 Then
               fld = mitte
            ElseIf vgle < 0 Then
               FieldEnd = mitte - 1
            Else
               FieldStart = mitte + 1
            End If
         End While
         Return fld
      Catch
         Throw
      End Try
   End Function

   ''' <summary>
   ''' Same search over FieldName. AddAttributes sorts each FormatFields array with the same
   ''' comparison, which this search relies on.
   ''' </summary>
   Private Function _MaskGAEB90FieldsText(ByRef FieldList() As FormatField, ByVal XName As String,
                                          ByVal FieldStart As Integer, ByVal FieldEnd As Integer,
                                          ByRef FoundState As Boolean) As Integer

      Try
         ' Store the range to var
         If FieldEnd < 0 Then
            FieldEnd = UBound(FieldList)
         End If
         Dim vgle As Integer
         ' Holder for the Comprasion result
         Dim fld As Integer = -1
         While fld < 0 And FieldStart <= FieldEnd
            Dim mitte As Integer = (FieldStart + FieldEnd) \ 2
            vgle = StrComp(XName, FieldList(mitte).FieldName, CompareMethod.Text)
            If vgle = 0 Then
               fld = mitte
            ElseIf vgle < 0 Then
               FieldEnd = mitte - 1
            Else
               FieldStart = mitte + 1
            End If
         End While
         Return fld
      Catch
         Throw
      End Try
   End Function


   ''' <summary>
   ''' In-place quicksort by FieldName using the same case-insensitive comparison as the search.
   ''' The array parameter is ByVal, but arrays are references, so the caller's array is
   ''' reordered.
   ''' </summary>
   Private Sub SortFieldAray(ByVal Fields_Array() As FormatField, start As Integer, [end] As Integer)

      Try
         ' Set some default values if needed
         If start = -1 And [end] = -1 Then
            ' Start and end of -1 together mean the whole array.
            start = LBound(Fields_Array)
            [end] = UBound(Fields_Array)
         End If

         Dim j As Integer
         Dim i As Integer = start
         j = [end]
         ' CInt rounds halves to even. With i = 0 and j = 3, 1.5 gives pivot index 2; with i =
         ' 0 and j = 1, 0.5 gives index 0.
         Dim teiler As String = Fields_Array(CInt((i + j) / 2)).FieldName

         Do
            While StrComp(Fields_Array(i).FieldName, teiler, CompareMethod.Text) < 0
               i += 1
            End While

            While StrComp(Fields_Array(j).FieldName, teiler, CompareMethod.Text) > 0
               j -= 1
            End While

            If i <= j Then
               ' FormatField is a structure, so TK is a copy of the left entry taken before
               ' that entry is overwritten.
               Dim TK As FormatField = Fields_Array(i)
               With Fields_Array(i)
                  .FieldName = Fields_Array(j).FieldName
                  .FieldPosition = Fields_Array(j).FieldPosition
                  .FormatString = Fields_Array(j).FormatString
                  .FieldLength = Fields_Array(j).FieldLength
               End With
               Fields_Array(j) = TK
               i += 1
               j -= 1
            End If
         Loop While i <= j

         If start < j Then SortFieldAray(Fields_Array, start, j)
         If i < [end] Then SortFieldAray(Fields_Array, i, [end])

      Catch
         Throw

      End Try

   End Sub


   Private Function ConditionAvailableReached(ByRef setName As String, ByRef lastDimension As String,
                                              ByRef currentName As String, ByRef nextDimension As String) As Boolean
      Dim reached As Boolean
      Try
         Dim idx As Integer
         ' A VB Collection lookup throws for a missing key, so setName must be a key registered
         ' in DefineFieldList.
         Dim links As ITextBuffer = DirectCast(GAEB90_DataFields(setName), ITextBuffer)
         ' An empty list counts as reached. Otherwise the first link that does not match ends
         ' the loop with True.
         reached = links.Count() = 0
         For idx = 1 To links.Count()
            reached = reached Or Not ConditionCopyAddLinkReached(links.GetItem(idx), lastDimension, currentName, nextDimension)
            If reached Then
               Exit For
            End If
         Next
      Catch
         Throw
      End Try
      Return reached
   End Function

   Private Function ConditionParentChangeReached(ByRef parentName As String, ByRef lastDimension As String,
                                                 ByRef currentName As String, ByRef nextDimension As String) As Boolean
      Dim reached As Boolean
      Try
         Dim idx As Integer
         Dim links As ITextBuffer = DirectCast(GAEB90_GeneralDataGroups(parentName), ITextBuffer)
         reached = links.Count() = 0
         For idx = 1 To links.Count()
            ' Entries named "root", in any letter case, are skipped as conditions.
            If LCase(links.GetItem(idx)) <> "root" Then
               reached = reached Or Not ConditionCopyAddLinkReached(links.GetItem(idx), lastDimension, currentName, nextDimension)
            End If
            If reached Then
               Exit For
            End If
         Next
      Catch
         Throw
      End Try
      Return reached
   End Function

   ''' <summary>
   ''' Returns True unless the element's GlobalFields list contains "root". An element missing
   ''' from the catalogue gives an empty list and so True.
   ''' </summary>
   Private Function MoveLevelCheck(ByVal curElem As XElement) As Boolean
      Try
         Dim OZObject As XElement = MyBase.Structure.Catalog.GetObject(curElem.Name.ToString)
         Dim groups As ITextBuffer = New DelimitedList()
         groups.Label(GetAttribute(OZObject, "GlobalFields"))
         Return Not groups.Contains("root", 1, -1)
      Catch
         Throw
      End Try
   End Function


   ''' <summary>
   ''' Decode the Reference (_ links) and check it against the given names
   ''' </summary>
   ''' <param name="aRef">Reference name</param>
   ''' <param name="lastName">the previously processed Name</param>
   ''' <param name="currentName">the currently procesed Name</param>
   ''' <param name="nextName">the Fallower Name</param>
   ''' <returns>true if the Reference matches</returns>
   ''' <remarks></remarks>
   Private Function ConditionCopyAddLinkReached(ByRef aRef As String, ByRef lastName As String,
                                                ByRef currentName As String, ByRef nextName As String) As Boolean

      ' aRef is ByRef and loses its prefixes here. Callers pass GetItem results, which VB hands
      ' over as temporaries, so the stored lists keep their text.
      Dim idx As Integer
      Dim bFound As Boolean
      Try
         Dim copy As Boolean
         Dim add As Boolean
         Dim neutral As Boolean

         ' A leading "+" tests the reference against the previous row's element name, a leading
         ' "-" against the next row's, and no sign against the current row's.
         copy = Mid(aRef, 1, 1) = "+"
         add = Mid(aRef, 1, 1) = "-"
         neutral = Not (copy Or add)

         ' optional copy or add operator as first charakter in a Reference string alows the 
         ' autostructure to retrive information what to do with the defined object
         If copy Or add Then
            aRef = Mid(aRef, 2, Len(aRef) - 1)
         End If


         'handel the Next Dimension
         Dim invertMatch As Boolean = Mid(aRef, 1, 1) = "%"
         ' A "%" after the optional sign inverts the match, so "%Row_30" holds for every row
         ' except Row_30. The sign must come first: in "%+X" the row is tested against the name
         ' "+X".
         If invertMatch Then
            aRef = Mid(aRef, 2, Len(aRef) - 1)
         End If


         ' avoid array out off bounds
         If Not InStr(1, aRef, "|") = 0 Then

            ' Alternatives separated by "|" match if any one matches. For "+Row_21|Row_22" the
            ' previous row must be Row_21 or Row_22.
            Dim aRefs() As String = Split(aRef, "|")

            For idx = 0 To UBound(aRefs)
               bFound = bFound Or (copy And lastName = aRefs(idx)) Or (neutral And currentName = aRefs(idx)) Or
                        (add And nextName = aRefs(idx))
            Next
         Else

            bFound = (copy And lastName = aRef) Or (neutral And currentName = aRef) Or
                     (add And nextName = aRef)
         End If
         If invertMatch Then
            bFound = Not bFound
         End If

         ' An empty reference always matches, including one that is empty after its prefixes
         ' are removed.
         ConditionCopyAddLinkReached = bFound Or aRef = String.Empty
      Catch
         Throw
      End Try

   End Function


   Private Function AddBuffertextAsWords(ByRef inst As XElement, ByRef sLine As String, ByVal pos As String) As Integer
      Dim iLength As Integer
      Dim iPosition As Integer
      Try
         For Each child As XElement In inst.Elements()
            child.SetAttributeValue("ID", MyBase.Structure.NextID)
            child.SetAttributeValue("info", pos)
            Dim sFormat As String = String.Empty
            ' Position and length are a 1-based column and a width: position 3 with length 9
            ' takes columns 3 to 11. Mid returns "" when the row is shorter than the position.
            If GetDBTextLength(child, sFormat, iLength, iPosition) AndAlso iLength > 0 Then
               ' sLine is ByRef, so the cleaned text also replaces the caller's row string.
               sLine = CleanXmlText(sLine)
               child.SetValue(Mid(sLine, iPosition, iLength))
            End If
         Next
         Return 0
      Catch
         Throw
      End Try
   End Function


   Private Function CleanXmlText(ByVal sText As String) As String
      Try
         Dim sb As StringBuilder
         Dim settings As XmlReaderSettings
         Dim context As New XmlParserContext(Nothing, Nothing, Nothing, XmlSpace.Preserve)
         settings = New XmlReaderSettings()
         settings.ConformanceLevel = ConformanceLevel.Fragment
         ' Only the first node is read. If that read succeeds, the text comes back unchanged.
         Dim reader As XmlReader = XmlReader.Create(New StringReader(sText), settings, context)
         Try
            reader.Read()
         Catch ex As Exception
            sb = New StringBuilder()
            For Each ch As Char In sText.ToCharArray()
               Select Case Asc(ch)
                  ' Control characters 0-8, 11, 12 and 14-31 become spaces, while tab, LF and
                  ' CR are kept.
                  Case 0 To 8, 11, 12, 14 To 31
                     sb.Append(" "c)
                  Case Else
                     sb.Append(ch)
               End Select
            Next
            sText = sb.ToString()
         End Try
      Catch ex As Exception
         _Log.Warn(ex)
      End Try
      Return sText
   End Function


   Private Sub HandleObjectFunctions(ByRef elem As XElement)
      Try
         Dim idx As Integer
         Dim functions As ITextBuffer
         Dim sFunction As String
         Dim OZObject As XElement = Me.Structure.Catalog.GetObject(elem.Name.ToString)
         functions = New DelimitedList()
         functions.Label(GetAttribute(OZObject, "function"))
         For idx = 1 To functions.Count()
            sFunction = functions.GetItem(idx)
            If sFunction = "mask" Then
               ReadOZMask(elem)
            ElseIf sFunction = "structure" Then
               ApplyOZMask(elem)
            Else
               If Debugger.IsAttached Then
                  Debugger.Break()
               End If
               _notification.Error(4007, ":?E Unbekannte Objektfunktion", _plugin.Core.XML.AttributeValue(elem, "ID"))
            End If
         Next
      Catch
         Throw
      End Try
   End Sub


   ''' <summary>
   ''' Turns the OZ mask into level widths. Each digit 1 to 4 adds one character to that level,
   ''' and the first other character ends the scan. For "112233" the widths are 2, 2 and 2.
   ''' Temp_Index is the digit of the last character read, not the highest one.
   ''' </summary>
   Private Sub ReadOZMask(ByRef elem As XElement)
      Try
         Dim idx As Integer
         Dim ch As String
         Temp_OZMask = CType(_core.XML.ChildNodeByName(elem, "OZMaske"), String)
         Temp_OZMaskType = _core.XML.NodeText(_core.XML.ChildNodeByName(elem, "OZMaskenTyp"), String.Empty, "keine")
         ' Widths left from an earlier mask must not add to the new ones.
         For idx = LBound(Temp_BevoIndex) To UBound(Temp_BevoIndex)
            Temp_BevoIndex(idx) = 0
         Next
         For idx = 1 To Len(Temp_OZMask)
            ch = Mid(Temp_OZMask, idx, 1)
            If ch = "1" Then
               Temp_BevoIndex(1) += 1
               Temp_Index = 1
            ElseIf ch = "2" Then
               Temp_BevoIndex(2) += 1
               Temp_Index = 2
            ElseIf ch = "3" Then
               Temp_BevoIndex(3) += 1
               Temp_Index = 3
            ElseIf ch = "4" Then
               Temp_BevoIndex(4) += 1
               Temp_Index = 4
            Else
               Exit For
            End If
         Next
      Catch
         Throw
      End Try
   End Sub


   ''' <summary>
   ''' Regroups a Position under Bereich nodes according to its OZ. It acts only when the mask
   ''' type is "automatisch", a mask was read, and elem is the first child of a Position, so it
   ''' runs at most once per Position.
   ''' </summary>
   Private Sub ApplyOZMask(ByRef elem As XElement)
      Dim i As Integer
      Dim idx As Integer
      Dim newNode As XElement
      Dim parentNode As XElement
      Dim posNode As XElement
      Try
         If Temp_OZMaskType <> "automatisch" Then
            Return
         End If
         If Temp_OZMask = String.Empty Then
            Return
         End If
         If elem.Parent.Name.ToString <> "Position" Then
            Return
         End If
         If elem.Parent.Elements().FirstOrDefault() IsNot elem Then
            Return
         End If
         posNode = elem.Parent
         Dim levels As Integer
         Dim sOZ As String = _core.XML.NodeText(_core.XML.ChildNodeByName(elem, "OZ"), String.Empty, "keine")
         ' The first level whose OZ part differs from the previous Position's OZ decides where
         ' the new branch starts. Later levels are not compared.
         For idx = 1 To Temp_Index
            If GetOZPart(sOZ, idx) <> GetOZPart(Temp_lastBevoWord, idx) Then
               parentNode = posNode.Parent
               levels = GetCategoryDepth(posNode)
               ' Climbs levels - idx + 1 Bereich ancestors. Meeting any other element ends the
               ' method without storing this OZ as the previous one.
               For i = levels To idx Step -1
                  If parentNode.Name.ToString = "Bereich" Then
                     parentNode = parentNode.Parent
                  Else
                     Return
                  End If
               Next
               newNode = parentNode
               ' Adds CountOZLevels(sOZ) - idx + 1 new Bereich nodes. When that number is not
               ' positive, the Position goes straight under the node the climb reached.
               For i = idx To CountOZLevels(sOZ)
                  newNode = MyBase.Structure.Catalog.GetTemplateObject("Bereich")
                  newNode.SetAttributeValue("ID", MyBase.Structure.NextID)
                  parentNode.Add(newNode)
                  parentNode = newNode
               Next
               ' The Position is detached first. Adding a node that still has a parent would
               ' insert a clone and leave the original in place.
               posNode.Remove()
               newNode.Add(posNode)
               ' Every Position below the new branch gets a fresh ID after the move.
               For Each posNode In newNode.Descendants("Position")
                  posNode.SetAttributeValue("ID", MyBase.Structure.NextID)
               Next
               Exit For
            End If
         Next
         ' Stored even when no level changed, so the next Position is compared with this one.
         Temp_lastBevoWord = sOZ
      Catch
         Throw
      End Try
   End Sub


   ''' <summary>
   ''' Counts only Bereich ancestors between the Position and LV. Other element names in between
   ''' are passed over.
   ''' </summary>
   Private Function GetCategoryDepth(ByVal posNode As XElement) As Integer
      Dim depth As Integer
      Try
         depth = 0
         Dim node As XElement = posNode.Parent
         Do
            If node Is Nothing Then
               Exit Do
            End If
            If node.Name.ToString = "LV" Then
               Exit Do
            End If
            If node.Name.ToString = "Bereich" Then
               depth += 1
            End If
            node = node.Parent
         Loop
      Catch
         depth = -1
         Throw
      End Try
      Return depth
   End Function


   ''' <summary>
   ''' Counts the levels up to Temp_Index whose part is not blank. With widths 2, 2, 2, the OZ "
   ''' 0203" gives 2.
   ''' </summary>
   Private Function CountOZLevels(ByRef sOZ As String) As Integer
      Dim count As Integer
      Try
         count = 0
         For idx As Integer = 1 To Temp_Index
            If LTrim(GetOZPart(sOZ, idx)) <> String.Empty Then
               count += 1
            End If
         Next
      Catch
         Throw
      End Try
      Return count
   End Function


   ''' <summary>
   ''' Level n starts after the widths of levels 1 to n-1. With widths 2, 2, 2 and OZ "010203",
   ''' level 2 starts at 3 and returns "02". Without a mask every part is "", so no level ever
   ''' differs.
   ''' </summary>
   Private Function GetOZPart(ByRef sOZ As String, ByVal level As Integer) As String
      Try
         If Temp_OZMask IsNot String.Empty Then
            Dim start As Integer = 1
            For idx As Integer = 1 To level - 1
               start += Temp_BevoIndex(idx)
            Next
            Return Mid(sOZ, start, Temp_BevoIndex(level))
         End If
         Return String.Empty
      Catch
         Throw
      End Try
   End Function


   ''' <summary>
   ''' True for an element with no content or with a single text node. &lt;OZ/&gt; and
   ''' &lt;OZ&gt;01&lt;/OZ&gt; are leaves; &lt;A&gt;&lt;B/&gt;&lt;/A&gt; is not.
   ''' </summary>
   Public Function IsLastLevelNode(Node As XElement) As Boolean
      Try
         Select Case Node.DescendantNodes.Count
            Case 0
               Return True
            Case 1
               Return Node.DescendantNodes()(0).NodeType = XmlNodeType.Text
            Case Else
               Return False
         End Select
      Catch
         Throw
      End Try
   End Function

   Public Sub SetNodeText(Node As XElement, sText As String)
      Try
         If Node Is Nothing Then
            Return
         End If
         Node.SetValue(sText)
      Catch
         ' For this error code, characters outside 10, 13, 21, 32-126 and 128-255 become "(" at
         ' the same length, and the write is tried once more. Other errors and a second failure
         ' propagate.
         If Err.Number = &H80004005 Then
            For lngCnt = 1 To Len(sText)
               Select Case Asc(Mid(sText, lngCnt, 1))
                  Case 10, 13, 21
                  Case 32 To 126
                  Case 128 To 255
                  Case Else
                     Mid(sText, lngCnt, 1) = "("
               End Select
            Next lngCnt
            Node.SetValue(sText)
         Else
            Throw
         End If
      End Try
   End Sub

   Public Sub SetChildNodeText(oNode As XElement, sChildNodeName As String, sText As String, Optional bOverwrite As Boolean = True)
      Dim oChildNode As XElement = Nothing
      Try
         If oChildNode Is Nothing Then
            Return
         End If
         If bOverwrite Then
            oChildNode.SetValue(sText)
         Else
            If oChildNode.Value.ToString Is String.Empty Then
               oChildNode.SetValue(sText)
            End If
         End If
      Catch
         If Err.Number = &H80004005 Then
            For lngCnt = 1 To Len(sText)
               Select Case Asc(Mid(sText, lngCnt, 1))
                  Case 10, 13, 21
                  Case 32 To 126
                  Case 128 To 255
                  Case Else
                     Mid(sText, lngCnt, 1) = "("
               End Select
            Next lngCnt
            If Not oChildNode Is Nothing Then
               oChildNode.SetValue(sText)
            End If
         Else
            Throw
         End If
      End Try
   End Sub

   Public Overrides Function CreateViewer(ByRef SecurityToken As String) As String
      Try

         Return String.Empty

      Catch
         Throw
      End Try

   End Function

   Public Overrides Function DoTest(ByRef SecurityToken As String) As Boolean
      Try
         Return True


      Catch
         Throw
      End Try
   End Function

   Public Overrides Function MakeGeneric(ByRef SecurityToken As String) As IImportObject.MakeGenericResults
      Try
         Return IImportObject.MakeGenericResults.Undefined

      Catch
         Throw
      End Try
   End Function

   Public Overrides Function MakeTML(ByRef SecurityToken As String) As IImportObject.MakeTMLResults
      Try
         If Not Buffer.Loaded Then
            Return SetMakeTMLState(IImportObject.MakeTMLResults.BadInput)
         End If

         Dim sw As Stopwatch = Stopwatch.StartNew

         Dim tmlCreator As New TmlImporter(_factory, Me, Me.Structure)

         SetMakeTMLState(tmlCreator.RunTmlImport())

         Me._TMLStructure = tmlCreator.GetDocument()

         ' The licence is checked after the TML was built. SecurityToken is ByRef and may be
         ' replaced or cleared here. On failure, MakeDemoTML runs with the three progress
         ' callbacks.
         If Not OpenGAEBService(SecurityToken, Me.g_blid) Then
            MakeDemoTML(AddressOf Temp_Import_Notice_Progress_Begin, AddressOf Temp_Import_Notice_Progress_Processing, AddressOf Temp_Import_Notice_Progress_End)
         End If

         sw.Stop()
         _Log.DebugFormat("{0} imported in {1} Milliseconds", _Import.ImportObject.Buffer.FileName, sw.ElapsedMilliseconds.ToString)

         Return MyBase.MakeTMLState

      Catch ex As Exception
         _Log.Error(ex)
         Return SetMakeTMLState(IImportObject.MakeTMLResults.TemplateFailed)
      End Try
   End Function

   '
   ' Initializes the Progress on plugin
   Private Sub Temp_Import_Notice_Progress_Begin(it As Integer)
      _plugin.StartProgress(_plugin, it, 1, INotifier.CancelBy.Object, String.Empty, True, True, String.Empty)
   End Sub

   '
   ' Increments the Progress on plugin
   Private Sub Temp_Import_Notice_Progress_Processing()
      Dim canceled As Boolean = False
      _plugin.SuccProgress(_plugin, canceled)
   End Sub

   '
   ' Removing the import progress at plugin
   Private Sub Temp_Import_Notice_Progress_End()
      _plugin.ClearProgress(_plugin)
   End Sub

   Public Shared Sub SortArray()
      Dim teststring = New String() _
         {"Unserem", "Dem", "jeder", "ein", "Vater", "die"}

      System.Console.WriteLine()

      For Each el As String In teststring
         System.Console.WriteLine(el)
      Next

      System.Console.WriteLine(vbCrLf & "Array Sort" & vbCrLf)

      ' BinarySearch needs the order produced by Array.Sort with the same default comparer.
      Array.Sort(teststring)

      System.Console.WriteLine()

      For Each el As String In teststring
         System.Console.WriteLine(el)
      Next

      System.Console.WriteLine(vbCrLf & "Array Search" & vbCrLf)

      Dim searchdog = Array.BinarySearch(teststring, "unverschämten")

      Table_BinarySerch(Of String)(teststring, searchdog)

      System.Console.WriteLine(vbCrLf & "Array Search (vorhanden)" & vbCrLf)

      searchdog = Array.BinarySearch(teststring, "jeder")

      Table_BinarySerch(Of String)(teststring, searchdog)

   End Sub


   Private Shared Sub Table_BinarySerch(Of T)(arr As T(), index As Integer)

      ' When nothing is found, BinarySearch returns the complement of the insertion point. Not
      ' restores it, for example -3 becomes 2, and the neighbours at 1 and 2 are printed.
      If index < 0 Then
         index = Not index
         System.Console.Write("Teilarray's hinter: ")

         If index = 0 Then
            System.Console.Write("Nichts")
         Else
            System.Console.Write("{0} ,", arr(index - 1))
         End If

         If index = arr.Length Then
            System.Console.WriteLine(" und davor alles")
         Else
            System.Console.WriteLine(" und davor : {0}", arr(index))
         End If
      Else
         Console.WriteLine("{0} Ist im Array enthalten", index)
      End If
   End Sub

   ' Attribut eines Elementes
   Friend Structure AttributeEntry
      Friend Name As String
      Friend Value As String
   End Structure

   ' Element mit seinen Attributen
   Friend Structure ElementTemplate
      Friend ElementName As String
      Friend Attributes() As AttributeEntry
   End Structure

   ' Diese Struktur beinhaltet den GAEB-Standard-Zuschnitt von "Feldformaten"
   Friend Structure FormatField
      Friend FieldName As String
      ''' <summary>
      ''' 1-based column of the field within the row.
      ''' </summary>
      Friend FieldPosition As Int32
      Friend FormatString As String
      ''' <summary>
      ''' Width derived from FormatString by GetG90FormatLength.
      ''' </summary>
      Friend FieldLength As Int32
   End Structure

   ' Diese Struktur legt die Formatvorgaben eines Objektes fest
   Friend Structure ObjectLayout
      Friend ObjectName As String
      Friend FormatFields() As FormatField
   End Structure

End Class
