' Acts as the import plugin: Create classifies a file by its extension and its first ten non-empty
' lines, then gets a settings object and an import object for that structure type from the object
' factory. For some types it also attaches a Buffer that holds the file name and text encoding.
' Initialize must run first, because it loads the factory mappings and resolves the core and
' settings. Create then loads the price catalogs once from CatalogDir and prepares lazy TML
' support over them. The chosen import object, its type and the catalogs stay in fields and are
' read through the IImport properties.
Imports PrileTix.Import.Contracts
Imports log4net
Imports System.Reflection
Imports ObjectFactory.Contracts
Imports PrileTix.Contracts
Imports UIControls.Contracts
Imports ISettings = PrileTix.Import.Contracts.ISettings


Public Class Import
    Inherits PluginBase
    Implements IImport



    ''' <summary>
    ''' Nothing means the catalogs are not loaded yet; LoadCatalogs uses this as its only-once
    ''' guard.
    ''' </summary>
    Private _objectCatalogs As IObjectCatalogs = Nothing
    Private _settings As ISettings
    ''' <summary>
    ''' Overwritten on every Create call, including calls that end in NoObject or ErrorCreate.
    ''' </summary>
    Private _importType As IDocumentStructure.StructureType = IDocumentStructure.StructureType.None
    Private _core As ICore = Nothing
    Private _importObject As IImportObject
    ''' <summary>
    ''' Kept across Create calls; a branch that does not assign it leaves the encoding from an
    ''' earlier file in place.
    ''' </summary>
    Private _encoding As System.Text.Encoding = Nothing
    Private _pluginDirectory As System.IO.DirectoryInfo = Nothing
    ''' <summary>
    ''' Stays Nothing until LoadCatalogs has run, so reading TMLSupport before the first Create call
    ''' fails.
    ''' </summary>
    Private _tmlSupport As Lazy(Of ITMLSupport) = Nothing
    ''' <summary>
    ''' Set when the object is constructed; Initialize separately assigns the inherited Log property
    ''' from the same logger name.
    ''' </summary>
    Private _log As ILog = log4net.LogManager.GetLogger(GetType(Import))
    Private _common As ICommon = Nothing

    Sub New(factory As IObjectFactory, notifier As INotifier)
        MyBase.New(factory, notifier)
        ' Hands the factory to ObjectCreator before any GetInstance call, since every lookup in
        ' this class goes through ObjectCreator.
        ObjectCreator.SetFactory(factory)
    End Sub

    Public Overrides Sub Initialize(ByVal initUI As Boolean)

        Try
            Log = log4net.LogManager.GetLogger(GetType(Import))
            ' The plugin's own assembly folder is the base for the mapping files and for the
            ' plugin directory check below.
            Dim assemblyDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' The mapping files must be loaded before the GetInstance calls below, which resolve
            ' names through the factory. Create later relies on "ISettings", "IProcSettings" and
            ' "ITemplateSettings", each a settings mapping file of its own.
            Factory.LoadMappings(New System.IO.FileInfo(System.IO.Path.Combine(assemblyDir, "Mappings.xml")))

            ' Unlike the Mappings.xml call, these paths are joined with a backslash by string
            ' concatenation, so they depend on Windows path separators.
            Factory.LoadMappings(New System.IO.FileInfo(assemblyDir + "\objectsettings.xml"))
            Factory.LoadMappings(New System.IO.FileInfo(assemblyDir + "\objectsettings-proc.xml"))
            Factory.LoadMappings(New System.IO.FileInfo(assemblyDir + "\objectsettings-template.xml"))

            ' Core is registered by the program under "Core".
            _core = ObjectCreator.GetInstance(Of ICore)(Log, "Core")

            ' Resolved under "IImportSettings" and kept as the plugin-wide Settings; Create
            ' obtains a separate settings object per file.
            _settings = ObjectCreator.GetInstance(Of ISettings)(Log, "IImportSettings", Factory)

            ' Registers this instance so that objects the factory creates later can resolve it by
            ' the IImport contract name.
            Factory.AddSingletonObject(Of IImport)(Me, "PrileTix.Import.Contracts.IImport")
            ' A failure to build Common is logged but not rethrown, so Initialize continues with
            ' _common left as Nothing.
            Try
                _common = New Common
                Factory.AddSingletonObject(Of ICommon)(_common, "PrileTix.Import.Contracts.ICommon")
            Catch ex As Exception
                _log.Error(ex)
            End Try

            _pluginDirectory = New System.IO.DirectoryInfo(assemblyDir)
            ' The directory comes from the loaded assembly's location, so it normally exists; if
            ' it does not, the outer catch logs the error and rethrows it.
            If Not _pluginDirectory.Exists Then Throw New ArgumentException("CatalogDir: " + _pluginDirectory.FullName + " does not exist!")
            ' Set only after every earlier step has succeeded; any throw above skips it.
            _IsInit = True
        Catch ex As Exception
            _log.Error(ex)
            Throw
        End Try
    End Sub

    Private _catalogDir As String = String.Empty

    Public Property CatalogDir() As String Implements IImport.CatalogDir
        Get
            ' An empty backing value selects the default; setting CatalogDir to an empty string
            ' restores it, and the value must not be Nothing because Length is read here.
            If _catalogDir.Length > 0 Then Return _catalogDir
            Dim assemblyDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' For example, an assembly in C:\App\Plugins gives C:\App\Plugins\Data\Prices.
            Return IO.Path.Combine(IO.Path.GetFullPath(assemblyDir), "Data", "Prices")
        End Get
        Set(value As String)
            _catalogDir = value
        End Set
    End Property

    Private Sub LoadCatalogs()
        Dim filenamecatalog As String
        Try
            ' Returns at once after the first successful load, so a CatalogDir change made after
            ' the first Create call has no effect on the loaded catalogs.
            If _objectCatalogs IsNot Nothing Then Return
            filenamecatalog = IO.Path.GetFullPath(IO.Path.Combine(CatalogDir, "catalogs.xml"))

            ' A missing catalogs.xml ends the load here; the catch logs the error and rethrows it,
            ' and Create does not catch it, so the exception reaches Create's caller.
            If Not IO.File.Exists(filenamecatalog) Then Throw New IO.IOException("File does not exist!" + vbTab + filenamecatalog + ".")
            _objectCatalogs = ObjectCreator.GetInstance(Of IObjectCatalogs)(Log, "PrileTix.Import.Contracts.IObjectCatalogs", Factory, filenamecatalog)
            ' Built only after _objectCatalogs is assigned, so CreateTMLSupport can rely on the
            ' catalogs being present; Lazy runs that factory at most once, on the first read of
            ' Value.
            _tmlSupport = New Lazy(Of ITMLSupport)(AddressOf GetTMLSupport)
        Catch ex As Exception
            _log.Error(ex)
            Throw
        End Try
    End Sub

    Private Function CreateTMLSupport() As ITMLSupport

        ' Passes the catalog for StructureType.Catalog from the loaded catalogs to the ITMLSupport
        ' mapping.
        Return ObjectCreator.GetInstance(Of ITMLSupport)(Log, "PrileTix.Import.Contracts.ITMLSupport", _objectCatalogs.GetObjectCatalog(IDocumentStructure.StructureType.Catalog))
    End Function

    Public Overrides Sub AfterInit()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub Terminate(ByRef cancel As Boolean)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public ReadOnly Property TMLSupport() As ITMLSupport Implements IImport.TMLSupport
        Get
            Return _tmlSupport.Value
        End Get
    End Property

    Public ReadOnly Property ObjectCatalogs() As IObjectCatalogs Implements IImport.ObjectCatalogs
        Get
            Return _objectCatalogs
        End Get
    End Property

    Public Function Create(ByVal FileName As String) As CreateImportResult Implements IImport.Create
        Dim settObj As ISettings = Nothing
        ' Runs outside the Try below, so a catalog load failure propagates instead of returning
        ' ErrorCreate.
        LoadCatalogs()
        ' DetectStructureType never throws; unreadable or unknown files come back as None and take
        ' the NoObject branch.
        _importType = DetectStructureType(FileName)

        Try

            ' Example: job.x51 whose text starts with "#submt#" and contains "#list" is detected
            ' as LV, gets IProcSettings and IGAEBImport, and returns isGaebOrXML straight away, so
            ' no Buffer is attached to it.
            Select Case ImportType
                Case IDocumentStructure.StructureType.Positions
                    settObj = ObjectCreator.GetInstance(Of ISettings)(Log, "ISettings", Factory)
                    settObj.StructureType = ImportType
                    _importObject = ObjectCreator.GetInstance(Of IImportObject)(Log, "IPositionsImport", Factory, settObj, Me)
                    ' Positions files are read with code page 850.
                    _encoding = System.Text.Encoding.GetEncoding(850)
                Case IDocumentStructure.StructureType.BEWering, IDocumentStructure.StructureType.GAEBAufmass, _
                     IDocumentStructure.StructureType.LV, IDocumentStructure.StructureType.VV
                    settObj = ObjectCreator.GetInstance(Of ISettings)(Log, "IProcSettings", Factory)
                    settObj.StructureType = ImportType
                    _importObject = ObjectCreator.GetInstance(Of IImportObject)(Log, "IGAEBImport", Factory, settObj, Me)
                    ' Returns before the Buffer setup below, so the GAEB import object is left
                    ' without a Buffer by this method.
                    Return CreateImportResult.isGaebOrXML
                Case IDocumentStructure.StructureType.ICatalogGroup,
                    IDocumentStructure.StructureType.ICatalogSubGroup,
                    IDocumentStructure.StructureType.ICatalogItem,
                    IDocumentStructure.StructureType.IProcGroup
                    settObj = ObjectCreator.GetInstance(Of ISettings)(Log, "ITemplateSettings", Factory)
                    settObj.StructureType = ImportType
                    _importObject = ObjectCreator.GetInstance(Of IImportObject)(Log, "ICatalogImport", Factory, settObj, Me)

                    ' The True argument lets StreamReader detect the encoding from a byte order
                    ' mark; CurrentEncoding only reflects that after the first Read, and without a
                    ' mark it stays at the reader's UTF-8 default.
                    Using sr As New System.IO.StreamReader(FileName, True)
                        sr.Read()
                        _encoding = sr.CurrentEncoding
                    End Using
                Case IDocumentStructure.StructureType.isGaebOrXML
                    ' GAEB DA XML: the XML import with its own settings, which keep the GAEB XML
                    ' version the XML import reads its template by.
                    settObj = ObjectCreator.GetInstance(Of ISettings)(Log, "IGAEBXMLSettings", Factory)
                    _importObject = ObjectCreator.GetInstance(Of IImportObject)(Log, "IGAEBXMLImport", Factory, settObj, Me)
                    _encoding = System.Text.Encoding.UTF8
                Case IDocumentStructure.StructureType.None
                    _importObject = Nothing
                    _encoding = System.Text.Encoding.GetEncoding(850)
                    Return CreateImportResult.NoObject
                Case Else
                    ' Recognised types with no branch here clear _importObject and return without
                    ' touching _encoding, which keeps whatever an earlier call set.
                    _importObject = Nothing
                    Return CreateImportResult.isGaebOrXML
            End Select

            ' Only the Positions, catalog and GAEB XML branches reach this block; each call
            ' creates a fresh Buffer, so nothing carries over from the previous file.
            If _importObject IsNot Nothing Then
                _importObject.Buffer = New Buffer(Factory)
                _importObject.Buffer.FileName = FileName
                _importObject.Buffer.Encoding = _encoding
            End If
            Return CreateImportResult.OK
        Catch ex As Exception
            _log.Error(ex)
            ' Any failure while building the objects clears the import object, so ImportObject
            ' never returns a half-configured instance from this call.
            _importObject = Nothing
            Return CreateImportResult.ErrorCreate
        End Try
    End Function

    Public ReadOnly Property ImportObject() As IImportObject Implements IImport.ImportObject
        Get
            Return _importObject
        End Get
    End Property

    Private Function DetectStructureType(fileName As String) As IDocumentStructure.StructureType
        Try
            Dim strLine As String
            Dim sb As New System.Text.StringBuilder()
            ' Declared outside the inner Try so the Finally block can close whatever reader was
            ' opened.
            Dim sr As System.IO.StreamReader = Nothing
            Dim strStructure As String
            Dim lngLine As Integer
            Dim myFileID As IDocumentStructure.StructureType = IDocumentStructure.StructureType.None

            Try
                ' Raised inside the inner Try, rethrown there, and caught by the outer handler,
                ' which turns a missing file into None.
                If Not System.IO.File.Exists(fileName) Then Throw New ArgumentException("File does not exist!" + vbTab + fileName + ".")

                strLine = String.Empty
                sr = New System.IO.StreamReader(fileName)
                ' Reads at most ten lines; ReadLine returns Nothing at end of file, and the
                ' IsNullOrEmpty check drops both those and blank lines.
                For lngLine = 1 To 10
                    strLine = sr.ReadLine
                    If Not String.IsNullOrEmpty(strLine) Then sb.AppendLine(strLine)
                Next
            Catch
                Throw
            Finally
                If sr IsNot Nothing Then sr.Close()
            End Try

            ' Lower-casing makes every marker test below case-insensitive; LTrim removes only
            ' leading whitespace, so StartsWith looks at the first non-blank text.
            strStructure = LTrim(sb.ToString.ToLower())

            Dim strExt As String
            Dim myFile As New System.IO.FileInfo(fileName)
            ' The extension is lower-cased as well, so ".D51" and ".d51" take the same branch.
            strExt = myFile.Extension.ToLower()
            Select Case strExt
                Case ".d50", ".d51", ".d60", ".d61", ".d70", ".d71", ".p50", ".p51", ".p60", ".p61", ".p70", ".p71"
                    ' Positions are recognised by "#01" or "#02"; a file starting with "#submt#"
                    ' is split further, and the tests run in order, so "#revnr2#" wins over
                    ' "#list", which wins over "#ofnr#".
                    If strStructure.StartsWith("#01") Or strStructure.StartsWith("#02") Then
                        myFileID = IDocumentStructure.StructureType.Positions
                    ElseIf strStructure.StartsWith("#submt#") Then
                        If strStructure.Contains("#revnr2#") Then
                            myFileID = IDocumentStructure.StructureType.GAEBAufmass
                        ElseIf strStructure.Contains("#list") Then
                            myFileID = IDocumentStructure.StructureType.LV
                        ElseIf strStructure.Contains("#ofnr#") Then
                            myFileID = IDocumentStructure.StructureType.BEWering
                        Else
                            myFileID = IDocumentStructure.StructureType.VV
                        End If
                    Else
                        ' unbekanntes File für Amt
                    End If
                ' Same "#submt#" classification as above, but without the Positions alternative.
                Case ".x50", ".x51", ".x52", ".x60", ".x61", ".x70", ".x71", ".xp0", ".xp1"
                    If strStructure.StartsWith("#submt#") Then
                        If strStructure.Contains("#revnr2#") Then
                            myFileID = IDocumentStructure.StructureType.GAEBAufmass
                        ElseIf strStructure.Contains("#list") Then
                            myFileID = IDocumentStructure.StructureType.LV
                        ElseIf strStructure.Contains("#ofnr#") Then
                            myFileID = IDocumentStructure.StructureType.BEWering
                        Else
                            myFileID = IDocumentStructure.StructureType.VV
                        End If
                    Else
                        ' unbekanntes File für Amt
                    End If
                Case ".v55", ".v56", ".p55", ".p56", ".v75", ".v76", ".p75", ".p76"
                    ' With the "#a45" prefix, the type depends on the first marker found in the
                    ' order "#a92", "#a78", "#a82", and stays None if none is present; without the
                    ' prefix the file counts as a catalog group whatever its content.
                    If strStructure.StartsWith("#a45") Then
                        If strStructure.Contains("#a92") Then
                            myFileID = IDocumentStructure.StructureType.ICatalogSubGroup
                        ElseIf strStructure.Contains("#a78") Then
                            myFileID = IDocumentStructure.StructureType.ICatalogItem
                        ElseIf strStructure.Contains("#a82") Then
                            myFileID = IDocumentStructure.StructureType.IProcGroup
                        End If
                    Else
                        myFileID = IDocumentStructure.StructureType.ICatalogGroup

                    End If
                Case ".nw0", ".nw1"
                    If strStructure.StartsWith("<?xml") Then
                        myFileID = IDocumentStructure.StructureType.isGaebOrXML
                    End If
                Case ".ugr", ".sgr", ".ftr"
                    ' Both the prefix test and the "<subgroup" test must pass; otherwise the file
                    ' stays None.
                    If strStructure.StartsWith("#01") Or strStructure.StartsWith("<groupdata") Then
                        If strStructure.Contains("<subgroup") Then
                            myFileID = IDocumentStructure.StructureType.ICatalogUGroup
                        End If
                    End If
                Case ".tml"
                    ' Same two-step test as the group files, using "<itemdata" and "<item".
                    If strStructure.StartsWith("#01") Or strStructure.StartsWith("<itemdata") Then
                        If strStructure.Contains("<item") Then
                            myFileID = IDocumentStructure.StructureType.ICatalogTml
                        End If
                    End If
                ' The cases from here on are decided by extension alone, without looking at the
                ' file's content.
                Case ".grn", ".gru"
                    myFileID = IDocumentStructure.StructureType.ICatalogKennzeichnungen
                Case ".a51", ".a52", ".a83", ".a84"
                    myFileID = IDocumentStructure.StructureType.VergabeverAngebote
                Case ".v50", ".v51"
                    myFileID = IDocumentStructure.StructureType.Vergabeverfahren
                Case ".v80", ".v81"
                    myFileID = IDocumentStructure.StructureType.VergabeverInsert
                Case ".procg"
                    myFileID = IDocumentStructure.StructureType.IProcCatalogGroup
                Case ".filterdata"
                    myFileID = IDocumentStructure.StructureType.IFilter

                Case Else
                    ' For any other extension, only text that starts with "<gaeb" counts as GAEB
                    ' XML; a file that opens with an "<?xml" prolog stays None here.
                    If strStructure.StartsWith("<gaeb") Then
                        myFileID = IDocumentStructure.StructureType.isGaebOrXML
                    Else
                        ' unbekanntes File
                        Log.Debug(String.Format("unbekanntes File '{0}'", strExt))
                    End If
            End Select
            Return myFileID
        Catch ex As Exception
            Log.Error(ex)
        End Try
        ' Reached only when the outer catch has logged an exception.
        Return IDocumentStructure.StructureType.None
    End Function

    Private Function LoadImportObject(ByVal fileName As String, ByVal structureType As IDocumentStructure.StructureType) As IImportObject
        Dim sen As String

        Try
            ' Works only on the object Create prepared; when Create left it as Nothing, this
            ' returns Nothing without showing progress.
            If _importObject IsNot Nothing Then
                ClearProgress(Me)
                sen = MsgText("ImportPlugin", "Import file {0}", New System.IO.FileInfo(fileName).Name)
                StartProgressGroup(Me, 3, 1, sen)
                Try
                    ' Both listed results do nothing, and other results are not handled, so
                    ' processing continues below whatever the load reports.
                    Select Case _importObject.Buffer.LoadFromFile(fileName, _encoding)
                        Case IBuffer.LoadFromFileResults.CanceledByUser, _
                             IBuffer.LoadFromFileResults.OK

                    End Select
                Catch ex As Exception
                    ShowMessageBox(MsgText("FileLoad", "Load file {0}", "Error load file {0}" + vbTab + "{1}", fileName, ex.Message), String.Empty, INotifier.TaskDialogButtons.OK, INotifier.TaskDialogIcons.Error)
                    ' A load exception shows the message and returns early, which skips
                    ' MakeStructure, MakeTML and EndProgressGroup.
                    Return _importObject
                End Try

                ' The structure is built before the TML, after the buffer has been filled.
                _importObject.MakeStructure("1")
                _importObject.MakeTML("1")
                EndProgressGroup(Me)
            End If

            Return _importObject
        Catch ex As Exception
            ' Both branches rethrow; the first also logs a warning when a debugger is attached and
            ' the machine name contains "devbox".
            If Debugger.IsAttached AndAlso My.Computer.Name.ToLower().Contains("devbox") Then
                Log.Warn(ex)
                Throw
            End If
            Throw
        End Try
    End Function


    Private Function GetMappingName(ByVal structureType As IDocumentStructure.StructureType) As String
        Try
            ' Positions, the four GAEB procurement types and three of the catalog types map to
            ' names; every other type, including ICatalogGroup, gets an empty string.
            Select Case structureType
                Case IDocumentStructure.StructureType.Positions
                    Return "IPositionsStructure"
                Case IDocumentStructure.StructureType.BEWering, IDocumentStructure.StructureType.GAEBAufmass, IDocumentStructure.StructureType.LV, _
                    IDocumentStructure.StructureType.VV
                    Return "ICCSettings"
                Case IDocumentStructure.StructureType.ICatalogSubGroup, IDocumentStructure.StructureType.ICatalogItem, IDocumentStructure.StructureType.IProcGroup
                    Return "ICatalogStructure"
                Case Else
                    Return String.Empty
            End Select
        Catch
            Throw
        End Try
    End Function


    Public ReadOnly Property ImportType() As IDocumentStructure.StructureType Implements IImport.ImportType
        Get
            Return _importType
        End Get
    End Property

    Public Property Settings() As ISettings Implements IImport.Settings
        Get
            Return _settings
        End Get
        Set(ByVal value As ISettings)
            _settings = value
        End Set
    End Property


#Region "IPlugin implementation"

    Public Overrides ReadOnly Property ID() As System.Guid
        Get
            ' Parsed on every read; the fixed GUID keeps the plugin's identity the same across
            ' runs.
            Return System.Guid.Parse("{BC72325C-E9EE-4C2D-ADD6-6EE770C4E94E}")
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ImportPlugin"
        End Get
    End Property

    Public Overrides ReadOnly Property Version() As System.Version
        Get
            ' Taken from the plugin assembly, so the reported version follows that assembly's
            ' build.
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        End Get
    End Property

    Public Overrides ReadOnly Property AssemblyName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
        End Get
    End Property



#Region "Location"
    Protected Overrides ReadOnly Property Location() As System.IO.DirectoryInfo
        Get
            ' Resolves to the same folder Initialize uses for the mapping files.
            Return New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
        End Get
    End Property
#End Region

    Public Overrides Sub AfterSelection()
        Try

        Catch ex As Exception
            Throw
        End Try


    End Sub

    Public Overrides Sub BeforeLostSelection()

    End Sub

    Public Overrides Sub FilesSelected(sender As PrileTix.Contracts.IPlugin, ParamArray fileNames() As String)
        Try
            ' Only logs a warning when the selection event comes from this plugin; files are not
            ' opened through this path.
            If sender Is Me Then
                Log.Warn("GABAufmassAPlugin should be Inactive!")
            End If

        Catch
            Throw
        End Try

    End Sub

    Public Overrides Function GetOptionLinks(pageIndex As Integer) As System.Collections.Generic.Dictionary(Of String, System.Windows.Forms.Control)
        Try

            ' Returning Nothing here and in GetOptionPages means the plugin provides no option
            ' pages or links.
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    Public Overrides Function GetOptionPages() As System.Collections.Generic.Dictionary(Of Integer, String)
        Try
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    Public Overrides Function OnAction(actionKey As String, ParamArray params() As Object) As Object
        Try

            Return Nothing
        Catch
            Throw
        End Try
    End Function

    Public Overrides Sub SelectedLanguageChanged(language As String)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub TabPageClosing(sender As PrileTix.Contracts.IPlugin, tabPageName As String, ByRef cancel As Boolean)
        Try

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub SelectedTabPageChanged(tabPage As PrileTix.Contracts.UIControl)

    End Sub

    Public Overrides Sub TabPageClosed(sender As PrileTix.Contracts.IPlugin, tabPageName As String)
    End Sub

    Public Overrides Function GetHelpFileName() As String

        Return String.Empty
    End Function

    Public Overrides Function GetVideos() As Uri

        Return Nothing
    End Function

    Public Overrides Sub WillFileOpen(dlg As System.Windows.Forms.OpenFileDialog, ByRef cancel As Boolean)
        Try
            ' Only logs; cancel is left unchanged, so the host's open dialog proceeds as usual.
            Log.Warn("WillFileOpen should be INACTIVE!")
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Overrides Sub WillFileSave(Dlg As System.Windows.Forms.SaveFileDialog, ByRef cancel As Boolean)
    End Sub

    Public Overrides Sub WillFileSaveAs(Dlg As System.Windows.Forms.SaveFileDialog, ByRef cancel As Boolean)

    End Sub

    Public Overrides Sub ApplyLanguage(language As String)

    End Sub

    Public Overrides Sub ApplyVisualStyle(style As UIControls.Contracts.Extensions.UIStyle, ParamArray params() As Object)

    End Sub

    Public Overrides Sub SelectedNavbarPanelChanged(navBarPanel As PrileTix.Contracts.UIControl)

    End Sub

    Public Overrides Sub SelectedRibbonTabChanged(ribbonTab As PrileTix.Contracts.UIControl)

    End Sub

    Public Overrides Function WillProjectOpen(ByRef cancel As Boolean) As PrileTix.Contracts.IProject

        ' Returning Nothing means this plugin does not supply a project to open.
        Return Nothing
    End Function

    Public Overrides Sub WillProjectSave(project As PrileTix.Contracts.IProject, ByRef cancel As Boolean)

    End Sub

    Public Overrides Sub WillProjectSaveAs(project As PrileTix.Contracts.IProject, ByRef cancel As Boolean)

    End Sub

    Public Overrides Sub OnNotificationClick(notification As UIControls.Contracts.INotification)
        Try

        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Function GetTMLSupport() As ITMLSupport
        ' Used as the Lazy factory delegate so the ITMLSupport lookup waits until TMLSupport is
        ' first read.
        Return CreateTMLSupport()
    End Function

#End Region

End Class
