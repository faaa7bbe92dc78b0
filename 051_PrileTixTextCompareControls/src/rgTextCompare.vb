' Builds and drives the ribbon tab of a text compare plugin. It moves groups found by name in the
' designer ribbon SetRibbon into a new RibbonTab, fills the combo boxes from enums and the
' template list, and copies the settings and the current template into the controls. Every ribbon
' event handler forwards to Command_Click, which dispatches on the sender's Name and then either
' writes the control value back into m_CurrentSettings or its current template, or runs a
' comparison through m_textCompare and its WorkSpace. m_CurrentSettings, m_textCompare and
' m_Plugin are set once in the constructor and shared by all methods, and InitializeRibbons must
' run before any Apply or Fill call, because those read the control fields it assigns. User-facing
' texts come from the MsgText overloads, which fall back to the given default when m_Plugin is
' Nothing or the lookup throws.
Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Implements IRgTextCompare, so the host reads the ribbon controls through the read-only
''' properties and pushes settings, templates, language and license changes in through the public
''' Apply, Check, Enable and Fill methods.
''' </summary>
Public Class rgTextCompare
    Implements PrileTix.TextCompare.Contracts.IRgTextCompare

#Region "Membervariables"
    ''' <summary>
    ''' One logger for the class; warnings mark unmapped commands and sync modes, and debug entries
    ''' record checkbox values and load timings.
    ''' </summary>
    Private m_logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(rgTextCompare))
    Private m_factory As ObjectFactory.Contracts.IObjectFactory = Nothing
    Private m_textCompare As PrileTix.TextCompare.Contracts.ITextCompare = Nothing
    ''' <summary>
    ''' Taken from m_textCompare.CurrentSettings in the constructor. Its Templates collection
    ''' supplies the current template that Command_Click edits and, for temporary templates, saves.
    ''' </summary>
    Private m_CurrentSettings As PrileTix.Compare.Contracts.ISettings = Nothing
    Private m_AppKey As String = "rgTextCompare"
    ''' <summary>
    ''' The same object as m_textCompare seen as IPlugin. It supplies progress reporting, the
    ''' protocol list and the MsgText lookups. Command_Click returns at once while it is Nothing,
    ''' and the MsgText overloads then return their fallbacks.
    ''' </summary>
    Private m_Plugin As PrileTix.Contracts.IPlugin = Nothing
    Private m_ribbonTab As C1.Win.C1Ribbon.RibbonTab = Nothing
    Private m_rBtnCompare As C1.Win.C1Ribbon.RibbonButton = Nothing
    Private m_rBtnProtocol As C1.Win.C1Ribbon.RibbonButton = Nothing
    Private m_BtnStatistic As C1.Win.C1Ribbon.RibbonButton = Nothing
    Private m_rgSettings As C1.Win.C1Ribbon.RibbonGroup = Nothing
    Private m_rgViewSetting As C1.Win.C1Ribbon.RibbonGroup = Nothing
    Private m_CmbTemplate As C1.Win.C1Ribbon.RibbonComboBox = Nothing
    Private m_CmbModeView As C1.Win.C1Ribbon.RibbonComboBox = Nothing
    Private m_CmbCriteria As C1.Win.C1Ribbon.RibbonComboBox = Nothing
    Private m_CmbMethod As C1.Win.C1Ribbon.RibbonComboBox = Nothing
    Private m_ChkOZFormat As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkReplaceUnits As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkReplaceUmlauts As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkDbSpace As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkCaseSensitive As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkSpaceLine As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_BtnFontDialog As C1.Win.C1Ribbon.RibbonButton = Nothing
    Private m_CmbFont As C1.Win.C1Ribbon.RibbonComboBox = Nothing
    Private m_CmbFontSize As C1.Win.C1Ribbon.RibbonComboBox = Nothing
    Private m_BtnFontColor As C1.Win.C1Ribbon.RibbonButton = Nothing
    Private m_BtnBackGroundColor As C1.Win.C1Ribbon.RibbonButton = Nothing
    Private m_ChkLineBreak As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkSyncScroll As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    Private m_ChkEOFMarker As C1.Win.C1Ribbon.RibbonCheckBox = Nothing
    ''' <summary>
    ''' Starts as the base control's font. After that only the Font property and the font dialog
    ''' branch of Command_Click change it.
    ''' </summary>
    Private m_font As System.Drawing.Font = MyBase.Font
    Private m_rBtnTrial As C1.Win.C1Ribbon.RibbonButton = Nothing
    ''' <summary>
    ''' Holds the enSynchronize values in GetValues order and is filled in the constructor before
    ''' InitializeRibbons. FillCmbSync and the CmbCriteria branch of Command_Click iterate it.
    ''' </summary>
    Private m_lstSync As IList(Of PrileTix.Compare.Contracts.ISettings.enSynchronize) = Nothing
    ''' <summary>
    ''' A template reference taken in the constructor. Command_Click reads the current template from
    ''' m_CurrentSettings.Templates, not from this field.
    ''' </summary>
    Private m_CurrentTemplate As PrileTix.Compare.Contracts.ITemplate = Nothing

    Private Structure NamePair
        Public First As String
        Public Second As String
    End Structure
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Connects the control to the compare engine and to the host ribbon. ribbonTab is the host's
    ''' descriptor: a new RibbonTab is created from its caption and name and stored back into
    ''' ribbonTab.Control. textCompare must also implement IPlugin, and its CurrentSettings must
    ''' implement IChangeTracker, or the casts below throw InvalidCastException. Any exception is
    ''' rethrown unchanged.
    ''' </summary>
    Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal textCompare As PrileTix.TextCompare.Contracts.ITextCompare, ByVal ribbonTab As PrileTix.Contracts.UIControl)
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            Call InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            m_factory = factory
            m_textCompare = textCompare
            m_Plugin = CType(m_textCompare, PrileTix.Contracts.IPlugin)
            m_CurrentSettings = m_textCompare.CurrentSettings
            m_CurrentTemplate = m_CurrentSettings.Templates.CurrentTemplate()
            ' Every enSynchronize value is collected here, because FillCmbSync, which
            ' InitializeRibbons calls, reads this list and would find nothing to list if it were
            ' still empty.
            m_lstSync = New List(Of PrileTix.Compare.Contracts.ISettings.enSynchronize)
            For Each sync As String In [Enum].GetValues(GetType(PrileTix.Compare.Contracts.ISettings.enSynchronize))
                m_lstSync.Add(CType(sync, PrileTix.Compare.Contracts.ISettings.enSynchronize))
            Next
            ' Opens an edit on the settings through the change tracker before any ribbon control
            ' can write to them.
            CType(m_CurrentSettings, ChangeTracker.Contracts.IChangeTracker).BeginEdit()
            m_ribbonTab = New C1.Win.C1Ribbon.RibbonTab(ribbonTab.Caption)
            m_ribbonTab.Name = ribbonTab.Name
            ' InitializeRibbons casts ribbonTab.Control back to a RibbonTab and adds the groups to
            ' it, so this assignment must come first.
            ribbonTab.Control = m_ribbonTab
            InitializeRibbons(ribbonTab)
            ' Settings are applied before the template, so the template combo is already filled
            ' when ApplyCurrentTemplate sets its text.
            ApplyCurrentSettings(m_CurrentSettings)
            If (Not m_CurrentTemplate Is Nothing) Then
                ApplyCurrentTemplate(m_CurrentTemplate)
            Else
                m_logger.Warn("m_CurrentTemplate Is Nothing")
            End If
            ' Calls the load handler directly, so the texts are localized for "de" during
            ' construction. The same handler is also bound to Me.Load and runs again there.
            Call rgTextCompare_Load(Me, Nothing)
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace. The Catch/Throw
            ' pairs throughout the class behave the same way.
            Throw
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Moves five designer groups into the new tab in a fixed order: documents, sync filter,
    ''' protocol, view settings, trial. It caches their items in the m_ fields, fills the combos and
    ''' sets visibility for the current mode. Every named group and item must exist: GetRibbonGroup
    ''' returns Nothing for an unknown name, and the following .Name access then throws
    ''' NullReferenceException.
    ''' </summary>
    Private Sub InitializeRibbons(ByVal ribbonTab As PrileTix.Contracts.UIControl)
        Try
            Dim ribbonTabControl As C1.Win.C1Ribbon.RibbonTab = CType(ribbonTab.Control, C1.Win.C1Ribbon.RibbonTab)
            ' A descriptor tree is built alongside the ribbon, with each group added below also
            ' registered as a named child UIControl.
            Dim ctrlTab As New PrileTix.Contracts.UIControl(ribbonTab.Name, ribbonTabControl.Text)

            Dim rgDocuments As C1.Win.C1Ribbon.RibbonGroup = GetRibbonGroup("rgDocuments")
            ctrlTab.Children.Add(rgDocuments.Name, New PrileTix.Contracts.UIControl(rgDocuments.Name, rgDocuments.Text) With {.Control = rgDocuments})
            ribbonTabControl.Groups.Add(rgDocuments)
            ' The compare button is named "Compare", the key that Command_Click dispatches on and
            ' that the recursive compare call in the CmbTemplate branch relies on.
            m_rBtnCompare = CType(rgDocuments.Items("Compare"), C1.Win.C1Ribbon.RibbonButton)
            m_rBtnCompare.LargeImage = My.Resources._3E
            m_rBtnProtocol = CType(rgDocuments.Items("BtnPrintProtocol"), C1.Win.C1Ribbon.RibbonButton)
            m_BtnStatistic = CType(rgDocuments.Items("BtnStatistik"), C1.Win.C1Ribbon.RibbonButton)

            m_rgSettings = GetRibbonGroup("rgSyncFilter")
            ctrlTab.Children.Add(m_rgSettings.Name, New PrileTix.Contracts.UIControl(m_rgSettings.Name, m_rgSettings.Text) With {.Control = m_rgSettings})
            ribbonTabControl.Groups.Add(m_rgSettings)

            Dim rgProtocol As C1.Win.C1Ribbon.RibbonGroup = GetRibbonGroup("rgProtocol")
            ctrlTab.Children.Add(rgProtocol.Name, New PrileTix.Contracts.UIControl(rgProtocol.Name, rgProtocol.Text) With {.Control = rgProtocol})
            ribbonTabControl.Groups.Add(rgProtocol)

            m_rgViewSetting = GetRibbonGroup("rgViewSetting")
            ctrlTab.Children.Add(m_rgViewSetting.Name, New PrileTix.Contracts.UIControl(m_rgViewSetting.Name, m_rgViewSetting.Text) With {.Control = m_rgViewSetting})
            ribbonTabControl.Groups.Add(m_rgViewSetting)

            Dim rgTrial As C1.Win.C1Ribbon.RibbonGroup = GetRibbonGroup("rgTrial")
            ctrlTab.Children.Add(rgTrial.Name, New PrileTix.Contracts.UIControl(rgTrial.Name, rgTrial.Text) With {.Control = rgTrial})
            ribbonTabControl.Groups.Add(rgTrial)

            m_CmbModeView = CType(m_rgViewSetting.Items("CmbModeView"), C1.Win.C1Ribbon.RibbonComboBox)
            m_BtnFontDialog = CType(m_rgViewSetting.Items("BtnFontDialog"), C1.Win.C1Ribbon.RibbonButton)
            m_CmbFont = CType(m_rgViewSetting.Items("CmbFont"), C1.Win.C1Ribbon.RibbonComboBox)
            ' The item key is spelled "CmbfontSize" with a lower-case f. The "CmbfontSize" case in
            ' Command_Click uses the same spelling, and Select Case on strings compares
            ' case-sensitively by default.
            m_CmbFontSize = CType(m_rgViewSetting.Items("CmbfontSize"), C1.Win.C1Ribbon.RibbonComboBox)
            m_BtnFontColor = CType(m_rgViewSetting.Items("BtnFontColor"), C1.Win.C1Ribbon.RibbonButton)
            m_BtnBackGroundColor = CType(m_rgViewSetting.Items("BtnBackGroundColor"), C1.Win.C1Ribbon.RibbonButton)
            m_ChkLineBreak = CType(m_rgViewSetting.Items("ChkLineBreak"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkSyncScroll = CType(m_rgViewSetting.Items("ChkSyncScroll"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkEOFMarker = CType(m_rgViewSetting.Items("ChkEOFMarker"), C1.Win.C1Ribbon.RibbonCheckBox)
            Dim separator As C1.Win.C1Ribbon.RibbonSeparator = CType(m_rgViewSetting.Items("RibbonSeparator9"), C1.Win.C1Ribbon.RibbonSeparator)
            m_CmbTemplate = CType(m_rgSettings.Items("CmbTemplate"), C1.Win.C1Ribbon.RibbonComboBox)
            m_CmbMethod = CType(m_rgSettings.Items("CmbMethod"), C1.Win.C1Ribbon.RibbonComboBox)
            m_CmbCriteria = CType(m_rgSettings.Items("CmbCriteria"), C1.Win.C1Ribbon.RibbonComboBox)
            m_ChkOZFormat = CType(m_rgSettings.Items("ChkOZFormat"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkReplaceUnits = CType(m_rgSettings.Items("ChkReplaceUnits"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkReplaceUmlauts = CType(m_rgSettings.Items("ChkReplaceUmlauts"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkSpaceLine = CType(m_rgSettings.Items("ChkSpaceLine"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkDbSpace = CType(m_rgSettings.Items("ChkDbSpace"), C1.Win.C1Ribbon.RibbonCheckBox)
            m_ChkCaseSensitive = CType(m_rgSettings.Items("ChkCaseSensitive"), C1.Win.C1Ribbon.RibbonCheckBox)

            m_rBtnTrial = CType(rgTrial.Items("BtnBuyLizenz"), C1.Win.C1Ribbon.RibbonButton)

            ' The size list must exist before ApplyCurrentSettings sets m_CmbFontSize.Text from
            ' the settings font.
            FillFontSizeItems(80)
            'FillCmBX Type
            FillCmbModeView(m_CmbModeView)
            'FillCmBX Sync
            FillCmbSync(m_CmbCriteria, m_CurrentSettings.Templates.CurrentTemplate)
            'FillCmBX Method
            FillCmbCompareMethod(m_CmbMethod)
            ' Uses m_rgSettings and m_rgViewSetting, so it has to run after both groups have been
            ' assigned above.
            MakeRibbonVisible(m_CurrentSettings.Modus)
        Catch
            Throw
        End Try
    End Sub

#Region "CurrentObjectInstance"
    ''' <summary>
    ''' The setter only swaps the reference. The controls are not refilled until
    ''' ApplyCurrentSettings is called with the new object.
    ''' </summary>
    Public Property CurrentSettings() As PrileTix.Compare.Contracts.ISettings Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CurrentSettings
        Get
            Return m_CurrentSettings
        End Get
        Set(ByVal value As PrileTix.Compare.Contracts.ISettings)
            m_CurrentSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the reference. Command_Click and the Apply methods act on
    ''' m_CurrentSettings.Templates.CurrentTemplate, not on this value.
    ''' </summary>
    Public Property CurrentTemplate() As PrileTix.Compare.Contracts.ITemplate Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CurrentTemplate
        Get
            Return m_CurrentTemplate
        End Get
        Set(ByVal value As PrileTix.Compare.Contracts.ITemplate)
            m_CurrentTemplate = value
        End Set
    End Property
#End Region

#Region "ReadOnly"
    ''' <summary>
    ''' Assigning a different group changes which items MakeRibbonVisible and MakeRGControlsEnabled
    ''' iterate. The cached item fields such as m_CmbTemplate still point to the items read in
    ''' InitializeRibbons.
    ''' </summary>
    Public Property rgSettings() As C1.Win.C1Ribbon.RibbonGroup Implements PrileTix.TextCompare.Contracts.IRgTextCompare.rgSettings
        Get
            Return m_rgSettings
        End Get
        Set(ByVal value As C1.Win.C1Ribbon.RibbonGroup)
            m_rgSettings = value
        End Set
    End Property

    Public Property rgViewSetting() As C1.Win.C1Ribbon.RibbonGroup Implements PrileTix.TextCompare.Contracts.IRgTextCompare.rgViewSetting
        Get
            Return m_rgViewSetting
        End Get
        Set(ByVal value As C1.Win.C1Ribbon.RibbonGroup)
            m_rgViewSetting = value
        End Set
    End Property
#End Region

#Region "Properties"
    Public ReadOnly Property CmbTemplate() As C1.Win.C1Ribbon.RibbonComboBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CmbTemplate
        Get
            Return m_CmbTemplate
        End Get
    End Property

    Public ReadOnly Property ChkEOFMarker() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkEOFMarker
        Get
            Return m_ChkEOFMarker
        End Get
    End Property

    Public ReadOnly Property CmbModeView() As C1.Win.C1Ribbon.RibbonComboBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CmbModeView
        Get
            Return m_CmbModeView
        End Get
    End Property

    Public ReadOnly Property CmbCriteria() As C1.Win.C1Ribbon.RibbonComboBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CmbCriteria
        Get
            Return m_CmbCriteria
        End Get
    End Property

    Public ReadOnly Property CmbMethod() As C1.Win.C1Ribbon.RibbonComboBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CmbMethod
        Get
            Return m_CmbMethod
        End Get
    End Property

    Public ReadOnly Property ChkOZFormat() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkOZFormat
        Get
            Return m_ChkOZFormat
        End Get
    End Property

    Public ReadOnly Property ChkReplaceUnits() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkReplaceUnits
        Get
            Return m_ChkReplaceUnits
        End Get
    End Property

    Public ReadOnly Property ChkReplaceUmlauts() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkReplaceUmlauts
        Get
            Return m_ChkReplaceUmlauts
        End Get
    End Property

    Public ReadOnly Property ChkDbSpace() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkDbSpace
        Get
            Return m_ChkDbSpace
        End Get
    End Property

    Public ReadOnly Property ChkCaseSensitive() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkCaseSensitive
        Get
            Return m_ChkCaseSensitive
        End Get
    End Property

    Public ReadOnly Property ChkSpaceLine() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkSpaceLine
        Get
            Return m_ChkSpaceLine
        End Get
    End Property

    Public ReadOnly Property BtnFontDialog() As C1.Win.C1Ribbon.RibbonButton Implements PrileTix.TextCompare.Contracts.IRgTextCompare.BtnFontDialog
        Get
            Return m_BtnFontDialog
        End Get
    End Property

    Public ReadOnly Property CmbFont() As C1.Win.C1Ribbon.RibbonComboBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CmbFont
        Get
            Return m_CmbFont
        End Get
    End Property

    Public ReadOnly Property CmbFontSize() As C1.Win.C1Ribbon.RibbonComboBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CmbFontSize
        Get
            Return m_CmbFontSize
        End Get
    End Property

    Public ReadOnly Property ChkLineBreak() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkLineBreak
        Get
            Return m_ChkLineBreak
        End Get
    End Property

    Public ReadOnly Property ChkSyncScroll() As C1.Win.C1Ribbon.RibbonCheckBox Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ChkSyncScroll
        Get
            Return m_ChkSyncScroll
        End Get
    End Property

    ''' <summary>
    ''' Get and Set use m_font only and never touch the base control's font. The font dialog in
    ''' Command_Click also writes m_font directly.
    ''' </summary>
    Public Overrides Property Font() As System.Drawing.Font Implements PrileTix.TextCompare.Contracts.IRgTextCompare.Font
        Get
            Return m_font
        End Get
        Set(ByVal value As System.Drawing.Font)
            m_font = value
        End Set
    End Property
#End Region

#Region "View Properties"
    ''' <summary>
    ''' EnableButtons calls elsewhere in the class reach the compare button through this property,
    ''' while the recursive compare in Command_Click passes m_rBtnCompare. Replacing the button
    ''' therefore affects only the former.
    ''' </summary>
    Public Property rBtnCompare() As C1.Win.C1Ribbon.RibbonButton Implements PrileTix.TextCompare.Contracts.IRgTextCompare.rBtnCompare
        Get
            Return m_rBtnCompare
        End Get
        Set(ByVal value As C1.Win.C1Ribbon.RibbonButton)
            m_rBtnCompare = value
        End Set
    End Property

    Public Property rBtnProtocol() As C1.Win.C1Ribbon.RibbonButton Implements PrileTix.TextCompare.Contracts.IRgTextCompare.rBtnProtocol
        Get
            Return m_rBtnProtocol
        End Get
        Set(ByVal value As C1.Win.C1Ribbon.RibbonButton)
            m_rBtnProtocol = value
        End Set
    End Property

    Public ReadOnly Property BtnStatistic() As C1.Win.C1Ribbon.RibbonButton Implements PrileTix.TextCompare.Contracts.IRgTextCompare.BtnStatistic
        Get
            Return m_BtnStatistic
        End Get
    End Property
#End Region

#Region "Method Properties"
    Public ReadOnly Property rBtnTrial() As C1.Win.C1Ribbon.RibbonButton Implements PrileTix.TextCompare.Contracts.IRgTextCompare.rBtnTrial
        Get
            Return m_rBtnTrial
        End Get
    End Property
#End Region

#Region "Eigener Code"

#Region "Interface ApplyLicense"

    ''' <summary>
    ''' Disables template selection when a license restriction applies. If InitializeRibbons has not
    ''' set m_CmbTemplate, the call does nothing.
    ''' </summary>
    Public Sub ApplyLicense() Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ApplyLicense
        Try
            If Not m_CmbTemplate Is Nothing Then m_CmbTemplate.Enabled = False
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Fill Compare Objects"

#Region "Interface FillFontSizeItems"
    ''' <summary>
    ''' Adds the font sizes from minSize up to maxSize to m_CmbFontSize as strings;
    ''' InitializeRibbons passes 80 as the upper bound. Command_Click later converts
    ''' m_CmbFontSize.Text back to an Integer with CType, so the items must stay numeric text.
    ''' </summary>
    Private Sub FillFontSizeItems(ByVal maxSize As Integer)
        Try
            Dim minSize As Integer = 7
            For i As Integer = minSize To maxSize
                i += 1
                m_CmbFontSize.Items.Add(i.ToString)
            Next
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface FillCmbTemplate"
    ''' <summary>
    ''' Public interface entry. Like the other interface methods here, it forwards to a private twin
    ''' ending in an underscore and rethrows its exceptions unchanged.
    ''' </summary>
    Public Sub FillCmbTemplate(ByVal settings As PrileTix.Compare.Contracts.ISettings, ByVal cmbTemplates As C1.Win.C1Ribbon.RibbonComboBox) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.FillCmbTemplate
        Try
            FillCmbTemplate_(settings, cmbTemplates)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clears the template combo first, so settings without Templates leave it empty. Otherwise it
    ''' adds the template keys sorted ascending; for example, keys "b" and "a" become the items "a"
    ''' and "b". The items go into CmbTemplate, that is m_CmbTemplate, whichever combo is passed in.
    ''' </summary>
    Private Sub FillCmbTemplate_(ByVal settings As PrileTix.Compare.Contracts.ISettings, ByVal cmbTemplates As C1.Win.C1Ribbon.RibbonComboBox)
        Dim lst As IList(Of String) = Nothing
        Dim templateName As String = Nothing
        Try
            CmbTemplate.Items.Clear()
            If settings.Templates Is Nothing Then Exit Sub
            ' ToList materializes the sorted keys once, so the loop below does not re-run the
            ' query.
            lst = (From s In settings.Templates.KeyList Order By s Select s).AsEnumerable.ToList
            For Each templateName In lst
                CmbTemplate.Items.Add(templateName)
            Next
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface FillCmbModeView"
    ''' <summary>Fill Dropdown Mode</summary>
    ''' <param name="cmBX"></param>
    ''' <remarks></remarks>
    Private Sub FillCmbModeView(ByVal cmBX As C1.Win.C1Ribbon.RibbonComboBox)
        Try
            ' A missing combo is skipped silently, which lets the Fill methods run before every
            ' field is set.
            If cmBX Is Nothing Then Exit Sub
            cmBX.Items.Clear()
            ' Adds schnell first and positionsvergleich second. Each text is looked up under
            ' "rgModus" plus the enum name, with the name itself as fallback, so without m_Plugin
            ' the items read "schnell" and "positionsvergleich".
            cmBX.Items.Add(MsgText("rgModus" & PrileTix.Compare.Contracts.ISettings.enMode.schnell.ToString, PrileTix.Compare.Contracts.ISettings.enMode.schnell.ToString))
            cmBX.Items.Add(MsgText("rgModus" & PrileTix.Compare.Contracts.ISettings.enMode.positionsvergleich.ToString, PrileTix.Compare.Contracts.ISettings.enMode.positionsvergleich.ToString))
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface FillCmbSync"
    ''' <summary>
    ''' Fills the criteria combo from m_lstSync, with keys "SyncCriteria" plus the enum name and the
    ''' name as fallback. For templates whose name contains "TextCompare_tmp", values whose name
    ''' contains "unvalid" are left out. For any other template, or for Nothing, every value is
    ''' listed, and the enum name is also passed to MsgText as a format argument.
    ''' </summary>
    Private Sub FillCmbSync(ByVal cmBX As C1.Win.C1Ribbon.RibbonComboBox, ByVal template As PrileTix.Compare.Contracts.ITemplate)
        Try
            If cmBX Is Nothing Then Exit Sub
            cmBX.Items.Clear()
            If Not template Is Nothing AndAlso template.TemplateName.Contains("TextCompare_tmp") Then
                For Each sync As PrileTix.Compare.Contracts.ISettings.enSynchronize In m_lstSync
                    If sync.ToString = "unvalid" Then Continue For
                    If sync.ToString.Contains("unvalid") Then Continue For
                    cmBX.Items.Add(MsgText("SyncCriteria" & sync.ToString, sync.ToString))
                Next
            Else
                For Each sync As PrileTix.Compare.Contracts.ISettings.enSynchronize In m_lstSync
                    cmBX.Items.Add(MsgText("SyncCriteria" & sync.ToString, sync.ToString, sync.ToString))
                Next
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Interface FillCmbMethod"
    ''' <summary>
    ''' Lists enCompareMethods in GetValues order, which is ascending by value. Command_Click turns
    ''' SelectedIndex straight into an enCompareMethods, and SelectedLanguageChanged_ does the
    ''' reverse. Both therefore depend on the item positions matching the enum's numeric values, as
    ''' they do when the values run 0, 1, 2 and so on.
    ''' </summary>
    Private Sub FillCmbCompareMethod(ByVal cmBX As C1.Win.C1Ribbon.RibbonComboBox)
        Try
            If cmBX Is Nothing Then Exit Sub
            cmBX.Items.Clear()
            Dim lstMethod As IList(Of PrileTix.Compare.Contracts.ISettings.enCompareMethods) = New List(Of PrileTix.Compare.Contracts.ISettings.enCompareMethods)
            For Each method As String In [Enum].GetValues(GetType(PrileTix.Compare.Contracts.ISettings.enCompareMethods))
                lstMethod.Add(CType(method, PrileTix.Compare.Contracts.ISettings.enCompareMethods))
            Next
            For Each method As PrileTix.Compare.Contracts.ISettings.enCompareMethods In lstMethod
                cmBX.Items.Add(MsgText("CriteriaCompareMethod" & method.ToString, method.ToString))
            Next
        Catch
            Throw
        End Try
    End Sub
#End Region

#End Region

#Region "ApplyFunction"

#Region "Interface ApplyFunctionSync"

    ''' <summary>
    ''' Reacts to a synchronisation mode and does nothing without a WorkSpace. For soll_ist,
    ''' ist_soll, none and filter_nachtrag it only adjusts buttons once both lists are loaded. For
    ''' ordnungszahl it reloads both files and runs a full comparison. Any other value is only
    ''' logged.
    ''' </summary>
    Private Sub ApplyFunctionSync(ByVal sync As PrileTix.Compare.Contracts.ISettings.enSynchronize)
        Try
            If m_textCompare.WorkSpace Is Nothing Then
                Exit Sub
            End If
            Select Case sync
                Case PrileTix.Compare.Contracts.ISettings.enSynchronize.soll_ist, _
                     PrileTix.Compare.Contracts.ISettings.enSynchronize.ist_soll, _
                     PrileTix.Compare.Contracts.ISettings.enSynchronize.none, _
                     PrileTix.Compare.Contracts.ISettings.enSynchronize.filter_nachtrag
                    If Not m_textCompare.WorkSpace.CompareUnit.LVLeft Is Nothing AndAlso _
                        Not m_textCompare.WorkSpace.CompareUnit.LVRight Is Nothing Then
                        ' FilesCompared is read from the compare unit's own settings, not from
                        ' m_CurrentSettings. When it is True, statistic and protocol are enabled.
                        ' When it is False, only the statistic button is disabled and the protocol
                        ' button keeps its state.
                        If m_textCompare.WorkSpace.CompareUnit.Settings.FilesCompared Then
                            EnableButtons(m_BtnStatistic, True)
                            EnableButtons(rBtnProtocol, True)
                        Else
                            EnableButtons(m_BtnStatistic, False)
                        End If
                    End If
                Case PrileTix.Compare.Contracts.ISettings.enSynchronize.ordnungszahl
                    If Not m_textCompare.WorkSpace.CompareUnit.LVLeft Is Nothing AndAlso _
                       Not (m_textCompare.WorkSpace.CompareUnit.LVRight Is Nothing) Then
                        EnableButtons(m_BtnStatistic, False)
                        m_textCompare.ResetWorkSpaceControls(m_textCompare.WorkSpace)
                        ' Both lists are reloaded from FileList(0) and FileList(1) with
                        ' m_CurrentSettings, so the compare unit must hold at least two files
                        ' here.
                        m_textCompare.WorkSpace.CompareUnit.LVLeft = m_textCompare.LoadLV(m_textCompare.WorkSpace.CompareUnit.FileList(0), m_CurrentSettings)
                        m_textCompare.WorkSpace.CompareUnit.LVRight = m_textCompare.LoadLV(m_textCompare.WorkSpace.CompareUnit.FileList(1), m_CurrentSettings)
                        Dim lvLeft As PrileTix.Compare.Contracts.ILV = m_textCompare.WorkSpace.CompareUnit.LVLeft
                        Dim lvRight As PrileTix.Compare.Contracts.ILV = m_textCompare.WorkSpace.CompareUnit.LVRight
                        m_textCompare.WorkSpace.ShowLV(lvLeft, PrileTix.Compare.Contracts.ISettings.enDirection.left)
                        m_textCompare.WorkSpace.ShowLV(lvRight, PrileTix.Compare.Contracts.ISettings.enDirection.right)
                        ' Trial lists are deselected only on the sides whose freshly loaded list
                        ' has one.
                        If Not m_textCompare.WorkSpace.CompareUnit.LVLeft.TrialList Is Nothing Then
                            m_textCompare.DeselectTrialList(m_textCompare.WorkSpace.CompareUnit.LVLeft.TrialList, lvLeft)
                        End If
                        If Not m_textCompare.WorkSpace.CompareUnit.LVRight.TrialList Is Nothing Then
                            m_textCompare.DeselectTrialList(m_textCompare.WorkSpace.CompareUnit.LVRight.TrialList, lvRight)
                        End If
                        Dim lstCompareResult As IList(Of PrileTix.Compare.Contracts.IComparedPos) = New List(Of PrileTix.Compare.Contracts.IComparedPos)
                        ' AutoCompare fills lstCompareResult, which VisualizeResult and ShowResult
                        ' then read. It is given m_textCompare.CompareUnit and the current
                        ' template of m_CurrentSettings.
                        m_textCompare.AutoCompare(m_textCompare.CompareUnit, lstCompareResult, m_CurrentSettings.Templates.CurrentTemplate)
                        m_textCompare.VisualizeResult(m_textCompare.WorkSpace, lstCompareResult, lvLeft, lvRight)
                        m_textCompare.ShowResult(m_textCompare.WorkSpace, lvLeft, lvRight, lstCompareResult)
                        ' Marking the files as compared means a later call with soll_ist,
                        ' ist_soll, none or filter_nachtrag enables the statistic and protocol
                        ' buttons. Compare itself is disabled until something resets the flag.
                        m_textCompare.WorkSpace.CompareUnit.Settings.FilesCompared = True
                        EnableButtons(rBtnCompare, False)
                        EnableButtons(rBtnProtocol, True)
                    End If
                Case Else
                    m_logger.Warn("PrileTix.Compare.Contracts.ISettings.enSynchronize." + sync.ToString + " for Template.Name = " + m_CurrentSettings.Templates.CurrentTemplate.TemplateName + " not implemented")
            End Select
        Catch
            Throw
        End Try
    End Sub

    Public Sub MakeRGControlsEnabled(ByVal template As PrileTix.Compare.Contracts.ITemplate) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.MakeRGControlsEnabled
        Try
            MakeRGControlsEnabled_(template)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Items in the settings group tagged "enEnable" are enabled only for templates whose name
    ''' contains "TextCompare_tmp" and disabled for all others. Untagged items keep their state, and
    ''' a Nothing template changes nothing. For example, "my_TextCompare_tmp" enables the tagged
    ''' items and "english" disables them.
    ''' </summary>
    Private Sub MakeRGControlsEnabled_(ByVal template As PrileTix.Compare.Contracts.ITemplate)
        Try
            If template Is Nothing Then Exit Sub
            Dim flg As Boolean = template.TemplateName.Contains("TextCompare_tmp")

            If flg Then
                For Each item As C1.Win.C1Ribbon.RibbonItem In m_rgSettings.Items
                    If item.Tag Is "enEnable" Then
                        item.Enabled = True
                    End If
                Next
            Else
                For Each item As C1.Win.C1Ribbon.RibbonItem In m_rgSettings.Items
                    If item.Tag Is "enEnable" Then
                        item.Enabled = False
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Interface SelectedLanguageChanged"
    Public Sub SelectedLanguageChanged(ByVal selectedLanguage As String) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.SelectedLanguageChanged
        Try
            SelectedLanguageChanged_(selectedLanguage)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Re-localizes the ribbon. It refills the template, criteria and method combos, restores their
    ''' selections from the current template, and then retranslates the tab caption and every group
    ''' through InitializeRibbon. Nothing happens while Templates is Nothing, and the template combo
    ''' is refilled only when at least one template exists.
    ''' </summary>
    Private Sub SelectedLanguageChanged_(ByVal selectedLanguage As String)
        ' btn, Menu, Dropdown_ItemsText
        Try
            If Not m_CurrentSettings.Templates Is Nothing Then
                If m_CurrentSettings.Templates.Count > 0 Then
                    FillCmbTemplate(m_CurrentSettings, m_CmbTemplate)
                    If Not m_CmbTemplate Is Nothing AndAlso Not m_CurrentSettings.Templates.CurrentTemplate Is Nothing Then
                        m_CmbTemplate.Text = m_CurrentSettings.Templates.CurrentTemplate.TemplateName
                    End If
                End If
                FillCmbSync(m_CmbCriteria, m_CurrentSettings.Templates.CurrentTemplate)
                ' A failure while setting the criteria text, such as a Nothing current template,
                ' is logged as a warning rather than thrown, so the method combo and the group
                ' texts are still relabelled.
                Try
                    If Not m_CmbCriteria Is Nothing Then
                        m_CmbCriteria.Text = MsgText("SyncCriteria" & m_CurrentSettings.Templates.CurrentTemplate.Sync.ToString, m_CurrentSettings.Templates.CurrentTemplate.Sync.ToString)
                    End If
                Catch ex As Exception
                    m_logger.Warn(ex.Message, ex)
                End Try

                FillCmbCompareMethod(m_CmbMethod)
                If Not m_CmbMethod Is Nothing AndAlso Not m_CurrentSettings.Templates.CurrentTemplate Is Nothing Then
                    ' Selecting by the enum's numeric value relies on FillCmbCompareMethod having
                    ' listed the values in enum order.
                    m_CmbMethod.SelectedIndex = CInt(m_CurrentSettings.Templates.CurrentTemplate.CompareMethod)
                End If

                ' The tab caption is looked up under the tab's Name, with the current caption as
                ' fallback.
                m_ribbonTab.Text = MsgText(m_ribbonTab.Name, m_ribbonTab.Text)
                For Each pstGrp As C1.Win.C1Ribbon.RibbonGroup In m_ribbonTab.Groups
                    Call InitializeRibbon(pstGrp)
                Next
            End If

        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Interface ApplyCurrentSettings"
    Public Sub ApplyCurrentSettings(ByVal currentSettings As PrileTix.Compare.Contracts.ISettings) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ApplyCurrentSettings
        Try
            ApplyCurrentSettings_(currentSettings)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies the view settings into the controls: font name and size, mode, sync scroll, word wrap
    ''' and the template list. It also applies the mode's visibility and sets the compare button
    ''' from FilesCompared. currentSettings must implement IChangeTracker, because BeginEdit is
    ''' called on it before anything else.
    ''' </summary>
    Private Sub ApplyCurrentSettings_(ByVal currentSettings As PrileTix.Compare.Contracts.ISettings)
        Try
            If currentSettings Is Nothing Then Exit Sub
            CType(currentSettings, ChangeTracker.Contracts.IChangeTracker).BeginEdit()
            If Not currentSettings.Font Is Nothing Then
                m_CmbFont.Text = currentSettings.Font.Name
                ' CInt rounds half to even, so a 10.5 pt font shows "10" and an 11.5 pt font shows
                ' "12".
                m_CmbFontSize.Text = CInt(currentSettings.Font.Size).ToString
            End If
            ' The mode combo receives the raw enum name, such as "schnell", not the localized text
            ' that FillCmbModeView added as an item.
            m_CmbModeView.Text = currentSettings.Modus.ToString
            m_CmbModeView.Enabled = True
            MakeRibbonVisible(currentSettings.Modus)
            m_CmbModeView.Label = String.Empty
            m_ChkSyncScroll.Checked = currentSettings.TextSyncScroll
            m_ChkLineBreak.Checked = currentSettings.WordWrap
            FillCmbTemplate(currentSettings, m_CmbTemplate)
            Dim filesCompared As Boolean = currentSettings.FilesCompared
            ' Compare is offered only when a compare unit exists and the files are not yet
            ' compared. Even then, EnableButtons enables the button only while a WorkSpace is
            ' present.
            If Not m_textCompare.WorkSpace Is Nothing AndAlso _
                Not m_textCompare.WorkSpace.CompareUnit Is Nothing Then
                EnableButtons(rBtnCompare, Not filesCompared)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface ApplyCurrentTemplate"

    Public Sub ApplyCurrentTemplate(ByVal template As PrileTix.Compare.Contracts.ITemplate) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ApplyCurrentTemplate
        Try
            ApplyCurrentTemplate_(template)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shows a template in the controls: sync and compare method go into their combos as localized
    ''' text, and each flag goes into its checkbox. BeginEdit runs first, so the template must
    ''' implement IChangeTracker, and InitializeRibbons must already have set every control field
    ''' used here.
    ''' </summary>
    Private Sub ApplyCurrentTemplate_(ByVal template As PrileTix.Compare.Contracts.ITemplate)
        Try
            If template Is Nothing Then Exit Sub
            CType(template, ChangeTracker.Contracts.IChangeTracker).BeginEdit()
            m_CmbTemplate.Text = template.TemplateName
            m_CmbCriteria.Text = MsgText("SyncCriteria" & template.Sync.ToString, template.Sync.ToString)
            m_CmbMethod.Text = MsgText("CriteriaCompareMethod" & template.CompareMethod.ToString, template.CompareMethod.ToString)
            m_ChkOZFormat.Checked = template.CheckOZFormat
            m_ChkSpaceLine.Checked = template.SpaceLines
            m_ChkDbSpace.Checked = template.DSpace
            m_ChkCaseSensitive.Checked = template.CaseSensitive
            m_ChkReplaceUnits.Checked = template.ReplaceUnits
            m_ChkReplaceUmlauts.Checked = template.ReplaceUmlauts
            m_ChkEOFMarker.Checked = template.EOF
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface CheckTemplateChanged"

    Public Sub CheckTemplateChanged(ByVal template As PrileTix.Compare.Contracts.ITemplate) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.CheckTemplateChanged
        Try
            CheckTemplateChanged_(template)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When the template reports changes and both lists are loaded, the previous comparison no
    ''' longer applies: FilesCompared is cleared on m_CurrentSettings and Compare becomes available
    ''' again. template must not be Nothing, because IsModified is called on it without a check.
    ''' </summary>
    Private Sub CheckTemplateChanged_(ByVal template As PrileTix.Compare.Contracts.ITemplate)
        Try
            ' enable BtnCompare() for Auto recognised if Criteria changed
            If template.IsModified() Then
                If Not m_textCompare Is Nothing Then
                    If Not m_textCompare.WorkSpace Is Nothing AndAlso _
                        Not m_textCompare.WorkSpace.CompareUnit Is Nothing AndAlso _
                        Not (m_textCompare.WorkSpace.CompareUnit.LVLeft Is Nothing) AndAlso _
                        Not (m_textCompare.WorkSpace.CompareUnit.LVRight Is Nothing) Then
                        m_CurrentSettings.FilesCompared = False
                        EnableButtons(rBtnCompare, Not m_CurrentSettings.FilesCompared)
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Interface TemplateSyncChanged"

    Public Sub TemplateSyncChanged(ByVal sync As PrileTix.Compare.Contracts.ISettings.enSynchronize) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.TemplateSyncChanged
        Try
            TemplateSyncChanged_(sync)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only ordnungszahl reaches ApplyFunctionSync, and with it a full reload and comparison. Every
    ''' other value returns without any effect.
    ''' </summary>
    Private Sub TemplateSyncChanged_(ByVal sync As PrileTix.Compare.Contracts.ISettings.enSynchronize)
        Try
            Select Case sync
                Case PrileTix.Compare.Contracts.ISettings.enSynchronize.ordnungszahl
                    ApplyFunctionSync(sync)
                Case Else
                    Exit Sub
            End Select
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface EnableButtons"

    ''' <summary>
    ''' Disabling always takes effect, but enabling requires a WorkSpace. For example, True with
    ''' WorkSpace Nothing leaves the button unchanged, while False disables it regardless. With
    ''' m_textCompare Nothing neither happens, and button must not be Nothing.
    ''' </summary>
    Public Sub EnableButtons(ByVal button As C1.Win.C1Ribbon.RibbonButton, ByVal value As Boolean) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.EnableButtons
        Try
            If m_textCompare Is Nothing Then Exit Sub
            If value Then
                If Not m_textCompare.WorkSpace Is Nothing Then
                    button.Enabled = value
                End If
            Else
                button.Enabled = value
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Interface ShowRibbonGroup"
    ''' <summary>
    ''' Items tagged "enEnable" get Visible equal to value, and every other item gets the opposite.
    ''' True therefore shows the tagged items and hides the rest, and False swaps them. Toolbars
    ''' follow the same rule.
    ''' </summary>
    Public Sub ShowRibbonGroup(ByVal grp As C1.Win.C1Ribbon.RibbonGroup, ByVal value As Boolean) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.ShowRibbonGroup
        Try
            Dim item As C1.Win.C1Ribbon.RibbonItem
            For Each item In grp.Items
                If item.GetType Is GetType(C1.Win.C1Ribbon.RibbonToolBar) Then
                    If item.Tag Is "enEnable" Then
                        item.Visible = value
                    Else
                        item.Visible = Not value
                    End If
                End If
                If item.Tag Is "enEnable" Then
                    item.Visible = value
                Else
                    item.Visible = Not value
                End If
            Next
        Catch
            Throw
        End Try

    End Sub
#End Region

#Region "Interface EnableRibbonGroup"
    ''' <summary>
    ''' Items tagged "enEnable" take value, items tagged "enLicense" are always enabled, and other
    ''' items keep their state. For a group whose name contains "rgSyncFilter", the CmbTemplate item
    ''' must exist, and under the testversion license it is disabled again afterwards, whatever
    ''' value was passed.
    ''' </summary>
    Public Sub EnableRibbonGroup(ByVal grp As C1.Win.C1Ribbon.RibbonGroup, ByVal value As Boolean) Implements PrileTix.TextCompare.Contracts.IRgTextCompare.EnableRibbonGroup
        Try
            Dim item As C1.Win.C1Ribbon.RibbonItem
            For Each item In grp.Items
                If item.GetType Is GetType(C1.Win.C1Ribbon.RibbonToolBar) Then
                    If item.Tag Is "enLicense" Then
                        item.Enabled = True
                    End If
                End If
                If item.Tag Is "enEnable" Then
                    item.Enabled = value
                End If
                If item.Tag Is "enLicense" Then
                    item.Enabled = True
                End If
            Next
            If grp.Name.Contains("rgSyncFilter") Then
                Dim control As C1.Win.C1Ribbon.RibbonItem = grp.Items("CmbTemplate")
                If control.GetType Is GetType(C1.Win.C1Ribbon.RibbonComboBox) Then
                    If control.Name.Contains("CmbTemplate") Then
                        If CurrentSettings.License = PrileTix.Compare.Contracts.ISettings.enLicense.testversion Then
                            control.Enabled = False
                        End If
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Interface InitializeRibbon"
    ''' <summary>Es erfolgt die Zuweisung der Ressource zu den Properties der Buttons, ComboBoxen und Groups.</summary>
    ''' <remarks></remarks>
    Private Sub InitializeRibbon(ByVal grp As C1.Win.C1Ribbon.RibbonGroup)
        Try
            Dim Item As C1.Win.C1Ribbon.RibbonItem
            ' Group, button and combo texts are looked up under the item's FullName, with the
            ' current text as fallback. Tooltips use the same key plus "_TT".
            grp.Text = MsgText(PrileTix.Contracts.Extension.FullName(grp), grp.Text)
            For Each Item In grp.Items
                If TypeOf Item Is C1.Win.C1Ribbon.RibbonButton Then
                    'Exklude Empty Buttons from Ribbons
                    If CType(Item, C1.Win.C1Ribbon.RibbonButton).Name = "btnExpandRibbon" OrElse _
                    CType(Item, C1.Win.C1Ribbon.RibbonButton).Name = "btnMinimizeRibbon" Then
                        ' These two buttons get an empty text and keep their tooltip.
                        CType(Item, C1.Win.C1Ribbon.RibbonButton).Text = String.Empty
                    Else
                        CType(Item, C1.Win.C1Ribbon.RibbonButton).Text = MsgText(PrileTix.Contracts.Extension.FullName(CType(Item, C1.Win.C1Ribbon.RibbonButton)), CType(Item, C1.Win.C1Ribbon.RibbonButton).Text)
                        CType(Item, C1.Win.C1Ribbon.RibbonButton).ToolTip = MsgText(PrileTix.Contracts.Extension.FullName(CType(Item, C1.Win.C1Ribbon.RibbonButton)) + "_TT", CType(Item, C1.Win.C1Ribbon.RibbonButton).ToolTip)
                    End If
                ElseIf TypeOf Item Is C1.Win.C1Ribbon.RibbonComboBox Then
                    ' Combos without a label are left untouched, tooltip included.
                    If Not String.IsNullOrEmpty(CType(Item, C1.Win.C1Ribbon.RibbonComboBox).Label) Then
                        CType(Item, C1.Win.C1Ribbon.RibbonComboBox).Label = MsgText(PrileTix.Contracts.Extension.FullName(CType(Item, C1.Win.C1Ribbon.RibbonComboBox)), CType(Item, C1.Win.C1Ribbon.RibbonComboBox).Label)
                        CType(Item, C1.Win.C1Ribbon.RibbonComboBox).ToolTip = MsgText(PrileTix.Contracts.Extension.FullName(CType(Item, C1.Win.C1Ribbon.RibbonComboBox)) + "_TT", CType(Item, C1.Win.C1Ribbon.RibbonComboBox).ToolTip)
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Interface MakeRibbonVisible"

    ''' <summary>
    ''' In schnell mode, the dialog group hides its "enEnable" items and shows its "enLicense"
    ''' items, the settings group stays visible, and the "enEnable" items of the view group are
    ''' hidden. In positionsvergleich mode, every settings item and the view group are shown, but
    ''' view items hidden earlier keep Visible False. Any other mode changes nothing.
    ''' </summary>
    Private Sub MakeRibbonVisible(ByVal pstViewType As PrileTix.Compare.Contracts.ISettings.enMode)
        Try
            Dim item As C1.Win.C1Ribbon.RibbonItem
            Select Case pstViewType
                Case PrileTix.Compare.Contracts.ISettings.enMode.schnell   'Schnellsicht
                    For Each item In SetGrpDialog.Items
                        If item.Tag Is "enEnable" Then
                            item.Visible = False
                        End If
                        If item.Tag Is "enLicense" Then
                            item.Visible = True
                        End If
                    Next
                    m_rgSettings.Visible = True
                    For Each viewItem As C1.Win.C1Ribbon.RibbonItem In m_rgViewSetting.Items
                        If viewItem.Tag Is "enEnable" Then
                            viewItem.Visible = False
                        End If
                    Next

                Case PrileTix.Compare.Contracts.ISettings.enMode.positionsvergleich   'normale Sicht
                    m_rgSettings.Visible = True
                    For Each settingItem As C1.Win.C1Ribbon.RibbonItem In m_rgSettings.Items
                        settingItem.Visible = True
                    Next
                    m_rgViewSetting.Visible = True
                Case Else
                    Exit Sub
            End Select
        Catch
            Throw
        End Try

    End Sub
#End Region

#End Region

#Region "Interface LoadTemplate"

    ''' <summary>
    ''' Finds the first template named "english", makes it current both in templates and in
    ''' m_CurrentSettings.Templates, passes it to the compare unit when one exists, and returns it.
    ''' Without a match it returns the last item read, which may be Nothing, and an empty collection
    ''' returns Nothing. For example, with names "a", "english", "b" it returns the second template
    ''' and sets CurrentIndex to 1.
    ''' </summary>
    Private Function LoadTemplate(ByVal templates As PrileTix.Compare.Contracts.ITemplates) As PrileTix.Compare.Contracts.ITemplate
        Try
            Dim item As PrileTix.Compare.Contracts.ITemplate = Nothing, pos As Integer = 0
            For i As Integer = pos To templates.Count - 1
                item = templates.ItemAt(i)
                If Not item Is Nothing Then
                    If item.TemplateName = "english" Then
                        templates.CurrentIndex = i
                        templates.GetCurrentTemplate()
                        m_CurrentSettings.Templates.CurrentIndex = i
                        m_CurrentSettings.Templates.CurrentTemplateName = item.TemplateName
                        m_CurrentSettings.Templates.CurrentTemplate.TemplateName = item.TemplateName
                        If Not m_textCompare.WorkSpace Is Nothing AndAlso _
                        Not m_textCompare.WorkSpace.CompareUnit Is Nothing Then
                            m_textCompare.WorkSpace.CompareUnit.CurrentTemplate = m_CurrentSettings.Templates.CurrentTemplate
                        End If
                        Return item
                    End If
                End If
            Next
            Return item
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Command Properties"

    ''' <summary>
    ''' Each handler below only forwards to Command_Click. The action is chosen there by the
    ''' sender's Name, not by the handler's name or the event it handles.
    ''' </summary>
    Private Sub BtnCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Command_Click(sender, e)
    End Sub

    Private Sub BtnCompare_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnOpen.Click
        Command_Click(sender, e)
    End Sub

    Private Sub BtnPrintProtocol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnUndo.Click
        Command_Click(sender, e)
    End Sub

    Private Sub ChkSynchronize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkSynchronize.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub CmbTemplate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetCmbZoom.SelectedIndexChanged
        Command_Click(sender, e)
    End Sub

    Private Sub CmbMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetCmbLayout.SelectedIndexChanged
        Command_Click(sender, e)
    End Sub

    Private Sub CmbCriteria_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetCmbPageSize.SelectedIndexChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkOZFormat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkBold.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkReplaceUnits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkShowRuler.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkReplaceUmlauts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkShowGrid.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkSpaceLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkSpaceLine.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkCaseSensitive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkUnderline.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkDbSpace_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkItalic.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub GrpSyncFilter_DialogLauncherClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetGrpDialog.DialogLauncherClick
        Try
            Command_Click(sender, e)
        Catch
            Throw
        End Try
    End Sub

    Private Sub CmbModeView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetCmbSortOrder.SelectedIndexChanged
        Try
            Command_Click(sender, e)
        Catch
            Throw
        End Try
    End Sub

    Private Sub BtnFontDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnPaste.Click
        Command_Click(sender, e)
    End Sub

    Private Sub CmbFont_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetCmbFontFamily.SelectedIndexChanged
        Command_Click(sender, e)
    End Sub

    Private Sub CmbFontSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetCmbTheme.SelectedIndexChanged
        Command_Click(sender, e)
    End Sub

    Private Sub BtnFontColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnFontColor.Click
        Try
            Command_Click(sender, e)
        Catch
            Throw
        End Try
    End Sub

    Private Sub BtnBackGroundColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnSettings.Click
        Try
            Command_Click(sender, e)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ChkLineBreak_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkAutoCorrect.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub ChkSyncScroll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkSpellCheck.CheckedChanged
        Command_Click(sender, e)
    End Sub

    Private Sub BtnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnPrint.Click
        Command_Click(sender, e)
    End Sub

    Private Sub BtnFaq_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnFaq.Click
        Command_Click(sender, e)
    End Sub

    Private Sub BtnSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnExport.Click
        Command_Click(sender, e)
    End Sub

    Private Sub BtnBuyLizenz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnRedo.Click
        Command_Click(sender, e)
    End Sub

    Private Sub BtnHome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnHome.Click
        Command_Click(sender, e)
    End Sub

    Private Sub BtnStatistic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetBtnCopy.Click
        Command_Click(sender, e)
    End Sub

    Private Sub ChkEOFMarker_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetChkLineNumbers.CheckedChanged
        Command_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Runs once from the constructor and again on Load, each time relabelling everything for "de".
    ''' </summary>
    Private Sub rgTextCompare_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SelectedLanguageChanged("de")
    End Sub

#End Region

#Region "Event-Handler"

#Region "File Commands"

    ''' <summary>
    ''' Central dispatcher for every ribbon event. It returns when m_Plugin or m_CurrentSettings is
    ''' Nothing, opens an edit on the current template, closes the statistics form, and then acts on
    ''' the sender's Name. Afterwards, a template whose name contains "TextCompare_tmp" is saved.
    ''' The Finally block clears progress and restores the default cursor, even after an early Exit
    ''' Sub. sender must be a RibbonItem, or the cast throws.
    ''' </summary>
    Private Sub Command_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_Plugin Is Nothing Then
                Exit Sub
            End If
            Dim pstrCommand As String = CType(sender, C1.Win.C1Ribbon.RibbonItem).Name
            If m_CurrentSettings Is Nothing Then
                Exit Sub
            End If
            If Not m_CurrentSettings.Templates.CurrentTemplate Is Nothing Then
                CType(m_CurrentSettings.Templates.CurrentTemplate, ChangeTracker.Contracts.IChangeTracker).BeginEdit()
            End If
            m_textCompare.CloseForm(m_textCompare.frmStatistik)

            Select Case pstrCommand
                Case "Compare"
                    Try
                        Dim [auto] As Boolean = False
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        ' An Exit Sub here still runs both Finally blocks, so progress is cleared
                        ' and the wait cursor is reset.
                        If m_textCompare.WorkSpace Is Nothing Then Exit Sub
                        If m_textCompare.WorkSpace.CompareUnit Is Nothing Then Exit Sub
                        ' FileList(0) and FileList(1) are both read below, so a comparison needs
                        ' two files in the list.
                        If m_textCompare.WorkSpace.CompareUnit.FileList.Count > 0 Then
                            m_textCompare.ResetWorkSpaceControls(m_textCompare.WorkSpace)
                            m_textCompare.ClearProtocolView(m_textCompare.WorkSpace.ProtocolView)
                            If Not m_Plugin.Protocols Is Nothing Then
                                If m_Plugin.Protocols.Count > 0 Then
                                    ' Protocol entries from the previous comparison are removed
                                    ' before the new run.
                                    m_Plugin.Protocols.Clear()
                                End If
                            End If
                            'reset list
                            m_textCompare.WorkSpace.CompareUnit.LVLeft = Nothing
                            ' Setting both sides to Nothing first means an exception in LoadLV
                            ' leaves the compare unit without lists, instead of holding the
                            ' previous pair.
                            m_textCompare.WorkSpace.CompareUnit.LVRight = Nothing
                            Dim lvLeft As PrileTix.Compare.Contracts.ILV = Nothing
                            Dim lvRight As PrileTix.Compare.Contracts.ILV = Nothing

                            Dim progressMessage As String = "LoadLV"
                            ' A count of 0 means no progress group is started, and none is ended
                            ' after the comparison.
                            Dim progressBarCount As Integer = m_textCompare.GetProgressBarCount(CurrentSettings)
                            If progressBarCount > 0 Then
                                m_Plugin.StartProgressGroup(m_Plugin, progressBarCount, 1, progressMessage)
                            End If
                            ' Each side's load is timed separately, and the milliseconds are
                            ' logged at debug level.
                            Dim watch As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
                            lvLeft = m_textCompare.LoadLV(m_textCompare.WorkSpace.CompareUnit.FileList(0), m_textCompare.WorkSpace.CompareUnit.Settings)
                            watch.Stop()
                            m_logger.DebugFormat("{0} left", watch.ElapsedMilliseconds.ToString)
                            watch.Restart()

                            lvRight = m_textCompare.LoadLV(m_textCompare.WorkSpace.CompareUnit.FileList(1), m_textCompare.WorkSpace.CompareUnit.Settings)
                            watch.Stop()
                            m_logger.DebugFormat("{0} right", watch.ElapsedMilliseconds.ToString)

                            m_textCompare.WorkSpace.CompareUnit.LVLeft = lvLeft
                            m_textCompare.WorkSpace.CompareUnit.LVRight = lvRight
                            m_textCompare.ShowLV(m_textCompare.WorkSpace.CompareUnit.Settings, m_textCompare.WorkSpace, lvLeft, lvRight)
                            Dim compareResult As IList(Of PrileTix.Compare.Contracts.IComparedPos) = New List(Of PrileTix.Compare.Contracts.IComparedPos)
                            m_textCompare.AutoCompare(m_textCompare.WorkSpace.CompareUnit, compareResult, m_textCompare.WorkSpace.CompareUnit.Settings.Templates.CurrentTemplate)
                            ' A False result from VisualizeResult replaces the compare unit's
                            ' notifications with a fresh set written under the given keys, and the
                            ' resulting text is kept in MessagesResult.
                            [auto] = m_textCompare.VisualizeResult(m_textCompare.WorkSpace, compareResult, lvLeft, lvRight)
                            If [auto] = False Then
                                m_textCompare.WorkSpace.CompareUnit.Notifications.Clear()
                                m_textCompare.MessagesResult = m_textCompare.WriteNotifications(m_textCompare.WorkSpaceCaption, m_textCompare.WorkSpace.CompareUnit, "UpdateErase", "AutoCompareFiles", "AutoCompareWithTemplateFilesFinished")
                            End If
                            ' Navigation lists are rebuilt from each side's PosList, with trigger
                            ' _1 for the left side and _2 for the right.
                            m_textCompare.WorkSpace.UpdateNavList(lvLeft.PosList, m_textCompare.WorkSpace.CompareUnit.Settings.NavDiffItems, PrileTix.Compare.Contracts.ISettings.enTrigger._1)
                            m_textCompare.WorkSpace.UpdateNavList(lvRight.PosList, m_textCompare.WorkSpace.CompareUnit.Settings.NavDiffItems, PrileTix.Compare.Contracts.ISettings.enTrigger._2)
                            ' Set before ShowResult, so the result view and any later
                            ' ApplyFunctionSync call see the files as compared.
                            m_textCompare.WorkSpace.CompareUnit.Settings.FilesCompared = True
                            m_textCompare.ShowResult(m_textCompare.WorkSpace, lvLeft, lvRight, compareResult)
                            If progressBarCount > 0 Then
                                m_Plugin.EndProgressGroup(m_Plugin)
                            End If
                        Else
                            Exit Sub
                        End If
                    Catch
                        Throw
                    Finally
                        ' Clears progress even when loading or comparing throws; the outer Finally
                        ' clears it once more.
                        m_Plugin.ClearProgress(m_Plugin)
                    End Try

                Case "BtnPrintProtocol"
                    ' A fresh pie chart is built from the current comparison before the protocol
                    ' is printed.
                    ShowChartResult(m_textCompare)
                    m_textCompare.PrintProtocol(m_textCompare.WorkSpace)
                Case "BtnStatistik"
                    m_textCompare.ShowChartResult(m_textCompare.frmStatistik)
                ' Matched explicitly so a mode change does not reach the warning branch; nothing
                ' else happens here.
                Case "CmbModeView"
                Case "ChkEOFMarker"
                    ' The flag is written to the template of m_CurrentSettings and, when a compare
                    ' unit exists, also to the current template of the unit's own settings.
                    m_CurrentSettings.Templates.CurrentTemplate.EOF = m_ChkEOFMarker.Checked
                    If Not m_textCompare.WorkSpace Is Nothing AndAlso _
                        Not m_textCompare.WorkSpace.CompareUnit Is Nothing Then
                        m_textCompare.WorkSpace.CompareUnit.Settings.Templates.CurrentTemplate.EOF = m_ChkEOFMarker.Checked
                    End If
                ' Switching templates renames the current template to the chosen text, hands it to
                ' the compare unit, refreshes the controls and their enabled state,
                ' resynchronizes, and, for templates without "TextCompare_tmp" in the name, starts
                ' a comparison.
                Case "CmbTemplate"
                    m_CurrentSettings.Templates.CurrentTemplateName = CmbTemplate.Text
                    m_CurrentSettings.Templates.CurrentTemplate.TemplateName = CmbTemplate.Text
                    If Not m_textCompare.WorkSpace Is Nothing AndAlso _
                        Not m_textCompare.WorkSpace.CompareUnit Is Nothing Then
                        m_textCompare.WorkSpace.CompareUnit.CurrentTemplate = m_CurrentSettings.Templates.CurrentTemplate
                    End If
                    ApplyCurrentTemplate(m_CurrentSettings.Templates.CurrentTemplate)
                    MakeRGControlsEnabled(m_CurrentSettings.Templates.CurrentTemplate)
                    ' ordnungszahl reloads and compares at once. Any other sync with both lists
                    ' loaded first clears FilesCompared, so that ApplyFunctionSync, for soll_ist,
                    ' ist_soll, none and filter_nachtrag, disables the statistic button.
                    If m_CurrentSettings.Templates.CurrentTemplate.Sync = PrileTix.Compare.Contracts.ISettings.enSynchronize.ordnungszahl Then
                        ApplyFunctionSync(PrileTix.Compare.Contracts.ISettings.enSynchronize.ordnungszahl)
                    ElseIf Not m_textCompare.WorkSpace Is Nothing AndAlso _
                         Not m_textCompare.WorkSpace.CompareUnit Is Nothing AndAlso _
                         Not m_textCompare.WorkSpace.CompareUnit.LVLeft Is Nothing AndAlso _
                         Not m_textCompare.WorkSpace.CompareUnit.LVRight Is Nothing Then
                        m_textCompare.WorkSpace.CompareUnit.Settings.FilesCompared = False
                        ApplyFunctionSync(m_CurrentSettings.Templates.CurrentTemplate.Sync)
                    End If
                    If Not m_CurrentSettings.Templates.CurrentTemplate.TemplateName.Contains("TextCompare_tmp") Then
                        ' This recursive call, with the compare button as sender, runs the
                        ' "Compare" case and the whole dispatcher again, including its save step
                        ' and Finally block.
                        Command_Click(m_rBtnCompare, e)
                    End If
                Case "CmbMethod"
                    ' Relies on the combo items being in enum order, as FillCmbCompareMethod adds
                    ' them.
                    m_CurrentSettings.Templates.CurrentTemplate.CompareMethod = CType(CmbMethod.SelectedIndex, PrileTix.Compare.Contracts.ISettings.enCompareMethods)
                Case "CmbCriteria"
                    Dim sync As PrileTix.Compare.Contracts.ISettings.enSynchronize = Nothing
                    ' Maps the combo text back to an enum value by comparing looked-up texts.
                    ' Without m_Plugin, MsgText returns its fallback, so the text "ist_soll"
                    ' selects ist_soll. When nothing matches, FirstOrDefault yields the enum's
                    ' zero value.
                    sync = (From s In m_lstSync Where _
                            MsgText("SyncCriteria" & s.ToString, s.ToString) = MsgText("SyncCriteria" & CmbCriteria.Text, CmbCriteria.Text) Select s).FirstOrDefault
                    m_CurrentSettings.Templates.CurrentTemplate.Sync = sync
                Case "ChkOZFormat"
                    m_CurrentSettings.Templates.CurrentTemplate.CheckOZFormat = ChkOZFormat.Checked
                    m_logger.Debug("CheckOZFormat ::" + m_CurrentSettings.Templates.CurrentTemplate.CheckOZFormat.ToString + "::")
                Case "ChkReplaceUnits"
                    m_CurrentSettings.Templates.CurrentTemplate.ReplaceUnits = m_ChkReplaceUnits.Checked
                    m_logger.Debug("ReplaceUnits ::" + m_CurrentSettings.Templates.CurrentTemplate.ReplaceUnits.ToString + "::")
                Case "ChkReplaceUmlauts"
                    m_CurrentSettings.Templates.CurrentTemplate.ReplaceUmlauts = m_ChkReplaceUmlauts.Checked
                Case "ChkDbSpace"
                    m_CurrentSettings.Templates.CurrentTemplate.DSpace = ChkDbSpace.Checked
                    m_logger.Debug("DSpace ::" + m_CurrentSettings.Templates.CurrentTemplate.DSpace.ToString + "::")
                Case "ChkSpaceLine"
                    m_CurrentSettings.Templates.CurrentTemplate.SpaceLines = ChkSpaceLine.Checked
                    m_logger.Debug("SpaceLines ::" + m_CurrentSettings.Templates.CurrentTemplate.SpaceLines.ToString + "::")
                Case "ChkCaseSensitive"
                    m_CurrentSettings.Templates.CurrentTemplate.CaseSensitive = ChkCaseSensitive.Checked
                    m_logger.Debug("CaseSensitive ::" + m_CurrentSettings.Templates.CurrentTemplate.CaseSensitive.ToString + "::")
                Case "BtnFontColor"
                    Dim fd As New System.Windows.Forms.ColorDialog
                    ' The dialog opens preset to the current font color.
                    fd.Color = m_CurrentSettings.FontColor
                    fd.ShowDialog()
                    m_CurrentSettings.FontColor = fd.Color
                Case "BtnBackGroundColor"
                    Dim fd As New System.Windows.Forms.ColorDialog
                    ' The dialog opens preset to the current background color.
                    fd.Color = m_CurrentSettings.BackGroundColor
                    fd.ShowDialog()
                    m_CurrentSettings.BackGroundColor = fd.Color
                Case "ChkLineBreak"
                    m_CurrentSettings.WordWrap = ChkLineBreak.Checked
                    m_logger.Debug("WordWrap ::" + m_CurrentSettings.WordWrap.ToString + "::")
                Case "ChkSyncScroll"
                    m_CurrentSettings.TextSyncScroll = ChkSyncScroll.Checked
                    m_logger.Debug("TextSyncScroll ::" + m_CurrentSettings.TextSyncScroll.ToString + "::")
                Case "BtnFontDialog"
                    Dim fd As New System.Windows.Forms.FontDialog
                    ' The dialog opens with the font from both combos; CType throws when the size
                    ' text is not numeric.
                    fd.Font = New System.Drawing.Font(m_CmbFont.Text, CType(m_CmbFontSize.Text, Integer))
                    If fd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        ' Only OK updates m_font, both combos and the settings font.
                        m_font = fd.Font
                        m_CmbFont.Text = m_font.FontFamily.Name
                        ' The size is shown as whole points, rounded half to even by CInt.
                        m_CmbFontSize.Text = CStr(CInt(m_font.Size))
                        m_CurrentSettings.Font = m_font
                    End If
                Case "CmbFont"
                    ' The settings font is rebuilt from both combos, with the size as whole
                    ' points, whenever the family changes.
                    m_CurrentSettings.Font = New System.Drawing.Font(m_CmbFont.Text, CType(m_CmbFontSize.Text, Integer))
                Case "CmbfontSize"
                    ' Same rebuild when the size changes; the case label matches the item key
                    ' "CmbfontSize" exactly.
                    m_CurrentSettings.Font = New System.Drawing.Font(m_CmbFont.Text, CType(m_CmbFontSize.Text, Integer))
                Case "BtnHelp"
                    ' Opens the help page with the shell's default handler.
                    System.Diagnostics.Process.Start("https://www.help.example/hilfe.aspx?")
                Case "BtnFaq"
                    System.Diagnostics.Process.Start("https://www.help.example/Faq.aspx?")
                Case Else
                    ' Unmapped names are only logged, so a new ribbon item does nothing until it
                    ' gets a case here.
                    m_logger.Warn("leider konnte dem Ribbon dir Funktion von:" & pstrCommand & ":nicht zugeordnet werden")
            End Select
            ' After every command, only templates whose name contains "TextCompare_tmp" are
            ' persisted: first the template itself, then the collection under the template's name.
            Dim template As PrileTix.Compare.Contracts.ITemplate = m_CurrentSettings.Templates.CurrentTemplate
            If Not template Is Nothing AndAlso template.TemplateName.Contains("TextCompare_tmp") Then
                template.Save(m_CurrentSettings.Templates.TemplatesPart)
                m_CurrentSettings.Templates.Save(template.TemplateName, m_CurrentSettings.Templates.TemplatesPart)
            End If
        Catch
            Throw
        Finally
            ' Runs after every command, early exits included, so the wait cursor set by Compare is
            ' always put back to the default.
            If Not m_Plugin Is Nothing Then m_Plugin.ClearProgress(m_Plugin)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#Region "Chart"
    ''' <summary>
    ''' Creates a new ctrlChartPie, initializes it with textCompare and builds the chart. A Nothing
    ''' argument does nothing.
    ''' </summary>
    Private Sub ShowChartResult(ByVal textCompare As PrileTix.TextCompare.Contracts.ITextCompare)
        Try
            If textCompare Is Nothing Then Exit Sub
            Dim ctrlChart As ctrlChartPie = New ctrlChartPie()
            If Not ctrlChart Is Nothing Then
                ctrlChart.Initialize(textCompare)
                ctrlChart.CreateChart(textCompare)
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#End Region
#End Region
#End Region

#Region "MsgText"
    ''' <summary>
    ''' Control-based lookup with an empty default and suffix. It returns an empty string when
    ''' m_Plugin is Nothing or the lookup throws, and logs the error in the second case.
    ''' </summary>
    Private Function MsgText(ByVal ctrl As System.Windows.Forms.Control, ByVal ParamArray args() As Object) As String
        Dim msg As String = String.Empty
        Try
            If Not m_Plugin Is Nothing Then
                msg = m_Plugin.MsgText(ctrl, String.Empty, String.Empty, args)
            End If
        Catch ex As Exception
            m_logger.Error(ex.Message, ex)
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Stores the looked-up text in this control's Text property and returns it. With m_Plugin
    ''' Nothing or a failed lookup, the current Text comes back.
    ''' </summary>
    Private Function MsgText(ByVal ctrl As System.Windows.Forms.Control, ByVal defaultText As String, ByVal ParamArray args() As Object) As String
        Try
            If Not m_Plugin Is Nothing Then
                Text = m_Plugin.MsgText(ctrl, defaultText, String.Empty, args)
            End If
        Catch ex As Exception
            m_logger.Error(ex.Message, ex)
        End Try
        Return Text
    End Function

    ''' <summary>
    ''' Same as the previous overload, but passes suffix through to the plugin lookup.
    ''' </summary>
    Private Function MsgText(ByVal ctrl As System.Windows.Forms.Control, ByVal defaultText As String, ByVal suffix As String, ByVal ParamArray args() As Object) As String
        Try
            If Not m_Plugin Is Nothing Then
                Text = m_Plugin.MsgText(ctrl, defaultText, suffix, args)
            End If
        Catch ex As Exception
            m_logger.Error(ex.Message, ex)
        End Try
        Return Text
    End Function

    ''' <summary>
    ''' Key-based lookup used for all ribbon labels. It asks m_Plugin, with this control's Name as
    ''' scope, and returns the result, or returns defaultText unchanged when m_Plugin is Nothing or
    ''' the call throws. For example, MsgText("SyncCriteriasoll_ist", "soll_ist") gives "soll_ist"
    ''' without a plugin.
    ''' </summary>
    Private Function MsgText(ByVal key As String, ByVal defaultText As String, ByVal ParamArray args() As Object) As String
        Try
            If Not m_Plugin Is Nothing Then
                defaultText = m_Plugin.MsgText(Me.Name, key, defaultText, args)
            End If
        Catch ex As Exception
            m_logger.Error(ex.Message, ex)
        End Try
        Return defaultText
    End Function
#End Region

#Region "Find Ribbon Items"
    ''' <summary>
    ''' Searches every tab of SetRibbon and returns the first group whose name matches
    ''' case-insensitively, so "RGDOCUMENTS" finds "rgDocuments". Returns Nothing when no group
    ''' matches.
    ''' </summary>
    Private Function GetRibbonGroup(ByVal groupName As String) As C1.Win.C1Ribbon.RibbonGroup
        Try
            For Each tab As C1.Win.C1Ribbon.RibbonTab In SetRibbon.Tabs
                For Each grp As C1.Win.C1Ribbon.RibbonGroup In tab.Groups
                    If grp.Name.ToLower = groupName.ToLower Then
                        Return grp
                    End If
                Next
            Next
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Searches every item of every group in every tab of SetRibbon, reusing tab and grp as loop
    ''' variables. The first item whose name matches case-insensitively is returned; Nothing means
    ''' no match.
    ''' </summary>
    Private Function GetRibbonItem(ByVal tab As C1.Win.C1Ribbon.RibbonTab, ByVal grp As C1.Win.C1Ribbon.RibbonGroup, ByVal itemName As String) As C1.Win.C1Ribbon.RibbonItem
        Try
            For Each tab In SetRibbon.Tabs
                For Each grp In tab.Groups
                    For Each item As C1.Win.C1Ribbon.RibbonItem In grp.Items
                        If item.Name.ToLower = itemName.ToLower Then
                            Return item
                        End If
                    Next
                Next
            Next
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each item of grp is cast to RibbonComboBox as it is enumerated, so every item before the
    ''' match must be a combo box. The name comparison ignores case, and Nothing means no match.
    ''' </summary>
    Private Function GetRibbonComboBox(ByVal grp As C1.Win.C1Ribbon.RibbonGroup, ByVal comboName As String) As C1.Win.C1Ribbon.RibbonComboBox
        Try
            For Each cmb As C1.Win.C1Ribbon.RibbonComboBox In grp.Items
                If cmb.Name.ToLower = comboName.ToLower Then
                    Return cmb
                End If
            Next
            Return Nothing
        Catch
            Throw
        End Try
    End Function
#End Region
End Class
