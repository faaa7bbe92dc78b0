Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports ConfigReader.Contracts

''' <summary>
''' Every plugin also carries the full INotifier surface, so a plugin can be passed wherever a
''' notifier is expected.
''' </summary>
Public Interface IPlugin : Inherits INotifier

	ReadOnly Property ID() As System.Guid
	ReadOnly Property Name() As String
	ReadOnly Property AssemblyName() As String
    ReadOnly Property Version() As Version
    ReadOnly Property Config() As IConfigReader

	''' <summary>
	''' Numbered 0 (Top) to 3 (Left) in declaration order.
	''' </summary>
	Enum UIRegion
		Top
		Right
		Bottom
		Left
		' The names the host (007), Core (019) and the plug-ins (039) use for these regions.
		MainRibbon = Top
		ContextRibbon = Right
		Window = Bottom
		Ribbon = Top
		Navigation = Left
		SideBar = Left
		TextCompareRight = Right
		All = 4
		None = -1
	End Enum
    ''' <summary>
    ''' Controls the plugin created, keyed by name.
    ''' </summary>
    ReadOnly Property UIControls() As Generic.IDictionary(Of String, UIControl)

    ReadOnly Property AppDocuments() As IO.DirectoryInfo
    ReadOnly Property UserDocuments() As IO.DirectoryInfo
    Property Enabled() As Boolean
    Sub ApplyLanguage(ByVal language As String)
    Sub ApplyVisualStyle(ByVal style As UIControls.Contracts.Extensions.UIStyle, ByVal ParamArray params() As Object)

    ReadOnly Property IsInit() As Boolean
    ''' <summary>
    ''' initUI False initialises the plugin without creating its user interface. IsInit reports
    ''' whether initialisation has run.
    ''' </summary>
    Sub Initialize(ByVal initUI As Boolean)
	Sub AfterInit()

	Sub AfterSelection()
	Sub BeforeLostSelection()

	''' <summary>
	''' Called before the dialog is shown. Setting cancel stops the operation for all plugins.
	''' </summary>
	Sub WillFileOpen(ByVal dlg As OpenFileDialog, ByRef cancel As Boolean)
	Sub WillFileSave(ByVal Dlg As SaveFileDialog, ByRef cancel As Boolean)
	Sub WillFileSaveAs(ByVal Dlg As SaveFileDialog, ByRef cancel As Boolean)

	''' <summary>
	''' Returns the project to open. Returning with cancel set stops the open.
	''' </summary>
	Function WillProjectOpen(ByRef cancel As Boolean) As IProject
	Sub WillProjectSave(ByVal project As IProject, ByRef cancel As Boolean)
	Sub WillProjectSaveAs(ByVal project As IProject, ByRef cancel As Boolean)

	Sub SelectedRibbonTabChanged(ByVal ribbonTab As UIControl)
	Sub SelectedTabPageChanged(ByVal tabPage As UIControl)
	Sub SelectedNavbarPanelChanged(ByVal navBarPanel As UIControl)

	Sub FilesSelected(ByVal sender As IPlugin, ByVal ParamArray fileNames() As String)
	Sub SelectedLanguageChanged(ByVal language As String)

	Sub TabPageClosing(ByVal sender As IPlugin, ByVal tabPageName As String, ByRef cancel As Boolean)
	Sub TabPageClosed(ByVal sender As IPlugin, ByVal tabPageName As String)

	Function GetHelpFileName() As String
    Function GetVideos() As Uri
	''' <summary>
	''' Page index to caption. The index is what GetOptionLinks expects.
	''' </summary>
	Function GetOptionPages() As Generic.Dictionary(Of Integer, String)
	Function GetOptionLinks(ByVal pageIndex As Integer) As Generic.Dictionary(Of String, Control)

    Function OnAction(ByVal actionKey As String, ByVal ParamArray params() As Object) As Object
    Function GetImage(ByVal imageDir As IO.DirectoryInfo, ByVal pattern As String) As Drawing.Image
    Sub OnNotificationClick(ByVal notification As UIControls.Contracts.INotification)

#Region "Protocol-Handling"
    ReadOnly Property Protocols As IProtocols

#End Region
	''' <summary>
	''' Setting cancel lets the plugin refuse shutdown, e.g. while data is unsaved.
	''' </summary>
	Sub Terminate(ByRef cancel As Boolean)

    ''' <param name="SubPath">Optional, z.B. "Controls, aber dann: Controls.Readme.Caption"</param>
    Function MsgText(ByVal SubPath As String, ByVal Key As String, ByVal DefaultText As String, ByVal ParamArray params() As Object) As String
    ''' <summary>
	''' Übersetzen eines Controls, wobei das Key aus Progam.Form-Name, Control-Art und "ctrlPart"-Parameter gebildet werden
	''' </summary>
	''' <param name="ctrl">Das Control, das übersetzt werden soll</param>
	''' <param name="DefaultText">Default, falls der Text nicht in DB vorhanden</param>
	''' <param name="ctrlPart">Optionaler Parameter, der Key meist um ".Text" erweitert</param>
    Function MsgText(ByVal ctrl As System.Windows.Forms.Control, ByVal DefaultText As String, ByVal ctrlPart As String, ByVal ParamArray params() As Object) As String

    ''' <summary>
	''' Übersetzen eines Containers, wobei der Programm-Name als Key-Prefix dient.
	''' </summary> <param name="ctrl">Das Control, das übersetzt werden soll</param><param name="DefaultText">Default, falls der Text nicht in DB vorhanden</param>
    Function MsgText(ByVal ctrl As System.Windows.Forms.Control, ByVal DefaultText As String, ByVal ParamArray params() As Object) As String

    ''' <summary>
    ''' Übersetzen eines Container-Controls, das alle Labels und Buttons extrahiert und übersetzt
    ''' </summary>
    Function MsgText(ByVal ctrl As System.Windows.Forms.Control, ByVal ParamArray params() As Object) As String

    ''' <summary>
    ''' Combines the SubPath prefix with the control-based key.
    ''' </summary>
    Function MsgText(ByVal SubPath As String, ByVal ctrl As Control, ByVal DefaultText As String, ByVal ctrlPart As String, ByVal ParamArray params() As Object) As String

End Interface
