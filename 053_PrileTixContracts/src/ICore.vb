Imports C1.Win.C1Ribbon
Imports Localization.Contracts
Imports ObjectFactory.Contracts
Imports SqlConnector.Contracts
Imports TCPIPConnector.Contracts
Imports ttActivator.Contracts
Imports System.Windows.Forms

Public Interface ICore
	Event OnAction(ByVal key As String, ByVal params As Object())

	ReadOnly Property Settings() As ISettings
	ReadOnly Property Licensing() As ILicensing
	ReadOnly Property PluginController() As IPluginController
	ReadOnly Property Language() As ILanguage
	ReadOnly Property Notifier() As INotifier
	ReadOnly Property InnerException() As System.Exception
	ReadOnly Property Security() As Security.Contracts.ISecurity
	ReadOnly Property XML() As IXML
       ReadOnly Property Files() As IFiles
       ReadOnly Property LicenceLegacy() As ILicenseLegacy
       ReadOnly Property Forms() As IForms
       ReadOnly Property IPClient() As IClient
       ReadOnly Property Dirs() As IDirs
       ReadOnly Property GAEB() As IGAEB

	''' <summary>
	''' InitUser, LoadPlugins and InitLicensing take no arguments, so the caller decides the order
	''' in which they run; this type does not fix it.
	''' </summary>
	Sub InitUser()
	Sub LoadPlugins()
	Sub InitLicensing()
	ReadOnly Property Translate() As ITranslate
	ReadOnly Property License() As ILicense
	ReadOnly Property Factory() As IObjectFactory
	''' <summary>
	''' SysDB, LngDB and ProjDB share the ISqlConnector type, so the type system does not stop one
	''' connector being passed where another is meant.
	''' </summary>
	ReadOnly Property SysDB() As ISqlConnector
	ReadOnly Property LngDB() As ISqlConnector
	ReadOnly Property ProjDB() As ISqlConnector
	ReadOnly Property InstallInfo() As String
	ReadOnly Property DebugMode() As Boolean

	Property SelectedLanguage() As String
       ''' <summary>
       ''' Uses the same key-and-parameters shape as the OnAction event; when params is omitted, it
       ''' arrives as an empty array.
       ''' </summary>
       Sub DoAction(ByVal key As String, ByVal ParamArray params() As Object)
	Function Version() As String
	Sub InitCompleted()
	Sub InitAborted()
       Function Images() As ImageList
       ''' <summary>
       ''' Returns text built from a key, a fallback text and format parameters; ITranslate.MsgText
       ''' adds an assembly name in front of the same pattern.
       ''' </summary>
       Function MsgText(ByVal key As String, ByVal text As String, ByVal ParamArray params() As Object) As String
	Property EnableLogfile() As Boolean
	Sub Terminate()

       Interface IDirs
           ReadOnly Property CommonDocuments As IO.DirectoryInfo
           ReadOnly Property Application As IO.DirectoryInfo
           ReadOnly Property Res As IO.DirectoryInfo
       End Interface

       ''' <summary>
       ''' Its Initialize takes no arguments, while the nested ILicenseFiles.Initialize needs the
       ''' ICore.
       ''' </summary>
       Interface ILicenseLegacy

           Sub Initialize()
           ReadOnly Property LicenceFiles As ILicenseFiles
           ReadOnly Property RegistrationData As IRegistrationData
           ReadOnly Property Converter As IRegistrationDataConverter

           ''' <summary>
           ''' ClientContent is read-write, ProductContent is a function, and both file paths are
           ''' read-only. Save reports success as a Boolean, ServerMsg returns text, and Initialize
           ''' receives the ICore.
           ''' </summary>
           Interface ILicenseFiles
               Property ClientContent As String
               Function ProductContent() As String
               ReadOnly Property ProductFilePath As String
               ReadOnly Property ClientFilePath As String
               ReadOnly Property Client As IInstallation

               Sub Initialize(ByVal core As ICore)
               Function Save() As Boolean
               Function ServerMsg() As String

           End Interface

           Interface IRegistrationDataConverter

               ''' <summary>
               ''' Converts in both directions between IRegistrationData and IInstallation.
               ''' ToIInstallation receives an existing IInstallation alongside the data and returns
               ''' one.
               ''' </summary>
               Function FromIInstallation(ByVal install As IInstallation) As IRegistrationData
               Function ToIInstallation(ByVal regData As IRegistrationData, ByVal installation As IInstallation) As IInstallation

           End Interface

           ''' <summary>
           ''' Every address and contact field is a plain String, so IsValid is the only check this
           ''' contract offers.
           ''' </summary>
           Interface IRegistrationData

               Property Company() As String
               Property Street() As String
               Property Housenumber() As String
               Property Country() As String
               Property Postcode() As String
               Property City() As String
               Property Salutation() As String
               Property Titel() As String
               Property Firstname() As String
               Property Familyname() As String
               Property CountryCode() As String
               Property Phoneareacode() As String
               Property PhoneNumber() As String
               Property Faxareacode() As String
               Property Faxnumber() As String
               Property Email() As String
               Property Industry() As String


               Function IsValid() As Boolean

           End Interface

       End Interface
       ''' <summary>
       ''' Each call passes and returns plain strings, so any structure inside Data or inside the
       ''' result is defined by the implementation, not by this type.
       ''' </summary>
       Interface ILicense
           Function SetDemo(ByVal Data As String) As String
           Function HandeCriticalFunctionCall(ByVal Data As String) As String
           Function GetBindings(ByVal Data As String) As String


           Property ClientFilePath As String
           Property ProdcutFilePath As String
           Property ClientFile As String

           ''' <summary>
           ''' Registriert einen Benutzer für die lokale Installation.
           ''' </summary>
           ''' <remarks>Diese Funktion muss vor dem Aufruf von <code>StartApp</code> (Aufruf am Programmstart) aufgerufen wer-
           ''' den.</remarks>
           Function RegisterUser() As String
           ''' <summary>
           ''' Sendet einen bestimmten Programmaufruf an das Lizensierungsmodul.
           ''' </summary>
           Function SendTestRequest() As String
           ''' <summary>
           ''' Beim Start des Programms aufzurufen.
           ''' </summary>
           Function StartApp() As String
           ''' <summary>
           ''' Am Ende des Programms aufzurufen.
           ''' </summary>
           Function EndApp() As Boolean

       End Interface

       Interface IFiles
           ''' <summary>
           ''' Takes the candidate paths as one ordered array and returns a single path string.
           ''' </summary>
           Function FindFirstExistingFile(ByVal files() As String) As String
           Function ReadEncodedFile(ByVal encodedFile As IO.FileInfo) As String
       End Interface

       Interface IForms
           ''' <summary>
           ''' Starts from a whole Form and returns one Control, unlike FindControlAtPoint, which
           ''' starts from any parent control and an explicit Point.
           ''' </summary>
           Function FindControlAtCursor(ByVal f As System.Windows.Forms.Form) As System.Windows.Forms.Control

           ''' <summary>
           ''' Rekursive Suche nach einem Control, das sich unter einem Point p befindet. Besonders für C1FlexGrid gedacht.
           ''' </summary><param name="ctrl">Das Eltern-Control, in welchem gesucht werden soll (z.B. eine UserControl)</param><param name="p">Point, an welchem im Control gesucht werden soll</param>
           Function FindControlAtPoint(ByVal ctrl As System.Windows.Forms.Control, ByVal p As System.Drawing.Point) As Control

           ''' <param name="parent">The parent container.</param><param name="type">The type for filtering the controls.  For example, Pass GetType(Label) to return only Labels.</param><remarks>The <seecode>GetAllControls</seecode> returns the requested type or any type derived from it.  
           '''          For example passing GetType(Button) will return Buttons.  If GetType(Control) is passed,
           '''          all controls are returned.</remarks>
           Function GetAllControls(ByVal parent As Control, ByVal type As Type) As IEnumerable(Of Control)
       End Interface

       Interface IGAEB
           Function GetItemTypeLongName(ByVal shortName As String) As String
           Function GetItemTypeLongName(ByVal shortName As String, ByVal appendCode As Boolean) As String
       End Interface

       Interface ITranslate
           ''' <summary>
           ''' The key overload takes its ParamArray as Object, while the control overload takes it
           ''' as String, so arguments for the control overload must already be text.
           ''' </summary>
           Function MsgText(ByVal AssemblyName As String, ByVal key As String, ByVal DefaultText As String, ByVal ParamArray params() As Object) As String
           Function MsgText(ByVal AssemblyName As String, ByVal ctrl As Control, ByVal DefaultText As String, ByVal ctrlPart As String, ByVal ParamArray params() As String) As String
       End Interface

       Interface IXML
           ''' <summary>
           ''' Node and both optional strings are ByRef, so an implementation may reassign the
           ''' caller's variables; a literal or omitted argument is passed as a temporary copy.
           ''' ChildNodeText takes its optional strings ByVal.
           ''' </summary>
           Function NodeText(ByRef Node As System.Xml.Linq.XElement, Optional ByRef sDefaultValue As String = "", Optional ByRef sLineFeed As String = vbNewLine) As String
           Function ChildNodeText(ByRef Parent As System.Xml.Linq.XElement, ByVal sChildName As String, Optional ByVal sDefaultValue As String = "", Optional ByVal sLineFeed As String = vbNewLine) As String
           Function ChildNodeByName(ByRef Parent As System.Xml.Linq.XElement, ByRef sNodeName As String) As System.Xml.Linq.XElement
           Function SiblingElem(ByVal currentElem As System.Xml.Linq.XElement, ByVal siblingElemName As String) As System.Xml.Linq.XElement
           ''' <summary>
           ''' A call with a single name binds to this overload rather than the ParamArray one,
           ''' because VB prefers the non-expanded form; both overloads return a Long count.
           ''' </summary>
           Function CountByName(ByVal xDoc As System.Xml.Linq.XDocument, ByVal countThisElem As String) As Long
           Function CountByName(ByVal xDoc As System.Xml.Linq.XDocument, ByVal ParamArray countThisElems() As String) As Long
           Function CountChildrenOf(ByVal xDoc As System.Xml.Linq.XDocument, ByVal parent As String, ByVal child As String) As Long

           Function AttributeValue(ByVal elem As System.Xml.Linq.XElement, ByVal attribName As String) As String
           Function AttributeValue(ByVal elem As System.Xml.Linq.XElement, ByVal attribName As String, ByVal defaultValue As String) As String
       End Interface

   End Interface
