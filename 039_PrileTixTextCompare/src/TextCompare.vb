' This plug-in sets up a text comparison and its user interface within a host application. The
' constructor creates a session identity, the description and empty collections, and it loads the
' mappings from the plug-in's own XML config file. Initialize checks that config file and prepares
' a temp folder, and it creates a ribbon tab when a UI is wanted. AfterInit then runs
' InitializeComponents, which resolves the compare and import services and builds the settings. It
' also derives the license state, picks a template, copies resources, builds replacement maps and,
' in UI mode, the ribbon group, nav bar panel and protocol view. The calls must run in this order:
' constructor, Initialize, AfterInit.
Imports System.IO
Imports System.Xml

Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.TextCompare.Controls
Imports UIControls.Contracts
Imports NavigationList.Contracts
Imports IWorkSpace = PrileTix.TextCompare.Contracts.IWorkSpace
Imports IProtocol = PrileTix.TextCompare.Contracts.IProtocol
Imports ISettings = PrileTix.Compare.Contracts.ISettings

Partial Public Class TextCompare
  Inherits PluginBase
  Implements ITextCompare

#Region "Members"

  'Interface
  Private _navBar As ctrlNavBar

  'Systemdaten
  Private _configFile As System.IO.FileInfo
  ''' <summary>
  ''' Created once in the constructor and never reassigned, so every question and answer passed to
  ''' the security calls uses the same session guid.
  ''' </summary>
  Private SessionId As System.Guid
  ''' <summary>
  ''' The "N" form of SessionId, which is 32 hex digits without hyphens. It is passed as the key
  ''' next to SessionId in both license calls.
  ''' </summary>
  Private SessionKey As String
  Private _sessionId As System.Guid

  Private _viewControl As ctrlView1
  Private _generalsControl As ctrlGenerals
  Private _templatesControl As ctrlTemplates

  ''' <summary>
  ''' Resolved through the service locator in InitializeComponents and cast to the compare contract.
  ''' </summary>
  Private _compareService As PrileTix.Compare.Contracts.ICompare
  Private _helpDirectory As DirectoryInfo
  ''' <summary>
  ''' The folder TextCompare under the user's temp path. Initialize creates it.
  ''' </summary>
  Private _baseDirectory As DirectoryInfo
  ''' <summary>
  ''' Rebuilt by CreateDefaultReplacements as a new dictionary of seven fixed pairs.
  ''' </summary>
  Private _leftValues As IDictionary(Of String, String)
  ''' <summary>
  ''' Maps each replacement spelling to its unit. BuildUnitReplacementMap fills it from the
  ''' settings' unit replacements.
  ''' </summary>
  Private _rightValues As IDictionary(Of String, String)
  Private _isDirty As Boolean
  ''' <summary>
  ''' Created in the constructor, so it exists before any setup step.
  ''' </summary>
  Private _diffEngine As DiffMethods.diff_match_patch
  Private _diffs As IList(Of DiffMethods.Diff)
  Private _comparedPositions As IList(Of IComparedPos)
  ''' <summary>
  ''' Exists only when Initialize ran with initUI. InitializeComponents passes it to the ribbon
  ''' group.
  ''' </summary>
  Private _ribbonTab As UIControl
  ''' <summary>
  ''' Created in InitializeComponents in UI mode only, so outside UI mode it stays Nothing.
  ''' </summary>
  Private _rgTextCompare As IRgTextCompare
  Private _entries As IList(Of String)
  ''' <summary>
  ''' Registered in UIControls under its own Name once it has been added to the nav bar.
  ''' </summary>
  Private _navBarPanel As UIControl
  Private _protocol As IProtocol
  ''' <summary>
  ''' Built in UI mode by CreateProtocolView. ResultSelectionChanged does nothing while it is
  ''' Nothing.
  ''' </summary>
  Private _protocolView As PrileTix.TextCompare.Contracts.IProtocolView
  Private _notifications As UIControls.Contracts.INotifications
  Private _importer As IImport
  Private _lastUpdated As DateTime

#End Region

  Private Sub ReportStatus(ByVal MethodName As String)

  End Sub

  Public Sub LogDebug(ByVal Text As String) Implements ITextCompare.LogDebug

  End Sub

#Region "Overrides"

  ''' <summary>
  ''' The form in which the plug-in controller creates the plug-in (factory, notifier). Sets what
  ''' nothing else sets and, as the compare plug-in does, loads the mappings of the plug-in's own
  ''' config file beside its assembly.
  ''' </summary>
  Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal notifier As INotifier)
    ' The base constructor runs first because Location, AssemblyName and Name, which are read
    ' below, come from the base class.
    MyBase.New(factory, notifier)
    Try
      Me.Log = log4net.LogManager.GetLogger(GetType(TextCompare))
      ' The config file sits next to the assembly and is named after it. For an assembly named A
      ' in folder F, the path is F\A.xml. Initialize loads this path later.
      Me._configFile = New FileInfo(Path.Combine(Me.Location.FullName, Me.AssemblyName & ".xml"))
      Me.SessionId = Guid.NewGuid()
      Me.SessionKey = Me.SessionId.ToString("N")
      ' The description the plug-in's config.gplugin gives it (the mapping's tag).
      If factory.Mappings.ContainsKey(Me.Name.ToLower) AndAlso TypeOf factory.Mappings(Me.Name.ToLower).Tag Is IMappingExtensions Then
        ' Mappings are keyed by the lower-case plug-in name. The tag's Description is used only
        ' when the tag implements IMappingExtensions; otherwise the plug-in name is used.
        ' InitializeComponents later appends a suffix to the tag's Description, but this string
        ' was copied here first, so Description keeps the earlier text.
        Me._description = CType(factory.Mappings(Me.Name.ToLower).Tag, IMappingExtensions).Description
      Else
        Me._description = Me.Name
      End If
      ' The lists and dictionaries are created here, so the accessors and ClearFileList find them
      ' non-Nothing even before Initialize or AfterInit has run.
      Me._entries = New List(Of String)
      Me._fileList = New List(Of FileListItem)
      Me._workSpaces = New Dictionary(Of String, IWorkSpace)
      Me._compareUnits = New Dictionary(Of String, ICompareUnit)
      Me._diffEngine = New DiffMethods.diff_match_patch()
      ' The factory is handed to the service locator before any ResolveWithLog call in
      ' InitializeComponents needs it.
      ServiceLocator.SetFactory(factory)
      ' Adds the mappings from the plug-in's own config file to the factory's mappings.
      factory.LoadMappings(Me._configFile)
    Catch
      ' Rethrows unchanged, so a failure leaves the plug-in unconstructed.
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Initialisierung vor dem Anmelden des Plugin
  ''' </summary>
  Public Overrides Sub Initialize(initUI As Boolean)

    Try

      ' Stored for InitializeComponents, which reads it later, when AfterInit runs.
      Me._InitUI = initUI

      Dim xDoc As New XmlDocument
      ' Load throws when the file is missing or is not well-formed XML, so Initialize fails before
      ' any folder or UI work is done.
      xDoc.Load(Me._configFile.FullName)

      ' With a temp path of T, the folder is T\TextCompare. It is created only when it does not
      ' exist yet.
      Me._baseDirectory = New DirectoryInfo(Path.Combine( _
                                         Path.GetTempPath(), _
                                         "TextCompare"))
      If Not _baseDirectory.Exists Then _
        _baseDirectory.Create()

      If initUI Then

        ' The caption is looked up through MsgText under "TextCompare", with "TextCompare" as the
        ' fallback. The tab is registered in UIControls by its name.
        Me._ribbonTab = Me.CreateRibbonTab(Me, Me.MsgText("TextCompare", "TextCompare"))
        UIControls.Add(Me._ribbonTab.Name, _ribbonTab)

      End If

    Catch

      Throw

    End Try

  End Sub

  ''' <summary>
  ''' Initialisierung nach Anmeldung der Plugins
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub AfterInit()

    ' Runs after all plug-ins are registered. InitializeComponents resolves services of other
    ' plug-ins, so it belongs here rather than in Initialize.
    Try

      InitializeComponents()

    Catch

      Throw

    End Try
  End Sub

#End Region

#Region "private Methods"

  ''' <summary>
  ''' Initialisiert alle global benötigten Objekte
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub InitializeComponents()

    Try

      If Factory.Mappings.ContainsKey(Name.ToLower) Then

        Dim currMapping As ObjectFactory.Contracts.IFactoryMapping = Factory.Mappings(Name.ToLower)
        If currMapping IsNot Nothing Then
          Dim ext As PrileTix.Contracts.IMappingExtensions = currMapping.Tag
          If ext IsNot Nothing Then
            ext.Description = ext.Description & ": GAEB Stage 1"
          End If
        End If
      End If

      Me._compareService = CType(ServiceLocator.ResolveWithLog(Of IPlugin)(Log, "PrileTix.TextCompare.Controls.DiffHelper.ICompare", _
                                                       New Object() {Me.Factory}), PrileTix.Compare.Contracts.ICompare)

      Me._importer = ServiceLocator.ResolveWithLog(Of IImport)(Log, "PrileTix.Import.Import", _
                               New Object() {Me.Factory, Me.Notifier})


      'Settings und Templates erzeugen
      Me._settings = New PrileTix.TextCompare.Settings( _
        Me.Factory, Me, "Settings", Nothing)


      If Not Me._settings Is Nothing Then

        ' Notwendiger Teil für interne Standard-Einstellungen
        Me._activeSettings = Me._settings

        LoadLicense(Me._settings)

        SubscribeTemplateChanges(Me._settings)

        CType(Me._settings, ChangeTracker.Contracts.IChangeTracker).BeginEdit()

        Me._template = Me.EnsureTemplate(Me._settings, _
                                         Me._template)

        If Me.Settings.License = ISettings.enLicense.Demo Then

          Me.ResetTemplateDefaults(Me._template)

        End If

        Me._positionFieldWeight = Me.AverageFieldWeight(Me._settings.Templates.CurrentTemplate().PosFieldSettings)


        Me._helpDirectory = New DirectoryInfo(Me.Location.FullName & "Template")

        If Not Me._helpDirectory.Exists Then
        End If

        Dim BasePath As String = Core.Settings.PublicDocumentPath

        Dim PluginBase As New DirectoryInfo( _
          Path.Combine(BasePath, _
                 Me.Description, _
                 "Plugins"))

        Dim DemoToSource As New DirectoryInfo( _
          Path.Combine(Me.Location.FullName, _
                       "Resources", _
                       "Plugins"))

        CopyDirectory(DemoToSource, PluginBase)

        If String.IsNullOrEmpty(Me._settings.WorkDirectory) Then

          Me._settings.WorkDirectory = PluginBase.FullName

        End If


        Dim BinDirectory As New DirectoryInfo( _
           Path.Combine(BasePath, _
                  Me.Description, _
                  "bin"))

        Dim DemoBINSource As New DirectoryInfo( _
          Path.Combine(Me.Location.FullName, _
                       "Resources", _
                       "bin"))

        CopyDirectory(DemoBINSource, BinDirectory)


        Me._leftValues = Me.CreateDefaultReplacements(Me._leftValues)

        Me._rightValues = Me.BuildUnitReplacementMap(Me._rightValues, Me._settings)

        If Me._InitUI Then

          Log.Debug("INIT UI: " & Me._InitUI.ToString)

          Me.ShowRegion(Me, IPlugin.UIRegion.SideBar, False, True, -1)

          Me.ShowApplicationMenu = True
          Me.ShowShortCutBar = False

          Me._rgTextCompare = New rgTextCompare(Me.Factory, Me, Me._ribbonTab)

          If Not Me._rgTextCompare Is Nothing Then

            CType(Me._rgTextCompare.rBtnTrial, C1.Win.C1Ribbon.RibbonItem).Visible = False

            Me._rgTextCompare.EnableRibbonGroup(Me._rgTextCompare.rgSettings, False)

            Me._rgTextCompare.EnableRibbonGroup(Me._rgTextCompare.rgViewSetting, False)

            Me._rgTextCompare.EnableButtons(Me._rgTextCompare.rBtnCompare, False)
            Me._rgTextCompare.EnableButtons(Me._rgTextCompare.rBtnProtocol, False)
            Me._rgTextCompare.EnableButtons(Me._rgTextCompare.BtnStatistic, False)

            Me._rgTextCompare.ApplyCurrentSettings(Me._settings)
            Me._rgTextCompare.ApplyCurrentTemplate(Me._template)

            ApplyLicenseToRibbon(Me._settings, Me._template, _
                            Me._rgTextCompare)

            Me._rgTextCompare.MakeRGControlsEnabled(Me._template)

          End If

          Dim templateDir As New DirectoryInfo(IO.Path.Combine(Me.Location.FullName, _
                                                               "Resources", _
                                                               "bin"))


          Me._navBar = New ctrlNavBar


          Me._navBarPanel = MyBase.AddNavBarPanel(Me, _
                                                 Me.MsgText("TextCompare", "TextCompare"), _
                                                 Me._navBar, _
                                                 MyBase.GetImage(templateDir, _
                                                                 "TextCompare16.png"), _
                                                 MyBase.GetImage(templateDir, _
                                                                 "TextCompare24.png"))
          UIControls.Add(Me._navBarPanel.Name, Me._navBarPanel)

          Me._protocolView = CreateProtocolView(Me._protocolView, Me._settings)

        End If

      Else

        Me.Log.Warn("INIT_SETTINGS_FAILED")

      End If

      Me._IsInit = True

    Catch

      Throw

    End Try

  End Sub

  ''' <summary>
  ''' Returns Nothing for Nothing settings. When the settings hold at least one template, the result
  ''' is their current template. If there is no current template, a fallback name is chosen by
  ''' license, and GetTemplateByKey looks it up. When the settings hold no templates, the incoming
  ''' template is returned unchanged and a warning is logged.
  ''' </summary>
  Private Function EnsureTemplate(ByVal ComapreSettings As ISettings, _
                                  ByVal template As ITemplate) As ITemplate

    Try

      If ComapreSettings Is Nothing Then Return Nothing

      If Not ComapreSettings.Templates Is Nothing AndAlso _
         ComapreSettings.Templates.Count > 0 Then

        template = ComapreSettings.Templates.CurrentTemplate

        If template IsNot Nothing Then
          Me.Log.Debug("Aktuelle Vorlage: " & template.TemplateName & " initalisiert.")
        End If

        If template Is Nothing Then

          Dim CurrTemplateName As String = String.Empty

          ' Demo licenses fall back to "Vorlage"; Test and every other license fall back to
          ' "Literatur".
          If ComapreSettings.License = ISettings.enLicense.Demo Then
            CurrTemplateName = "Vorlage"
          ElseIf ComapreSettings.License = ISettings.enLicense.Test Then
            CurrTemplateName = "Literatur"
          Else
            CurrTemplateName = "Literatur"
          End If

          ' The template passed in here is Nothing, so the result stays Nothing when the name is
          ' not in KeyList.
          template = Me.GetTemplateByKey(ComapreSettings, template, CurrTemplateName)


        End If

      Else

        Me.Log.Warn("Keine Vorlagen für  " & ComapreSettings.Name)

      End If

      Return (template)

    Catch

      Throw

    End Try

  End Function

  ''' <summary>
  ''' Initialisiert die Protokollanzeige
  ''' </summary>
  ''' <remarks></remarks>
  Private Function CreateProtocolView(ByVal prot As PrileTix.TextCompare.Contracts.IProtocolView, _
                                      ByVal compareSettings As ISettings) As PrileTix.TextCompare.Contracts.IProtocolView

    Try

      ' The incoming prot is ignored; a new view is built from the settings' column info.
      prot = New ProtocolView(Me.Factory, compareSettings.ColumnInfo)
      ' The status icons and texts are set before the selection handler is attached.
      Me.SetProtocolStatusInfo(prot)

      ' Selecting a protocol line moves to its position. ResultSelectionChanged handles the
      ' opposite direction.
      AddHandler prot.View.AfterSelectedItemChanged, AddressOf Me.SelectMessagePosition

      Return prot

    Catch

      Throw

    End Try

  End Function

  ''' <summary>
  ''' Authentifizierung
  ''' </summary>
  ''' <param name="key">eindeutiger Key</param>
  Private Function CheckAnswer(ByVal key As String, _
                               ByVal questionId As Guid) As Boolean

    Dim key_decrypted As String = String.Empty

    Try

      ' A Nothing key counts as accepted without any decoding.
      If key Is Nothing Then Return True

      ' ReadAnswer decodes the key under this session's id and key and writes the plain text into
      ' key_decrypted. Its return value replaces key, and the final branch tests that value.
      key = Core.Security.ReadAnswer(Me.SessionId, Me.SessionKey, _
                                     questionId, key_decrypted, _
                                     key)

      ' "#ERR" marks a message for the user.
      If key_decrypted.Substring(0, 4) = "#ERR" Then

        Dim notif As UIControls.Contracts.INotifications = ServiceLocator.ResolveWithLog(Of UIControls.Contracts.INotifications)(Log, "UIControls.Notifications", _
          New Object() {Me.Description, "Licenser"})

        ' The text shown drops the last four characters. For "#ERRabcd1234" the warning is
        ' "#ERRabcd".
        notif.Warn(key_decrypted.Substring(0, key_decrypted.Length - 4), String.Empty)

        Return False

      ElseIf key_decrypted.Substring(0, 4) = "#NAK" Then

        ' Splits at the first "#NAK" into at most two parts. With more than one part, the full
        ' text goes to the debug log and only a code goes to the error log.
        Dim splitString As String() = key_decrypted.Split(New String() {"#NAK"}, 2, StringSplitOptions.None)

        If splitString.Count > 1 Then

          Me.Log.Debug(key_decrypted)

          Me.Log.Error("ERR_BINDING")

        Else

          Me.Log.Error(key_decrypted)

        End If

        Return False

      Else

        ' With no prefix, the answer is accepted exactly when the returned key is non-empty.
        If Not String.IsNullOrEmpty(key) Then

          Return True

        Else

          Me.Log.Error("ERR_BINDING_FAILED")

          Return False

        End If

      End If

    Catch

      ' Any exception, including a Substring call on decoded text shorter than four characters,
      ' makes the check fail.
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Asks the license store for the bindings matching a question built from this session, decodes
  ''' the answer and parses it into a Binding. Every failure path leaves through Exit Try with
  ''' binding still Nothing. In that case the settings' license fields keep the values they had
  ''' before.
  ''' </summary>
  Private Sub LoadLicense(ByVal compareSettings As ISettings)

    Dim binding As PrileTix.Contracts.Binding = Nothing

    Try

      Me.SessionId.ToString()
      Dim m As String = String.Empty
      Dim questionId As Guid = Nothing
      Dim key_decrypted As String = String.Empty

      ' The question carries the session id as text. ReadAnswer below uses the same SessionId,
      ' SessionKey and questionId, so it decodes under the same session values.
      Dim key As String = Core.Security.WriteQuestion(SessionId, Me.SessionKey, _
                                                      questionId, Me.SessionId.ToString(), _
                                                      String.Empty)

      ' An empty result means no binding exists; the method logs ERR_BINDING_FAILED and leaves.
      Dim bindingString As String = Core.License.GetBindings(key)

      If Not String.IsNullOrEmpty(bindingString) Then

        key_decrypted = Core.Security.ReadAnswer(Me.SessionId, Me.SessionKey, _
                                                questionId, m, _
                                                bindingString)
        If key_decrypted IsNot Nothing Then

          ' The prefixes are checked on m, the decoded text, not on the returned value.
          If m.Substring(0, 4) = "#ERR" Then

            Dim notif As UIControls.Contracts.INotifications = ServiceLocator.ResolveWithLog(Of UIControls.Contracts.INotifications)(Log, "UIControls.Notifications", _
             New Object() {Me.Description, "Licenser"})

            ' As in CheckAnswer, the last four characters are dropped from the text shown.
            notif.Warn(m.Substring(0, m.Length - 4), String.Empty)

            Exit Try

          ElseIf m.Substring(0, 4) = "#NAK" Then

            Dim splitString As String() = m.Split(New String() {"#NAK"}, 2, StringSplitOptions.None)

            If splitString.Count > 1 Then

              Me.Log.Debug(m)
              Me.Log.Error("ERR_BINDING")

              Exit Try

            Else

              Me.Log.Error(m)
              Exit Try

            End If

          Else

            Try

              ' A Binding is built only when no prefix matched. If parsing fails, the text is
              ' logged and binding stays Nothing.
              binding = New PrileTix.Contracts.Binding(m)

            Catch

              Me.Log.Error(m)

            End Try

            Exit Try

          End If

        Else

          Me.Log.Error(m)
          Exit Try

        End If
      Else

        Me.Log.Error("ERR_BINDING_FAILED")
        Exit Try

      End If

    Catch ex1 As Exception

      ' Unexpected errors are logged at debug level only and are not rethrown, so the plug-in
      ' starts without a license state.
      Me.Log.Debug("ERR_BINDING_FAILED", ex1)
      Exit Try

    End Try

    ' The limiter sets three settings fields. GAEB gives Demo and Stage1 with no binding found. VB
    ' gives Test and Others with no binding found. Any other limiter gives Full and Stage1 with a
    ' binding found.
    If Not binding Is Nothing Then

      If binding.Limiter = PrileTix.Contracts.Binding.enLimiter.GAEB Then

        Me.Log.Debug("Binding Limiter = GAEB")

        ' These casts require compareSettings to be the concrete
        ' PrileTix.TextCompare.Settings. They sit outside the Try, so an InvalidCastException
        ' propagates to the caller.
        CType(compareSettings, PrileTix.TextCompare.Settings).CurrentVersion = ISettings.enLicense.Demo
        CType(compareSettings, PrileTix.TextCompare.Settings).CurrentDisplayVersion = ISettings.enVersion.Stage1
        CType(compareSettings, PrileTix.TextCompare.Settings).isBindingFound = False

      ElseIf binding.Limiter = PrileTix.Contracts.Binding.enLimiter.VB Then

        Me.Log.Debug("Binding Limiter = Testversion")

        CType(compareSettings, PrileTix.TextCompare.Settings).CurrentVersion = ISettings.enLicense.Test
        CType(compareSettings, PrileTix.TextCompare.Settings).CurrentDisplayVersion = ISettings.enVersion.Others
        CType(compareSettings, PrileTix.TextCompare.Settings).isBindingFound = False

      Else

        Me.Log.Debug("Binding Limiter = Others")

        CType(compareSettings, PrileTix.TextCompare.Settings).CurrentVersion = ISettings.enLicense.Full
        CType(compareSettings, PrileTix.TextCompare.Settings).CurrentDisplayVersion = ISettings.enVersion.Stage1
        CType(compareSettings, PrileTix.TextCompare.Settings).isBindingFound = True

      End If

    End If

  End Sub

  ''' <summary>
  ''' Acts only when the name is in KeyList. If the named lookup returns Nothing, it retries with
  ''' "Vorlage". A name that is not listed returns the incoming template unchanged.
  ''' </summary>
  Private Function GetTemplateByKey(ByVal compareSettings As ISettings, _
                                    ByVal template As ITemplate, _
                                    ByVal templateName As String) As ITemplate

    Try

      If compareSettings.Templates.KeyList.Contains(templateName) Then

        template = compareSettings.Templates.CurrentTemplate(templateName)

        If template Is Nothing Then

          template = Me.GetTemplateByKey(compareSettings, template, "Vorlage")

        Else

          Me.Log.Debug("Aktuelle Vorlage: " & template.TemplateName & " initalisiert.")

        End If
      End If

      Return (template)

    Catch

      Throw

    End Try

  End Function

  ''' <summary>
  ''' Only the Demo license changes anything. It switches the settings to the "Vorlage" template by
  ''' name and disables the template combo box. It then lets the ribbon group apply the license.
  ''' </summary>
  Private Sub ApplyLicenseToRibbon(ByVal compareSettings As ISettings, _
                                   ByVal template As ITemplate, _
                                   ByVal rbGroup As IRgTextCompare)

    Try

      If compareSettings.License = ISettings.enLicense.Demo Then

        If Not compareSettings.Templates Is Nothing Then

          template = Me.GetTemplateByKey(compareSettings, template, "Vorlage")

          If Not template Is Nothing Then

            ' Both the collection's current name and the current template's own name are set to
            ' the found template's name.
            compareSettings.Templates.CurrentTemplateName = template.TemplateName

            CType(compareSettings.Templates.CurrentTemplate(), ITemplate).TemplateName = template.TemplateName


            If Not rbGroup Is Nothing Then

              CType(rbGroup.CmbTemplate, C1.Win.C1Ribbon.RibbonItem).Enabled = False

              rbGroup.ApplyLicense()

            End If

          End If

        End If
      Else

        template = compareSettings.Templates.CurrentTemplate

      End If

    Catch

      Throw

    End Try

  End Sub

  ''' <summary>
  ''' Puts a demo template back to fixed defaults. It returns Nothing for a Nothing template or for
  ''' any error during the reset.
  ''' </summary>
  Private Function ResetTemplateDefaults(ByVal template As ITemplate) As ITemplate

    Try

      If template Is Nothing Then

        Return Nothing

      End If

      template.TemplateName = "Vorlage"
      template.IsProtected = True
      template.CompareMethod = ISettings.enCompareMethods.diff_match_patch_improved
      template.Sync = ISettings.enSynchronize.All
      template.CheckOZFormat = False
      template.ReplaceUnits = False
      template.ReplaceUmlauts = False
      template.DSpace = False
      template.SyncFieldLeft = "{kein}"
      template.SyncFieldRight = "{kein}"
      template.SpaceLines = False
      template.CaseSensitive = False
      template.WeightTextLength = False
      template.WeightMethod = ISettings.enWeightMethod.WeightPos
      ' The position field settings are cleared first and then replaced from _activeSettings. This
      ' needs _activeSettings to be assigned already, and InitializeComponents assigns it before
      ' calling here.
      template.PosFieldSettings.Clear()

      template.PosFieldSettings = Me._activeSettings.LoadFieldSettings(template)


      Return (template)

    Catch

      Return Nothing

    End Try

  End Function

  Private Sub ClearTemplates(ByVal compareSettings As ISettings)

    Try

      ' Nothing settings are ignored. Only the templates of the settings' Part are cleared.
      If compareSettings Is Nothing Then Exit Sub

      compareSettings.Templates.Clear(compareSettings.Part)

    Catch

      Throw

    End Try

  End Sub

  Private Function CreateDefaultReplacements(ByVal replacements As IDictionary(Of String, String)) As IDictionary(Of String, String)

    Try

      ' The incoming dictionary is discarded and replaced by a new one on every call.
      replacements = New Dictionary(Of String, String)

      ' Add throws if two decoded keys are equal, and the whole call then fails.
      replacements.Add(StringDecoder.GetString(-41251157), StringDecoder.GetString(-41251149))
      replacements.Add(StringDecoder.GetString(-41251142), StringDecoder.GetString(-41251006))
      replacements.Add(StringDecoder.GetString(-41250995), StringDecoder.GetString(-41250987))
      replacements.Add(StringDecoder.GetString(-41250980), StringDecoder.GetString(-41250972))
      replacements.Add(StringDecoder.GetString(-41250961), StringDecoder.GetString(-41250953))
      replacements.Add(StringDecoder.GetString(-41250946), StringDecoder.GetString(-41251066))
      replacements.Add(StringDecoder.GetString(-41251055), StringDecoder.GetString(-41251047))

      Return replacements

    Catch

      Throw

    End Try

  End Function

  ''' <summary>
  ''' Inverts the unit table so that each replacement spelling points to its unit. With unit "m",
  ''' replacements "meter;metre" and separator ";", the result maps "meter" and "metre" to "m".
  ''' </summary>
  Private Function BuildUnitReplacementMap(ByVal operators As IDictionary(Of String, String), _
                                           ByVal compareSettings As ISettings) As IDictionary(Of String, String)

    Dim i As Integer

    Try

      operators = New Dictionary(Of String, String)

      For Each x As IUnitReplacement In compareSettings.UnitReplacements

        Dim key As String = x.Unit
        Dim value As String = x.Replacements

        Dim values As String() = value.Split(x.Separator)

        For i = 0 To values.Length - 1

          ' The first unit that lists a spelling keeps it; later duplicates are skipped. Two
          ' separators in a row produce an empty spelling, which is mapped as well.
          If Not operators.ContainsKey(values(i)) Then

            operators.Add(values(i), key)

          End If

        Next

      Next

      Return operators

    Catch

      Throw

    End Try

  End Function

  ''' <summary>
  ''' Eventhandler für Änderungsoperationen einbinden
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub SubscribeTemplateChanges(ByVal compareSettings As PrileTix.Compare.Contracts.ISettings)

    Try

      ' Templates are visited by index, and Nothing entries are skipped. A template that does not
      ' implement INotifyPropertyChanged makes the cast throw.
      For idx As Integer = 0 To compareSettings.Templates.Count - 1
        Dim nItem As PrileTix.Compare.Contracts.ITemplate = compareSettings.Templates.ItemAt(idx)
        If nItem IsNot Nothing Then AddHandler CType(nItem, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnTemplatePropertyChanged
      Next

      ' InitializeComponents calls this before BeginEdit, so the handlers see the changes made
      ' during the edit.
      AddHandler CType(compareSettings, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnSettingsPropertyChanged

    Catch

      Throw

    End Try

  End Sub

  Private Sub SetProtocolStatusInfo(ByVal prot As PrileTix.TextCompare.Contracts.IProtocolView)

    Try

      ' The default information text is set first, so the view has a status even if every icon
      ' below fails.
      prot.View.SetStatusInfo(Global.UIControls.Contracts.IMessage.MessageLevel.Information, Resources2.GetBitmap5(), "DefaultInfo")

      ' Each level has its own Try. A FileNotFoundException while setting one icon only logs a
      ' warning, and the remaining levels are still set; other exceptions propagate.
      Try

        Me.SetProtocolMessage(prot, Global.UIControls.Contracts.IMessage.MessageLevel.Fatal, Resources2.GetBitmap3(), "FatalError")
      Catch ex As FileNotFoundException
        Me.Log.Warn("InitNotification: " & ex.Message)
      End Try

      Try

        Me.SetProtocolMessage(prot, Global.UIControls.Contracts.IMessage.MessageLevel.Warning, Resources2.GetBitmap4(), "Warning")
      Catch ex As FileNotFoundException
        Me.Log.Warn("InitNotification: " & ex.Message)
      End Try

      Try

        Me.SetProtocolMessage(prot, Global.UIControls.Contracts.IMessage.MessageLevel.Warning_Save, Resources2.GetBitmap1(), "Warning_Save")
      Catch ex As FileNotFoundException
        Me.Log.Warn("InitNotification: " & ex.Message)
      End Try

      Try

        Me.SetProtocolMessage(prot, Global.UIControls.Contracts.IMessage.MessageLevel.Information, Resources2.GetBitmap2(), "Info")
      Catch ex As FileNotFoundException
        Me.Log.Warn("InitNotification: " & ex.Message)
      End Try


    Catch

      Throw

    End Try

  End Sub

  Private Sub SetProtocolMessage(ByVal prot As PrileTix.TextCompare.Contracts.IProtocolView, _
                                 ByVal MessageLevel As UIControls.Contracts.IMessage.MessageLevel, _
                                 ByVal MessageIcon As Image, _
                                 ByVal NotificationType As String)

    Try

      ' The text key is the plug-in name, the view name and the type joined by "/", with the type
      ' as fallback. For view P and type Warning, the key is Name/P/Warning and the default is
      ' Warning.
      prot.View.SetStatusInfo(MessageLevel, _
                              MessageIcon, _
                              Me.MsgText(Me.Name & "/" & prot.Name & "/" & NotificationType, NotificationType))

    Catch

      Throw

    End Try

  End Sub

#End Region

#Region "Query helpers"

  ' Selectors and filters of the position and pair queries (TextCompare.5).

  Private Shared Function IsTrialNode(ByVal node As IListNode) As Boolean
    ' A node that is not an ILVPos makes the cast throw InvalidCastException.
    Return CType(node, ILVPos).Trial
  End Function

  ''' <summary>
  ''' The three Id selectors below return the same value.
  ''' </summary>
  Private Shared Function GetNodeId(ByVal node As IListNode) As Integer
    Return node.Id
  End Function

  Private Shared Function GetListNodeId(ByVal node As IListNode) As Integer
    Return node.Id
  End Function

  Private Shared Function GetNodeIdValue(ByVal node As IListNode) As Integer
    Return node.Id
  End Function

  ''' <summary>
  ''' The three node selectors below return their argument unchanged.
  ''' </summary>
  Private Shared Function SelectListNode(ByVal node As IListNode) As IListNode
    Return node
  End Function

  Private Shared Function SelectNode(ByVal node As IListNode) As IListNode
    Return node
  End Function

  Private Shared Function SelectRawNode(ByVal node As IListNode) As IListNode
    Return node
  End Function

  ''' <summary>
  ''' These return the left and right ids of a compared pair.
  ''' </summary>
  Private Shared Function GetLeftId(ByVal pos As IComparedPos) As Integer
    Return pos.IdLeft
  End Function

  Private Shared Function GetRightId(ByVal pos As IComparedPos) As Integer
    Return pos.IdRight
  End Function

  ''' <summary>
  ''' A position was selected in a tree of the workspace: selects its line in the protocol view
  ''' (the way back of SelectMessagePosition), without raising the view's selection events.
  ''' </summary>
  Private Sub ResultSelectionChanged(ByVal protocol As Global.UIControls.Contracts.IProtocol, ByVal posId As Integer, ByVal trigger As ISettings.enTrigger)
    ' Either argument being Nothing ends the call without any selection.
    If protocol Is Nothing OrElse Me._protocolView Is Nothing Then Return
    Dim body = Global.UIControls.Contracts.IProtocol.MsgRegion.Body
    For i As Integer = 0 To protocol.Count(body) - 1
      ' The cast needs protocol to be the concrete Protocol type.
      Dim m As ResultMessage = CType(protocol, Protocol).GetMessage(protocol, protocol.Item(body, i).Id)
      ' The trigger chooses the side: right-tree changes match PosRightId, and every other trigger
      ' matches PosLeftId. Only the first matching message is selected, and nothing is selected
      ' when none match.
      If m IsNot Nothing AndAlso If(trigger = ISettings.enTrigger.OnLVRightChanged, m.PosRightId, m.PosLeftId) = posId Then
        Me._protocolView.View.SelectItem(m.ID, True)
        Exit For
      End If
    Next
  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Set in the constructor only.
  ''' </summary>
  Private _description As String
  Public Overloads ReadOnly Property Description() As String Implements ITextCompare.Description
    Get
      Return _description
    End Get
  End Property

  Private _statisticsForm As PrileTix.TextCompare.Controls.frmStatistik

  Public ReadOnly Property frmStatistik As Form Implements ITextCompare.frmStatistik
    Get
      Return Me._statisticsForm
    End Get
  End Property

  ''' <summary>
  ''' Assigning Settings replaces only this field; the active settings and the ribbon group stay
  ''' unchanged.
  ''' </summary>
  Private _settings As ISettings

  Public Property Settings() As ISettings Implements ITextCompare.Settings

    Get
      Return Me._settings
    End Get

    Set(value As ISettings)
      Me._settings = value
    End Set

  End Property

  Private _activeSettings As ISettings

  Public Overloads Property CurrentSettings() As ISettings Implements ITextCompare.CurrentSettings

    Get
      Return Me._activeSettings
    End Get

    Set(value As ISettings)

      ' The comparison is by reference, so assigning the current object again does nothing. The
      ' ribbon group is updated only once it exists, which is in UI mode after
      ' InitializeComponents.
      If Not Me._activeSettings Is value Then

        Me._activeSettings = value

        If Not Me._rgTextCompare Is Nothing Then

          Me._rgTextCompare.CurrentSettings = Me._activeSettings

        End If

      End If

    End Set

  End Property

  ''' <summary>
  ''' Chosen by EnsureTemplate in InitializeComponents and reset to defaults there under a Demo
  ''' license.
  ''' </summary>
  Private _template As ITemplate

  Private _messagesResult As UIControls.Contracts.INotifications

  Public Property MessagesResult As UIControls.Contracts.INotifications Implements ITextCompare.MessagesResult

    Get
      Return Me._messagesResult
    End Get

    Set(value As UIControls.Contracts.INotifications)
      Me._messagesResult = value
    End Set

  End Property

  Private _uiStyle As UIControls.Contracts.Extensions.UIStyle

  Public Property Style As UIControls.Contracts.Extensions.UIStyle Implements ITextCompare.Style

    Get
      Return Me._uiStyle
    End Get

    Set(value As UIControls.Contracts.Extensions.UIStyle)
      Me._uiStyle = value
    End Set

  End Property

  Private _backColor As Color

  Public Property BackColor As Color Implements ITextCompare.BackColor

    Get
      Return Me._backColor
    End Get

    Set(value As Color)
      Me._backColor = value
    End Set

  End Property

  Private _foreColor As Color

  Public Property ForeColor As Color Implements ITextCompare.ForeColor

    Get
      Return Me._foreColor
    End Get

    Set(value As Color)
      Me._foreColor = value
    End Set

  End Property

  Private _workSpace As IWorkSpace
  Public ReadOnly Property WorkSpace() As IWorkSpace Implements ITextCompare.WorkSpace
    Get
      ' The property, RetrieveWorkSpace and SetWorkSpace all share this one field.
      ReportStatus("Property")
      Return Me._workSpace
    End Get
  End Property

  Private Function RetrieveWorkSpace() As IWorkSpace

    ReportStatus("Property")
    Return Me._workSpace

  End Function

  Private Sub SetWorkSpace(ByVal WorkSpace As IWorkSpace)

    ReportStatus("Property")
    Me._workSpace = WorkSpace

  End Sub

  ''' <summary>
  ''' Created empty in the constructor. SetWorkSpaces replaces the dictionary object instead of
  ''' copying entries.
  ''' </summary>
  Private _workSpaces As IDictionary(Of String, IWorkSpace)

  Private Function GetWorkSpaces() As IDictionary(Of String, IWorkSpace)

    ReportStatus("Property")
    Return Me._workSpaces

  End Function

  Private Sub SetWorkSpaces(ByVal WorkSpaces As IDictionary(Of String, IWorkSpace))

    ReportStatus("Property")
    Me._workSpaces = WorkSpaces

  End Sub

  Private _lastTabPageName As String

  ''' <summary>
  ''' Reads the same field that SetWorkSpaceCaption writes.
  ''' </summary>
  Public ReadOnly Property WorkSpaceCaption As String Implements ITextCompare.WorkSpaceCaption

    Get
      Return Me._lastTabPageName
    End Get

  End Property

  Private Function GetWorkSpaceCaption() As String

    ReportStatus("Property")
    Return Me._lastTabPageName

  End Function

  Private Sub SetWorkSpaceCaption(ByVal strWorkspace As String)

    ReportStatus("Property")
    Me._lastTabPageName = strWorkspace

  End Sub

  Private Function HasWorkSpace() As Boolean

    ReportStatus("Property")

    ' True exactly when a workspace has been set.
    If Not Me._workSpace Is Nothing Then

      Return True

    Else

      Return False

    End If

  End Function

  Private _compareUnit As ICompareUnit
  Public ReadOnly Property CompareUnit() As ICompareUnit Implements ITextCompare.CompareUnit
    Get
      ReportStatus("Property")
      Return Me._compareUnit
    End Get
  End Property

  Private Function GetCompareUnit() As ICompareUnit

    ReportStatus("Property")
    Return Me._compareUnit

  End Function

  Private Sub SetCompareUnit(ByVal Workspace As ICompareUnit)

    ReportStatus("Property")
    Me._compareUnit = Workspace

  End Sub

  ''' <summary>
  ''' Created empty in the constructor. SetCompareUnits replaces the reference.
  ''' </summary>
  Private _compareUnits As IDictionary(Of String, ICompareUnit)

  Private Function GetCompareUnits() As IDictionary(Of String, ICompareUnit)

    ReportStatus("Property")
    Return Me._compareUnits

  End Function

  Private Sub SetCompareUnits(ByVal Workspaces As IDictionary(Of String, ICompareUnit))

    ReportStatus("Property")
    Me._compareUnits = Workspaces

  End Sub

  Private _resultNavListLeft As INavigationList(Of IDiffItem)

  Public ReadOnly Property ResultNavListLeft As INavigationList(Of IDiffItem) Implements ITextCompare.ResultNavListLeft

    Get

      ' Created on first read, and later reads return the same instance.
      If Me._resultNavListLeft Is Nothing Then

        Me._resultNavListLeft = New NavigationList.NavigationList(Of IDiffItem)()

      End If

      Return Me._resultNavListLeft

    End Get

  End Property

  Private _resultNavListRight As INavigationList(Of IDiffItem)
  Public ReadOnly Property ResultNavListRight As INavigationList(Of IDiffItem) Implements ITextCompare.ResultNavListRight

    Get
      ' Lazily created, like the left list.
      If Me._resultNavListRight Is Nothing Then

        Me._resultNavListRight = New NavigationList.NavigationList(Of IDiffItem)()

      End If

      Return Me._resultNavListRight

    End Get

  End Property

  Private _averageConformity As Double

  ''' <summary>
  ''' A plain stored value; nothing shown here computes it.
  ''' </summary>
  Public Property Conformity As Double Implements ITextCompare.Conformity

    Get
      Return Me._averageConformity
    End Get

    Set(value As Double)
      Me._averageConformity = value
    End Set

  End Property

  ''' <summary>
  ''' The average field weight of the current template's position field settings, computed in
  ''' InitializeComponents.
  ''' </summary>
  Private _positionFieldWeight As Double

  Private _fileList As IList(Of FileListItem)

  Public Overloads Property FileList As IList(Of PrileTix.Compare.Contracts.FileListItem) Implements ITextCompare.FileList

    Get
      ReportStatus(StringDecoder.GetString(-41252528))
      Return Me._fileList
    End Get

    Set(value As IList(Of PrileTix.Compare.Contracts.FileListItem))
      ReportStatus(StringDecoder.GetString(-41252510))
      ' The setter stores the caller's list itself, so ClearFileList later empties that same list.
      Me._fileList = value
    End Set

  End Property

  Private Sub ClearFileList()
    ReportStatus(StringDecoder.GetString(-41252492))
    ' Clears the stored list in place. It throws if the setter was given Nothing.
    Me._fileList.Clear()
  End Sub

#End Region

End Class
