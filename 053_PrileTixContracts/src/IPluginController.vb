' Holds the loaded plug-ins. Load takes the object factory and notifier, Plugins returns the
' plug-ins keyed by string, and Plugin finds one by key or by index. SelectedPlugin and
' SelectedIndex give two views of the current plug-in, and SelectedPluginChanged carries the new
' one. It also keeps an ImageList looked up by key or index, and it has the same ribbon-tab,
' tab-page and nav-bar selection calls as IPlugin.
Imports ObjectFactory.Contracts
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Public Interface IPluginController

    Event SelectedPluginChanged(ByVal selectedPlugin As IPlugin)
    Sub Load(ByVal factory As IObjectFactory, ByVal notifier As INotifier)
    Function Plugins() As System.Collections.Generic.Dictionary(Of String, IPlugin)
    Function Plugin(ByVal key As String) As IPlugin
    Function Plugin(ByVal index As Integer) As IPlugin
    ReadOnly Property Images() As ImageList
    Function GetImageIndex(ByVal imageKey As String) As Integer
    Function GetImage(ByVal imageKey As String) As Image
    Function GetImage(ByVal index As Integer) As Image
    Sub ApplyLanguage(ByVal language As String)
    Property SelectedPlugin() As IPlugin
    Property SelectedIndex() As Integer

    ''' <summary>
    ''' Same Description, IsOptional and HasGUI fields as IMappingExtensions, but as a value type
    ''' and without IsLoaded.
    ''' </summary>
    Structure PluginExtensions

        Dim Description As String
        Dim IsOptional As Boolean
        Dim HasGUI As Boolean

    End Structure

    Sub SelectedRibbonTabChanged(ByVal ribbonTab As UIControl)
    Sub SelectedTabPageChanged(ByVal tabPage As UIControl)
    Sub SelectedNavbarPanelChanged(ByVal navBarPanel As UIControl)


End Interface
