' Hosts a side-by-side comparison of two position lists: each side gets a tree, a tree-view
' controller and a navigation list, and a diff text control shows the texts of the current pair.
' ShowLV must run for the left and right sides before VisualizeResult, because VisualizeResult and
' the tree handlers read m_LVLeft, m_LVRight and both navigation lists. VisualizeResult splits the
' compared pairs into differing and equal ones, sets icons and not-compared lists, picks a first
' pair and shows its text diff. After that, selection changes in either tree find the partner node
' through the compared list and refresh the diff. The navigation buttons move a navigation list's
' cursor past disabled nodes. The m_blnInit flag and the m_triggeredTree flag, which all of these
' share, control whether a tree-selection event is processed or dropped.
Imports PrileTix.Compare.Contracts
Imports PrileTix.TextCompare.Contracts

Public Class ctrlWorkSpace
    Implements PrileTix.TextCompare.Contracts.IWorkSpace

#Region "Ereignisse"
    Public Event ShowMsgBox(text As String, caption As String, button As MessageBoxButtons, icon As MessageBoxIcon, ByRef result As System.Windows.Forms.DialogResult)


    ''' <summary>
    ''' Raised by both tree-selection handlers in automatic sync modes, with the result protocol,
    ''' the Id of the node the user picked and the side it came from. It fires even when no partner
    ''' node was found.
    ''' </summary>
    Public Event ResultSelectionChanged(protocol As UIControls.Contracts.IProtocol, id As Integer, _
                                        trigger As PrileTix.Compare.Contracts.ISettings.enTrigger) Implements PrileTix.TextCompare.Contracts.IWorkSpace.ResultSelectionChanged
#End Region

#Region "Member Deklaration"
    ''' <summary>
    ''' ObjectFactory
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Factory As ObjectFactory.Contracts.IObjectFactory = Nothing
    ''' <summary>
    ''' Settings - Einstellungen
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Settings As PrileTix.Compare.Contracts.ISettings = Nothing
    ''' <summary>
    ''' aktuelles Template
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Template As PrileTix.Compare.Contracts.ITemplate = Nothing
    ''' <summary>
    ''' Fortschrittsanzeige u. Hinweise
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Plugin As PrileTix.Contracts.IPlugin = Nothing
    ''' <summary>
    ''' RgTextCompare Referenz
    ''' </summary>
    Private m_RgTextCompare As PrileTix.TextCompare.Contracts.IRgTextCompare = Nothing
    ''' <summary>
    ''' größte Fensterbreite
    ''' </summary>
    ''' <remarks></remarks>
    Private mMaxWidth As Integer = 200
    ''' <summary>
    ''' Logger
    ''' </summary>
    ''' <remarks></remarks>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ctrlWorkSpace))
    ''' <summary>
    ''' Initialisierung der Anzeige abgeschlossen
    ''' </summary>
    ''' <remarks></remarks>
    Private m_blnInit As Boolean = False
    ''' <summary>
    ''' liefert die aktuelle LV links bzw rechts
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LVLeft As PrileTix.Compare.Contracts.ILV = Nothing
    ''' <summary>
    ''' Right-hand counterpart of m_LVLeft. ShowPositions and the LVRight property set it, and
    ''' GetLVText reads right-side texts from it when ApplyCompareMethod or
    ''' ShowResultInTextDiffControlInternal fetch them.
    ''' </summary>
    Private m_LVRight As PrileTix.Compare.Contracts.ILV = Nothing
    ''' <summary>
    ''' wurde ein Partner des Vergleichspaares ausgeblendet
    ''' </summary>
    Private m_blnLVLeftTrialChanged As Boolean = False
    ''' <summary>
    ''' While False, ShowPositions reloads mTrialPosListRight and mNotTrialListRight from the list
    ''' it is given. When True, the lists already held are kept across a new ShowLV call.
    ''' </summary>
    Private m_blnLVRightTrialChanged As Boolean = False
    ''' <summary>
    ''' Liste der anzuzeigenden Vergleichspositionen
    ''' </summary>
    Private m_comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos) = Nothing
    ''' <summary>
    ''' nicht verglichene LV-Positionen links bzw rechts
    ''' </summary>
    Private m_NotComparedLeft As IList(Of UIControls.Contracts.IListNode) = Nothing
    ''' <summary>
    ''' Right-side nodes whose Id is not the IdRight of any compared pair, as computed by
    ''' MarkComparedNodes. With NavDiffItems on, UpdateListNavigator keeps these nodes enabled,
    ''' together with m_DiffNodesRight.
    ''' </summary>
    Private m_NotComparedRight As IList(Of UIControls.Contracts.IListNode) = Nothing
    ''' <summary>
    ''' aktuelle Vergleichsposition
    ''' </summary>
    Private mCurrentOrigin As PrileTix.Compare.Contracts.IComparedPos = Nothing
    ''' <summary>
    ''' unterschiedliche LV-Positionen links bzw rechts
    ''' </summary>
    Private m_DiffNodesLeft As IList(Of UIControls.Contracts.IListNode) = Nothing
    ''' <summary>
    ''' Right-side nodes whose Id appears as IdRight in mDiffComparedList, so pairs below 100 %
    ''' conformity. GetComparedNodes returns them in PosList order, not in pair order.
    ''' </summary>
    Private m_DiffNodesRight As IList(Of UIControls.Contracts.IListNode) = Nothing
    ''' <summary>
    ''' Navigationslisten
    ''' </summary>
    Private m_NavListLeft As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode) = Nothing
    ''' <summary>
    ''' Cursor over the right PosList, created in ShowPositions and set to its first entry. The
    ''' navigation buttons and SelectNode move it. UpdateNavList can replace it with a new navigator
    ''' or with Nothing.
    ''' </summary>
    Private m_NavListRight As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode) = Nothing
    ''' <summary>
    ''' selektierte LV-Position links
    ''' </summary>
    ''' <remarks></remarks>
    Private m_selectedPosLeft As UIControls.Contracts.IListNode = Nothing
    ''' <summary>
    ''' selektierte LV-Position rechts
    ''' </summary>
    ''' <remarks></remarks>
    Private m_selectedPosRight As UIControls.Contracts.IListNode = Nothing
    ''' <summary>
    ''' TVController
    ''' </summary>
    Private WithEvents m_TvControllerLeft As UIControls.Contracts.ITreeViewController = Nothing
    ''' <summary>
    ''' Declared WithEvents, so every assignment, whether in ShowPositions or through TvRight,
    ''' unhooks ComparePosListsRight from the old controller and hooks it to the new one.
    ''' </summary>
    Private WithEvents m_TvControllerRight As UIControls.Contracts.ITreeViewController = Nothing
    ''' <summary>
    ''' Protocol
    ''' </summary>
    Private m_Protocol As UIControls.Contracts.IProtocol = Nothing
    ''' <summary>
    ''' Held only so that the ProtocolView property can hand it out again.
    ''' </summary>
    Private m_protocolView As PrileTix.TextCompare.Contracts.IProtocolView = Nothing
    ''' <summary>
    ''' Taken from the compare unit in the constructor and exposed read-only through Notifications.
    ''' </summary>
    Private m_Notifications As PrileTix.Contracts.IProtocols = Nothing
    ''' <summary>
    ''' wird durch die Auswahl im Baum gesetzt
    ''' </summary>
    Private m_triggeredTree As PrileTix.Compare.Contracts.ISettings.enTrigger = PrileTix.Compare.Contracts.ISettings.enTrigger.None
    ''' <summary>
    ''' wird durch Split-Event gesetzt
    ''' </summary>
    Private m_triggeredSplit As PrileTix.Compare.Contracts.ISettings.enTrigger = PrileTix.Compare.Contracts.ISettings.enTrigger.None
    ''' <summary>
    ''' CompareUnit
    ''' </summary>
    Private m_CompareUnit As PrileTix.TextCompare.Contracts.ICompareUnit = Nothing
    ''' <summary>
    ''' Starts as an empty list so the constructor can Add copies of the compare unit's items.
    ''' CleanUp clears this list and never touches the compare unit's own list.
    ''' </summary>
    Private m_FileList As IList(Of PrileTix.Compare.Contracts.FileListItem) = New Collections.Generic.List(Of PrileTix.Compare.Contracts.FileListItem)

    ''' <summary>
    ''' Exposed as EqualPosList. VisualizeResult replaces it with the pairs that have exactly 100 %
    ''' conformity and two positive ids.
    ''' </summary>
    Private mAllComparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos) = New List(Of PrileTix.Compare.Contracts.IComparedPos)
    ''' <summary>
    ''' Pairs below 100 % conformity with both ids positive, ordered by IdLeft. VisualizeResult
    ''' builds it, and StartDiaShowInternal reuses it when NavDiffItems is on.
    ''' </summary>
    Private mDiffComparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos) = Nothing

    ''' <summary>
    ''' Starts at -1. Only the Index property reads or writes it.
    ''' </summary>
    Private mIndex As Integer = -1

    ''' <summary>
    ''' Hidden (trial) positions of the left side, filled from the LV in ShowPositions.
    ''' MarkComparedNodes and VisualizeResultInternal hand it to TextCompare.DeselectTrialList.
    ''' </summary>
    Private mTrialPosListLeft As IList(Of UIControls.Contracts.IListNode)
    ''' <summary>
    ''' Left positions that are not hidden, filled in ShowPositions. In manual sync,
    ''' VisualizeResultInternal takes its first non-trial Id as the initial left selection.
    ''' </summary>
    Private mNotTrialListLeft As IList(Of UIControls.Contracts.IListNode)
    ''' <summary>
    ''' Right-side counterpart of mTrialPosListLeft.
    ''' </summary>
    Private mTrialPosListRight As IList(Of UIControls.Contracts.IListNode)
    ''' <summary>
    ''' Right-side counterpart of mNotTrialListLeft.
    ''' </summary>
    Private mNotTrialListRight As IList(Of UIControls.Contracts.IListNode)
    ''' <summary>
    ''' Backing store for ShowResultProtocol. The constructor seeds it from m_Settings.ShowProtocol.
    ''' </summary>
    Private mShowResultProtocol As Boolean

    ''' <summary>
    ''' Remembers the last id written to SelectedIdLeft, even when no node with that id exists.
    ''' </summary>
    Private mSelectedIdLeft As Integer = 0
    ''' <summary>
    ''' Remembers the last id written to SelectedIdRight, even when no node with that id exists.
    ''' </summary>
    Private mSelectedIdRight As Integer = 0

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="factory"></param>
    ''' <param name="plugin"></param>
    ''' <param name="rgTextCompare"></param>
    ''' <remarks></remarks>
    Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory, _
                   plugin As PrileTix.Contracts.IPlugin, _
                   ByVal rgTextCompare As PrileTix.TextCompare.Contracts.IRgTextCompare, _
                   ByRef compareUnit As PrileTix.TextCompare.Contracts.ICompareUnit, _
                   view As PrileTix.TextCompare.Contracts.IProtocolView)
        ' The order of steps matters. InitializeComponent must run first because the following
        ' lines assign Factory and Settings on DiffTextControl. compareUnit.Settings is read
        ' before anything else uses it, so a compare unit without settings fails here.
        Try
            '' Komponente initialisieren
            Me.InitializeComponent()

            '' Dockstyle
            Me.Dock = DockStyle.Fill

            '' Vergleich
            Me.m_Factory = factory
            ' The diff text control shares the workspace's object factory.
            Me.DiffTextControl.Factory = Me.m_Factory
            '' Einstellungen halten
            Me.m_Plugin = plugin
            Me.m_CompareUnit = compareUnit
            ' Workspace, RgTextCompare and DiffTextControl all receive the same settings
            ' reference. Later replacing CurrentSettings changes only m_Settings, not the other
            ' two.
            Me.m_Settings = compareUnit.Settings
            Me.m_RgTextCompare = rgTextCompare
            Me.m_RgTextCompare.CurrentSettings = compareUnit.Settings
            Me.m_protocolView = view

            '' Dateiliste halten
            For Each li As PrileTix.Compare.Contracts.FileListItem In compareUnit.FileList
                ' Each file entry is rebuilt as a new FileListItem holding the same doc and name.
                ' Clearing m_FileList later therefore leaves compareUnit.FileList intact.
                Me.m_FileList.Add(New PrileTix.Compare.Contracts.FileListItem With {.doc = li.doc, .name = li.name})
            Next
            '' Textvergleich erhält die Einstellungen
            Me.DiffTextControl.Settings = Me.m_Settings
            '' Protokoll
            Me.m_Protocol = compareUnit.Protocol
            '' Ergebnis-Protokoll anzeigen; Vorinitialisierung - wird gleich überschrieben
            Me.ShowResultProtocol = Me.m_Settings.ShowProtocol
            '' Notifications
            Me.m_Notifications = compareUnit.Notifications

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Replacing the compare unit does not refresh m_Settings, m_FileList, m_Protocol or
    ''' m_Notifications. These were captured from the unit given to the constructor.
    ''' </summary>
    Public Property CompareUnit As PrileTix.TextCompare.Contracts.ICompareUnit Implements PrileTix.TextCompare.Contracts.IWorkSpace.CompareUnit
        Get
            Return m_CompareUnit
        End Get
        Set(value As PrileTix.TextCompare.Contracts.ICompareUnit)
            m_CompareUnit = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the notifications captured from the compare unit in the constructor.
    ''' </summary>
    Public ReadOnly Property Notifications As PrileTix.Contracts.IProtocols Implements PrileTix.TextCompare.Contracts.IWorkSpace.Notifications
        Get
            Return m_Notifications
        End Get
    End Property

    ''' <summary>
    ''' The setter swaps only m_Settings. DiffTextControl.Settings and RgTextCompare.CurrentSettings
    ''' keep the object assigned in the constructor.
    ''' </summary>
    Public Property CurrentSettings As PrileTix.Compare.Contracts.ISettings Implements PrileTix.TextCompare.Contracts.IWorkSpace.CurrentSettings
        Get
            Return m_Settings
        End Get
        Set(value As PrileTix.Compare.Contracts.ISettings)
            m_Settings = value
        End Set
    End Property

    ''' <summary>
    ''' The setter only stores the node and does not mark it Selected in the tree. SelectedIdLeft
    ''' does both.
    ''' </summary>
    Public Property SelectedPosLeft As UIControls.Contracts.IListNode Implements PrileTix.TextCompare.Contracts.IWorkSpace.SelectedPosLeft
        Get
            Return Me.m_selectedPosLeft
        End Get
        Set(value As UIControls.Contracts.IListNode)
            Me.m_selectedPosLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Plain store of the right selection, with no tree side effect. The manual-sync branch of the
    ''' tree handlers reads it back.
    ''' </summary>
    Public Property SelectedPosRight As UIControls.Contracts.IListNode Implements PrileTix.TextCompare.Contracts.IWorkSpace.SelectedPosRight
        Get
            Return Me.m_selectedPosRight
        End Get
        Set(value As UIControls.Contracts.IListNode)
            Me.m_selectedPosRight = value
        End Set
    End Property
    ''' <summary>
    ''' Benachrichtigungen unterdrücken
    ''' True - AnzeigeProtokoll da
    ''' False - Benachrichtigungen da
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HideNotifications As Boolean Implements PrileTix.TextCompare.Contracts.IWorkSpace.HideNotifications

    ''' <summary>
    ''' Returns or replaces the reference set in the constructor. Replacing it does not copy
    ''' CurrentSettings onto the new instance.
    ''' </summary>
    Public Property RgTextCompare As PrileTix.TextCompare.Contracts.IRgTextCompare Implements PrileTix.TextCompare.Contracts.IWorkSpace.RgTextCompare
        Get
            Return m_RgTextCompare
        End Get
        Set(value As PrileTix.TextCompare.Contracts.IRgTextCompare)
            m_RgTextCompare = value
        End Set
    End Property

    ''' <summary>
    ''' Plain accessor for the protocol view handed to the constructor.
    ''' </summary>
    Public Property ProtocolView As PrileTix.TextCompare.Contracts.IProtocolView Implements PrileTix.TextCompare.Contracts.IWorkSpace.ProtocolView
        Get
            Return m_protocolView
        End Get
        Set(value As PrileTix.TextCompare.Contracts.IProtocolView)
            m_protocolView = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the workspace's own copy of the file list. A list set here is the one CleanUp will
    ''' clear.
    ''' </summary>
    Public Property FileList As System.Collections.Generic.IList(Of PrileTix.Compare.Contracts.FileListItem) Implements PrileTix.TextCompare.Contracts.IWorkSpace.FileList
        Get
            Return m_FileList
        End Get
        Set(value As System.Collections.Generic.IList(Of PrileTix.Compare.Contracts.FileListItem))
            m_FileList = value
        End Set
    End Property

    ''' <summary>
    ''' Despite its name, this reads and writes mAllComparedList, the 100 %-conformity pairs after
    ''' VisualizeResult.
    ''' </summary>
    Public Property EqualPosList As System.Collections.Generic.IList(Of PrileTix.Compare.Contracts.IComparedPos) Implements PrileTix.TextCompare.Contracts.IWorkSpace.EqualPosList
        Get
            Return mAllComparedList
        End Get
        Set(value As System.Collections.Generic.IList(Of PrileTix.Compare.Contracts.IComparedPos))
            mAllComparedList = value
        End Set
    End Property

    ''' <summary>
    ''' Same field as mDiffComparedList. VisualizeResultInternal writes it through both the field
    ''' and this property.
    ''' </summary>
    Public Property DiffComparedList As System.Collections.Generic.IList(Of PrileTix.Compare.Contracts.IComparedPos) Implements PrileTix.TextCompare.Contracts.IWorkSpace.DiffComparedList
        Get
            Return mDiffComparedList
        End Get
        Set(value As System.Collections.Generic.IList(Of PrileTix.Compare.Contracts.IComparedPos))
            mDiffComparedList = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-property. No code in this class assigns it.
    ''' </summary>
    Public Property NotComparedList As IList(Of UIControls.Contracts.IListNode) Implements PrileTix.TextCompare.Contracts.IWorkSpace.NotComparedList

    ''' <summary>
    ''' VisualizeResultInternal sets this to the left plus right not-compared counts, but only when
    ''' both lists exist. Example: 4 unpaired left and 2 unpaired right give 6.
    ''' </summary>
    Public Property NotComparedCount As Integer Implements PrileTix.TextCompare.Contracts.IWorkSpace.NotComparedCount

    ''' <summary>
    ''' Plain accessor over mIndex, which starts at -1.
    ''' </summary>
    Public Property Index As Integer Implements PrileTix.TextCompare.Contracts.IWorkSpace.Index
        Get
            Return mIndex
        End Get
        Set(value As Integer)
            mIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Same field that ShowPositions sets for the left side. ShowResultInTextDiffControlInternal
    ''' reads texts through this property.
    ''' </summary>
    Public Property LVLeft As PrileTix.Compare.Contracts.ILV Implements PrileTix.TextCompare.Contracts.IWorkSpace.LVLeft
        Get
            Return m_LVLeft
        End Get
        Set(value As PrileTix.Compare.Contracts.ILV)
            m_LVLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Same field that ShowPositions sets for the right side. It is read through this property when
    ''' right-side texts are loaded.
    ''' </summary>
    Public Property LVRight As PrileTix.Compare.Contracts.ILV Implements PrileTix.TextCompare.Contracts.IWorkSpace.LVRight
        Get
            Return m_LVRight
        End Get
        Set(value As PrileTix.Compare.Contracts.ILV)
            m_LVRight = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the list ShowPositions filled, unless m_blnLVLeftTrialChanged kept an older one.
    ''' </summary>
    Public Property NotTrialListLeft As IList(Of UIControls.Contracts.IListNode) Implements PrileTix.TextCompare.Contracts.IWorkSpace.NotTrialListLeft
        Get
            Return mNotTrialListLeft
        End Get
        Set(value As IList(Of UIControls.Contracts.IListNode))
            mNotTrialListLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the left hidden-position list that is passed to DeselectTrialList.
    ''' </summary>
    Public Property TrialPosListLeft As IList(Of UIControls.Contracts.IListNode) Implements PrileTix.TextCompare.Contracts.IWorkSpace.TrialPosListLeft
        Get
            Return mTrialPosListLeft
        End Get
        Set(value As IList(Of UIControls.Contracts.IListNode))
            mTrialPosListLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the right hidden-position list that is passed to DeselectTrialList.
    ''' </summary>
    Public Property TrialPosListRight As IList(Of UIControls.Contracts.IListNode) Implements PrileTix.TextCompare.Contracts.IWorkSpace.TrialPosListRight
        Get
            Return mTrialPosListRight
        End Get
        Set(value As IList(Of UIControls.Contracts.IListNode))
            mTrialPosListRight = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the right list of positions that are not hidden.
    ''' </summary>
    Public Property NotTrialListRight As IList(Of UIControls.Contracts.IListNode) Implements PrileTix.TextCompare.Contracts.IWorkSpace.NotTrialListRight
        Get
            Return mNotTrialListRight
        End Get
        Set(value As IList(Of UIControls.Contracts.IListNode))
            mNotTrialListRight = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the control's own Name, so the interface name and the WinForms control name are
    ''' always the same value.
    ''' </summary>
    Public Property [Name] As String Implements PrileTix.TextCompare.Contracts.IWorkSpace.Name
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    ''' <summary>
    ''' Because the field is WithEvents, assigning here moves the ComparePosListsLeft handler onto
    ''' the new controller.
    ''' </summary>
    Public Property TvLeft As UIControls.Contracts.ITreeViewController Implements PrileTix.TextCompare.Contracts.IWorkSpace.TvLeft
        Get
            Return Me.m_TvControllerLeft
        End Get
        Set(value As UIControls.Contracts.ITreeViewController)
            Me.m_TvControllerLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Because the field is WithEvents, assigning here moves the ComparePosListsRight handler onto
    ''' the new controller.
    ''' </summary>
    Public Property TvRight As UIControls.Contracts.ITreeViewController Implements PrileTix.TextCompare.Contracts.IWorkSpace.TvRight
        Get
            Return Me.m_TvControllerRight
        End Get
        Set(value As UIControls.Contracts.ITreeViewController)
            Me.m_TvControllerRight = value
        End Set
    End Property

    ''' <summary>
    ''' Ergebnissprotokoll
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ResultProtocol As UIControls.Contracts.IProtocol Implements PrileTix.TextCompare.Contracts.IWorkSpace.ResultProtocol
        Get
            ' Returns the compare unit's protocol captured in the constructor. After Terminate it
            ' returns Nothing, because CleanUp drops the reference.
            Return Me.m_Protocol
        End Get
    End Property

    ''' <summary>
    ''' Anzeige Ergebnissprotokoll im Anwendungsfenster
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowResultProtocol As Boolean Implements PrileTix.TextCompare.Contracts.IWorkSpace.ShowResultProtocol
        Set(value As Boolean)
            ' Only stores the flag. Nothing else in this class reacts to a change.
            mShowResultProtocol = value
        End Set
        Get
            Return mShowResultProtocol
        End Get
    End Property

    Public WriteOnly Property SelectedId As Integer Implements PrileTix.TextCompare.Contracts.IWorkSpace.SelectedId
        Set(ByVal value As Integer)
            Try
                ' The left list is searched first, and the right one only when the left has no
                ' node with this Id. Example: if Id 42 exists on both sides, only the left node is
                ' selected. m_LVLeft must already be set, and each matching node must implement
                ' ILVPos for the Trial cast.
                Dim idx As UIControls.Contracts.IListNode = (From node As UIControls.Contracts.IListNode In Me.m_LVLeft.PosList
                                                            Where node.Id = value
                                                            Select node).FirstOrDefault

                If Not idx Is Nothing Then
                    Me.m_selectedPosLeft = idx
                    ' A hidden (Trial) node is stored in m_selectedPosLeft but not marked
                    ' Selected. Instead the user gets an info message built from the node's Art
                    ' and OZ.
                    If Not CType(Me.m_selectedPosLeft, PrileTix.Compare.Contracts.ILVPos).Trial Then
                        Me.m_selectedPosLeft.Selected = True
                    Else
                        ' TextCompare is a cast of the plugin. It yields Nothing when there is no
                        ' plugin, so the message is then skipped.
                        If Not Me.TextCompare Is Nothing Then
                            Me.TextCompare.ShowInfoMessage("Die Position " & CType(Me.m_selectedPosLeft, PrileTix.Compare.Contracts.ILVPos).Art & CType(Me.m_selectedPosLeft, PrileTix.Compare.Contracts.ILVPos).OZ & " ist eine Ausgeblendete Position")
                        End If
                    End If
                Else
                    ' Right-side fallback, run only when no left node matched. If neither side has
                    ' the Id, nothing changes.
                    Dim idx2 As UIControls.Contracts.IListNode = (From node As UIControls.Contracts.IListNode In Me.m_LVRight.PosList
                                                                  Where node.Id = value
                                                                  Select node).FirstOrDefault
                    If Not idx2 Is Nothing Then
                        Me.m_selectedPosRight = idx2
                        If Not CType(Me.m_selectedPosRight, PrileTix.Compare.Contracts.ILVPos).Trial Then
                            Me.m_selectedPosRight.Selected = True
                        Else
                            If Not Me.TextCompare Is Nothing Then
                                Me.TextCompare.ShowInfoMessage("Die Position " & CType(Me.m_selectedPosRight, PrileTix.Compare.Contracts.ILVPos).Art & CType(Me.m_selectedPosRight, PrileTix.Compare.Contracts.ILVPos).OZ & " ist eine Ausgeblendete Position")
                            End If
                        End If
                    End If
                End If


            Catch
                Throw
            End Try
        End Set
    End Property

    Public WriteOnly Property SelectedIdLeft As Integer Implements PrileTix.TextCompare.Contracts.IWorkSpace.SelectedIdLeft
        Set(value As Integer)
            ' The id is stored before the lookup, so mSelectedIdLeft keeps the value even when no
            ' node matches.
            Me.mSelectedIdLeft = value
            Dim result As UIControls.Contracts.IListNode = (From item In Me.m_LVLeft.PosList
                                                           Where item.Id = value
                                                           Select item).FirstOrDefault


            If Not result Is Nothing Then
                Me.m_selectedPosLeft = result
                ' The tree trigger is reset before marking the node. If the left tree handler runs
                ' as a result, it sees no pending trigger and goes on to the partner lookup
                ' instead of dropping the event.
                Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                ' Unlike SelectedId, a hidden node is recorded silently here, without an info
                ' message and without being marked Selected.
                If Not CType(Me.m_selectedPosLeft, PrileTix.Compare.Contracts.ILVPos).Trial Then
                    Me.m_selectedPosLeft.Selected = True
                End If
            End If

            'Hier muss eigentlich nichts mehr passieren, Position im Baum wurde markiert. -> TV

        End Set
    End Property

    Public WriteOnly Property SelectedIdRight As Integer Implements PrileTix.TextCompare.Contracts.IWorkSpace.SelectedIdRight
        Set(ByVal value As Integer)
            ' Right-side counterpart of SelectedIdLeft. The id is stored first, and then the
            ' matching node in m_LVRight.PosList is looked up.
            Me.mSelectedIdRight = value
            Dim result As UIControls.Contracts.IListNode = (From item In Me.m_LVRight.PosList
                                                           Where item.Id = value
                                                           Select item).FirstOrDefault


            If Not result Is Nothing Then
                Me.m_selectedPosRight = result
                ' Same trigger reset as on the left, so that a handler raised by the selection is
                ' treated as a fresh choice.
                Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                If Not CType(Me.m_selectedPosRight, PrileTix.Compare.Contracts.ILVPos).Trial Then
                    Me.m_selectedPosRight.Selected = True
                End If
            End If

        End Set
    End Property

#End Region

#Region "Public - User Interface"
    ''' <summary>
    ''' Größenänderung des Arbeitsbereiches
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ctrlWorkSpace_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            If Not Me.DiffTextControl Is Nothing Then
                Me.DiffTextControl.Height = Me.InnerSplit.Height
                ' After these two assignments the diff control's height equals the whole
                ' workspace's height.
                Me.DiffTextControl.Height = Me.Height
            End If
            Me.ResumeLayout()
            Me.Refresh()
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' setzt die Visualisierung
    ''' </summary>
    ''' <param name="style">UIStyle</param>
    ''' <param name="params">zu diesem Design zugehörige Objekte</param>
    ''' <remarks></remarks>
    Public Sub ApplyVisualStyle(ByVal style As UIControls.Contracts.Extensions.UIStyle, _
                                ByVal ParamArray params() As Object) Implements PrileTix.Compare.Contracts.IWorkSpace.ApplyVisualStyle
        Try
            ' The style argument is passed through, but only params is used: it needs at least two
            ' Color entries, or the cast or index access throws.
            Me.ApplyVisualStyleInternal(style, params)
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The navigation bars take the style's colours: params(0) is the back colour and params(1) the
    ''' fore colour, as the plug-in passes them.
    ''' </summary>
    Private Sub ApplyVisualStyleInternal(ByVal style As UIControls.Contracts.Extensions.UIStyle, ByVal params() As Object)
        ' Both navigation panels get the same pair of colours.
        For Each navPanel As Panel In {Me.LeftNavPanel, Me.RightNavPanel}
            navPanel.BackColor = CType(params(0), Color)
            navPanel.ForeColor = CType(params(1), Color)
        Next
    End Sub
    ''' <summary>
    ''' setzt die Einstellungen
    ''' </summary>
    ''' <param name="propertyName">Eigenschaftsname</param>
    ''' <remarks></remarks>
    Private Sub ApplySettingsInternal(settings As PrileTix.Compare.Contracts.ISettings, _
                                ByVal propertyName As String)
        Try

            ' Nothing happens until both tree controllers exist, that is, until ShowLV has run for
            ' both sides. Calls from Load that come before that return here.
            If settings Is Nothing Then Exit Sub
            If Me.m_TvControllerLeft Is Nothing Then Exit Sub
            If Me.m_TvControllerRight Is Nothing Then Exit Sub

            ' An empty or null property name changes nothing. Only "Font" and "FontColor" are
            ' handled, and any other name is ignored.
            If Not String.IsNullOrEmpty(propertyName) Then
                Select Case propertyName
                    Case "Font"
                        Me.m_TvControllerLeft.Font = settings.Font
                        Me.m_TvControllerRight.Font = settings.Font
                    Case "FontColor"
                        Me.m_TvControllerLeft.ForeColor = settings.FontColor
                        ' The root node's ForeColor is set as well as the tree's, on both sides.
                        Me.m_TvControllerLeft.RootNode.ForeColor = settings.FontColor
                        Me.m_TvControllerRight.ForeColor = settings.FontColor
                        Me.m_TvControllerRight.RootNode.ForeColor = settings.FontColor
                End Select
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' setzt die Einstellungen
    ''' </summary>
    ''' <param name="settings">objekt Einstellungen</param>
    ''' <param name="propertyName">Eigenschaftsname</param>
    ''' <remarks></remarks>
    Public Sub ApplySettings(settings As PrileTix.Compare.Contracts.ISettings, _
                                Optional ByVal propertyName As String = "") Implements PrileTix.Compare.Contracts.IWorkSpace.ApplySettings
        Try
            Me.ApplySettingsInternal(settings, propertyName)
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' setzt die Einstellungen
    ''' </summary>
    ''' <param name="tvController">TV-Controller</param>
    ''' <param name="settings">Einstellungen</param>
    ''' <remarks></remarks>
    Private Sub ApplySettings(ByVal tvController As UIControls.Contracts.ITreeViewController, _
                            settings As PrileTix.Compare.Contracts.ISettings)
        ' Unlike the property-name path, this applies font, fore colour, back colour and both
        ' selection colours in one go. It does nothing when either argument is Nothing.
        Try
            If tvController Is Nothing Then Exit Sub
            If settings Is Nothing Then Exit Sub

            With tvController
                .Font = settings.Font
                .ForeColor = settings.FontColor
                .BackColor = settings.TreeBackColor
                .SelectedForeColor = settings.SelNodeForeColor
                .SelectedBackColor = settings.SelNodeBackColor
            End With
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' setzt Template
    ''' </summary>
    ''' <param name="template">Template Referenz</param>
    ''' <param name="propertyName">Eigenschaftsname</param>
    ''' <remarks></remarks>
    Private Sub ApplyTemplateInternal(template As PrileTix.Compare.Contracts.ITemplate, _
                                ByVal propertyName As String)
        Try
            ' A null template returns at once, and an empty property name passes nothing on. Only
            ' a named property reaches DiffTextControl.ApplyTemplate.
            If template Is Nothing Then Exit Sub

            If Not String.IsNullOrEmpty(propertyName) Then
                Me.DiffTextControl.ApplyTemplate(template, propertyName)
            End If


        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' setzt Template Referenz
    ''' </summary>
    ''' <param name="template">Template</param>
    ''' <param name="propertyName">Eigenschaft Name</param>
    ''' <remarks></remarks>
    Public Sub ApplyTemplate(ByVal template As PrileTix.Compare.Contracts.ITemplate, _
                                Optional ByVal propertyName As String = "") Implements PrileTix.Compare.Contracts.IWorkSpace.ApplyTemplate
        Try
            Me.ApplyTemplateInternal(template, propertyName)
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' aktualisiert NavList und Auswahl Nodes im UserControl
    ''' </summary>
    ''' <param name="posList"></param>
    ''' <param name="navDiffItems"></param>
    ''' <param name="direction"></param>
    ''' <remarks></remarks>
    Private Sub UpdateNavListInternal(ByRef posList As IList(Of UIControls.Contracts.IListNode), _
                                      ByVal navDiffItems As Boolean, _
                                      ByVal direction As PrileTix.Compare.Contracts.ISettings.enTrigger)
        Try
            ' Both navigators must exist, even though only one side is updated. Before ShowLV has
            ' run for both sides this call does nothing.
            If Me.m_NavListLeft Is Nothing OrElse Me.m_NavListRight Is Nothing Then Exit Sub

            ' Only the two LV-changed triggers select a side. Any other trigger value leaves both
            ' navigators untouched.
            Select Case direction
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                    ' The result replaces the field. If posList is empty, or NavDiffItems is on
                    ' while the not-compared list is missing, the navigator becomes Nothing, and
                    ' every later UpdateNavList call exits at the check above.
                    Me.m_NavListLeft = UpdateListNavigator(Me.m_NavListLeft, navDiffItems, posList, Me.m_DiffNodesLeft, Me.m_NotComparedLeft)
                    Me.LeftTree.Refresh()
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                    ' Right side: the same rebuild, using the right diff and not-compared lists,
                    ' followed by a repaint of the right tree.
                    Me.m_NavListRight = UpdateListNavigator(Me.m_NavListRight, navDiffItems, posList, Me.m_DiffNodesRight, Me.m_NotComparedRight)
                    Me.RightTree.Refresh()
            End Select
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' aktualisiert NavList und Auswahl Nodes im UserControl
    ''' </summary>
    ''' <param name="posList"></param>
    ''' <param name="navDiffItems"></param>
    ''' <param name="direction"></param>
    ''' <remarks></remarks>
    Public Sub UpdateNavList(ByRef posList As IList(Of UIControls.Contracts.IListNode), _
                             ByVal navDiffItems As Boolean, _
                             ByVal direction As PrileTix.Compare.Contracts.ISettings.enTrigger) _
                             Implements PrileTix.Compare.Contracts.IWorkSpace.UpdateNavList
        Try
            ' The caller's posList is passed on ByRef unchanged.
            Me.UpdateNavListInternal(posList, navDiffItems, direction)
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Private - User Interface"
    ''' <summary>
    ''' NavList
    ''' </summary>
    ''' <param name="posList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateListNavigator(ByRef navListNav As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                                         ByVal posList As IList(Of UIControls.Contracts.IListNode)) As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode)
        Try
            ' Null or empty input returns Nothing and leaves the caller's navigator variable as it
            ' was.
            If posList Is Nothing OrElse posList.Count = 0 Then Return Nothing

            ' A fresh navigator over posList replaces the caller's variable through ByRef, so
            ' earlier cursor positions are lost.
            navListNav = New NavigationList.ListNavigator(Of UIControls.Contracts.IListNode)(posList)

            ' Resets the whole list to enabled, which undoes any filtering by the diff-only
            ' overload.
            For Each li As UIControls.Contracts.IListNode In navListNav.List
                li.Enabled = True
            Next

            Return navListNav
        Catch
            '' Fehler durchreichen
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Sortieren
    ''' </summary>
    ''' <param name="navListNav"></param>
    ''' <param name="candidateNodes"></param>
    ''' <param name="excludedNodes">Knoten die aktiv bleiben</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateListNavigator(ByRef navListNav As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                                         ByRef candidateNodes As IList(Of UIControls.Contracts.IListNode), _
                                         ByVal excludedNodes As IList(Of UIControls.Contracts.IListNode) _
                                         ) As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode)
        ' Disables every node of candidateNodes that is not in excludedNodes and enables every
        ' other node of the navigator's list. excludedNodes must be non-null. ClearProgress in
        ' Finally also runs after the early returns, before StartProgress was ever called.
        Try
            If candidateNodes Is Nothing Then Return Nothing
            If navListNav Is Nothing Then Return Nothing

            Dim blnCancel As Boolean = False
            ' Fortschrittsanzeige
            CType(Me.m_Plugin, PrileTix.Contracts.INotifier).StartProgress(Me.m_Plugin, _
                                                                          navListNav.List.Count, _
                                                                          5, _
                                                                          PrileTix.Contracts.INotifier.CancelBy.User, _
                                                                          String.Empty, _
                                                                          True, _
                                                                          True, _
                                                                          String.Empty)

            ' Example: candidates with Ids {1,2,3} and excluded {2} give {1,3}. Nodes 1 and 3 are
            ' then disabled, and any other navigator node, such as 2 or 4, is enabled. The Order
            ' By does not affect the Contains test below.
            Dim nodesToDisable As IList(Of UIControls.Contracts.IListNode) = (From ele As UIControls.Contracts.IListNode In candidateNodes _
                                          Where Not excludedNodes.Contains(ele) _
                                          Select ele _
                                          Order By ele.Id).ToList
            If Not nodesToDisable Is Nothing Then
                For Each node As UIControls.Contracts.IListNode In navListNav.List


                    ' When nothing is left to disable, every navigator node ends up enabled.
                    If nodesToDisable.Count > 0 AndAlso nodesToDisable.Contains(node) Then
                        ' Enabled is written only when it actually changes.
                        If node.Enabled Then node.Enabled = False
                    Else
                        If Not node.Enabled Then node.Enabled = True
                    End If

                    ' Fortschrittsanzeige
                    CType(Me.m_Plugin, PrileTix.Contracts.INotifier).SuccProgress(Me.m_Plugin, blnCancel)
                Next

            End If

            ' The same navigator object is returned. Only its nodes' Enabled flags changed.
            Return navListNav
        Catch
            '' Fehler durchreichen
            Throw
        Finally
            ' Fortschrittsanzeige beenden
            CType(Me.m_Plugin, PrileTix.Contracts.INotifier).ClearProgress(Me.m_Plugin)
        End Try
    End Function

    ''' <summary>
    ''' navDiffItems False re-enables every position. True keeps only unmatched and differing nodes
    ''' enabled, by passing them as the excluded set while all of posList is the candidate set.
    ''' </summary>
    Private Function UpdateListNavigator(ByRef navListNav As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                                        ByVal navDiffItems As Boolean, _
                                        ByRef posList As IList(Of UIControls.Contracts.IListNode), _
                                        ByRef diffNodes As IList(Of UIControls.Contracts.IListNode), _
                                        ByRef unmatchedNodes As IList(Of UIControls.Contracts.IListNode) _
                                        ) As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode)
        Try
            ' Nodeliste prüfen
            If posList Is Nothing OrElse posList.Count = 0 Then Return Nothing
            ' Navigator prüfen
            If navListNav Is Nothing Then Return Nothing

            If Not navDiffItems Then
                ' alle
                ' NavListe füllen
                navListNav = UpdateListNavigator(navListNav, posList)
            Else
                ' liste prüfen
                If unmatchedNodes Is Nothing OrElse diffNodes Is Nothing Then Return Nothing

                ' Concat keeps duplicates if a node is in both lists. That is harmless for the
                ' Contains test that follows.
                Dim nodes As IList(Of UIControls.Contracts.IListNode) = unmatchedNodes.Concat(diffNodes).ToList

                ' If both lists are empty, nothing is filtered and the navigator comes back with
                ' its earlier enabled states.
                If Not nodes Is Nothing AndAlso nodes.Count > 0 Then
                    nodes = (From node In nodes _
                             Select node _
                             Order By node.Id).ToList
                    ' Example: posList Ids {1..5}, unmatched {2} and diff {4} leave 2 and 4
                    ' enabled and disable 1, 3 and 5.
                    navListNav = UpdateListNavigator(navListNav, posList, nodes)
                End If
            End If
            ' rueckgabe
            Return navListNav
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function
#End Region

#Region "Private - Helperfunctions"
    ''' <summary>
    ''' Plugin als Textvergleich
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property TextCompare As PrileTix.TextCompare.Contracts.ITextCompare
        Get
            ' Casts the plugin. A plugin that does not implement ITextCompare makes every use
            ' throw InvalidCastException, and a missing plugin yields Nothing.
            Return CType(Me.m_Plugin, PrileTix.TextCompare.Contracts.ITextCompare)
        End Get
    End Property


#End Region

#Region "Öffentlich- function/sub"
    ''' <summary>
    ''' Position anzeigen kombiniert
    ''' </summary>
    ''' <param name="lv"></param>
    ''' <param name="direction"></param>
    ''' <remarks></remarks>
    Private Sub ShowPositions(ByVal lv As PrileTix.Compare.Contracts.ILV, direction As PrileTix.Compare.Contracts.ISettings.enDirection)
        Try
            ' Only Left and Right do anything. Any other direction leaves the workspace untouched.
            Select Case direction
                Case PrileTix.Compare.Contracts.ISettings.enDirection.Left
                    Me.m_LVLeft = lv
                    ' A new navigator is created on each call and placed on its first entry. This
                    ' resets the cursor that the navigation buttons use.
                    Me.m_NavListLeft = New NavigationList.ListNavigator(Of UIControls.Contracts.IListNode)(lv.PosList)
                    Me.m_NavListLeft.MoveFirst()

                    '' Restliste
                    If Not Me.m_blnLVLeftTrialChanged Then
                        Me.mNotTrialListLeft = lv.NotTrialList
                        Me.mTrialPosListLeft = lv.TrialList
                    End If

                    ' TvControllerLeft
                    Me.m_TvControllerLeft = Me.m_Factory.Resolve(Of UIControls.Contracts.ITreeViewController)("xmlEnterprise", Me.LeftTree, Me.IconImages)
                    ' Baum füllen; 
                    Me.ShowLV(lv, Me.m_TvControllerLeft, Me.m_Settings)

                ' Right side: the same steps as the left, using the right tree and the right-side
                ' fields.
                Case PrileTix.Compare.Contracts.ISettings.enDirection.Right

                    Me.m_LVRight = lv
                    Me.m_NavListRight = New NavigationList.ListNavigator(Of UIControls.Contracts.IListNode)(lv.PosList)
                    Me.m_NavListRight.MoveFirst()

                    If Not Me.m_blnLVRightTrialChanged Then
                        Me.mTrialPosListRight = lv.TrialList
                        Me.mNotTrialListRight = lv.NotTrialList
                    End If
                    ' TvControllerRight
                    Me.m_TvControllerRight = Me.m_Factory.Resolve(Of UIControls.Contracts.ITreeViewController)("xmlEnterprise", Me.RightTree, Me.IconImages)
                    ' Baum füllen; 
                    Me.ShowLV(lv, Me.m_TvControllerRight, Me.m_Settings)

            End Select

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Anzeigen des LV
    ''' </summary>
    ''' <param name="lv"></param>
    ''' <param name="Direction"></param>
    ''' <remarks></remarks>
    Public Sub ShowLV(lv As PrileTix.Compare.Contracts.ILV, Direction As PrileTix.Compare.Contracts.ISettings.enDirection) Implements PrileTix.TextCompare.Contracts.IWorkSpace.ShowLV
        Try
            ' ShowLV must run for both sides before VisualizeResult, because that method and the
            ' tree handlers rely on the navigators and LV fields set here.
            Me.ShowPositions(lv, Direction)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Baum füllen
    ''' </summary>
    ''' <param name="lv">Leistungsverzeichnis</param>
    ''' <param name="RgTreeViewController">TreeView-Controller</param>
    ''' <param name="settings">Einstellungen</param>
    ''' <remarks></remarks>
    Private Sub ShowLV(lv As PrileTix.Compare.Contracts.ILV, ByVal RgTreeViewController As UIControls.Contracts.ITreeViewController, settings As PrileTix.Compare.Contracts.ISettings)
        Try
            '' Baum vorinitialisieren
            With RgTreeViewController
                .ForeColor = settings.FontColor
                .BackColor = settings.TreeBackColor
                .Font = settings.Font
                .SelectedForeColor = settings.SelNodeForeColor
                .SelectedBackColor = settings.SelNodeBackColor
                .ShowIcons = True
                .ShowCheckBoxes = False
                .ShowLines = True
                .ShowRootNode = True
                .ShowLines = True
                .MultiSelect = False
                '' Liste an Bauminhalt Knotenliste binden.
                .DataSource = lv.PosList

                '' Baum darstellen
                .Show(lv.RootNode())
                .ExpandAll(0)

                ' The root caption is the file name without its folder. Example: "data\left.txt"
                ' shows as "left.txt".
                .RootNode.Text = System.IO.Path.GetFileName(lv.FileName)

            End With


        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Initialisierungen wenn Form geladen wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ctrlWorkSpace_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            '' Zuerst nicht ausgewählt. - selektierbar
            Me.OuterSplit.TabIndex = 0
            Me.InnerSplit.TabIndex = 1
            ' Keeps the first panel of the inner splitter visible when the control loads.
            Me.InnerSplit.Panel1Collapsed = False

            '' Kontaktpunkte setzen
            ' Splitter TextBox linker Baum
            Me.OuterSplit.SplitterDistance = Me.OuterSplit.Panel1.Width
            ' Splitter rechter und linker Baum
            Me.InnerSplit.SplitterDistance = Me.InnerSplit.Panel1.Width

            '' Einstellungen und Template setzen
            If Not Me.m_Settings Is Nothing Then
                ' An empty property name applies nothing, and before ShowLV the tree controllers
                ' do not exist yet, so this call only passes the null checks.
                Me.ApplySettings(Me.m_Settings, String.Empty)
            Else
                log.Warn("Keine Einstellungen!")
            End If

            If Not Me.m_Settings.Templates.CurrentTemplate Is Nothing Then
                ' An empty property name here reaches only the null check in
                ' ApplyTemplateInternal.
                Me.ApplyTemplate(Me.m_Settings.Templates.CurrentTemplate, String.Empty)
            End If

            '' Textvergleich ausblenden
            Me.uiVisible(False)
            '' Bedienelemente aktivieren
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    Private Function GetWert(ByVal defaultvalue As String, ByVal hFEldname As String) As String
        Try
            Return hFEldname
        Catch
            Return defaultvalue
        End Try
    End Function


    ''' <summary>
    ''' Arbeitsbereich und params
    ''' </summary>
    ''' <param name="sender">arbeitsbereich</param>
    ''' <param name="e">ereignisargument keins</param>
    ''' <remarks></remarks>
    Private Sub ctrlWorkSpace_ClientSizeChanged(sender As Object, e As EventArgs)
        Try

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Ereignisse - comboboxen"
    Private Sub cbCompareTreeChanged(sender As Object, e As EventArgs)

        Try

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    Private Sub cbCompareListChanged(sender As Object, e As EventArgs) Handles LeftTree.Scroll

        Try

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    Private Sub OnTreeScroll(sender As Object, e As ScrollEventArgs)

        Try

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Analysieren"
    ''' <summary>
    ''' Knoten eines LV zu den Vergleichspositionen ermitteln
    ''' </summary>
    ''' <param name="lv">LV</param>
    ''' <param name="comparedList">Vergleichsliste</param>
    ''' <param name="trigger">linke oder rechte Seite</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetComparedNodes(ByVal lv As PrileTix.Compare.Contracts.ILV, _
                                      ByVal comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                                      ByVal trigger As PrileTix.Compare.Contracts.ISettings.enTrigger) As IList(Of UIControls.Contracts.IListNode)
        Try
            ' A missing LV or compared list yields Nothing rather than an empty list.
            If lv Is Nothing Then Return Nothing
            If comparedList Is Nothing Then Return Nothing

            Dim nodes As IList(Of UIControls.Contracts.IListNode) = Nothing
            ' Example: pairs (3,7) and (5,9) with OnLVLeftChanged give the left nodes with Ids 3
            ' and 5, in PosList order. Any trigger other than the two LV triggers returns Nothing.
            Select Case trigger
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                    ' Contains on a plain list scans linearly, so the cost grows with pair count
                    ' times PosList length.
                    Dim leftIds As IList(Of Integer) = (From item In comparedList Select item.IdLeft).ToList
                    nodes = (From node In lv.PosList Where leftIds.Contains(node.Id) Select node).ToList
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                    Dim rightIds As IList(Of Integer) = (From item In comparedList Select item.IdRight).ToList
                    nodes = (From node In lv.PosList Where rightIds.Contains(node.Id) Select node).ToList
            End Select

            Return nodes
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function

    ''' <summary>
    ''' LVText holen
    ''' </summary>
    ''' <param name="lv">LV</param>
    ''' <param name="posID">Text-ID</param>
    ''' <remarks></remarks>
    Private Function GetLVText(lv As PrileTix.Compare.Contracts.ILV, ByVal posID As Integer) As String
        Try
            ' A missing LV or PosList gives an empty string. A missing Id, however, gives Nothing
            ' from SingleOrDefault, and callers such as ShowResultInTextDiffControlInternal test
            ' for that.
            If lv Is Nothing OrElse lv.PosList Is Nothing Then Return String.Empty

            Dim textLeft As String = String.Empty

            ' Every node must implement ILVPos. Two nodes with the same Id make SingleOrDefault
            ' throw.
            textLeft = (From node As UIControls.Contracts.IListNode In lv.PosList
                        Where CType(node, PrileTix.Compare.Contracts.ILVPos).Id = posID
                        Select CType(node, PrileTix.Compare.Contracts.ILVPos).PosText).SingleOrDefault


            Return textLeft

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Navigationselement behandlung
    ''' </summary>
    ''' <param name="posMark">LIstNode</param>
    ''' <param name="lv">LV</param>
    ''' <param name="navList">NavigationList</param>
    ''' <param name="enumTextView">LV-Text soll angezeigt werden oder OZ-Text</param>
    ''' <returns>IListNode</returns>
    ''' <remarks></remarks>
    Private Function SelectNode(ByVal posMark As UIControls.Contracts.IListNode, _
                                lv As PrileTix.Compare.Contracts.ILV, _
                                navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                                ByVal enumTextView As PrileTix.Compare.Contracts.ILV.enTextView) As UIControls.Contracts.IListNode
        Try
            '' erste Position des LV
            posMark = (From node As UIControls.Contracts.IListNode In lv.PosList
                       Select node).FirstOrDefault

            If Not posMark Is Nothing Then

                ' Moves the side's navigator to that node and marks it selected. The text is then
                ' loaded and shown in the given view using the LV's own text type.
                Me.SelectNode(navList, posMark.Id)
                Dim text As String = Me.GetLVText(lv, posMark.Id)
                Me.DiffTextControl.LoadText(text, enumTextView, lv.LVTextType)
                Me.DiffTextControl.ShowText(text, enumTextView, lv.LVTextType)

            End If

            Return posMark
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Liste im Navigator setzen
    ''' </summary>
    ''' <param name="navList">NavigationList</param>
    ''' <param name="ID">ID eines Listeneintrages</param>
    ''' <remarks></remarks>
    Private Sub SelectNode(ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), ByVal ID As Integer)
        Try
            Dim posMark As UIControls.Contracts.IListNode = Nothing

            If Not navList Is Nothing Then

                ' MoveTo searches the navigator's list with the predicate. When no entry matches,
                ' nothing is marked.
                posMark = navList.MoveTo(Function(item As UIControls.Contracts.IListNode) item.Id = ID)

                ''selektieren 
                If Not posMark Is Nothing Then
                    ' aktuelle Position markieren
                    posMark = navList.CurrentItem
                    ' The navigator's current item, not the MoveTo result, is the node marked
                    ' Selected.
                    posMark.Selected = True

                End If

            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Verarbeiten einer Analyse nebeneinanderpositionen"
    ''' <summary>
    ''' TextAnzeige Vergleichsmethoden
    ''' </summary>
    ''' <param name="compareMethod">Verlgeich nach Zeichen Worten Zeilen</param>
    ''' <param name="stringLeft">Zeichenkette links</param>
    ''' <param name="stringRight">Zeichenkette rechts</param>
    ''' <param name="bUpdateTDC">Textdiffcontroll aktuliasieren oder nicht</param>
    ''' <remarks></remarks>
    Private Sub SetCompareMethod(compareMethod As PrileTix.Compare.Contracts.ISettings.enCompareMethods, stringLeft As String, stringRight As String, bUpdateTDC As Boolean)
        Try
            ' ByCharacters passes True as the third argument, and any method other than
            ' ByCharacters or ByLines falls back to the word comparison.
            Select Case compareMethod
                Case PrileTix.Compare.Contracts.ISettings.enCompareMethods.ByCharacters
                    '' Spezieller Zeichenvergleich wird verwendet
                    Me.TextCompare.CompareMethodByChar(stringLeft, stringRight, True)
                Case PrileTix.Compare.Contracts.ISettings.enCompareMethods.ByWords
                    '' Standard Textvergleich wird verwendet
                    Me.TextCompare.CompareMethodByWord(stringLeft, stringRight)
                Case PrileTix.Compare.Contracts.ISettings.enCompareMethods.ByLines
                    '' Spezieller Zeichen und Zeilenvergleich wird verwendet
                    Me.TextCompare.CompareMethodByLine(stringLeft, stringRight)
                Case Else
                    '' Standard Textvergleich wird verwendet
                    Me.TextCompare.CompareMethodByWord(stringLeft, stringRight)
            End Select

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Einstellung der Textvergleichsmethode
    ''' </summary>
    ''' <param name="stringLeft">Zeichenkette links</param>
    ''' <param name="stringRight">Zeichenkette rechts</param>
    ''' <param name="method">Methode</param>
    ''' <remarks></remarks>
    Private Sub SetCompareMethod(stringLeft As String, stringRight As String, method As PrileTix.Compare.Contracts.ISettings.enCompareMethods)
        Try

            ' Same dispatch with the string arguments first, always asking for the text diff
            ' control to be updated.
            Me.SetCompareMethod(method, stringLeft, stringRight, True)


        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Analyse initialisieren"
    ''' <summary>
    ''' Zeigt das Ergebnis LV vergleichs an
    ''' </summary>
    ''' <param name="comparedList">Vergleichsliste</param>
    ''' <param name="lvLeft">linkes LV</param>
    ''' <param name="lvRight">rechtes LV</param>
    ''' <returns>True - Erfolg / False - Misserfolg und Abbruch der aktuellen AKtion</returns>
    ''' <remarks></remarks>
    Public Function VisualizeResult(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                                     ByRef lvLeft As PrileTix.Compare.Contracts.ILV, _
                                     ByRef lvRight As PrileTix.Compare.Contracts.ILV, _
                                     settings As PrileTix.Compare.Contracts.ISettings) As Boolean Implements PrileTix.TextCompare.Contracts.IWorkSpace.VisualizeResult
        Try
            ' Returns False when no pair could be chosen and the code fell back to showing single
            ' positions. Returns True after a full initialisation.
            Return VisualizeResultInternal(comparedList, lvLeft, lvRight, settings)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Zeigt das Ergebnis LV-vergleichs an
    ''' </summary>
    ''' <param name="comparedList">Vergleichsliste</param>
    ''' <param name="lvLeft">linkes LV</param>
    ''' <param name="lvRight">rechtes LV</param>
    ''' <returns>True - Erfolg / False - Misserfolg und Abbruch der aktuellen AKtion</returns>
    ''' <remarks></remarks>
    Private Function VisualizeResultInternal(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                                     ByRef lvLeft As PrileTix.Compare.Contracts.ILV, _
                                     ByRef lvRight As PrileTix.Compare.Contracts.ILV, _
                                     settings As PrileTix.Compare.Contracts.ISettings) As Boolean
        ' Two paths depend on the template's Sync. Automatic modes split pairs into differing and
        ' equal, mark icons and select a first pair. Manual mode selects first positions,
        ' deselects hidden ones and updates icons. m_blnInit stays False throughout, so tree
        ' events raised by these selections only record the node. It becomes True only on the
        ' final Return True.
        Try
            Dim blnPosesAvailable As Boolean = False

            ' Textvergleich einblenden
            Me.uiVisible(True)

            Me.m_comparedList = comparedList
            ' ausgeblendete Positionen auf beiden Seiten?
            If lvLeft.TrialList IsNot Nothing AndAlso lvRight.TrialList IsNot Nothing Then
                ' True only when both sides have non-null, non-empty hidden lists. Example: 2
                ' hidden on the left and 0 on the right gives False.
                If lvLeft.TrialList.Count = 0 OrElse lvRight.TrialList.Count = 0 Then
                    blnPosesAvailable = False
                Else
                    blnPosesAvailable = True
                End If
            End If

            ' The current template must exist here. Its Sync value decides between the automatic
            ' and the manual path.
            If Me.m_Settings.Templates.CurrentTemplate.Sync <> PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then

                Me.uiEnable(True)

                ' Tree-selection handlers stop right after recording the node while this flag is
                ' False. The selections made below therefore do not start partner searches.
                Me.m_blnInit = False
                Me.m_selectedPosLeft = Nothing
                Me.m_selectedPosRight = Nothing

                ' The wait cursor stays until Finally resets it, even when the method returns
                ' False.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                ' nach Conformity every conformity < 100%
                Me.mDiffComparedList = (From item In comparedList _
                                        Where item.Conformity < 100 _
                                            AndAlso item.IdLeft > 0 _
                                            AndAlso item.IdRight > 0 _
                                        Select item _
                                        Order By item.IdLeft).ToList
                ' Example: pairs (5,0,80%), (3,7,90%) and (2,4,60%) give [(2,4),(3,7)]. The first
                ' is left out because IdRight is 0, and the rest are sorted by IdLeft.
                Me.DiffComparedList = Me.mDiffComparedList

                '' nach Conformity every conformity 100%
                Dim lstEquals As List(Of PrileTix.Compare.Contracts.IComparedPos) = (From item In comparedList _
                                                Where Not Me.DiffComparedList.Contains(item) _
                                                    AndAlso item.Conformity = 100 _
                                                    AndAlso item.IdLeft > 0 _
                                                    AndAlso item.IdRight > 0 _
                                                Select item).ToList

                ' mAllComparedList now holds only exactly-100 % pairs with both ids positive.
                ' Unpaired entries are in neither this list nor the diff list.
                If Not lstEquals Is Nothing Then
                    Me.mAllComparedList = lstEquals
                End If

                ' unterschiedliche Positionen in den Bäumen kennzeichnen
                If Not Me.mDiffComparedList Is Nothing Then
                    ' Left and right differing nodes are collected separately, each in its own
                    ' PosList order.
                    Me.m_DiffNodesLeft = Me.GetComparedNodes(lvLeft, Me.mDiffComparedList, PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged)
                    Me.m_DiffNodesRight = Me.GetComparedNodes(lvRight, Me.mDiffComparedList, PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged)
                    ' MarkComparedNodes gives every paired node "delete.Ico" and then the
                    ' differing nodes "accept.Ico", so differing pairs end with accept. It also
                    ' fills m_NotComparedLeft and m_NotComparedRight.
                    Me.MarkComparedNodes(comparedList, Me.m_DiffNodesLeft, lvLeft, PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged)
                    Me.MarkComparedNodes(comparedList, Me.m_DiffNodesRight, lvRight, PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged)
                End If

                If Not Me.m_NotComparedLeft Is Nothing AndAlso Not Me.m_NotComparedRight Is Nothing Then
                    ' When either not-compared list is missing, NotComparedCount keeps its earlier
                    ' value.
                    Me.NotComparedCount = Me.m_NotComparedLeft.Count + Me.m_NotComparedRight.Count
                End If

                ' The compare method comes from the settings argument, while the branch decisions
                ' use m_Settings.
                Dim enumSyncMethod As PrileTix.Compare.Contracts.ISettings.enCompareMethods = settings.Templates.CurrentTemplate.CompareMethod
                If Not blnPosesAvailable Then
                    ' Without diff-only navigation, the first pair in the caller's order is shown,
                    ' not the lowest Id.
                    If Not Me.m_Settings.NavDiffItems Then
                        If Not comparedList Is Nothing AndAlso comparedList.Count > 0 Then
                            ' Moves both navigators to the pair and marks the nodes selected, then
                            ' runs the text diff with the template's compare method.
                            Me.SelectNode(Me.m_NavListLeft, comparedList(0).IdLeft)
                            Me.SelectNode(Me.m_NavListRight, comparedList(0).IdRight)

                            Me.ShowResultInTextDiffControl(True, _
                                                           comparedList(0).IdLeft, _
                                                           comparedList(0).IdRight, _
                                                           enumSyncMethod)
                        Else
                            ' With an empty compared list, the first position of each side is
                            ' shown on its own. This path always ends by returning False, which
                            ' leaves m_blnInit False.
                            Dim treeSelNode As UIControls.Contracts.IListNode = Nothing
                            treeSelNode = SelectNode(treeSelNode, lvLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ILV.enTextView.LV)
                            If Not treeSelNode Is Nothing Then
                                Return False
                            End If
                            Me.log.Debug("Partner angewählt. " & lvLeft.FileName)

                            treeSelNode = SelectNode(treeSelNode, lvRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ILV.enTextView.OZ)
                            If treeSelNode Is Nothing Then
                                Me.log.Debug("Partner angewählt. " & lvRight.FileName)
                            End If
                            Return False
                        End If
                    ElseIf Me.mDiffComparedList.Count > 0 Then
                        ' Diff-only navigation takes the first differing node of each side. The
                        ' two lists are ordered independently, so the left and right Ids shown
                        ' need not belong to the same pair.
                        If Me.m_DiffNodesLeft.Count > 0 Then
                            Me.SelectNode(Me.m_NavListLeft, Me.m_DiffNodesLeft(0).Id)
                        End If
                        If Me.m_DiffNodesRight.Count > 0 Then
                            Me.SelectNode(Me.m_NavListRight, Me.m_DiffNodesRight(0).Id)
                        End If

                        If Me.m_DiffNodesLeft.Count > 0 AndAlso Me.m_DiffNodesRight.Count > 0 Then
                            ' The selection fields are looked up again in each LV's PosList by the
                            ' diff node Ids, and are marked Selected only after the diff is shown.
                            Me.m_selectedPosLeft = (From item In lvLeft.PosList Where item.Id = Me.m_DiffNodesLeft(0).Id Select item).FirstOrDefault
                            Me.m_selectedPosRight = (From item In lvRight.PosList Where item.Id = Me.m_DiffNodesRight(0).Id Select item).FirstOrDefault

                            ' Aufruf des Textvergleichs auslösen (gesamter Text)
                            Me.ShowResultInTextDiffControl(True, _
                               Me.m_DiffNodesLeft(0).Id, _
                               Me.m_DiffNodesRight(0).Id, _
                               enumSyncMethod)

                            If Not Me.m_selectedPosLeft Is Nothing Then
                                Me.m_selectedPosLeft.Selected = True
                            End If
                            If Not Me.m_selectedPosRight Is Nothing Then
                                Me.m_selectedPosRight.Selected = True
                            End If
                        End If
                    ElseIf Not comparedList Is Nothing AndAlso comparedList.Count > 0 Then
                        ' erste Vergleichsposition auswählen
                        Me.SelectNode(Me.m_NavListLeft, comparedList(0).IdLeft)
                        ' Diff-only navigation without any differing pair falls back to the first
                        ' pair of the whole list.
                        Me.SelectNode(Me.m_NavListRight, comparedList(0).IdRight)

                        ' Textvergleich initiieren
                        Me.ShowResultInTextDiffControl(True, _
                                                       comparedList(0).IdLeft, _
                                                       comparedList(0).IdRight, _
                                                       enumSyncMethod)
                    Else
                        Dim treeSelNode As UIControls.Contracts.IListNode = Nothing
                        ' No pairs at all: the first position of each side is shown on its own,
                        ' and the method returns False.
                        treeSelNode = SelectNode(treeSelNode, lvLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ILV.enTextView.LV)
                        If Not treeSelNode Is Nothing Then
                            Return False
                        End If
                        Me.log.Debug("Partner angewählt. " & lvLeft.FileName)

                        treeSelNode = SelectNode(treeSelNode, lvRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ILV.enTextView.OZ)
                        If treeSelNode Is Nothing Then
                            Me.log.Debug("Partner angewählt. " & lvRight.FileName)
                        End If
                        Return False
                    End If
                Else
                    '' LVPos mit höchster Conformity suchen um Textvergleich zu initialisieren.
                    If Not comparedList Is Nothing AndAlso comparedList.Count > 0 Then
                        ' With hidden positions on both sides, the first pair becomes the origin.
                        ' The selection then uses that pair's two Ids.
                        Me.mCurrentOrigin = comparedList(0)
                    Else
                        Dim treeSelNode As UIControls.Contracts.IListNode = Nothing
                        ' Same single-side fallback with False result as above, used when the list
                        ' of pairs is empty.
                        treeSelNode = SelectNode(treeSelNode, lvLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ILV.enTextView.LV)
                        If Not treeSelNode Is Nothing Then
                            Return False
                        End If
                        Me.log.Debug("Partner angewählt. " & lvLeft.FileName)

                        treeSelNode = SelectNode(treeSelNode, lvRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ILV.enTextView.OZ)
                        If treeSelNode Is Nothing Then
                            Me.log.Debug("Partner angewählt. " & lvRight.FileName)
                        End If
                        Return False
                    End If

                    ' ApplyCompareMethod recomputes mCurrentOrigin through TextCompare.ComparePos,
                    ' because the sync is automatic on this path.
                    If Not Me.mCurrentOrigin Is Nothing Then
                        '' LVPos selektieren und Selpos anzeigen
                        Me.m_selectedPosLeft = (From item In lvLeft.PosList _
                                                Where item.Id = Me.mCurrentOrigin.IdLeft _
                                                Select item).FirstOrDefault
                        Me.m_selectedPosRight = (From item In lvRight.PosList _
                                                 Where item.Id = Me.mCurrentOrigin.IdRight _
                                                 Select item).FirstOrDefault
                        If Not Me.m_selectedPosLeft Is Nothing Then
                            Me.m_selectedPosLeft.Selected = True
                        End If
                        If Not Me.m_selectedPosRight Is Nothing Then
                            Me.m_selectedPosRight.Selected = True
                        End If
                        '' Texte vergleichen
                        Me.ApplyCompareMethod(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.m_Settings.Templates.CurrentTemplate.CompareMethod)
                    End If
                End If

            ElseIf Me.m_Settings.Templates.CurrentTemplate.Sync = PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then

                ' In manual sync the first pair, if any, becomes the origin used for icons and
                ' conformity below.
                If Not comparedList Is Nothing AndAlso comparedList.Count > 0 Then
                    Me.mCurrentOrigin = comparedList(0)
                End If

                If Not blnPosesAvailable Then
                    '' jeweils erste LVPos selektieren 
                    Me.m_selectedPosLeft = lvLeft.PosList.FirstOrDefault
                    Me.m_selectedPosRight = lvRight.PosList.FirstOrDefault
                    If Not Me.m_selectedPosLeft Is Nothing Then
                        Me.m_selectedPosLeft.Selected = True
                    End If
                    If Not Me.m_selectedPosRight Is Nothing Then
                        Me.m_selectedPosRight.Selected = True
                    End If
                ElseIf Not Me.mNotTrialListLeft Is Nothing Then
                    '' erste nicht ausgeblendete LVPos links selektieren
                    Dim firstId As Integer = (From node In Me.mNotTrialListLeft _
                                              Where Not CType(node, PrileTix.Compare.Contracts.ILVPos).Trial _
                                              Select node.Id).FirstOrDefault
                    ' The first non-hidden left Id is used. If none exists, FirstOrDefault gives
                    ' 0, and only a node with Id 0 would match. The right side starts at its first
                    ' entry regardless of hidden state.
                    Me.m_selectedPosLeft = (From item In lvLeft.PosList _
                                            Where item.Id = firstId _
                                            Select item).FirstOrDefault
                    Me.m_selectedPosRight = (From item In lvRight.PosList _
                                             Select item).FirstOrDefault
                    If Not Me.m_selectedPosLeft Is Nothing Then
                        Me.m_selectedPosLeft.Selected = True
                    End If
                    If Not Me.m_selectedPosRight Is Nothing Then
                        Me.m_selectedPosRight.Selected = True
                    End If
                End If

                ' ausgeblendete Positionen abwählen
                If Not Me.mTrialPosListLeft Is Nothing Then
                    ' Hidden positions on each side are handed to TextCompare for deselection
                    ' after the initial selection.
                    Me.TextCompare.DeselectTrialList(Me.mTrialPosListLeft, lvLeft)
                End If
                If Not Me.mTrialPosListRight Is Nothing Then
                    Me.TextCompare.DeselectTrialList(Me.mTrialPosListRight, lvRight)
                End If

                ' UpdateIcons does nothing when the origin or either selection is Nothing.
                Me.UpdateIcons(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.mCurrentOrigin)

                If Not Me.mCurrentOrigin Is Nothing Then
                    ' The call that follows reads both selected nodes' Ids, so both selections
                    ' must be non-null on the manual path.
                    Me.TextCompare.Conformity = Me.mCurrentOrigin.Conformity
                End If

                ' Textvergleich anzeigen
                Me.ShowResultInTextDiffControlInternal(True, _
                                                       Me.m_selectedPosLeft.Id, _
                                                       Me.m_selectedPosRight.Id, _
                                                       settings.Templates.CurrentTemplate.CompareMethod)
            End If

            ' Reached only on the success paths. From here on, tree-selection events run the
            ' partner search and the diff.
            Me.m_blnInit = True

            Return True


        Catch
            '' Fehler durchreichen
            Throw
        Finally
            ' Runs after every return and every exception, so the wait cursor never stays on.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' TextVergleich
    ''' </summary>
    ''' <param name="value">ein Vergleich soll erfolgen wenn True</param>
    ''' <param name="idLeft">Text linke LV</param>
    ''' <param name="idRight">Text rechts LV</param>
    ''' <param name="method">Compare-Method</param>
    ''' <remarks></remarks>
    Public Sub ShowResultInTextDiffControl(ByVal value As Boolean, _
                                           ByRef idLeft As Integer, _
                                           ByRef idRight As Integer, _
                                           ByRef method As PrileTix.Compare.Contracts.ISettings.enCompareMethods) Implements PrileTix.TextCompare.Contracts.IWorkSpace.ShowResultInTextDiffControl
        Try
            ' The ids and method are passed on ByRef unchanged.
            ShowResultInTextDiffControlInternal(value, idLeft, idRight, method)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Zeigt den Text
    ''' </summary>
    ''' <param name="value">starte TextVergleich wenn True</param>
    ''' <param name="idLeft">linker LVtext</param>
    ''' <param name="idRight">rechter LVText</param>
    ''' <param name="method">enthaltene Textmethode</param>
    ''' <remarks></remarks>
    Private Sub ShowResultInTextDiffControlInternal(ByVal value As Boolean, _
                                           ByRef idLeft As Integer, _
                                           ByRef idRight As Integer, _
                                           ByRef method As PrileTix.Compare.Contracts.ISettings.enCompareMethods)
        Try
            ' value False hides the diff control, but the texts are still loaded and compared
            ' below.
            Me.uiVisible(value)

            ' Texts are read through the LVLeft and LVRight properties, so both LVs must be set.
            ' An Id missing from its list gives Nothing and skips the comparison.
            Dim textLeft As String = Me.GetLVText(Me.LVLeft, idLeft)
            Dim textRight As String = Me.GetLVText(Me.LVRight, idRight)
            ' Wörter vergleichen
            If textLeft IsNot Nothing _
                    AndAlso textRight IsNot Nothing Then

                ' The comparison runs before ShowResult reads ResultNavListLeft and
                ' ResultNavListRight from TextCompare.
                Me.SetCompareMethod(textLeft, textRight, method)

                Me.DiffTextControl.LoadText(textLeft, _
                                            PrileTix.Compare.Contracts.ILV.enTextView.LV, _
                                            Me.LVLeft.LVTextType)
                Me.DiffTextControl.LoadText(textRight, _
                                            PrileTix.Compare.Contracts.ILV.enTextView.OZ, _
                                            Me.LVRight.LVTextType)
                Me.DiffTextControl.ShowResult(textLeft, textRight, _
                                              Me.TextCompare.ResultNavListLeft, _
                                              Me.TextCompare.ResultNavListRight)

            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' IconKey für eine Liste von Knoten setzen
    ''' </summary>
    ''' <param name="nodes">Knoten</param>
    ''' <param name="iconKey">Icon</param>
    ''' <remarks></remarks>
    Private Sub SetIconKey(ByRef nodes As IList(Of UIControls.Contracts.IListNode), ByVal iconKey As String)
        Try
            Dim blnCancel As Boolean = False

            ' A null or empty list sets nothing.
            If nodes IsNot Nothing AndAlso nodes.Count > 0 Then
                For Each node As UIControls.Contracts.IListNode In nodes
                    node.IconKey = iconKey
                    ' Fortschrittsanzeige
                    CType(Me.m_Plugin, PrileTix.Contracts.INotifier).SuccProgress(Me.m_Plugin, blnCancel)
                    ' Each node advances the progress bar by one step. If the plugin reports a
                    ' cancel, the remaining nodes keep their old icons.
                    If blnCancel Then Exit For
                Next
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' kennzeichnet verglichene, unterschiedliche und nicht verglichene Positionen
    ''' </summary>
    ''' <param name="comparedList">Vergleichsliste</param>
    ''' <param name="nodes">unterschiedliche Positionen</param>
    ''' <param name="lv">LV</param>
    ''' <param name="trigger">linke oder rechte Seite</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MarkComparedNodes(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                                       ByVal nodes As IList(Of UIControls.Contracts.IListNode), _
                                       ByVal lv As PrileTix.Compare.Contracts.ILV, _
                                       ByVal trigger As PrileTix.Compare.Contracts.ISettings.enTrigger) As Boolean
        Try
            Dim ids As IList(Of Integer) = Nothing

            Select Case trigger
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                    ' The pair Ids of the chosen side are collected. Any trigger other than the
                    ' two LV triggers returns False at once.
                    ids = (From item In comparedList Select item.IdLeft Order By IdLeft).ToList
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                    ids = (From item In comparedList Select item.IdRight Order By IdRight).ToList
                Case Else
                    Return False
            End Select

            If Not ids Is Nothing Then
                ' PosList is split into nodes whose Id is in a pair and nodes whose Id is not.
                ' Example: Ids {1,2,3,4} with left pair Ids {1,3} give compared {1,3} and
                ' not-compared {2,4}.
                Dim comparedNodes As IList(Of UIControls.Contracts.IListNode) = (From node In lv.PosList _
                                                                                 Where ids.Contains(node.Id) _
                                                                                 Select node).ToList
                Dim notComparedNodes As IList(Of UIControls.Contracts.IListNode) = (From node In lv.PosList _
                                                                                    Where Not ids.Contains(node.Id) _
                                                                                    Select node).ToList
                If Not comparedNodes Is Nothing AndAlso Not notComparedNodes Is Nothing Then
                    ' nodes must not be Nothing, because its Count is part of the total. Example:
                    ' 2 compared, 2 not-compared and 1 differing give a progress total of 5.
                    Dim total As Integer = comparedNodes.Count + notComparedNodes.Count + nodes.Count
                    Dim caption As String = Me.GetWert("", "") & Me.GetWert("", "")
                    ' Fortschrittsanzeige
                    CType(Me.m_Plugin, PrileTix.Contracts.INotifier).StartProgress(Me.m_Plugin, _
                                                                                  total, _
                                                                                  1, _
                                                                                  PrileTix.Contracts.INotifier.CancelBy.User, _
                                                                                  caption, _
                                                                                  True, _
                                                                                  True, _
                                                                                  String.Empty)
                    If total > 0 Then
                        ' The order matters: compared nodes get "delete.Ico" first, and the
                        ' differing ones are then overwritten with "accept.Ico". The not-compared
                        ' ones get "add.Ico".
                        Me.SetIconKey(comparedNodes, "delete.Ico")
                        Me.SetIconKey(nodes, "accept.Ico")
                        If Not notComparedNodes Is Nothing Then
                            Me.SetIconKey(notComparedNodes, "add.Ico")
                            Select Case trigger
                                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                                    ' The not-compared list is stored per side, and the side's
                                    ' hidden positions are deselected through TextCompare.
                                    Me.m_NotComparedLeft = notComparedNodes
                                    If Not Me.mTrialPosListLeft Is Nothing Then
                                        Me.TextCompare.DeselectTrialList(Me.mTrialPosListLeft, lv)
                                    End If
                                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                                    Me.m_NotComparedRight = notComparedNodes
                                    If Not Me.mTrialPosListRight Is Nothing Then
                                        Me.TextCompare.DeselectTrialList(Me.mTrialPosListRight, lv)
                                    End If
                            End Select
                        End If
                        Return True
                    End If
                    ' Reached when the PosList and the differing nodes are all empty.
                    Return False
                End If
            End If

            Return False
        Catch
            '' Fehler durchreichen
            Throw
        Finally
            ' Fortschrittsanzeige beenden
            CType(Me.m_Plugin, PrileTix.Contracts.INotifier).ClearProgress(Me.m_Plugin)
        End Try
    End Function

#End Region

#Region "DiaShow und Slideshow"

    ''' <summary>
    ''' startet DiaShow
    ''' </summary>
    ''' <param name="comparedList">Liste Vergleichspositionen</param>
    ''' <param name="lvLeft">LVLeft</param>
    ''' <param name="lvRight">LVRight</param>
    ''' <param name="method">Methode</param>
    ''' <param name="speed">Selektionszeit</param>
    ''' <remarks></remarks>
    Public Sub StartDiaShow(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                            ByRef lvLeft As PrileTix.Compare.Contracts.ILV, _
                            ByRef lvRight As PrileTix.Compare.Contracts.ILV, _
                            ByVal method As PrileTix.Compare.Contracts.ISettings.enCompareMethods, _
                            ByVal speed As Integer) Implements PrileTix.TextCompare.Contracts.IWorkSpace.StartDiaShow
        Try
            ' The ids and LVs are passed on ByRef unchanged.
            Me.StartDiaShowInternal(comparedList, lvLeft, lvRight, method, speed)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' start DiaShow
    ''' </summary>
    ''' <param name="comparedList">Liste Vergleichspositionen</param>
    ''' <param name="lvLeft">LV links</param>
    ''' <param name="lvRight">LV rechts</param>
    ''' <param name="method">Vergleichsmethode</param>
    ''' <param name="speed">Geschwindigkeit Anzeige</param>
    ''' <remarks></remarks>
    Private Sub StartDiaShowInternal(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                            ByRef lvLeft As PrileTix.Compare.Contracts.ILV, _
                            ByRef lvRight As PrileTix.Compare.Contracts.ILV, _
                            ByVal method As PrileTix.Compare.Contracts.ISettings.enCompareMethods, _
                            ByVal speed As Integer)
        Try
            Dim lstIList As IList(Of PrileTix.Compare.Contracts.IComparedPos)
            ' Position in Liste der Vergleichspositionen
            Dim position As Integer
            Dim textLeft As String
            Dim textRight As String
            Dim iIDLeft As Integer
            Dim iIDRight As Integer
            ' Status abgebrochen?
            Dim blnCanceled As Boolean = False

            lstIList = New List(Of PrileTix.Compare.Contracts.IComparedPos)

            ' Without diff-only navigation every pair is shown. Otherwise the cached diff list is
            ' used, or, if VisualizeResult has not built it, the same filter is recomputed here.
            If Not Me.m_Settings.NavDiffItems Then
                ' alle anzeigen
                lstIList = comparedList
            ElseIf Not Me.mDiffComparedList Is Nothing Then
                lstIList = Me.mDiffComparedList
            Else
                lstIList = (From item In comparedList _
                            Where item.Conformity < 100 _
                                AndAlso item.IdLeft > 0 _
                                AndAlso item.IdRight > 0 _
                            Select item _
                            Order By item.IdLeft).ToList
            End If

            ' The progress bar is started only when the StartDiaShow setting is on. With that
            ' setting on and no pairs, an info dialog is shown and the method ends.
            If Me.m_Settings.StartDiaShow AndAlso Not lstIList Is Nothing Then
                If lstIList.Count > 0 Then
                    ' Fortschrittsanzeige starten
                    Dim cancelBy As PrileTix.Contracts.INotifier.CancelBy = PrileTix.Contracts.INotifier.CancelBy.User Or PrileTix.Contracts.INotifier.CancelBy.Auto
                    ' Both a user cancel and an automatic cancel are allowed, and the count is one
                    ' step per pair.
                    CType(Me.m_Plugin, PrileTix.Contracts.INotifier).StartProgress(Me.m_Plugin, _
                                                                                  lstIList.Count, _
                                                                                  1, _
                                                                                  cancelBy, _
                                                                                  "Alle Analysen Untersuchen...", _
                                                                                  False, _
                                                                                  True, _
                                                                                  String.Empty)
                Else
                    CType(Me.m_Plugin, PrileTix.Contracts.INotifier).ShowTaskDialog(Me.GetWert("DiaShow Starten...", "DiaShow Starten..."), _
                                                                                   String.Empty, _
                                                                                   Me.GetWert("Es stehen keine Vergleichsdaten zur Auswertung zur Verfügung!", "Es stehen keine Vergleichsdaten zur Auswertung zur Verfügung!"), _
                                                                                   String.Empty, _
                                                                                   String.Empty, _
                                                                                   String.Empty, _
                                                                                   PrileTix.Contracts.INotifier.TaskDialogButtons.Ok, _
                                                                                   PrileTix.Contracts.INotifier.TaskDialogIcons.Information, _
                                                                                   PrileTix.Contracts.INotifier.TaskDialogIcons.None, _
                                                                                   Me.GetWert("OK", "OK"), _
                                                                                   String.Empty, _
                                                                                   String.Empty)
                    ' Finally still runs after this exit, clearing progress and setting m_blnInit
                    ' to True.
                    Exit Sub
                End If
            End If

            ' Textvergleiche initiieren
            ' Positionen und zugehörige texte holen
            ' Textvergleich anzeigen
            ' LVPos auswählen und anzeigen der Bäume
            ' Bis letzte Vergleichsposition
            For position = 0 To lstIList.Count - 1
                ' Each pair's two Ids drive the navigators, the selection and the text shown.
                iIDLeft = lstIList(position).IdLeft
                iIDRight = lstIList(position).IdRight

                Me.SelectNode(Me.m_NavListLeft, iIDLeft)
                Me.SelectNode(Me.m_NavListRight, iIDRight)

                ' This call already loads and compares the texts through LVLeft and LVRight. The
                ' lines below do it again with the lvLeft and lvRight arguments and their text
                ' types.
                Me.ShowResultInTextDiffControl(True, _
                                               iIDLeft, _
                                               iIDRight, _
                                               method)

                Me.uiVisible(True)

                textLeft = Me.GetLVText(lvLeft, iIDLeft)
                textRight = Me.GetLVText(lvRight, iIDRight)

                Me.SetCompareMethod(textLeft, textRight, method)

                Me.DiffTextControl.LoadText(textLeft, _
                                            PrileTix.Compare.Contracts.ILV.enTextView.LV, _
                                            lvLeft.LVTextType)
                Me.DiffTextControl.LoadText(textRight, _
                                            PrileTix.Compare.Contracts.ILV.enTextView.OZ, _
                                            lvRight.LVTextType)

                ' Ergebnis zum Textvergleich anzeigen
                Me.DiffTextControl.ShowResult(textLeft, textRight, _
                                              Me.TextCompare.ResultNavListLeft, Me.TextCompare.ResultNavListRight)

                ' When the setting is off, or the configured Speed is 0 or less, only the first
                ' pair is shown. The speed argument, not Settings.Speed, sets the pause length.
                If Not Me.m_Settings.StartDiaShow OrElse Me.m_Settings.Speed <= 0 Then
                    Exit For
                End If

                ' DoEvents lets the window repaint and process clicks, such as a cancel, while the
                ' loop runs on the UI thread.
                System.Windows.Forms.Application.DoEvents()
                ' The loop pauses twice per pair. Example: speed 500 with 10 pairs takes at least
                ' 10 seconds of sleep.
                System.Threading.Thread.Sleep(speed)
                ' Fortschrittsanzeige
                CType(Me.m_Plugin, PrileTix.Contracts.INotifier).SuccProgress(Me.m_Plugin, blnCanceled)

                ' abbrechen?
                If blnCanceled Then
                    ' ausstieg
                    Exit Sub
                End If

                System.Threading.Thread.Sleep(speed)
            Next

        Catch
            '' Fehler durchreichen
            Throw
        Finally
            ' Fortschrittsanzeige beenden
            CType(Me.m_Plugin, PrileTix.Contracts.INotifier).ClearProgress(Me.m_Plugin)
            ' Vorgang beendet
            Me.m_blnInit = True
        End Try
    End Sub

    ''' <summary>
    ''' rekursive Diashow
    ''' </summary>
    ''' <param name="poslist">Liste LV-Pos</param>
    ''' <param name="lvLeft">LV-links</param>
    ''' <param name="lvRight">LV-rechts</param>
    ''' <param name="idLeft">ID Text links</param>
    ''' <param name="idRight">ID Text rechts</param>
    ''' <param name="method">Compare-Method</param>
    ''' <param name="speed">Abspielgeschwindigkeit</param>
    ''' <remarks></remarks>
    Public Sub StartSlideShow(ByRef poslist As IList(Of UIControls.Contracts.IListNode), _
                                          ByRef lvLeft As PrileTix.Compare.Contracts.ILV, _
                                          ByRef lvRight As PrileTix.Compare.Contracts.ILV, _
                                          ByRef idLeft As Integer, _
                                          ByRef idRight As Integer, _
                                          ByVal method As PrileTix.Compare.Contracts.ISettings.enCompareMethods, _
                                          ByVal speed As Integer) Implements PrileTix.TextCompare.Contracts.IWorkSpace.StartSlideShow
        Try

            Throw New Exception("Not implemented!")

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Partnerposition"
    ''' <summary>
    ''' TextVergleich
    ''' selektiert die Partnerposition links bzw. rechts
    ''' </summary>
    ''' <param name="comparedList"></param>
    ''' <param name="lv"></param>
    ''' <param name="sender"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SelectNode(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                                 lv As PrileTix.Compare.Contracts.ILV, _
                                 sender As UIControls.Contracts.IListNode, _
                                 ByVal trigger As PrileTix.Compare.Contracts.ISettings.enTrigger) As UIControls.Contracts.IListNode
        Try
            ' Finds the partner of sender on the other side. The trigger names the side being
            ' searched. Example: pairs (3,7) and sender right Id 7 with OnLVLeftChanged give the
            ' left node with Id 3. Only the first matching pair counts, and no match returns
            ' Nothing.
            Dim node As UIControls.Contracts.IListNode = Nothing
            Dim pos As PrileTix.Compare.Contracts.IComparedPos = Nothing

            Select Case trigger
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged

                    pos = (From item As PrileTix.Compare.Contracts.IComparedPos In comparedList _
                               Where item.IdRight = sender.Id _
                               Select item).FirstOrDefault

                    If Not pos Is Nothing Then

                        node = (From item As UIControls.Contracts.IListNode In lv.PosList _
                                   Where item.Id = pos.IdLeft _
                                   Select item).FirstOrDefault
                    End If
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged

                    pos = (From item As PrileTix.Compare.Contracts.IComparedPos In comparedList _
                               Where item.IdLeft = sender.Id _
                               Select item).FirstOrDefault

                    If Not pos Is Nothing Then

                        node = (From item As UIControls.Contracts.IListNode In lv.PosList _
                                   Where item.Id = pos.IdRight _
                                   Select item).FirstOrDefault

                    End If
                Case Else
                    ' Any trigger other than the two LV triggers only logs a warning and returns
                    ' Nothing.
                    Me.log.Warn("" & trigger.ToString())
            End Select

            Return node
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Textvergleich für ein Positionspaar
    ''' </summary>
    ''' <param name="posLeft">Position links</param>
    ''' <param name="posRight">Position rechts</param>
    ''' <param name="method">Vergleichsmethode</param>
    ''' <remarks></remarks>
    Private Sub ApplyCompareMethod(ByVal posLeft As UIControls.Contracts.IListNode, _
                                   ByVal posRight As UIControls.Contracts.IListNode, _
                                   ByVal method As PrileTix.Compare.Contracts.ISettings.enCompareMethods)
        Try
            ' Does nothing unless both positions are given.
            If posLeft Is Nothing OrElse posRight Is Nothing Then Exit Sub

            ' In automatic sync the pair is recompared and its result becomes the new origin. In
            ' manual sync the origin set by the caller is kept.
            If Me.m_Settings.Templates.CurrentTemplate.Sync <> PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then
                Me.mCurrentOrigin = Me.TextCompare.ComparePos(posLeft, posRight, Me.m_Settings.Templates.CurrentTemplate)
            End If

            Dim idLeft As Integer = posLeft.Id
            Dim idRight As Integer = posRight.Id
            ' Texts come from m_LVLeft and m_LVRight, so the nodes' Ids must belong to those
            ' lists.
            Dim textLeft As String = Me.GetLVText(Me.m_LVLeft, idLeft)
            Dim textRight As String = Me.GetLVText(Me.m_LVRight, idRight)

            ' Both texts are loaded as Plain here, whatever the LV's LVTextType. The comparison
            ' then runs before ShowResult reads the result navigation lists.
            Me.DiffTextControl.LoadText(textLeft, PrileTix.Compare.Contracts.ILV.enTextView.LV, PrileTix.Compare.Contracts.IText.enTextType.Plain)
            Me.DiffTextControl.LoadText(textRight, PrileTix.Compare.Contracts.ILV.enTextView.OZ, PrileTix.Compare.Contracts.IText.enTextType.Plain)
            Me.SetCompareMethod(method, textLeft, textRight, True)
            Me.DiffTextControl.ShowResult(textLeft, textRight, Me.TextCompare.ResultNavListLeft, Me.TextCompare.ResultNavListRight)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Nicht vergleichbare Positionen"

    ''' <summary>
    ''' Vergleichbare Position rechts bzw links gibt es nicht
    ''' </summary>
    ''' <param name="Selpos">Vergleichsposition</param>
    ''' <remarks></remarks>
    Private Sub ComparedPosissInComparabel(ByVal Selpos As PrileTix.Compare.Contracts.IComparedPos)
        Try
            If Selpos Is Nothing Then Exit Sub

            If Me.m_Settings.TrialMode Then

            End If


        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Für Vergleich Icons updaten"
    ''' <summary>
    ''' Icons updaten für die zu verglichenen Positionen
    ''' </summary>
    ''' <param name="mPosLeft">linker LV muss bereits selektiert sein</param>
    ''' <param name="mPosRight">rechter LV muss bereits selektiert sein</param>
    ''' <param name="comparedItem">Vergleichsposition</param>
    ''' <remarks></remarks>
    Private Sub UpdateIcons(ByVal mPosLeft As UIControls.Contracts.IListNode, _
                            mPosRight As UIControls.Contracts.IListNode, _
                            comparedItem As PrileTix.Compare.Contracts.IComparedPos)
        Try
            Dim conform As Double

            ' Does nothing unless the pair and both nodes exist.
            If comparedItem Is Nothing Then Exit Sub
            If mPosLeft Is Nothing Then Exit Sub
            If mPosRight Is Nothing Then Exit Sub


            ' IconKey löschen
            mPosLeft.IconKey = String.Empty
            mPosRight.IconKey = String.Empty

            ' Selektieren
            mPosLeft.Selected = True
            mPosRight.Selected = True

            ' Conformity Icon setzen
            conform = comparedItem.Conformity
            ' Exactly 100 gives "delete.Ico" and below 100 gives "accept.Ico", the same keys
            ' MarkComparedNodes uses. Example: 87.5 gives accept, and any value above 100 gives
            ' "exclamation.Ico".
            If conform = 100.0 Then
                'Equals
                mPosLeft.IconKey = "delete.Ico"
                mPosRight.IconKey = "delete.Ico"
            Else
                If conform < 100 Then
                    'similar
                    mPosLeft.IconKey = "accept.Ico"
                    mPosRight.IconKey = "accept.Ico"
                Else
                    'ungleich
                    mPosLeft.IconKey = "exclamation.Ico"
                    mPosRight.IconKey = "exclamation.Ico"
                End If
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Protokoll list"
    ''' <summary>
    ''' anfügen eintrag auf Protokoll Liste
    ''' </summary>
    ''' <param name="protocol">Protokoll</param>
    ''' <param name="msgHeader">Fehlerbeschreibung</param>
    ''' <remarks></remarks>
    Private Sub UpdateProtocol(protocol As UIControls.Contracts.IProtocol, _
                               msgHeader As UIControls.Contracts.IMessage)
        Try

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "TV und LV Select Node"
    ''' <summary>
    ''' Node links selektieren und übrige konsequenzen ziehen
    ''' </summary>
    ''' <param name="SelPos">selektierte Position Links</param>
    ''' <remarks></remarks>
    Private Sub ComparePosListsLeft(ByVal SelPos As UIControls.Contracts.IListNode, ByVal bEnt As Boolean) Handles m_TvControllerLeft.NodeSelectionChanged
        ' Handles NodeSelectionChanged of the left controller. bEnt True means a node was
        ' selected. In manual sync, bEnt False clears the deselected node's icon.
        Try
            If bEnt = True Then

                '' aktuelle LV-Pos als Highlight des Results deklarieren
                Me.m_selectedPosLeft = SelPos

                ' Before VisualizeResult finishes, the node is only recorded and nothing else
                ' happens.
                If Me.m_blnInit = False Then Exit Sub

                ' Node über die Navigationsliste selektieren, ausgeblendete Positionen werden übersprungen
                Me.m_selectedPosLeft = Me.SelectNode(SelPos, Me.m_NavListLeft)

                ' Rückkopplung über den Partnerbaum verhindern
                If Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None Then
                    Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                Else
                    Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                    Exit Sub
                End If

                ' Manual sync never looks for a partner. The user selects both sides.
                If Me.m_Settings.Templates.CurrentTemplate.Sync = PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then
                    Me.log.Debug("")
                Else
                    ' Partnerposition im rechten Baum selektieren
                    Dim partnerNode As UIControls.Contracts.IListNode = Me.SelectPartnerNode(Me.m_comparedList, _
                                                                                             Me.m_LVRight, _
                                                                                             Me.m_selectedPosLeft, _
                                                                                             Me.m_Settings.Templates.CurrentTemplate.Sync, _
                                                                                             Me.m_blnInit, _
                                                                                             PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged)
                    ' Without a partner, the right text and right selection are cleared and the
                    ' left text is shown alone. The trigger flag is reset here because no
                    ' right-side event follows.
                    If partnerNode Is Nothing Then
                        If Not Me.DiffTextControl Is Nothing AndAlso Not Me.DiffTextControl.TextRight Is Nothing Then
                            Me.DiffTextControl.TextRight.Content = String.Empty
                        End If
                        Me.m_selectedPosRight = Nothing
                        Me.RightTree.UnselectAll()
                        Me.RightTree.RefreshLayout()
                        Me.PartnerPosNotAvailable(Me.m_LVLeft, Me.m_selectedPosLeft, PrileTix.Compare.Contracts.ILV.enTextView.LV, Me.DiffTextControl.TextLeft.TextType)
                        Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                    End If

                    ' Raised with the Id the user picked, before the navigator lookup, whether or
                    ' not a partner was found.
                    RaiseEvent ResultSelectionChanged(Me.m_Protocol, SelPos.Id, PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged)
                End If

                ' The comparison below needs both sides selected.
                If Not Me.m_selectedPosLeft Is Nothing AndAlso Not Me.m_selectedPosRight Is Nothing Then
                    Select Case Me.m_Settings.Templates.CurrentTemplate.Sync
                        Case PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual
                            Dim conformity As Double = 0
                            ' In manual sync TextCompare computes the pair's conformity. The first
                            ' entry of m_comparedList afterwards is used as the origin for icons.
                            conformity = Me.TextCompare.SyncManualCompare(Me.m_comparedList, _
                                                                          Me.m_Settings.Templates.CurrentTemplate, _
                                                                          Me.SelectedPosLeft, _
                                                                          Me.SelectedPosRight, _
                                                                          conformity)
                            If Not Me.m_comparedList Is Nothing AndAlso Me.m_comparedList.Count > 0 Then
                                Me.mCurrentOrigin = Me.m_comparedList(0)
                            End If
                            Me.TextCompare.Conformity = conformity

                            ' The diff, the icons, a repaint of both trees and
                            ' TextCompare.ShowResult follow, and then the trigger is cleared for
                            ' the next selection.
                            Me.ApplyCompareMethod(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.m_Settings.Templates.CurrentTemplate.CompareMethod)
                            Me.UpdateIcons(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.mCurrentOrigin)

                            Me.LeftTree.RefreshLayout()
                            If Not Me.RightTree Is Nothing Then
                                Me.RightTree.RefreshLayout()
                            End If

                            Me.TextCompare.ShowResult(Me, Me.m_CompareUnit.LVLeft, Me.m_CompareUnit.LVRight, Me.m_comparedList)
                            Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None

                        Case PrileTix.Compare.Contracts.ISettings.enSynchronize.Auto, _
                             PrileTix.Compare.Contracts.ISettings.enSynchronize.OZ, _
                             PrileTix.Compare.Contracts.ISettings.enSynchronize.ShortText, _
                             PrileTix.Compare.Contracts.ISettings.enSynchronize.LongText
                            If Me.m_blnInit Then
                                ' Automatic modes only rerun the text diff. ApplyCompareMethod
                                ' also refreshes mCurrentOrigin.
                                Me.ApplyCompareMethod(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.m_Settings.Templates.CurrentTemplate.CompareMethod)
                            End If
                        Case Else
                            Me.log.Warn("" & Me.m_Settings.Templates.CurrentTemplate.Sync.ToString())
                    End Select
                End If

            ElseIf Me.m_Settings.Templates.CurrentTemplate.Sync = PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then
                ' In manual sync, deselecting a node removes its icon.
                SelPos.IconKey = String.Empty
            End If


        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Partnerposition im anderen Baum selektieren
    ''' </summary>
    ''' <param name="comparedList">Vergleichsliste</param>
    ''' <param name="lv">LV des Partners</param>
    ''' <param name="node">selektierte Position</param>
    ''' <param name="sync">Synchronisationsart</param>
    ''' <param name="blnInit">Initialisierung abgeschlossen</param>
    ''' <param name="trigger">Seite des Partners</param>
    ''' <returns>Partnerposition</returns>
    ''' <remarks></remarks>
    Private Function SelectPartnerNode(ByRef comparedList As IList(Of PrileTix.Compare.Contracts.IComparedPos), _
                                       ByVal lv As PrileTix.Compare.Contracts.ILV, _
                                       ByVal node As UIControls.Contracts.IListNode, _
                                       ByVal sync As PrileTix.Compare.Contracts.ISettings.enSynchronize, _
                                       ByVal blnInit As Boolean, _
                                       ByVal trigger As PrileTix.Compare.Contracts.ISettings.enTrigger) As UIControls.Contracts.IListNode
        Try
            ' A missing node returns Nothing.
            If Not node Is Nothing Then
                Dim partnerNode As UIControls.Contracts.IListNode = Nothing

                Select Case sync
                    Case PrileTix.Compare.Contracts.ISettings.enSynchronize.Auto, _
                         PrileTix.Compare.Contracts.ISettings.enSynchronize.OZ, _
                         PrileTix.Compare.Contracts.ISettings.enSynchronize.ShortText, _
                         PrileTix.Compare.Contracts.ISettings.enSynchronize.LongText
                        ' In automatic modes the partner is looked up only after initialisation
                        ' has finished. Manual and unknown modes only log and return Nothing.
                        If blnInit Then
                            partnerNode = Me.SelectNode(comparedList, lv, node, trigger)
                            If partnerNode Is Nothing Then
                                Return Nothing
                            End If
                            ' Marking the partner Selected is what can raise the other tree's
                            ' handler, which the m_triggeredTree flag then absorbs.
                            partnerNode.Selected = True
                        End If
                    Case PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual
                        Me.log.Debug(String.Format("", node.Id.ToString()) & "")
                    Case Else
                        Me.log.Debug(String.Format("", node.Id.ToString()) & "")
                End Select

                Return partnerNode
            End If

            Return Nothing
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Node rechts selektieren und übrige konsequenzen ziehen
    ''' </summary>
    ''' <param name="selPos">selektierte Position rechts</param>
    ''' <remarks></remarks>
    Private Sub ComparePosListsRight(ByVal selPos As UIControls.Contracts.IListNode, ByVal bEnt As Boolean) Handles m_TvControllerRight.NodeSelectionChanged
        ' Mirror of ComparePosListsLeft with the sides swapped: the partner is searched in the
        ' left tree, and a missing partner clears the left text.
        Try
            If bEnt = True Then

                '' aktuelle LV-Pos als Highlight des Result deklarieren
                Me.m_selectedPosRight = selPos

                ' Before initialisation the right node is only recorded.
                If Me.m_blnInit = False Then Exit Sub

                ' Node über die Navigationsliste selektieren, ausgeblendete Positionen werden übersprungen
                Me.m_selectedPosRight = Me.SelectNode(selPos, Me.m_NavListRight)

                ' Rückkopplung über den Partnerbaum verhindern
                If Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None Then
                    Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                Else
                    Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                    Exit Sub
                End If

                If Me.m_Settings.Templates.CurrentTemplate.Sync = PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then
                    Me.log.Debug("")
                Else
                    ' Partnerposition im linken Baum selektieren
                    Dim partnerNode As UIControls.Contracts.IListNode = Me.SelectPartnerNode(Me.m_comparedList, _
                                                                                             Me.m_LVLeft, _
                                                                                             Me.m_selectedPosRight, _
                                                                                             Me.m_Settings.Templates.CurrentTemplate.Sync, _
                                                                                             Me.m_blnInit, _
                                                                                             PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged)
                    ' Without a partner, the left text and left selection are cleared and the
                    ' right text is shown alone in the OZ view.
                    If partnerNode Is Nothing Then
                        If Not Me.DiffTextControl Is Nothing AndAlso Not Me.DiffTextControl.TextLeft Is Nothing Then
                            Me.DiffTextControl.TextLeft.Content = String.Empty
                        End If
                        Me.LeftTree.UnselectAll()
                        Me.LeftTree.RefreshLayout()
                        Me.m_selectedPosLeft = Nothing
                        Me.PartnerPosNotAvailable(Me.m_LVRight, Me.m_selectedPosRight, PrileTix.Compare.Contracts.ILV.enTextView.OZ, Me.DiffTextControl.TextRight.TextType)
                        Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                    End If

                    ' Raised with the right Id the user picked, whether or not a partner was
                    ' found.
                    RaiseEvent ResultSelectionChanged(Me.m_Protocol, selPos.Id, PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged)
                End If

                If Not Me.m_selectedPosLeft Is Nothing AndAlso Not Me.m_selectedPosRight Is Nothing Then
                    Select Case Me.m_Settings.Templates.CurrentTemplate.Sync
                        Case PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual
                            Dim conformity As Double = 0
                            ' Manual sync: the same conformity, origin, diff, icon and repaint
                            ' sequence as on the left side.
                            conformity = Me.TextCompare.SyncManualCompare(Me.m_comparedList, _
                                                                          Me.m_Settings.Templates.CurrentTemplate, _
                                                                          Me.SelectedPosLeft, _
                                                                          Me.SelectedPosRight, _
                                                                          conformity)
                            Me.TextCompare.Conformity = conformity
                            If Not Me.m_comparedList Is Nothing AndAlso Me.m_comparedList.Count > 0 Then
                                Me.mCurrentOrigin = Me.m_comparedList(0)
                            End If

                            Me.ApplyCompareMethod(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.m_Settings.Templates.CurrentTemplate.CompareMethod)
                            Me.UpdateIcons(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.mCurrentOrigin)

                            If Not Me.LeftTree Is Nothing Then
                                Me.LeftTree.RefreshLayout()
                            End If
                            Me.RightTree.RefreshLayout()

                            Me.TextCompare.ShowResult(Me, Me.m_CompareUnit.LVLeft, Me.m_CompareUnit.LVRight, Me.m_comparedList)
                            Me.m_triggeredTree = PrileTix.Compare.Contracts.ISettings.enTrigger.None

                        Case PrileTix.Compare.Contracts.ISettings.enSynchronize.Auto, _
                             PrileTix.Compare.Contracts.ISettings.enSynchronize.OZ, _
                             PrileTix.Compare.Contracts.ISettings.enSynchronize.ShortText, _
                             PrileTix.Compare.Contracts.ISettings.enSynchronize.LongText
                            If Me.m_blnInit Then
                                ' Automatic modes only rerun the text diff for the new pair.
                                Me.ApplyCompareMethod(Me.m_selectedPosLeft, Me.m_selectedPosRight, Me.m_Settings.Templates.CurrentTemplate.CompareMethod)
                            End If
                        Case Else
                            Me.log.Warn("" & Me.m_Settings.Templates.CurrentTemplate.Sync.ToString())
                    End Select
                End If

            ElseIf Me.m_Settings.Templates.CurrentTemplate.Sync = PrileTix.Compare.Contracts.ISettings.enSynchronize.Manual Then
                ' In manual sync, deselecting a right node removes its icon.
                selPos.IconKey = String.Empty
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Partnerposition nicht vorhanden
    ''' </summary>
    ''' <param name="LV">LV</param>
    ''' <param name="selectedPos">selektierte Position</param>
    ''' <param name="view">Textansicht</param>
    ''' <param name="type">Textart</param>
    ''' <remarks></remarks>
    Public Sub PartnerPosNotAvailable(ByVal LV As PrileTix.Compare.Contracts.ILV, _
                                      ByVal selectedPos As UIControls.Contracts.IListNode, _
                                      ByVal view As PrileTix.Compare.Contracts.ILV.enTextView, _
                                      ByVal type As PrileTix.Compare.Contracts.IText.enTextType) Implements PrileTix.TextCompare.Contracts.IWorkSpace.PartnerPosNotAvailable
        Try
            ' Shows one position's text when no partner exists.
            Me.PartnerPosNotAvailableInternal(LV, selectedPos, view, type)
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Text der Position ohne Partner anzeigen
    ''' </summary>
    ''' <param name="LV">LV</param>
    ''' <param name="selectedPos">selektierte Position</param>
    ''' <param name="view">Textansicht</param>
    ''' <param name="type">Textart</param>
    ''' <remarks></remarks>
    Private Sub PartnerPosNotAvailableInternal(ByVal LV As PrileTix.Compare.Contracts.ILV, _
                                               ByVal selectedPos As UIControls.Contracts.IListNode, _
                                               ByVal view As PrileTix.Compare.Contracts.ILV.enTextView, _
                                               ByVal type As PrileTix.Compare.Contracts.IText.enTextType)
        Try
            ' Nothing is shown without a selected node. The node must implement ILVPos, because
            ' its PosText is displayed.
            If selectedPos Is Nothing Then Exit Sub

            Me.GetLVText(LV, selectedPos.Id)
            Me.DiffTextControl.ShowText(CType(selectedPos, PrileTix.Compare.Contracts.ILVPos).PosText, view, type)

            ' The LV view clears the right pane and the OZ view clears the left one, so only the
            ' partnerless text stays visible.
            Select Case view
                Case PrileTix.Compare.Contracts.ILV.enTextView.LV
                    Me.DiffTextControl.clearTextRight()
                    Dim selectedRight As UIControls.Contracts.IListNode = (From node In Me.m_LVRight.PosList Where node.Selected).FirstOrDefault
                Case PrileTix.Compare.Contracts.ILV.enTextView.OZ
                    Me.DiffTextControl.clearTextLeft()
                    Dim selectedLeft As UIControls.Contracts.IListNode = (From node In Me.m_LVLeft.PosList Where node.Selected).FirstOrDefault
            End Select

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Funktionen und Subs"

#Region "Arbeiten mit überlappenden Positionen"
    ''' <summary>
    ''' ein TextDiffControl Links aus und einblenden
    ''' </summary>
    ''' <param name="value">True = ausblenden und leeren/ False = einblenden</param>
    ''' <remarks></remarks>
    Public Sub ClearTextDiffControl(ByVal value As Boolean) Implements PrileTix.TextCompare.Contracts.IWorkSpace.ClearTextDiffControl
        Try
            ' Only True has an effect. False leaves the diff control as it is.
            ClearTextDiffControlInternal(value)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' jeweils ein TextDiffControl links aus und einblenden
    ''' </summary>
    ''' <param name="value">True = ausblenden und leeren/ False = einblenden</param>
    ''' <remarks></remarks>
    Private Sub ClearTextDiffControlInternal(ByVal value As Boolean)
        Try
            If value Then
                ' True hides the diff control and empties its texts.
                Me.DiffTextControl.Visible = Not value
                Me.DiffTextControl.clearText()
            End If
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Baum leeren"
    ''' <summary>
    ''' TreeView leeren von Daten
    ''' </summary>
    ''' <param name="tvController">TV-Controller</param>
    ''' <param name="value">Bereinigung aktivieren</param>
    ''' <remarks>erlaubt das leeren des Baumes</remarks>
    Public Sub ClearTreeViewControl(ByVal tvController As UIControls.Contracts.ITreeViewController, ByVal value As Boolean) Implements PrileTix.TextCompare.Contracts.IWorkSpace.ClearTreeViewControl
        Try
            ClearTreeViewControlInternal(tvController, value)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' TV leeren
    ''' </summary>
    ''' <param name="tvController"></param>
    ''' <remarks></remarks>
    Private Sub ClearTreeViewControlInternal(ByVal tvController As UIControls.Contracts.ITreeViewController, ByVal value As Boolean)
        Try
            Dim sw As Stopwatch = New Stopwatch
            sw.Start()

            ' With value False only the timing is logged. With True, the controller's data source
            ' and the controller itself are cleared.
            If value Then
                ' selektion aufheben
                If Not tvController Is Nothing Then
                    '' Datenquelle löschen
                    If Not tvController.DataSource Is Nothing Then
                        tvController.DataSource.Clear()
                    End If
                    ' Liste leeren
                    tvController.Clear()
                End If
            End If

            sw.Stop()
            ' The elapsed time is padded to six digits. Example: 42 ms is logged as "000042".
            Me.log.Debug("Löschung Baum benötigte: " & sw.ElapsedMilliseconds.ToString("000000") & " Millisekunden.")

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
#End Region

#End Region

#Region "Navigation"
    ''' <summary>
    ''' Node über die Navigationsliste selektieren
    ''' </summary>
    ''' <param name="selNode">selektierter Knoten</param>
    ''' <param name="navList">Navigationsliste</param>
    ''' <returns>aktueller Knoten der Navigationsliste</returns>
    ''' <remarks></remarks>
    Private Function SelectNode(ByVal selNode As UIControls.Contracts.IListNode, _
                 ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode)) As UIControls.Contracts.IListNode
        Try
            ' selNode must not be Nothing, because its Enabled is read. A disabled node, or a
            ' missing navigator, is returned unchanged.
            If Not (navList Is Nothing) AndAlso selNode.Enabled Then

                selNode = navList.MoveTo(Function(node As UIControls.Contracts.IListNode) node.Id = selNode.Id)

                ' The navigator's current item is returned, not the MoveTo result. If no entry
                ' matched, this is wherever the cursor already was.
                selNode = navList.CurrentItem

            End If

            Return selNode

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Position im Baum selektieren
    ''' </summary>
    ''' <param name="pos">Position</param>
    ''' <param name="navList">NavigationList</param>
    ''' <param name="direction">Richtung</param>
    ''' <remarks></remarks>
    Private Sub SelectTreeNode(ByVal pos As UIControls.Contracts.IListNode, _
                               ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                               ByVal direction As PrileTix.Compare.Contracts.ISettings.enDirection)
        Try
            ' The node with the same Id is looked up in the side's PosList and marked Selected.
            ' This is how the navigation buttons change the tree selection. An Id not found
            ' changes nothing.
            If Not pos Is Nothing Then
                Dim node As UIControls.Contracts.IListNode = Nothing

                Select Case direction
                    Case PrileTix.Compare.Contracts.ISettings.enDirection.Left
                        If Not LVLeft Is Nothing AndAlso Not LVLeft.PosList Is Nothing Then
                            node = (From item In LVLeft.PosList Where pos.Id = item.Id Select item).FirstOrDefault
                        End If
                    Case PrileTix.Compare.Contracts.ISettings.enDirection.Right
                        If Not LVRight Is Nothing AndAlso Not LVRight.PosList Is Nothing Then
                            node = (From item In LVRight.PosList Where pos.Id = item.Id Select item).FirstOrDefault
                        End If
                End Select

                If Not node Is Nothing Then
                    node.Selected = True
                Else
                    Exit Sub
                End If
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Node Next selektieren
    ''' </summary>
    ''' <param name="pos">Position</param>
    ''' <param name="navList">NavigationList</param>
    ''' <param name="direction">Richtung</param>
    ''' <remarks></remarks>
    Private Sub SelectNodeNext(ByVal pos As UIControls.Contracts.IListNode, _
                               ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                               ByVal direction As PrileTix.Compare.Contracts.ISettings.enDirection)
        Try
            ' Movement starts from the navigator's cursor, not from pos. The cursor is kept at the
            ' selected node by SelectNode in the tree handlers.
            If navList Is Nothing Then Exit Sub

            If Not pos Is Nothing Then

                ' nicht selektierbare Nodes vorher rausfiltern
                If Not pos.CanSelected Then Exit Sub

                If pos.Enabled Then
                    Dim nextnode As UIControls.Contracts.IListNode

                    ' Example: list [A on, B off, C on] with the cursor at A: MoveNext gives B,
                    ' which is disabled, so the loop moves to C and C is selected.
                    nextnode = navList.MoveNext()

                    If nextnode Is Nothing Then Exit Sub

                    ' herausfiltern von nicht sichtbaren Ebenen
                    Do While nextnode.Enabled = False OrElse nextnode.CanSelected = False
                        ' The loop stops at the last entry. If no later node is usable, nothing is
                        ' selected.
                        If navList.Position < navList.List.Count - 1 Then
                            nextnode = navList.MoveNext()
                        Else
                            Exit Sub
                        End If
                    Loop
                    ' Vergleichsergebnis  anzeigen
                    SelectTreeNode(nextnode, navList, direction)
                Else
                    '' Suche nächste enabled Node in Liste
                    Dim lstIListToFound As List(Of UIControls.Contracts.IListNode) = (From item As UIControls.Contracts.IListNode In navList.List _
                                                                                       Where item.Enabled AndAlso item.CanSelected _
                                                                                       Select item).ToList()
                    ' A disabled start needs at least one enabled, selectable node anywhere in the
                    ' list. The cursor is moved to pos and then forward to the next usable node.
                    If Not lstIListToFound Is Nothing AndAlso lstIListToFound.Count > 0 Then
                        Dim nextnode As UIControls.Contracts.IListNode = navList.MoveTo(Function(node As UIControls.Contracts.IListNode) _
                                                                                            node.Id = pos.Id)
                        If Not nextnode Is Nothing Then

                            If nextnode.Enabled Then
                                '' aktuelle Position auswählen
                                nextnode = navList.MoveNext()
                            Else
                                '' Nächste enabled Node suchen
                                Do
                                    If navList.Position < navList.List.Count - 1 Then
                                        nextnode = navList.MoveNext()
                                    Else
                                        Exit Sub
                                    End If
                                Loop Until nextnode.Enabled AndAlso nextnode.CanSelected
                            End If

                            SelectTreeNode(nextnode, navList, direction)
                        End If
                    Else
                        Exit Sub
                    End If
                End If

            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Button: eine Position links weiter
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub LeftNextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LeftNextButton.Click
        Try
            ' Starts from the last left selection, which the tree handler updates, so repeated
            ' clicks keep advancing.
            Me.SelectNodeNext(Me.m_selectedPosLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ISettings.enDirection.Left)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Node Prev selektieren
    ''' </summary>
    ''' <param name="pos">Position</param>
    ''' <param name="navList">NavigationList</param>
    ''' <param name="direction">Richtung</param>
    ''' <remarks></remarks>
    Private Sub SelectNodePrev(ByVal pos As UIControls.Contracts.IListNode, _
                               ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                               ByVal direction As PrileTix.Compare.Contracts.ISettings.enDirection)
        Try
            If navList Is Nothing Then Exit Sub

            If Not pos Is Nothing Then

                If Not pos.CanSelected Then Exit Sub

                If pos.Enabled Then
                    ' Mirror of SelectNodeNext going backwards. The cursor's position must match
                    ' the current selection.
                    Dim prevnode As UIControls.Contracts.IListNode = navList.MovePrev()

                    If Not prevnode Is Nothing Then
                        ' herausfiltern von nicht sichtbaren Ebenen
                        Do While prevnode.Enabled = False OrElse prevnode.CanSelected = False
                            ' The loop stops at index 0. If no earlier node is usable, nothing is
                            ' selected.
                            If navList.Position > 0 Then
                                prevnode = navList.MovePrev()
                            Else
                                Exit Sub
                            End If
                        Loop
                        ' Vergleichsergebnis  anzeigen
                        SelectTreeNode(prevnode, navList, direction)
                    End If
                Else
                    '' Suche vorige enabled Node in Liste
                    Dim lstIListToFound As List(Of UIControls.Contracts.IListNode) = (From item As UIControls.Contracts.IListNode In navList.List _
                                                                                       Where item.Enabled _
                                                                                       Select item).ToList()
                    ' For a disabled start, only Enabled is checked when looking for any usable
                    ' node. CanSelected is then tested while stepping back.
                    If Not lstIListToFound Is Nothing AndAlso lstIListToFound.Count > 0 Then
                        Dim prevnode As UIControls.Contracts.IListNode = navList.MoveTo(Function(node As UIControls.Contracts.IListNode) _
                                                                                            node.Id = pos.Id)
                        If Not prevnode Is Nothing Then

                            If prevnode.Enabled Then
                                prevnode = navList.MovePrev()
                            Else
                                Do
                                    If navList.Position > 0 Then
                                        prevnode = navList.MovePrev()
                                    Else
                                        Exit Sub
                                    End If
                                Loop Until prevnode.Enabled AndAlso prevnode.CanSelected
                            End If

                            SelectTreeNode(prevnode, navList, direction)
                        End If
                    Else
                        Exit Sub
                    End If
                End If

            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Button: eine Position links zurück
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargumente</param>
    ''' <remarks></remarks>
    Private Sub LeftPrevButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LeftPrevButton.Click
        Try
            ' Steps the left tree back from the current left selection.
            Me.SelectNodePrev(Me.m_selectedPosLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ISettings.enDirection.Left)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' erste Position anwählen
    ''' </summary>
    ''' <param name="pos">Position</param>
    ''' <param name="navList">NavListe</param>
    ''' <remarks></remarks>
    Private Sub SelectNodeFirst(ByVal pos As UIControls.Contracts.IListNode, _
                                ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                                ByVal direction As PrileTix.Compare.Contracts.ISettings.enDirection)
        Try
            ' pos must be selectable. The result is the first enabled, selectable node of the
            ' list.
            If navList Is Nothing Then Exit Sub

            If Not pos Is Nothing Then
                If Not pos.CanSelected Then Exit Sub

                If pos.Enabled Then

                    ' The cursor jumps to the first entry and then moves forward past disabled or
                    ' unselectable nodes.
                    Dim hbackNode As UIControls.Contracts.IListNode = navList.MoveFirst()
                    If Not hbackNode Is Nothing Then
                        ' herausfiltern von nicht sichtbaren Ebenen
                        Do Until hbackNode.Enabled AndAlso hbackNode.CanSelected
                            hbackNode = navList.MoveNext()
                        Loop

                        If hbackNode.Enabled Then
                            ' Vergleichsergebnis  anzeigen
                            SelectTreeNode(hbackNode, navList, direction)
                        End If
                    End If

                Else
                    '' Suche enabled Node in Liste
                    Dim lstIListsimilar As List(Of UIControls.Contracts.IListNode) = (From item As UIControls.Contracts.IListNode In navList.List _
                                                                                       Where item.Enabled _
                                                                                       Select item).ToList()
                    ' For a disabled start, the list must contain at least one enabled node, and
                    ' pos's Id must be in the navigator's list.
                    If Not lstIListsimilar Is Nothing AndAlso lstIListsimilar.Count > 0 Then
                        '' zuerst anwählen
                        Dim nextnode As UIControls.Contracts.IListNode = navList.MoveTo(Function(node As UIControls.Contracts.IListNode) _
                                                                                            node.Id = pos.Id)

                        If Not nextnode Is Nothing Then

                            If nextnode.Enabled Then
                                nextnode = navList.MoveFirst()
                            Else
                                Do While (Not nextnode.Enabled OrElse Not nextnode.CanSelected) AndAlso navList.Position > 0
                                    nextnode = navList.MovePrev()
                                Loop

                                '' erstes Enabled vorwärts suchen
                                nextnode = navList.MoveFirst()
                                Do While Not nextnode.Enabled OrElse Not nextnode.CanSelected
                                    nextnode = navList.MoveNext()
                                Loop
                            End If

                            Me.SelectTreeNode(nextnode, navList, direction)
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                End If

            End If
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Button ganz nach links in der Liste
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub LeftFirstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LeftFirstButton.Click

        Try
            ' Jumps the left tree to its first usable node.
            Me.SelectNodeFirst(Me.m_selectedPosLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ISettings.enDirection.Left)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' letzte Position anwählen
    ''' </summary>
    ''' <param name="pos">Position</param>
    ''' <param name="navList">Navigationsliste</param>
    ''' <remarks></remarks>
    Private Sub SelectNodeLast(ByVal pos As UIControls.Contracts.IListNode, _
                               ByVal navList As NavigationList.Contracts.IListNavigator(Of UIControls.Contracts.IListNode), _
                               ByVal direction As PrileTix.Compare.Contracts.ISettings.enDirection)
        Try
            ' Unlike SelectNodeFirst, pos.CanSelected is not checked. The result is the last
            ' enabled, selectable node.
            If navList Is Nothing Then Exit Sub

            If Not pos Is Nothing Then
                If pos.Enabled Then
                    ' The cursor jumps to the last entry and then steps back past unusable nodes.
                    Dim hbackNode As UIControls.Contracts.IListNode = navList.MoveLast()

                    ' herausfiltern von nicht sichtbaren Ebenen
                    If Not hbackNode Is Nothing Then
                        Do Until hbackNode.Enabled AndAlso hbackNode.CanSelected
                            hbackNode = navList.MovePrev()
                        Loop

                        If hbackNode.Enabled Then
                            ' Vergleichsergebnis  anzeigen
                            SelectTreeNode(hbackNode, navList, direction)
                        End If
                    End If
                Else
                    '' Suche enabled Node in Liste
                    Dim lstIListsimilar As List(Of UIControls.Contracts.IListNode) = (From item As UIControls.Contracts.IListNode In navList.List _
                                                                                       Where item.Enabled _
                                                                                       Select item).ToList()
                    ' A disabled start still needs pos's Id in the list before the jump to the
                    ' last usable node.
                    If Not lstIListsimilar Is Nothing AndAlso lstIListsimilar.Count > 0 Then
                        Dim nextnode As UIControls.Contracts.IListNode = navList.MoveTo(Function(node As UIControls.Contracts.IListNode) _
                                                                                            node.Id = pos.Id)
                        If Not nextnode Is Nothing Then
                            '' letztes Enabled rückwärts suchen
                            nextnode = navList.MoveLast()
                            Do Until nextnode.Enabled AndAlso nextnode.CanSelected
                                nextnode = navList.MovePrev()
                            Loop
                            SelectTreeNode(nextnode, navList, direction)
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                End If


            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Button : Ganz nach rechts in der Liste selektieren
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub LeftLastButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LeftLastButton.Click
        Try

            ' Jumps the left tree to its last usable node.
            Me.SelectNodeLast(Me.m_selectedPosLeft, Me.m_NavListLeft, PrileTix.Compare.Contracts.ISettings.enDirection.Left)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)


        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' eine Position rechts weiter
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub RightNextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RightNextButton.Click
        Try
            ' Advances the right tree from the current right selection.
            Me.SelectNodeNext(Me.m_selectedPosRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ISettings.enDirection.Right)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)


        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' eine Position rechts zurück
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub RightPrevButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RightPrevButton.Click
        Try
            ' Steps the right tree back from the current right selection.
            Me.SelectNodePrev(Me.m_selectedPosRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ISettings.enDirection.Right)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' button: letzte Position der rechten Liste
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub RightLastButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RightLastButton.Click
        Try
            ' Jumps the right tree to its last usable node.
            Me.SelectNodeLast(Me.m_selectedPosRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ISettings.enDirection.Right)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' button: erste Position der rechten Liste
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument</param>
    ''' <remarks></remarks>
    Private Sub RightFirstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RightFirstButton.Click
        Try
            ' Jumps the right tree to its first usable node.
            Me.SelectNodeFirst(Me.m_selectedPosRight, Me.m_NavListRight, PrileTix.Compare.Contracts.ISettings.enDirection.Right)

            '' aufräumen
            Me.uiEnable(False)
            Me.uiEnable(True)

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "UserInterface"

    ''' <summary>
    ''' aktivieren/deaktivieren der Navigationsschaltflächen
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub uiEnable(ByVal value As Boolean)
        Try
            ' All eight navigation buttons always share one enabled state.
            Me.LeftPrevButton.Enabled = value
            Me.LeftNextButton.Enabled = value
            Me.RightPrevButton.Enabled = value
            Me.RightNextButton.Enabled = value
            Me.LeftFirstButton.Enabled = value
            Me.LeftLastButton.Enabled = value
            Me.RightFirstButton.Enabled = value
            Me.RightLastButton.Enabled = value
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Textvergleich ein- bzw. ausblenden
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub uiVisible(ByVal value As Boolean)
        Try
            ' Shows or hides the diff control as a whole.
            Me.DiffTextControl.Visible = value

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Arbeiten mit Splitter"

    ''' <summary>
    ''' Begrenzung der MAximalen größe beim Anpassen des Splitters
    ''' in beiden SplitContainern
    ''' </summary>
    ''' <param name="SplitContainer">SplitContainer</param>
    ''' <remarks></remarks>
    Private Sub SplitContainerBorderSetting(ByVal SplitContainer As SplitContainer)
        Try
            ' Bounds are 15 % and 25 % of the container's width. Example: width 800 gives 120 and
            ' 200. CInt rounds halves to even, so width 810 gives 202.
            Dim hMaxWidth As Integer = CInt((25 / 100) * SplitContainer.Width)
            Dim hMinWidth As Integer = CInt((15 / 100) * SplitContainer.Width)

            ' Min und MAX
            Select Case SplitContainer.Name
                ' For the outer container the splitter distance itself is clamped into the range.
                Case Me.OuterSplit.Name
                    If SplitContainer.SplitterDistance > hMaxWidth Then

                        SplitContainer.SplitterDistance = hMaxWidth

                    End If
                    If SplitContainer.SplitterDistance < hMinWidth Then

                        SplitContainer.SplitterDistance = hMinWidth

                    End If
                ' For the inner container the right panel's width is clamped. Example: width 800
                ' with a 300-wide right panel sets the distance to 600.
                Case Me.InnerSplit.Name
                    If SplitContainer.Panel2.Width > hMaxWidth Then

                        SplitContainer.SplitterDistance = SplitContainer.Width - hMaxWidth

                    End If
                    If SplitContainer.Panel2.Width < hMinWidth Then

                        SplitContainer.SplitterDistance = SplitContainer.Width - hMinWidth

                    End If
            End Select

            Me.Refresh()

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Event SplitterMoved des oberen SplitContainers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnSpLeftAreaChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles OuterSplit.SplitterMoved
        Try
            Dim zustandA As Integer = Me.OuterSplit.SplitterDistance

            ' Only a move that SplitterMoving flagged as coming from the outer splitter is clamped
            ' and mirrored. Moves that arrive without that flag are ignored here.
            If Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged Then
                Me.SplitContainerBorderSetting(CType(sender, SplitContainer))
                Me.SplitContainterSync(CType(sender, SplitContainer), Me.InnerSplit)
                Me.Refresh()
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Event Resize
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnSplitContainerTVResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InnerSplit.Resize
        Try
            ' Resumes layout and repaints the inner container after each resize.
            Me.InnerSplit.ResumeLayout()
            Me.InnerSplit.Refresh()
        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Event SplitterMoved des unteren SplitContainers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnSpRightAreaChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles InnerSplit.SplitterMoved
        Try
            ' Mirror for the inner splitter. It then syncs the outer container and repaints the
            ' whole control.
            If Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged Then
                Me.SplitContainerBorderSetting(CType(sender, SplitContainer))
                Me.SplitContainterSync(CType(sender, SplitContainer), Me.OuterSplit)
                Me.ResumeLayout()
                Me.Refresh()
            End If

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' SplitContainers durchgebendes Setzen der Trigger
    ''' </summary>
    ''' <param name="frm">Splitcontainer</param>
    ''' <param name="RgSplit">weiterer Splitcontainer</param>
    ''' <remarks></remarks>
    Private Sub SplitContainterSync(frm As SplitContainer, _
                                    RgSplit As SplitContainer)
        Try
            ' Abbrechen
            If frm Is Nothing AndAlso RgSplit Is Nothing Then Exit Sub

            ' After syncing, the claim is released so the next drag can set it again. With no
            ' claim nothing happens.
            Select Case Me.m_triggeredSplit
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                    ZusammenUndAuseinaderSetzen(frm, RgSplit)
                    ' beenden
                    Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                    ZusammenUndAuseinaderSetzen(frm, RgSplit)
                    'beenden
                    Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                Case PrileTix.Compare.Contracts.ISettings.enTrigger.None
                    ' darf nicht auftreten           
                Case Else
                    ' zur Sicherheit
                    Me.log.Debug(Me.m_triggeredSplit.ToString & " geht nicht.")
            End Select

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ZusammenAuseinanderSetzen
    ''' </summary>
    ''' <param name="frm">Splitcontainer</param>
    ''' <param name="RgSplit">Splitcontainer</param>
    ''' <remarks></remarks>
    Private Sub ZusammenUndAuseinaderSetzen(frm As SplitContainer, RgSplit As SplitContainer)
        Try

            ' Keine Fenster
            If frm Is Nothing AndAlso RgSplit Is Nothing Then Exit Sub
            ' kein Trigger
            If Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.None Then Exit Sub

            ' mMaxWidth becomes 15 % of the other container's width. Example: 900 gives 135.
            Me.mMaxWidth = CInt(0.15 * RgSplit.Width)

            Dim iWidthFromTo As Integer
            Dim iDistance As Integer
            Select Case frm.Name
                ' Outer moved: the inner splitter is placed so its right part matches the outer
                ' left panel. Example: inner width 900 with outer distance 200 gives 700.
                ' Non-positive results are skipped.
                Case Me.OuterSplit.Name
                    ' Breite schätzen
                    iWidthFromTo = RgSplit.Width - frm.SplitterDistance
                    If iWidthFromTo > 0 Then RgSplit.SplitterDistance = iWidthFromTo
                Case Me.InnerSplit.Name
                    ' Inner moved: the claim is released here already, and the outer splitter is
                    ' set first from the width difference and then from the inner right panel's
                    ' actual width.
                    Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.None
                    iWidthFromTo = frm.Width - frm.SplitterDistance

                    If iWidthFromTo > 0 Then
                        RgSplit.SplitterDistance = iWidthFromTo
                        iWidthFromTo = frm.Panel2.Width
                        RgSplit.SplitterDistance = iWidthFromTo
                    End If

                Case Else
                    Me.log.Debug(String.Concat(New String() {"Unbekannter Ursprung: ", frm.Name, "", RgSplit.Name, " ohne Wirkung."}))
            End Select

            ' Logs the resulting splitter distances and panel widths of both containers.
            iDistance = RgSplit.SplitterDistance
            Me.log.Debug(RgSplit.Name & "" & iDistance.ToString())
            iDistance = frm.SplitterDistance
            Me.log.Debug(frm.Name & "" & iDistance.ToString())
            iDistance = Me.OuterSplit.Panel1.Width
            Me.log.Debug("" & iDistance.ToString())
            iDistance = Me.InnerSplit.Panel2.Width
            Me.log.Debug("" & iDistance.ToString())

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Split Containers trigger behandeln
    ''' </summary>
    ''' <param name="frm">Splitcontainer</param>
    ''' <remarks>Zuordnung trigger</remarks>
    Private Sub SplitContainerTrigger(frm As SplitContainer)
        Try

            ' Keine Ursache
            If frm Is Nothing Then Exit Sub
            ' Trigger existiert schon
            If Me.m_triggeredSplit <> PrileTix.Compare.Contracts.ISettings.enTrigger.None Then Exit Sub

            ' Outer maps to the left trigger and inner to the right trigger. Any other container
            ' is only logged.
            Select Case frm.Name
                Case Me.OuterSplit.Name
                    Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVLeftChanged
                Case Me.InnerSplit.Name
                    Me.m_triggeredSplit = PrileTix.Compare.Contracts.ISettings.enTrigger.OnLVRightChanged
                Case Else
                    ' Sonderausgabe
                    Me.log.Debug("Unbekannter Ursprung: " & frm.Name & _
                                " wurde gerade bedient. ")
            End Select

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' SplitterMoving des oberen SplitContainers
    ''' </summary>
    ''' <param name="sender">der Sender der Ausgelöst hat</param>
    ''' <param name="e">Argument Splitterbewegungen</param>
    ''' <remarks></remarks>
    Private Sub OnSpMovingTopSplitContainer(sender As Object, e As System.Windows.Forms.SplitterCancelEventArgs) Handles OuterSplit.SplitterMoving
        Try
            Dim zustandA As Integer = Me.OuterSplit.SplitterDistance

            ' The splitter is unlocked before the move is claimed.
            Me.OuterSplit.IsSplitterFixed = False
            ' Sender zuweisen
            Me.SplitContainerTrigger(CType(sender, SplitContainer))

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' SplitterMoving des unteren SplitContainers
    ''' </summary>
    ''' <param name="sender">Ursprung</param>
    ''' <param name="e">Ereignisargument nicht benötigt</param>
    ''' <remarks></remarks>
    Private Sub OnSpMovingBottomSplitContainer(sender As Object, e As System.Windows.Forms.SplitterCancelEventArgs) Handles InnerSplit.SplitterMoving
        Try
            ' Unlocks the inner splitter and claims the move for it.
            Me.InnerSplit.IsSplitterFixed = False
            ' Sender zuweisen
            Me.SplitContainerTrigger(CType(sender, SplitContainer))

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

#End Region

#Region "Exit"
    ''' <summary>
    ''' Terminierung
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Terminate() Implements PrileTix.TextCompare.Contracts.IWorkSpace.Terminate
        Try

            ' After this, FileList is empty and LVLeft, LVRight and ResultProtocol return Nothing.
            ' CompareUnit and CurrentSettings are kept.
            Me.CleanUp()

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' beendet
    ''' ObjectFactory wird innerhalb des StartPlugins terminiert
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CleanUp()
        Try

            ' Clears only the workspace's own copy of the file list.
            If Not Me.m_FileList Is Nothing Then Me.m_FileList.Clear()
            Me.m_LVLeft = Nothing
            Me.m_LVRight = Nothing
            Me.m_Protocol = Nothing
            Me.Finalize()

        Catch
            '' Fehler durchreichen
            Throw
        End Try
    End Sub
#End Region

End Class
