' Turns an import file into a result XDocument in stages. It first counts elements in the shared
' document structure to size a progress bar, reads the file through a security object and rewrites
' one namespace declaration in the raw text. It then runs an XSLT transformation whose progress
' events advance the bar and collect cancel requests, and passes the transformed document to
' GaebXmlTransformer. MakeTml must run before GetResultDocument returns anything but Nothing, and
' failure or cancellation leaves the result Nothing. _DefaultNS is set while the convert settings
' are created, and both the namespace rewrite and the transformer depend on it.
Imports System.IO
Imports log4net
Imports UIControls.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports Security.Contracts
Imports ObjectFactory.Contracts

Friend NotInheritable Class GaebTmlImporter
  Private _ObjectFactory As IObjectFactory
  Private _Plugin As IPlugin
  Private _ImportObject As IImportObject
  Private _Import As IImport
  Private _ProgressTrigger As IProgressTrigger
  Private _Common As ICommon
  Private _CommonDocStructure As IDocumentStructure
  Private _Log As ILog = LogManager.GetLogger(GetType(GaebTmlImporter))
  ''' <summary>
  ''' Holds the XSLT output first and then the transformer's output; it is reset to Nothing on every
  ''' error or cancel path.
  ''' </summary>
  Private _TMLResult As XDocument = Nothing
  ''' <summary>
  ''' Stays Nothing until _ConvertSettingsGenerate runs, so MakeTml calls that method before
  ''' DeleteSpaceInNameSpaceFromImpottXML reads this field.
  ''' </summary>
  Private _DefaultNS As XNamespace = Nothing
  Private _LogBuch As INotifications
  Private _CoreObj As ICore
  ''' <summary>
  ''' Counts the progress events received during the XSLT run; MakeTml logs it afterwards.
  ''' </summary>
  Private _Step As Long = 0
  ''' <summary>
  ''' Once set, this flag stays set for the rest of the run because ReceivePNotifire ORs new cancel
  ''' flags into it.
  ''' </summary>
  Private _cancelRequested As Boolean
  Private _ConvertSettings As IConvertSettings = Nothing

  Public Sub New(ByVal objectFactory As IObjectFactory,
                 ByVal importObject As IImportObject,
                 ByVal doc As IDocumentStructure)
    ' _Plugin is the resolved IImport object cast to IPlugin, so that object must implement both
    ' interfaces or the cast fails and the constructor throws.
    Try
      Me._ObjectFactory = objectFactory
      Me._ImportObject = importObject
      Me._CommonDocStructure = doc
      Me._Common = Me._ObjectFactory.Resolve(Of ICommon)(StringTable.GetString(-1602949601), New Object() {})
      Me._ProgressTrigger = _ObjectFactory.Resolve(Of IProgressTrigger)(StringTable.GetString(-1602952711), New Object() {})
      Me._Import = _ObjectFactory.Resolve(Of IImport)(StringTable.GetString(-1602951117), New Object() {objectFactory})
      _LogBuch = Me._Import.ImportObject.ImportProtocols(IImportObject.ProtocolKeys.Transformation2TML)
      Me._Plugin = CType(Me._Import, IPlugin)
      Me._CoreObj = Me._ObjectFactory.Resolve(Of ICore)(StringTable.GetString(-1602951150), New Object() {})
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Public Function GetResultDocument() As XDocument
    Return Me._TMLResult
  End Function

  ''' <summary>
  ''' Returns OK on success, Abgebrochen when the user cancels, and Fehler when the transformer
  ''' returns Nothing or any exception occurs; exceptions are logged and never passed to the caller.
  ''' </summary>
  Public Function MakeTml(ByVal importFileName As String) As IImportObject.MakeTMLResults
    Try
      Dim msg As String = DirectCast(Me._Plugin, INotifier).MsgText(StringTable.GetString(-1602952749),
                                             StringTable.GetString(-1602952781))
      Dim strKeepBy As String = DirectCast(Me._Plugin, INotifier).MsgText(StringTable.GetString(-1602949637),
                                                   StringTable.GetString(-1602949682))
      Dim isCanceled As Boolean = False
      Dim maxSteps As Integer = 0
      Dim showEveryStepFromSteps As Integer

      Dim xmllist As Long = _CoreObj.XML.CountByName(Me._CommonDocStructure.Doc,
                        StringTable.GetString(-1602952855),
                        StringTable.GetString(-1602952860),
                        StringTable.GetString(-1602952847),
                        StringTable.GetString(-1602952893),
                        StringTable.GetString(-1602952867),
                        StringTable.GetString(-1602952916),
                        StringTable.GetString(-1602952900))

      Dim pos As Long = _CoreObj.XML.CountChildrenOf(Me._CommonDocStructure.Doc,
                                            StringTable.GetString(-1602952916),
                                            StringTable.GetString(-1602952947))

      ' Each counted node is weighted three. For example, 400 children plus 100 named elements
      ' give 1500 steps.
      Dim summe As Long = (pos + xmllist) * 3

      'maxSteps groesser als Int32 ??
      If summe > Int32.MaxValue Then
        maxSteps = Int32.MaxValue
      Else
        maxSteps = CInt(summe)
      End If

      _Log.DebugFormat(StringTable.GetString(-1602952941), maxSteps.ToString())
      showEveryStepFromSteps = 5
      ' With 1500 steps every step is shown; with 200 steps the value stays 5.
      If maxSteps > 1000 Then showEveryStepFromSteps = 1

      Me._Plugin.StartProgress(Me._Plugin, maxSteps, showEveryStepFromSteps, INotifier.CancelBy.user_press_cancel, msg, True, True, strKeepBy)

      _ConvertSettingsGenerate()

      Dim securityObj As ISecurity = Me._ObjectFactory.Resolve(Of ISecurity)(StringTable.GetString(-1602950528), New Object() {})

      Dim ImportDataStr As String = Me._Common.Secured.ReadFile(securityObj, importFileName)
      'In der Datei die Namespaces heraufzaehlen. 

      DeleteSpaceInNameSpaceFromImpottXML(ImportDataStr)

      'Eventhandler für ProgressKnopf
      Me._Step = 0
      ' The flag is reset before the handler is attached, so a cancel from an earlier run cannot
      ' abort this one.
      Me._cancelRequested = False
      Dim xsltTrans As ICommon.IStylesheet = Me._Common.Stylesheet
      AddHandler xsltTrans.ReportProgress, AddressOf ReceivePNotifire

      'load stylesheet for GAEBXML to Html2RichText
      Me._TMLResult = xsltTrans.TransformXDocument(Me._CommonDocStructure.Doc, ImportDataStr)
      ' The handler is detached straight away because the Stylesheet object belongs to _Common and
      ' could otherwise keep calling this instance.
      RemoveHandler xsltTrans.ReportProgress, AddressOf ReceivePNotifire
      ' The cancel request is only checked here, after the transformation has finished; this code
      ' does not stop the transformation midway.
      If Me._cancelRequested Then
        Me._TMLResult = Nothing
        Return IImportObject.MakeTMLResults.Abgebrochen
      End If

      _Log.DebugFormat(StringTable.GetString(-1602952966), Me._Step)
      Dim sw As New System.Diagnostics.Stopwatch
      sw.Start()

      Dim convert As New GaebXmlTransformer(Me._ObjectFactory, Me._TMLResult, Me._DefaultNS)
      ' isCanceled is not assigned anywhere else in this method, so the check below can only see
      ' True if Transform writes it back.
      Dim tmlObj As ITMLOutput = convert.Transform(isCanceled)

      ' The Nothing check runs before the cancel check, so a Nothing result counts as Fehler even
      ' when a cancel was requested.
      If tmlObj Is Nothing Then
        _Log.Debug(StringTable.GetString(-1602952993))
        Me._TMLResult = Nothing
        Return IImportObject.MakeTMLResults.Fehler
      End If
      If isCanceled Then
        Me._TMLResult = Nothing
        Return IImportObject.MakeTMLResults.Abgebrochen
      End If
      Me._TMLResult = tmlObj.ToXDocument()

      ' Settings are deleted only on the success path; the cancel, error and exception returns
      ' skip this cleanup.
      DeleteConvertSetteing()
      ' The header uses the same string-table key for both text arguments and takes its file name
      ' from the import buffer, not from importFileName.
      Me._LogBuch.Haeder = Me._Plugin.MsgText(StringTable.GetString(-1602953035),
                               StringTable.GetString(-1602953035),
                               New FileInfo(Me._Import.ImportObject.Buffer.FileName).Name)

      Return IImportObject.MakeTMLResults.OK

    Catch ex As Exception
      _Log.Warn(ex)
      Me._TMLResult = Nothing
      Return IImportObject.MakeTMLResults.Fehler
    Finally
      'cancel and close the progress-bar
      Me._Plugin.ClearProgress(Me._Plugin)
    End Try
  End Function

  'Event empfängt die Meldung aus der Transformationsklasse
  Private Sub ReceivePNotifire(ByVal sender As Object, ByVal e As System.EventArgs)
    ' cancel starts as False for each event, so only SuccProgress can make it True.
    Dim cancel As Boolean
    Try
      Me._Plugin.SuccProgress(Me._Plugin, cancel)
      Me._cancelRequested = Me._cancelRequested Or cancel
      Me._Step += 1
    Catch exec As Exception
      ' Errors are logged and swallowed so that a progress-bar failure never reaches the
      ' transformation that raised the event.
      _Log.DebugFormat(StringTable.GetString(-1602953108), exec.Message)
    End Try
  End Sub

  Private Sub _ConvertSettingsGenerate()
    Try
      Me._ConvertSettings = New ConvertSettingsGaebXML(Me._CommonDocStructure)
      Me._ConvertSettings.SetSettings()
      Try
        ' If the root has no child nodes, or its first node is not an element, the inner Catch
        ' sets a string-table fallback namespace and logs a warning.
        Me._DefaultNS = CType(Me._CommonDocStructure.Doc.Root.Nodes(0), XElement).Name.Namespace
      Catch
        Me._DefaultNS = StringTable.GetString(-1602953153)
        _Log.Warn(StringTable.GetString(-1602952213))
      End Try
    Catch ex As Exception
      ' If creating the settings fails, _ConvertSettings can stay Nothing, and
      ' DeleteConvertSetteing later reports that as a warning.
      _Log.Warn(ex)
    End Try
  End Sub

  ''' <summary>
  ''' der Rootnode aus der Datei hat einen zeitraum im namespace. 
  ''' </summary>
  ''' <remarks>
  '''  xmlns:g83="http://www.gaeb.de/GAEB_DA_XML/DA83/3.3"
  '''  xmlns:g81="http://www.gaeb.de/GAEB_DA_XML/DA81/3.1"
  '''  xmlns:g90="http://www.gaeb.de/GAEB_DA_XML/DA90/3.2"
  '''  xmlns:g85="http://www.gaeb.de/GAEB_DA_XML/DA85/3.2"
  ''' Deshalb muss der zeitraum aus dem namespace entfernt werden.
  ''' </remarks>
  Private Sub DeleteSpaceInNameSpaceFromImpottXML(ByRef importDataStr As String)
    Dim strippedNamespace As String
    Try
      ' The raw text is rewritten only when the default namespace passes isGaebNameSpace;
      ' otherwise it is left unchanged.
      If isGaebNameSpace(Me._DefaultNS) Then
        strippedNamespace = getSpaceInNamespace()
        Dim ni As Integer
        ni = importDataStr.IndexOf(StringTable.GetString(-1602952239))
        If ni >= 0 Then
          ' se points three characters past the end marker, which is searched from ni. For
          ' example, with ni = 10 and the marker at 40, characters 10 to 42 are replaced and the
          ' text from 43 onward is kept. Because importDataStr is ByRef, the caller's string is
          ' replaced.
          Dim se As Integer = importDataStr.IndexOf(StringTable.GetString(-1602952311), ni) + 3
          importDataStr = importDataStr.Substring(0, ni) & StringTable.GetString(-1602952239) & strippedNamespace & StringTable.GetString(-1602952313) & importDataStr.Substring(se)
        End If
      End If

    Catch ex As Exception
      _Log.Warn(ex)
    End Try
  End Sub

  ''' <summary>
  ''' der Rootnode aus der Datei hat einen zeitraum im namespace. 
  ''' </summary>
  ''' <remarks>
  '''  xmlns:g83="http://www.gaeb.de/GAEB_DA_XML/DA83/3.3"
  '''  xmlns:g81="http://www.gaeb.de/GAEB_DA_XML/DA81/3.1"
  '''  xmlns:g90="http://www.gaeb.de/GAEB_DA_XML/DA90/3.2"
  '''  xmlns:g85="http://www.gaeb.de/GAEB_DA_XML/DA85/3.2"
  ''' Deshalb muss der zeitraum aus dem namespace entfernt werden.
  ''' </remarks>
  Private Function getSpaceInNamespace() As String
    Try
      ' Three string-table fragments are removed from the namespace name, and the remaining text
      ' becomes the replacement value.
      Return Me._DefaultNS.NamespaceName.Replace(StringTable.GetString(-1602952239), String.Empty).Replace(StringTable.GetString(-1602952311), String.Empty).Replace(StringTable.GetString(-1602952302), String.Empty)
    Catch ex As Exception
      _Log.Warn(ex)
    End Try
    ' Reached only when the Replace chain threw; the string-table fallback is returned instead.
    Return StringTable.GetString(-1602952342)
  End Function

  ''' <summary>
  ''' aus dem namespace im rootnode den default-namespace ermitteln. 
  ''' </summary>
  ''' <remarks>
  ''' a) xmlns:g83="http://www.gaeb.de/GAEB_DA_XML/DA83/3.3"
  ''' b) xmlns="http://www.gaeb.de/GAEB_DA_XML/DA83/3.3"
  ''' c) The life cycle of an XML namespace begins with the start tag in which it is declared and ends with the corresponding end tag.
  ''' </remarks>
  Private Function isGaebNameSpace(ByVal ns As XNamespace) As Boolean
    Try
      ' The namespace URI is split on slashes, and vgl is the index of the last segment. For
      ' "a/b/c", vgl is 2, so "c" is compared and "b" is checked; names with fewer than three
      ' segments return False.
      Dim namespaceliste() As String = ns.NamespaceName.Split("/"c)
      Dim vgl As Integer = namespaceliste.GetUpperBound(0)
      If vgl > 1 Then
        ' The last segment is compared with the same string-table entry that serves as the end
        ' marker in DeleteSpaceInNameSpaceFromImpottXML.
        Return namespaceliste(vgl) = StringTable.GetString(-1602952311) AndAlso
          namespaceliste(vgl - 1).ToUpper.Contains(StringTable.GetString(-1602952349))
      End If
      Return False

    Catch ex As Exception
      _Log.Warn(ex)
    End Try
    Return False
  End Function


  Private Sub DeleteConvertSetteing()
    Try
      If Me._ConvertSettings Is Nothing Then Throw New ArgumentOutOfRangeException(StringTable.GetString(-1602952328),
                                                                              StringTable.GetString(-1602952381))
      Me._ConvertSettings.DeleteSettings()
    Catch ex As Exception
      _Log.Warn(ex)
    End Try
    ' A separate Try lets the result cleanup run even when deleting the settings failed.
    Try
      ' Selects elements whose given attribute equals the given value and that have no child
      ' nodes; Extensions.Remove copies the sequence before removing, so the query is not changed
      ' while it is iterated.
      Dim iEnum As IEnumerable(Of XElement) = Me._TMLResult.Descendants.Where(Function(bv) (CStr(bv.Attribute(
                                                               StringTable.GetString(-1602952472))) = StringTable.GetString(-1602952473)) _
                                                                  And (bv.Nodes.Count() = 0))
      iEnum.Remove()
    Catch ex As Exception
      _Log.Warn(ex)
    End Try
  End Sub

End Class
