' Holds the user settings of the text comparison: display options, comparison behaviour,
' templates, tree node layout and unit replacements. They live in a shared entity store under a
' key prefix built from the settings name. A new instance either loads each value from that store,
' falling back to its field default, or copies every value from an existing settings object; Clone
' and SaveAs rely on the copy path. Save writes all values back under the same prefix, and
' ResetToDefaults clears the prefix and reloads. Setters raise PropertyChanging/PropertyChanged,
' while change tracking, undo and redo are forwarded to a tracker resolved from the object factory
' with this instance as argument.
Imports System.ComponentModel
Imports System.IO
Imports ChangeTracker.Contracts
Imports ConfigReader.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports ISettings = PrileTix.Compare.Contracts.ISettings

''' <summary>
''' Implements the settings contract and IChangeTracker at once; the tracking members only forward
''' to a resolved tracker object, so this instance is both what is tracked and the public face of
''' the tracking.
''' </summary>
Public Class Settings
    Implements ISettings
    Implements INotifyPropertyChanging
    Implements INotifyPropertyChanged
    Implements IChangeTracker

#Region "Interne Deklarationen"

    ''' <summary>
    ''' Taken from the plugin core in the constructor; every load, store and clear in this class
    ''' goes through it with partName as grouping key, so instances with different names keep
    ''' separate values in the same store.
    ''' </summary>
    Private settingsStore As EntityStore.Contracts.IEntityStore = Nothing
    ''' <summary>
    ''' Resolves the compare plugin, the change tracker and the unit replacements, and is handed on
    ''' to the GetObject calls that build templates, field settings and tree node settings.
    ''' </summary>
    Private objectFactory As IObjectFactory = Nothing
    ''' <summary>
    ''' Store prefix derived from the settings name in the constructor; Clone and SaveAs reach a
    ''' different prefix only by passing a different name.
    ''' </summary>
    Private partName As String = String.Empty
    ''' <summary>
    ''' Must also implement INotifier, because the constructor and Initialisation cast it with
    ''' DirectCast to reach the core settings and the public document path.
    ''' </summary>
    Private _plugin As IPlugin = Nothing

    Private logger As ILog = Nothing
    ''' <summary>
    ''' Name passed to the constructor; exposed through Name, turned into partName, and sent as
    ''' context to the plugin's MsgText.
    ''' </summary>
    Private _name As String = String.Empty
    ''' <summary>
    ''' Directory of the executing assembly, handed to the templates factory when default templates
    ''' are built in Initialisation.
    ''' </summary>
    Private assemblyDirectory As DirectoryInfo = Nothing
    Private assemblyName As String = String.Empty


#Region "Events"

    Public Event PropertyChanging(ByVal sender As Object, ByVal e As PropertyChangingEventArgs) Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Local Variable Systemhandling"

    ''' <summary>
    ''' Resolved plugin cast to ICompare; it is the factory for every field setting, tree node
    ''' setting, templates object and unit replacement list, both when building defaults and when
    ''' turning stored serialized strings back into objects.
    ''' </summary>
    Private _Compare As ICompare = Nothing

#End Region

#Region "Local Variable Allgemein"

    ''' <summary>
    ''' Neither loaded, stored nor copied, so it starts False in every new instance, including
    ''' clones and copies made by SaveAs.
    ''' </summary>
    Private _filesCompared As Boolean = False
    Private _showStatistic As Boolean = True
    Private _templateName As String = String.Empty
    Private _showProtocol As Boolean = True
    Private _Templates As ITemplates = Nothing
    Private _saveCurrentSettings As Boolean = True
    ''' <summary>
    ''' Default 11; DefaultTreeNodeSettings copies it into the NodeFormat of the Zeile and Textzeile
    ''' nodes, so its stored value must be loaded before those defaults are built.
    ''' </summary>
    Private _ozFormatLength As Integer = 11
    Private _autoCompare As Boolean = True
    Private _showDiffItems As Boolean = False
    Private _workDirectory As String = String.Empty
    Private _filterIndex As Integer = 0
    Private _navDiffItems As Boolean = True
    ''' <summary>
    ''' Fonts are disposable objects; the copy path clones them so each instance owns its own Font,
    ''' while the Font setter stores the caller's instance as given.
    ''' </summary>
    Private _font As System.Drawing.Font = New System.Drawing.Font("Courier New", 10)
    Private _fontColor As System.Drawing.Color = System.Drawing.Color.Black
    Private _backGroundColor As System.Drawing.Color = System.Drawing.Color.Yellow
    Private _treeBackColor As System.Drawing.Color = System.Drawing.Color.White
    Private _treeFont As System.Drawing.Font = New System.Drawing.Font("Courier New", 10)
    Private _treeFontColor As System.Drawing.Color = System.Drawing.Color.Black
    Private _selNodeForeColor As System.Drawing.Color = System.Drawing.Color.Black
    Private _selNodeBackColor As System.Drawing.Color = System.Drawing.Color.DarkGray
    Private _plainText As Boolean = True
    Private _textSyncScroll As Boolean = True
    Private _speed As Integer = 500
    Private _startDiaShow As Boolean = True
    Private _wordWrap As Boolean = False
    ''' <summary>
    ''' Filled either by deserializing the stored list, with DefaultTreeNodeSettings as fallback, or
    ''' by cloning each item of a source settings object.
    ''' </summary>
    Private _TreeNodeSettings As IList(Of ITreeNodeSetting) = Nothing
    Private _unitReplacements As IUnitReplacements = Nothing
    ''' <summary>
    ''' Enum fields are persisted as Integer and cast back on load, so changing the numeric value of
    ''' an enum member changes the meaning of values already in the store.
    ''' </summary>
    Private _modus As ISettings.enMode = ISettings.enMode.CurrentUnit
    Private _trialMode As Boolean = False
    Private _version As ISettings.enVersion = ISettings.enVersion.CurrentVersion
    ''' <summary>
    ''' Default professional; Initialisation never reads it from the store, so it changes only
    ''' through this initializer, the copy path or the Friend CurrentVersion setter, although
    ''' SaveToStore does write it.
    ''' </summary>
    Private _license As ISettings.enLicense = ISettings.enLicense.professional
    Private _protocolRegion As ISettings.enRegion = ISettings.enRegion.DefaultRegion
    Private _overWriteProtocol As Boolean = True
    Private _columnInfo As String = String.Empty
    ''' <summary>
    ''' Resolved in the constructor and lazily again by oChangeTracker; IsChanged and
    ''' RollbackChanges test it for Nothing instead of creating it.
    ''' </summary>
    Private _changeTracker As IChangeTracker = Nothing

#End Region

#End Region

#Region "Konstruktoren"

    ''' <summary>
    ''' Store-loading constructor: delegates with Nothing as source, which selects the
    ''' Initialisation path that reads the store.
    ''' </summary>
    Public Sub New(factory As IObjectFactory, Plugin As IPlugin, name As String)
        Me.New(factory, Plugin, name, Nothing)
    End Sub

    ''' <summary>
    ''' OldObject selects the load path: Nothing reads every value from the store under partName,
    ''' otherwise every value is copied from OldObject and the store is not read at all.
    ''' </summary>
    Public Sub New(factory As IObjectFactory, Plugin As IPlugin, name As String, OldObject As ISettings)
        Try
            Me._name = name

            Me.objectFactory = factory
            Me.logger = LogManager.GetLogger(GetType(Settings))

            Me._plugin = Plugin
            ' DirectCast throws InvalidCastException when the plugin is not an INotifier; All is
            ' the store shared by all settings instances, kept apart only by partName.
            Me.settingsStore = DirectCast(Me._plugin, PrileTix.Contracts.INotifier).Core.Settings.All
            ' Path.Combine joins the three parts with the platform separator and Replace turns
            ' backslashes into dots; on Windows the name "Default" gives the two fixed literals
            ' and "Default" joined by dots, and a backslash inside name also becomes a dot.
            Me.partName = Path.Combine("PrileTix", "TextCompare", Me._name).Replace("\"c, "."c)

            ' Must be resolved before either Initialisation runs, since both paths create their
            ' templates, field settings and replacements through _Compare; the factory itself is
            ' the plugin's constructor argument.
            Me._Compare = CType(factory.Resolve(Of IPlugin)("de.RIB.PrileTix.Plugin", New Object() {factory}), ICompare)

            Me.assemblyName = Reflection.Assembly.GetExecutingAssembly.GetName.Name
            Me.assemblyDirectory = New DirectoryInfo(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location))
            ' Resolved before values are loaded, with this instance as argument; if the factory
            ' returns Nothing, oChangeTracker tries the same key again on first use.
            _changeTracker = objectFactory.Resolve(Of IChangeTracker)("de.RIB.PrileTix.Compare.TEXCompareSettings", New Object() {Me})

            ' Both paths leave every persisted field set; only the store path also consults the
            ' license to choose the current template.
            If (OldObject Is Nothing) Then
                Call Me.Initialisation()
            Else
                Call Me.Initialisation(OldObject)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Local Methoden Systemhandling"

    ''' <summary>
    ''' Asks the plugin for a display text for funcname and Msg, passing this settings' Name as
    ''' context; with no plugin, or when the plugin throws (the exception is logged and swallowed),
    ''' Msg comes back unchanged.
    ''' </summary>
    Private Function MsgText(funcname As String, ByVal Msg As String, ByVal ParamArray args() As Object) As String
        Try
            If (Me._plugin IsNot Nothing) Then
                Msg = Me._plugin.MsgText(Me.Name, funcname, Msg, args)
            End If
        Catch ex As Exception
            logger.Error(ex.Message, ex)
        End Try

        Return Msg
    End Function

    ''' <summary>
    ''' Appends one full default set to the template's own PosFieldSettings list and returns that
    ''' same list object; nothing clears it first, so a second call on the same template holds every
    ''' field twice.
    ''' </summary>
    Public Function LoadFieldSettings(currentTemplate As ITemplate) As IList(Of IPosFieldSetting) Implements ISettings.LoadFieldSettings
        Try
            Me.Write(currentTemplate, currentTemplate.PosFieldSettings)
            Return currentTemplate.PosFieldSettings
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one IPosFieldSetting per member of enPosFields and appends it to the given list.
    ''' Besides LoadFieldSettings, it is the target of the LoadPosFieldSettings delegate whose
    ''' native function pointer Initialisation hands to the templates factory. The only input that
    ''' changes the result is Vorlage.Sync, read for the Zeile entry.
    ''' </summary>
    Private Sub Write(ByVal Vorlage As ITemplate, ByRef PosFieldSettings As IList(Of IPosFieldSetting))
        Try
            With PosFieldSettings
                ' Enum.GetValues returns members sorted by value, so the list order follows the
                ' enum's numbering, not the order of the cases below.
                For Each item In [Enum].GetValues(GetType(ISettings.enPosFields))
                    ' Each value is parsed back into enPosFields before matching; a member with no
                    ' case here adds nothing to the list.
                    Select Case CType([Enum].Parse(GetType(ISettings.enPosFields), item), ISettings.enPosFields)
                        ' All entries use threshold 100. The ten selected by default weigh
                        ' 10+5+10+5+5+10+30+10+5+10 = 100, and under byForcedPosCode Zeile drops
                        ' out, leaving 90.
                        Case ISettings.enPosFields.Menge
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Menge"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 10
                                .SelectedField = True
                            End With
                            ' Inside the outer With, .Add appends to the caller's list, which is
                            ' passed ByRef and not replaced.
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Einheitspreis
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Einheitspreis"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 5
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.GesamtBetrag
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "GesamtBetrag"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 10
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Z_BetragMatch
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Z-Betrag-Match"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 5
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Text
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Text"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 5
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.PositionsCode
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "GAEB_PositionsCode"
                                ' PositionsCode and Flags are the only IntStr fields; Zeile and
                                ' Textzeile are Int, all others Str.
                                .FieldType = IPosFieldSetting.enFieldType.IntStr
                                .FieldThreshold = 100
                                .WeightFactor = 10
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Flags
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "GAEB_PositionsFlags"
                                .FieldType = IPosFieldSetting.enFieldType.IntStr
                                .FieldThreshold = 100
                                ' Flags has the largest weight, 30 of the 100 carried by the
                                ' default selection.
                                .WeightFactor = 30
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Kurztext
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "GAEB_Kurztext"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 10
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Einheit
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "GAEB_Einheit"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 5
                                .SelectedField = True
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Zeile
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Zeile"
                                .FieldType = IPosFieldSetting.enFieldType.Int
                                .FieldThreshold = 100
                                .WeightFactor = 10
                                ' Vorlage must not be Nothing, since Sync is read here. With
                                ' forced synchronisation by position code, the row number is
                                ' created but not selected.
                                If Vorlage.Sync = ISettings.enSynchronize.byForcedPosCode Then
                                    .SelectedField = False
                                Else
                                    .SelectedField = True
                                End If
                            End With
                            .Add(newPosFieldSetting)
                        ' From Textzeile on, every entry gets weight 0 and SelectedField False, so
                        ' it is listed but not part of the default selection.
                        Case ISettings.enPosFields.TextZeile
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Textzeile"
                                .FieldType = IPosFieldSetting.enFieldType.Int
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Start
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Start"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Ende
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Ende"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.StartCode
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "StartCode"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.EndeCode
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "EndeCode"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.EP_Art
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "EP_Art"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.ZEinheit
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "ZEinheit"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.GPU
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "GPU"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.StdLB
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "StdLB"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.SummeBedingung
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "SummeBedingung"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.SummenFaktor
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "SummenFaktor"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.QuantityFactor
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "QuantityFactor"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                        Case ISettings.enPosFields.Ref_Text
                            Dim newPosFieldSetting = Me._Compare.GetObject(Of IPosFieldSetting)(Me.objectFactory)
                            With newPosFieldSetting
                                .FieldName = "Ref_Text"
                                .FieldType = IPosFieldSetting.enFieldType.Str
                                .FieldThreshold = 100
                                .WeightFactor = 0
                                .SelectedField = False
                            End With
                            .Add(newPosFieldSetting)
                    End Select
                Next
            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads every persisted value under partName, using the current field value as fallback, so an
    ''' empty store leaves the initializer defaults in place, or the values ResetToDefaults has just
    ''' written. Templates, tree node settings and unit replacements are read last, as serialized
    ''' strings whose fallback is a freshly built default serialized on the spot.
    ''' </summary>
    Private Sub Initialisation()
        Try
            _autoCompare = settingsStore.LoadOrDefault("AutoCompare", _autoCompare, partName)
            _saveCurrentSettings = settingsStore.LoadOrDefault("SaveCurrentSettings", _saveCurrentSettings, partName)
            _ozFormatLength = settingsStore.LoadOrDefault("OZFormatLength", _ozFormatLength, partName)
            _showStatistic = settingsStore.LoadOrDefault("ShowStatistic", _showStatistic, partName)
            _showDiffItems = settingsStore.LoadOrDefault("ShowDiffItems", _showDiffItems, partName)
            ' Falls back to the core's public document path rather than to the field, so a missing
            ' key gives that path, not an empty string.
            _workDirectory = settingsStore.LoadOrDefault("WorkDirectory", DirectCast(Me._plugin, PrileTix.Contracts.INotifier).Core.Settings.PublicDocumentPath, partName)
            _filterIndex = settingsStore.LoadOrDefault("FilterIndex", _filterIndex, partName)
            _navDiffItems = settingsStore.LoadOrDefault("NavDiffItems", _navDiffItems, partName)
            _font = settingsStore.LoadOrDefault("Font", _font, partName)
            _fontColor = settingsStore.LoadOrDefault("FontColor", _fontColor, partName)
            _backGroundColor = settingsStore.LoadOrDefault("BackGroundColor", _backGroundColor, partName)
            _treeBackColor = settingsStore.LoadOrDefault("TreeBackColor", _treeBackColor, partName)
            _treeFont = settingsStore.LoadOrDefault("TreeFont", _treeFont, partName)
            _treeFontColor = settingsStore.LoadOrDefault("TreeFontColor", _treeFontColor, partName)
            _selNodeForeColor = settingsStore.LoadOrDefault("SelNodeForeColor", _selNodeForeColor, partName)
            _selNodeBackColor = settingsStore.LoadOrDefault("SelNodeBackColor", _selNodeBackColor, partName)
            _plainText = settingsStore.LoadOrDefault("PlainText", _plainText, partName)
            _wordWrap = settingsStore.LoadOrDefault("WordWrap", _wordWrap, partName)
            _speed = settingsStore.LoadOrDefault("Speed", _speed, partName)
            _startDiaShow = settingsStore.LoadOrDefault("StartDiaShow", _startDiaShow, partName)
            _textSyncScroll = settingsStore.LoadOrDefault("TextSyncScroll", _textSyncScroll, partName)
            ' Stored as Integer and cast back; CType does not check the range, so a stored number
            ' with no matching member still becomes an enMode value.
            _modus = CType(settingsStore.LoadOrDefault("Modus", CInt(_modus), partName), ISettings.enMode)
            _trialMode = settingsStore.LoadOrDefault("TrialMode", _trialMode, partName)
            _showProtocol = settingsStore.LoadOrDefault("ShowProtocol", _showProtocol, partName)
            _protocolRegion = CType(settingsStore.LoadOrDefault("Protocol_Region", CInt(_protocolRegion), partName), ISettings.enRegion)
            _overWriteProtocol = settingsStore.LoadOrDefault("OverWriteProtocol", _overWriteProtocol, partName)
            _columnInfo = settingsStore.LoadOrDefault("ColumnInfo", _columnInfo, partName)
            ' Falls back to 0 rather than to the current _version, so a missing key yields the
            ' enVersion value 0.
            _version = CType(settingsStore.LoadOrDefault("Version", 0, partName), ISettings.enVersion)

            ' Write is wrapped in the LoadPosFieldSettings delegate and turned into a native
            ' function pointer. The templates factory receives it as last argument, after the
            ' factory, partName and the assembly directory.
            Dim loadFieldSettingsHandler As New ITemplates.LoadPosFieldSettings(AddressOf Me.Write)
            Dim loadFieldSettingsPointer As IntPtr = System.Runtime.InteropServices.Marshal.GetFunctionPointerForDelegate(loadFieldSettingsHandler)
            Dim _NewTemplates As ITemplates = Me._Compare.GetObject(Of ITemplates)(Me.objectFactory, Me.objectFactory, Me.partName, Me.assemblyDirectory, loadFieldSettingsPointer)
            ' Default templates are built and serialized first only to serve as fallback; when the
            ' store already holds Templates, that stored string is used and the defaults are
            ' dropped.
            Dim _NewTemplates_pBase64 As String = Serializer.Serialize(_NewTemplates)
            Dim _pBase64 As String = Me.settingsStore.LoadOrDefault("Templates", _NewTemplates_pBase64, Me.partName)
            Me._Templates = Me._Compare.GetObject(Of ITemplates)(_pBase64)
            ' Initialize binds the deserialized templates to this factory and partName; it must
            ' run before Initialisation(Templates) picks the current template.
            Me._Templates.Initialize(Me.objectFactory, Me.partName)
            Me.Initialisation(Me._Templates)

            ' DefaultTreeNodeSettings reads _ozFormatLength, so this step has to stay after
            ' OZFormatLength has been loaded above.
            _pBase64 = Me.settingsStore.LoadOrDefault("TreeNodeSettings", Serializer.Serialize(Me.DefaultTreeNodeSettings()), Me.partName)
            _TreeNodeSettings = _Compare.GetObject(Of System.Collections.Generic.IList(Of ITreeNodeSetting))(_pBase64)

            ' A newly created IUnitReplacements is serialized as fallback; a stored string
            ' replaces it, and both go through the same _Compare.GetObject conversion.
            _pBase64 = Me.settingsStore.LoadOrDefault("UnitReplacements", Serializer.Serialize(Me._Compare.GetObject(Of IUnitReplacements)(Me.objectFactory)), Me.partName)
            _unitReplacements = Me._Compare.GetObject(Of IUnitReplacements)(_pBase64)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the current template by licence and sets CurrentTemplateName and _templateName. The
    ''' return value is the chosen template; Initialisation() ignores it.
    ''' </summary>
    Private Function Initialisation(ByVal Templates As ITemplates) As ITemplate
        Try
            Dim CollectionName As String = String.Empty
            Dim aktVorlage As ITemplate = Nothing

            ' Basic selects the collection without quantities; professional and every other
            ' licence value select the one with solution.
            If Me.License = ISettings.enLicense.basic Then
                CollectionName = "Teilleistungsvergabe_ohne_Mengen"
            ElseIf Me.License = ISettings.enLicense.professional Then
                CollectionName = "Leistungsverzeichnis_mit_Loesung"
            Else
                CollectionName = "Leistungsverzeichnis_mit_Loesung"
            End If

            ' The KeyList lookup ignores case; without a match aktVorlage stays Nothing.
            If Templates.KeyList.Contains(CollectionName, StringComparer.OrdinalIgnoreCase) Then
                aktVorlage = Templates.CurrentTemplate(CollectionName)
            End If

            ' Basic always uses the licence collection and ignores stored choices. Other licences
            ' let the stored CurrentTemplate and TemplateName override it, with the licence
            ' collection only as fallback.
            If Me.License = ISettings.enLicense.basic Then
                Templates.CurrentTemplateName = aktVorlage.TemplateName
                _templateName = aktVorlage.TemplateName
            Else
                aktVorlage = settingsStore.LoadOrDefault("CurrentTemplate", aktVorlage, partName)
                ' The fallback reads aktVorlage.TemplateName, so the stored or found template must
                ' not be Nothing here. The stored name can differ from the stored template's own
                ' name, and the name wins for CurrentTemplateName.
                Me._Templates.CurrentTemplateName = settingsStore.LoadOrDefault("TemplateName", aktVorlage.TemplateName, Me.partName)
                _templateName = settingsStore.LoadOrDefault("TemplateName", aktVorlage.TemplateName, Me.partName)
            End If

            Return aktVorlage
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies every persisted value from OldSettings and reads nothing from the store. Mutable
    ''' values are duplicated so the new instance shares no object with the source: fonts are
    ''' cloned, strings copied, templates sent through the serializer, and tree nodes and unit
    ''' replacements cloned item by item. FilesCompared is not copied.
    ''' </summary>
    Private Sub Initialisation(ByVal OldSettings As ISettings)
        Try
            'Allgemeine Einstellungen
            Me._autoCompare = OldSettings.AutoCompare
            Me._saveCurrentSettings = OldSettings.SaveCurrentSettings
            Me._ozFormatLength = OldSettings.OZFormatLength
            Me._showStatistic = OldSettings.ShowStatistic
            Me._showDiffItems = OldSettings.ShowDiffItems
            ' String.Copy throws ArgumentNullException on Nothing, so the source must have a
            ' WorkDirectory, and likewise a ColumnInfo further below.
            Me._workDirectory = String.Copy(OldSettings.WorkDirectory)
            Me._filterIndex = OldSettings.FilterIndex
            Me._navDiffItems = OldSettings.NavDiffItems

            'Ausgabetext Formatierungen
            Me._font = DirectCast(OldSettings.Font.Clone(), System.Drawing.Font)
            Me._fontColor = OldSettings.FontColor
            Me._backGroundColor = OldSettings.BackGroundColor

            'Formatierungen Strukturbaum
            Me._treeBackColor = OldSettings.TreeBackColor
            ' Clone returns Object, hence the DirectCast; this Font belongs to the new instance
            ' alone.
            Me._treeFont = DirectCast(OldSettings.TreeFont.Clone(), System.Drawing.Font)
            Me._treeFontColor = OldSettings.TreeFontColor
            Me._selNodeForeColor = OldSettings.SelNodeForeColor
            Me._selNodeBackColor = OldSettings.SelNodeBackColor

            'Darstellung & Ergebnisausgabe
            Me._plainText = OldSettings.PlainText
            Me._wordWrap = OldSettings.WordWrap
            Me._speed = OldSettings.Speed
            Me._startDiaShow = OldSettings.StartDiaShow
            Me._textSyncScroll = OldSettings.TextSyncScroll

            'Vergleichsverhalten & Protokolierung
            Me._modus = OldSettings.Modus
            Me._trialMode = OldSettings.TrialMode
            Me._showProtocol = OldSettings.ShowProtocol
            Me._protocolRegion = OldSettings.ProtocolRegion
            Me._overWriteProtocol = OldSettings.OverWriteProtocol

            'letzte Einstellungen
            Me._columnInfo = String.Copy(OldSettings.ColumnInfo)


            'Lizenz
            Me._license = OldSettings.License
            Me._version = OldSettings.Version

            'Vorlagen
            Me._Templates = Me._Compare.GetObject(Of ITemplates)(Serializer.Serialize(OldSettings.Templates))
            Me._Templates.Initialize(Me.objectFactory, Me.partName)
            ' The source's selected template name is carried over explicitly after Initialize, as
            ' a separate copied string.
            Me._Templates.CurrentTemplateName = String.Copy(OldSettings.Templates.CurrentTemplateName)
            Me._templateName = OldSettings.TemplateName

            'TreeNodeSettings
            _TreeNodeSettings = New List(Of ITreeNodeSetting)
            For Each TNS As ITreeNodeSetting In OldSettings.TreeNodeSettings
                ' Each node setting is cloned into a new List, so editing the copy's tree layout
                ' leaves the source's list and items untouched.
                Me._TreeNodeSettings.Add(TNS.Clone)
            Next

            'UnitReplacements
            Me._unitReplacements = Me.objectFactory.Resolve(Of IUnitReplacements)("de.RIB.PrileTix.Compare.UnitReplacements")
            Me._unitReplacements.Clear()
            For Each item As IUnitReplacement In OldSettings.UnitReplacements
                Me._unitReplacements.Add(item.Clone)
            Next
            ' Runs only after every clone has been added, so FillDictionary works on the complete
            ' copied list.
            Me._unitReplacements.Replacements = Me._unitReplacements.FillDictionary(Me._unitReplacements.Replacements)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The copy constructor gives the clone its own partName and its own tracker; nothing reaches
    ''' the store until Save is called on the clone.
    ''' </summary>
    Public Function Clone(name As String) As ISettings Implements ISettings.Clone
        Try
            Dim newSetting As New Settings(Me.objectFactory, Me._plugin, name, DirectCast(Me, ISettings))
            Return newSetting
        Catch
            Throw
        End Try
    End Function

    Public Sub Save() Implements ISettings.Save
        Try
            Me.SaveToStore()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes each persisted value under partName. The keys must match those read in
    ''' Initialisation, and enums go in as Integer to match the CInt/CType round trip there.
    ''' FilesCompared is not saved, and with no store nothing is written.
    ''' </summary>
    Private Sub SaveToStore()
        Try
            If Me.settingsStore IsNot Nothing Then
                settingsStore.Store(Me.AutoCompare, "AutoCompare", Me.partName)
                settingsStore.Store(Me.SaveCurrentSettings, "SaveCurrentSettings", Me.partName)
                settingsStore.Store(Me.OZFormatLength, "OZFormatLength", Me.partName)
                settingsStore.Store(Me.ShowStatistic, "ShowStatistic", Me.partName)
                settingsStore.Store(Me.ShowDiffItems, "ShowDiffItems", Me.partName)
                settingsStore.Store(Me.WorkDirectory, "WorkDirectory", Me.partName)
                settingsStore.Store(Me.FilterIndex, "FilterIndex", Me.partName)
                settingsStore.Store(Me.NavDiffItems, "NavDiffItems", Me.partName)
                settingsStore.Store(Me.Font, "Font", Me.partName)
                settingsStore.Store(Me.FontColor, "FontColor", Me.partName)
                settingsStore.Store(Me.BackGroundColor, "BackGroundColor", Me.partName)
                settingsStore.Store(Me.TreeBackColor, "TreeBackColor", Me.partName)
                settingsStore.Store(Me.TreeFont, "TreeFont", Me.partName)
                settingsStore.Store(Me.TreeFontColor, "TreeFontColor", Me.partName)
                settingsStore.Store(Me.SelNodeForeColor, "SelNodeForeColor", Me.partName)
                settingsStore.Store(Me.SelNodeBackColor, "SelNodeBackColor", Me.partName)
                settingsStore.Store(Me.PlainText, "PlainText", Me.partName)
                settingsStore.Store(Me.WordWrap, "WordWrap", Me.partName)
                settingsStore.Store(Me.Speed, "Speed", Me.partName)
                settingsStore.Store(Me.StartDiaShow, "StartDiaShow", Me.partName)
                settingsStore.Store(Me.TextSyncScroll, "TextSyncScroll", Me.partName)
                ' Enums are written with CInt; a renamed key or a different numeric type here
                ' would not match what Initialisation reads.
                settingsStore.Store(CInt(Me.Modus), "Modus", Me.partName)
                settingsStore.Store(Me.TrialMode, "TrialMode", Me.partName)
                settingsStore.Store(Me.ShowProtocol, "ShowProtocol", Me.partName)
                settingsStore.Store(CInt(Me.ProtocolRegion), "Protocol_Region", Me.partName)
                settingsStore.Store(Me.OverWriteProtocol, "OverWriteProtocol", Me.partName)
                settingsStore.Store(Me.ColumnInfo, "ColumnInfo", Me.partName)
                ' Written on every save, but Initialisation does not read License back.
                settingsStore.Store(CInt(Me.License), "License", Me.partName)
                settingsStore.Store(CInt(Me.Version), "Version", Me.partName)
                ' Stored as serialized text, the same form Initialisation turns back into
                ' ITemplates through _Compare.
                settingsStore.Store(Serializer.Serialize(Me.Templates), "Templates", Me.partName)
                ' Read back in Initialisation(Templates) only for licences other than basic.
                settingsStore.Store(Me.Templates.CurrentTemplate, "CurrentTemplate", Me.partName)
                ' TemplateName is written twice; the later write, from the TemplateName property,
                ' is the value left in the store.
                settingsStore.Store(Me.Templates.CurrentTemplate.TemplateName, "TemplateName", Me.partName)
                settingsStore.Store(Me.TemplateName, "TemplateName", Me.partName)
                ' Both collections are stored as serialized strings that Initialisation
                ' deserializes through _Compare.GetObject.
                settingsStore.Store(Serializer.Serialize(Me._TreeNodeSettings), "TreeNodeSettings", Me.partName)
                settingsStore.Store(Serializer.Serialize(Me._unitReplacements), "UnitReplacements", Me.partName)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes a copy under the new name's prefix; this instance keeps its name, its prefix and its
    ''' values, and is not itself saved.
    ''' </summary>
    Public Sub SaveAs(name As String) Implements ISettings.SaveAs
        Try
            Dim newSettings As ISettings = Me.Clone(name)
            newSettings.Save()
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Properties Systemhandling"

    Public ReadOnly Property Name() As String Implements ISettings.Name
        Get
            Return Me._name
        End Get
    End Property

    Public ReadOnly Property Part() As String Implements ISettings.Part
        Get
            Return Me.partName
        End Get
    End Property

    ''' <summary>
    ''' Mirrors IsChanged, which stays False while no tracker has been created.
    ''' </summary>
    Public ReadOnly Property IsModified As Boolean Implements ISettings.IsModified
        Get
            Return Me.IsChanged
        End Get
    End Property

#End Region

#Region "Properties Allgemein"

    Public Property FilesCompared As Boolean Implements ISettings.FilesCompared
        Get
            Return _filesCompared
        End Get
        Set(value As Boolean)
            _filesCompared = value
            ' ChangeProperty raises PropertyChanging and PropertyChanged with the name given here;
            ' this pattern repeats in every tracked setter below, and there is no equality check,
            ' so setting the same value still raises both events.
            Me.ChangeProperty(Of Boolean)(_filesCompared, "FilesCompared", value)
        End Set
    End Property

    Public Property ShowStatistic As Boolean Implements ISettings.ShowStatistic
        Get
            Return _showStatistic
        End Get
        Set(value As Boolean)
            _showStatistic = value
            Me.ChangeProperty(Of Boolean)(_showStatistic, "ShowStatistic", value)
        End Set
    End Property

    Public Property TemplateName As String Implements ISettings.TemplateName
        Get
            Return _templateName
        End Get
        Set(value As String)
            _templateName = value
            ' Changes only the stored name; Templates.CurrentTemplateName is not touched by this
            ' setter.
            Me.ChangeProperty(Of String)(_templateName, "TemplateName", value)
        End Set
    End Property

    Public Property ShowProtocol As Boolean Implements ISettings.ShowProtocol
        Get
            Return _showProtocol
        End Get
        Set(value As Boolean)
            _showProtocol = value
            Me.ChangeProperty(Of Boolean)(_showProtocol, "ShowProtocol", value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only: replaced only by the two Initialisation paths, while its contents stay changeable
    ''' through the returned object.
    ''' </summary>
    Public ReadOnly Property Templates As ITemplates Implements ISettings.Templates
        Get
            Return _Templates
        End Get
    End Property

    Public Property SaveCurrentSettings As Boolean Implements ISettings.SaveCurrentSettings
        Get
            Return _saveCurrentSettings
        End Get
        Set(value As Boolean)
            _saveCurrentSettings = value
            Me.ChangeProperty(Of Boolean)(_saveCurrentSettings, "SaveCurrentSettings", value)
        End Set
    End Property

    ''' <summary>
    ''' Changing it later does not update tree node settings already built; the value enters
    ''' NodeFormat only when DefaultTreeNodeSettings runs.
    ''' </summary>
    Public Property OZFormatLength As Integer Implements ISettings.OZFormatLength
        Get
            Return _ozFormatLength
        End Get
        Set(value As Integer)
            _ozFormatLength = value
            Me.ChangeProperty(Of Integer)(_ozFormatLength, "OZFormatLength", value)
        End Set
    End Property

    Public Property AutoCompare As Boolean Implements ISettings.AutoCompare
        Get
            Return _autoCompare
        End Get
        Set(value As Boolean)
            _autoCompare = value
            Me.ChangeProperty(Of Boolean)(_autoCompare, "AutoCompare", value)
        End Set
    End Property

    Public Property ShowDiffItems As Boolean Implements ISettings.ShowDiffItems
        Get
            Return _showDiffItems
        End Get
        Set(value As Boolean)
            _showDiffItems = value
            Me.ChangeProperty(Of Boolean)(_showDiffItems, "ShowDiffItems", value)
        End Set
    End Property

    Public Property WorkDirectory As String Implements ISettings.WorkDirectory
        Get
            Return _workDirectory
        End Get
        Set(value As String)
            _workDirectory = value
            Me.ChangeProperty(Of String)(_workDirectory, "WorkDirectory", value)
        End Set
    End Property

    Public Property NavDiffItems As Boolean Implements ISettings.NavDiffItems
        Get
            Return _navDiffItems
        End Get
        Set(value As Boolean)
            _navDiffItems = value
            Me.ChangeProperty(Of Boolean)(_navDiffItems, "NavDiffItems", value)
        End Set
    End Property

    Public Property Font As System.Drawing.Font Implements ISettings.Font
        Get
            Return _font
        End Get
        Set(value As System.Drawing.Font)
            ' The given Font instance is kept as is, so caller and settings share it; only the
            ' copy path clones fonts.
            _font = value
            Me.ChangeProperty(Of System.Drawing.Font)(_font, "Font", value)
        End Set
    End Property

    Public Property FontColor As System.Drawing.Color Implements ISettings.FontColor
        Get
            Return _fontColor
        End Get
        Set(value As System.Drawing.Color)
            _fontColor = value
            Me.ChangeProperty(Of System.Drawing.Color)(_fontColor, "FontColor", value)
        End Set
    End Property

    Public Property BackGroundColor As System.Drawing.Color Implements ISettings.BackGroundColor
        Get
            Return _backGroundColor
        End Get
        Set(value As System.Drawing.Color)
            _backGroundColor = value
            Me.ChangeProperty(Of System.Drawing.Color)(_backGroundColor, "BackGroundColor", value)
        End Set
    End Property

    Public Property TreeBackColor As System.Drawing.Color Implements ISettings.TreeBackColor
        Get
            Return _treeBackColor
        End Get
        Set(value As System.Drawing.Color)
            _treeBackColor = value
            Me.ChangeProperty(Of System.Drawing.Color)(_treeBackColor, "TreeBackColor", value)
        End Set
    End Property

    Public Property TreeFont As System.Drawing.Font Implements ISettings.TreeFont
        Get
            Return _treeFont
        End Get
        Set(value As System.Drawing.Font)
            _treeFont = value
            Me.ChangeProperty(Of System.Drawing.Font)(_treeFont, "TreeFont", value)
        End Set
    End Property

    Public Property TreeFontColor As System.Drawing.Color Implements ISettings.TreeFontColor
        Get
            Return _treeFontColor
        End Get
        Set(value As System.Drawing.Color)
            _treeFontColor = value
            Me.ChangeProperty(Of System.Drawing.Color)(_treeFontColor, "TreeFontColor", value)
        End Set
    End Property

    Public Property SelNodeForeColor As System.Drawing.Color Implements ISettings.SelNodeForeColor
        Get
            Return _selNodeForeColor
        End Get
        Set(value As System.Drawing.Color)
            _selNodeForeColor = value
            Me.ChangeProperty(Of System.Drawing.Color)(_selNodeForeColor, "SelNodeForeColor", value)
        End Set
    End Property

    Public Property SelNodeBackColor As System.Drawing.Color Implements ISettings.SelNodeBackColor
        Get
            Return _selNodeBackColor
        End Get
        Set(value As System.Drawing.Color)
            _selNodeBackColor = value
            Me.ChangeProperty(Of System.Drawing.Color)(_selNodeBackColor, "SelNodeBackColor", value)
        End Set
    End Property

    Public Property PlainText As Boolean Implements ISettings.PlainText
        Get
            Return _plainText
        End Get
        Set(value As Boolean)
            _plainText = value
            Me.ChangeProperty(Of Boolean)(_plainText, "PlainText", value)
        End Set
    End Property

    Public Property TextSyncScroll As Boolean Implements ISettings.TextSyncScroll
        Get
            Return _textSyncScroll
        End Get
        Set(value As Boolean)
            _textSyncScroll = value
            Me.ChangeProperty(Of Boolean)(_textSyncScroll, "TextSyncScroll", value)
        End Set
    End Property

    Public Property Speed As Integer Implements ISettings.Speed
        Get
            Return _speed
        End Get
        Set(value As Integer)
            _speed = value
            Me.ChangeProperty(Of Integer)(_speed, "Speed", value)
        End Set
    End Property

    Public Property StartDiaShow As Boolean Implements ISettings.StartDiaShow
        Get
            Return _startDiaShow
        End Get
        Set(value As Boolean)
            _startDiaShow = value
            Me.ChangeProperty(Of Boolean)(_startDiaShow, "StartDiaShow", value)
        End Set
    End Property

    Public Property WordWrap As Boolean Implements ISettings.WordWrap
        Get
            Return _wordWrap
        End Get
        Set(value As Boolean)
            _wordWrap = value
            Me.ChangeProperty(Of Boolean)(_wordWrap, "WordWrap", value)
        End Set
    End Property

    Public Property FilterIndex As Integer Implements ISettings.FilterIndex
        Get
            Return _filterIndex
        End Get
        Set(value As Integer)
            _filterIndex = value
            Me.ChangeProperty(Of Integer)(_filterIndex, "FilterIndex", value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other settable properties, this setter raises no change events, and the list is
    ''' kept without copying.
    ''' </summary>
    Public Property TreeNodeSettings As IList(Of ITreeNodeSetting) Implements ISettings.TreeNodeSettings
        Get
            Return _TreeNodeSettings
        End Get
        Set(value As IList(Of ITreeNodeSetting))
            _TreeNodeSettings = value
        End Set
    End Property

    Public Property UnitReplacements As IUnitReplacements Implements ISettings.UnitReplacements
        Get
            Return _unitReplacements
        End Get
        Set(value As IUnitReplacements)
            ' Like TreeNodeSettings, this setter raises no change events and stores the given
            ' instance.
            _unitReplacements = value
        End Set
    End Property


#End Region

#Region "Properties Systemdefaults"

    ''' <summary>Vergleichsvariante</summary>
    Public Property Modus As ISettings.enMode Implements ISettings.Modus
        Get
            Return _modus
        End Get
        Set(value As ISettings.enMode)
            _modus = value
            Me.ChangeProperty(Of ISettings.enMode)(_modus, "Modus", value)
        End Set
    End Property

    ''' <summary>Testmodus</summary>
    Public ReadOnly Property TrialMode As Boolean Implements ISettings.TrialMode
        Get
            ' No setter: the value changes only by loading from the store or copying from other
            ' settings.
            Return _trialMode
        End Get
    End Property

    ''' <summary>Versionen</summary>
    Public ReadOnly Property Version As ISettings.enVersion Implements ISettings.Version
        Get
            Return _version
        End Get
    End Property

    ''' <summary>Lizenzen</summary>
    Public ReadOnly Property License As ISettings.enLicense Implements ISettings.License
        Get
            ' Read by Initialisation(Templates) to choose the template collection; set only
            ' through the copy path or CurrentVersion.
            Return _license
        End Get
    End Property

    ''' <summary>The licence that the licence binding gives (LoadLicense); License reads it.</summary>
    Friend WriteOnly Property CurrentVersion As ISettings.enLicense
        Set(value As ISettings.enLicense)
            ' Writes the licence field, so it changes which collection Initialisation(Templates)
            ' chooses on the next load.
            _license = value
        End Set
    End Property

    ''' <summary>The version that the licence binding gives (LoadLicense); Version reads it.</summary>
    Friend WriteOnly Property CurrentDisplayVersion As ISettings.enVersion
        Set(value As ISettings.enVersion)
            ' Initialisation overwrites this with the stored Version, or 0 when the key is
            ' missing.
            _version = value
        End Set
    End Property

    ''' <summary>Whether the licence binding named a full licence (LoadLicense).</summary>
    Friend isBindingFound As Boolean

    ''' <summary>Regionale Protkoll Einstellungen</summary>
    Public Property ProtocolRegion As ISettings.enRegion Implements ISettings.ProtocolRegion
        Get
            Return _protocolRegion
        End Get
        Set(value As ISettings.enRegion)
            _protocolRegion = value
            ' Events for this property carry the store key name Protocol_Region, not the property
            ' name.
            Me.ChangeProperty(Of ISettings.enRegion)(_protocolRegion, "Protocol_Region", value)
        End Set
    End Property

    ''' <summary>Regionale Protkoll Einstellungen</summary>
    Public Property ProtRegion As Integer Implements ISettings.ProtRegion
        Get
            ' Integer view of ProtocolRegion, converted with CInt on read.
            Return CInt(Me.ProtocolRegion)
        End Get
        Set(value As Integer)
            ' Goes through ProtocolRegion, so events fire with the name Protocol_Region; CType
            ' does not check the number, so 99 is kept as an enRegion value even if no member has
            ' that value.
            Me.ProtocolRegion = CType(value, ISettings.enRegion)
        End Set
    End Property

    ''' <summary>Soll das Protokoll immer überschrieben werden</summary>
    Public Property OverWriteProtocol As Boolean Implements ISettings.OverWriteProtocol
        Get
            Return _overWriteProtocol
        End Get
        Set(value As Boolean)
            _overWriteProtocol = value
            Me.ChangeProperty(Of Boolean)(_overWriteProtocol, "OverWriteProtocol", value)
        End Set
    End Property

    ''' <summary>Spaltenvorgaben</summary>
    Public Property ColumnInfo As String Implements ISettings.ColumnInfo
        Get
            Return _columnInfo
        End Get
        Set(value As String)
            _columnInfo = value
            Me.ChangeProperty(Of String)(_columnInfo, "ColumnInfo", value)
        End Set
    End Property

#End Region

#Region "Standardwerte Strukturbaum"

    ''' <summary>
    ''' Builds the default tree node layout. Each enPosFields member, as a String, is matched
    ''' against the case labels and yields one node with label, format, value type, order,
    ''' separator, selection and alignment. Nodes with a place get Order 1 to 10 (Text takes 6,
    ''' between GesamtBetrag at 5 and GAEB_PositionsCode at 7); the rest get -1. Members matching no
    ''' label are logged and left out.
    ''' </summary>
    Private Function DefaultTreeNodeSettings() As IList(Of ITreeNodeSetting)
        Try
            Dim nodeSettings As New List(Of ITreeNodeSetting)
            Dim posFields As Array = [Enum].GetValues(GetType(ISettings.enPosFields))
            If posFields IsNot Nothing Then
                ' For Each with As String converts each boxed enum value to a String, and that
                ' string is what the case labels below are compared with.
                For Each fieldName As String In posFields
                    Select Case fieldName
                        Case StringDecoder.GetString(-41250606)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "Menge"
                                .NodeFormat = StringDecoder.GetString(-41250598)
                                .FormatType = GetType(String)
                                .Order = 1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = True
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                ' NodeAlignment is a display text from MsgText, keyed by a label
                                ' plus the alignment name; without plugin text it falls back to
                                ' the second argument.
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250590) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250687)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "Zeile"
                                ' Zeile and Textzeile take their format from the current
                                ' _ozFormatLength, "11" with the default length.
                                .NodeFormat = _ozFormatLength.ToString()
                                .FormatType = GetType(String)
                                .Order = 2
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = True
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250590) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250598)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "Textzeile"
                                .NodeFormat = _ozFormatLength.ToString()
                                .FormatType = GetType(String)
                                .Order = 3
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250663)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "GAEB_Kurztext"
                                .NodeFormat = StringDecoder.GetString(-41250655)
                                ' GAEB_Kurztext, Text and every node after Start use Double as
                                ' FormatType; the others use String.
                                .FormatType = GetType(Double)
                                .Order = 4
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = True
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250642)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "GesamtBetrag"
                                .NodeFormat = StringDecoder.GetString(-41250663)
                                .FormatType = GetType(String)
                                .Order = 5
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = True
                                ' GesamtBetrag is the only node aligned right, with its own
                                ' fallback alignment text.
                                .Alignment = ITreeNodeSetting.enAlignment.Right
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250634))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250491)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "GAEB_PositionsCode"
                                .NodeFormat = StringDecoder.GetString(-41250483)
                                .FormatType = GetType(String)
                                .Order = 7
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = True
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250476)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "GAEB_PositionsFlags"
                                .NodeFormat = StringDecoder.GetString(-41250468)
                                .FormatType = GetType(String)
                                .Order = 8
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250457)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "Text"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = 6
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = True
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250434)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "Start"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = 9
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        ' A member matching this label adds no node, since the case has no body.
                        Case StringDecoder.GetString(-41250554)
                        Case StringDecoder.GetString(-41250543)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "GAEB_Einheit"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = 10
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250536)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = StringDecoder.GetString(-41250525)
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                ' From here on every node gets Order -1 and IsSelected False.
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250511)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = StringDecoder.GetString(-41250504)
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250355)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "EndeCode"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250348)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = StringDecoder.GetString(-41250337)
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250313)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "EP_Art"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250306)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "ZEinheit"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250423)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "GPU"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250416)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "StdLB"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250405)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "SummeBedingung"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250398)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "SummenFaktor"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250387)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "QuantityFactor"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case StringDecoder.GetString(-41250380)
                            Dim nodeSetting = Me._Compare.GetObject(Of ITreeNodeSetting)(Me.objectFactory)
                            With nodeSetting
                                .NodeLabel = "Ref_Text"
                                .NodeFormat = StringDecoder.GetString(-41250449)
                                .FormatType = GetType(Double)
                                .Order = -1
                                .Separator = StringDecoder.GetString(-41246970)
                                .IsSelected = False
                                .Alignment = ITreeNodeSetting.enAlignment.Left
                                .NodeAlignment = MsgText(StringDecoder.GetString(-41250679) & .Alignment.ToString(), StringDecoder.GetString(-41250571))
                            End With
                            nodeSettings.Add(nodeSetting)
                        Case Else
                            ' An unmatched member only produces a log entry; the list is still
                            ' returned without it.
                            Me.logger.Error(StringDecoder.GetString(-41250369))
                    End Select
                Next
            End If
            ' Returned even when empty; Initialisation serializes it as the fallback for the
            ' stored TreeNodeSettings.
            Return nodeSettings
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Systemeinstellungen"

    ''' <summary>
    ''' Clears every key under partName, including column visibility entries, puts the fields back
    ''' to the values of their initializers, then runs Initialisation again so templates, tree nodes
    ''' and unit replacements are rebuilt from fresh defaults.
    ''' </summary>
    Public Sub ResetToDefaults() Implements ISettings.ResetToDefaults
        Try
            settingsStore.ClearAll(Me.partName, True)
            ' Only prints the remaining key count to debug output; it has no effect on the reset.
            Debug.Print(settingsStore.KeyList(Me.partName, True).Count.ToString())
            ' The fields return to their initial values, so the reload falls back to them.
            _autoCompare = True
            _saveCurrentSettings = True
            _ozFormatLength = 11
            _showStatistic = True
            _showDiffItems = False
            _filterIndex = 0
            _navDiffItems = True
            _font = New System.Drawing.Font("Courier New", 10)
            _fontColor = System.Drawing.Color.Black
            _backGroundColor = System.Drawing.Color.Yellow
            _treeBackColor = System.Drawing.Color.White
            _treeFont = New System.Drawing.Font("Courier New", 10)
            _treeFontColor = System.Drawing.Color.Black
            _selNodeForeColor = System.Drawing.Color.Black
            _selNodeBackColor = System.Drawing.Color.DarkGray
            _plainText = True
            _wordWrap = False
            _speed = 500
            _startDiaShow = True
            _textSyncScroll = True
            _modus = ISettings.enMode.CurrentUnit
            _showProtocol = True
            _protocolRegion = ISettings.enRegion.DefaultRegion
            _overWriteProtocol = True
            _columnInfo = String.Empty
            ' Must follow ClearAll and the field resets; otherwise stored entries or old field
            ' values would be reloaded instead of the defaults.
            Me.Initialisation()
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface Implementierung IChangeTracker"

    ''' <summary>
    ''' Returns the tracker, resolving it with the constructor's key and this instance if the field
    ''' is still Nothing. Every forwarding member except IsChanged and RollbackChanges goes through
    ''' here, so calling them can create the tracker.
    ''' </summary>
    Private Function oChangeTracker() As IChangeTracker
        If (_changeTracker Is Nothing) Then _changeTracker = objectFactory.Resolve(Of IChangeTracker)("de.RIB.PrileTix.Compare.TEXCompareSettings", New Object() {Me})

        Return _changeTracker
    End Function

#Region "Functions"

    Private Sub ChangingProperty(ByVal name As String)
        RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(name))
    End Sub

    Private Sub PropertyChange(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    ''' <summary>
    ''' Sets a backing field between PropertyChanging and PropertyChanged.
    ''' </summary>
    Private Sub ChangeProperty(Of T)(ByRef field As T, ByVal name As String, ByVal value As T)
        ChangingProperty(name)
        field = value
        PropertyChange(name)
    End Sub

    ''' <summary>
    ''' One method serves both IChangeTracker and System.ComponentModel.IChangeTracking.
    ''' </summary>
    Public Sub AcceptChanges() Implements IChangeTracker.AcceptChanges, System.ComponentModel.IChangeTracking.AcceptChanges
        Me.oChangeTracker().AcceptChanges()
    End Sub

    Public Sub BeginEdit() Implements IChangeTracker.BeginEdit
        Me.oChangeTracker().BeginEdit()
    End Sub

    Public Function Buffer() As System.Collections.Generic.IList(Of System.Collections.Generic.KeyValuePair(Of String, Object)) Implements IChangeTracker.Buffer
        ' Forwards to the tracker's buffer of name/value pairs; the returned list is the tracker's
        ' own.
        Return Me.oChangeTracker().Buffer
    End Function

    Public Sub EndEdit() Implements IChangeTracker.EndEdit
        Me.oChangeTracker().EndEdit()
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property IsChanged As Boolean Implements IChangeTracker.IsChanged, System.ComponentModel.IChangeTracking.IsChanged
        Get
            ' Reads the field directly instead of going through oChangeTracker, so asking never
            ' creates a tracker, and no tracker means False.
            If Me._changeTracker IsNot Nothing AndAlso Me._changeTracker.IsChanged Then Return True
            Return False
        End Get
    End Property

#End Region

#End Region

#Region "Interface Implementierung IEditable"

    Public Function Redo() As Boolean Implements IChangeTracker.Redo
        ' Returns the tracker's result; this call may create the tracker first.
        Return Me.oChangeTracker().Redo
    End Function

    Public Sub RollbackChanges() Implements IChangeTracker.RollbackChanges
        ' Does nothing when no tracker exists; only then is oChangeTracker called, and it returns
        ' the existing one.
        If Me._changeTracker IsNot Nothing Then Me.oChangeTracker().RollbackChanges()
    End Sub

    Public Function Undo() As Boolean Implements IChangeTracker.Undo
        Return Me.oChangeTracker().Undo
    End Function

#End Region

#Region "Methoden Private Members"

    ''' <summary>
    ''' Forwards to the tracker's original values and may create the tracker first.
    ''' </summary>
    Public Function OrigValues() As System.Collections.Generic.IDictionary(Of String, Object) Implements IChangeTracker.OrigValues
        Return Me.oChangeTracker().OrigValues
    End Function

    ''' <summary>
    ''' Uses the column name itself as store key under partName, sharing the key space with the
    ''' named settings, so a column named like a setting key such as "Speed" reads that setting's
    ''' entry.
    ''' </summary>
    Public Function GetColVisible(colName As String, [default] As Boolean) As Boolean Implements ISettings.GetColVisible
        Try
            Return settingsStore.LoadOrDefault(colName, [default], partName)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes straight to the store, independent of Save; ResetToDefaults and ReleaseStore remove
    ''' these entries along with the rest of partName.
    ''' </summary>
    Public Sub SetColVisible(colName As String, visible As Boolean) Implements ISettings.SetColVisible
        Try
            settingsStore.Store(visible, colName, partName)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes every stored key under partName but keeps the in-memory values, so a later Save
    ''' writes them all back, while column visibility entries stay gone until set again.
    ''' </summary>
    Public Sub ReleaseStore() Implements ISettings.ReleaseStore
        Try
            settingsStore.ClearAll(partName, True)
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
