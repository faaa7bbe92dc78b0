' Declares the text comparison engine, from loading files into list views through comparing
' positions to showing, visualizing and printing results. A compare unit and a workspace carry
' state between calls. Template lookup and the char, line and word methods produce Double scores,
' and the results feed list views, navigation lists and protocols. Many methods take lists and
' views ByRef, so an implementation may replace the caller's references.
Imports System.Drawing
Imports System.Windows.Forms
Imports UIControls.Contracts
Imports UIControls.Contracts.Extensions
Imports PrileTix.Compare.Contracts
Imports NavigationList.Contracts

Public Interface ITextCompare

#Region "Properties"
    ReadOnly Property CompareUnit As ICompareUnit
    ReadOnly Property WorkSpace As IWorkSpace
    ReadOnly Property WorkSpaceCaption As String
    Property Settings As ISettings
    Property CurrentSettings As ISettings
    ReadOnly Property Description As String
    Property Style As UIStyle
    Property BackColor As Color
    Property ForeColor As Color
    ReadOnly Property frmStatistik As Form
    Property MessagesResult As INotifications
    ReadOnly Property ResultNavListLeft As INavigationList(Of IDiffItem)
    ReadOnly Property ResultNavListRight As INavigationList(Of IDiffItem)
    ''' <summary>
    ''' Conformity is a Double, the same type as the compare methods' scores and the protocol
    ''' header's conformity argument.
    ''' </summary>
    Property Conformity As Double
#End Region

#Region "Methoden"
    Sub ShowInfoMessage(message As String)
    Sub LogDebug(text As String)
    ''' <summary>
    ''' Builds and returns an INotifications for the given compare unit from a type, a hint and an
    ''' info message.
    ''' </summary>
    Function WriteNotifications(name As String, compareUnit As ICompareUnit, type As String, hintMessage As String, InfoMessage As String) As INotifications

    Function GetProgressBarCount(settings As ISettings) As Int32

    ' File load
    Sub ResetWorkSpaceControls(ByRef WS As IWorkSpace)
    ''' <summary>
    ''' ParamArray lets callers pass any number of file names, including none; LoadFile takes a
    ''' single name.
    ''' </summary>
    Sub LoadFiles(compareUnit As ICompareUnit, ParamArray fileNames As String())
    Sub LoadFile(compareUnit As ICompareUnit, fileName As String)

    Property FileList As IList(Of FileListItem)
    
    'Triallist
    Sub DeselectTrialList(ByVal list As IList(Of IListNode), lv As ILV)
    ''' <summary>
    ''' Returns a list view built from one file-list item under the given settings.
    ''' </summary>
    Function LoadLV(file As FileListItem, settings As ISettings) As ILV

    'Compare
    Function SyncManualCompare(ByRef comparedList As IList(Of IComparedPos), template As ITemplate,
         posLeft As IListNode, posRight As IListNode, ByRef result As Double) As Double
    ''' <summary>
    ''' Looks up a template by name in the given settings.
    ''' </summary>
    Function GetTemplate(templateName As String, settings As ISettings) As ITemplate
    ''' <summary>
    ''' Compares one left node with one right node under a template and returns the pair as an
    ''' IComparedPos.
    ''' </summary>
    Function ComparePos(PosLeft As IListNode, PosRight As IListNode, template As ITemplate) As IComparedPos

    ''' <summary>
    ''' SpaceLines is False when omitted; the line and word variants take no such flag.
    ''' </summary>
    Function CompareMethodByChar(TextLeft As String,
                                TextRight As String,
                                Optional SpaceLines As Boolean = False) As Double
    Function CompareMethodByLine(TextLeft As String,
                                 TextRight As String) As Double

    Function CompareMethodByWord(TextLeft As String,
                                 TextRight As String) As Double
    'Result
    Sub ShowLV(ByRef settings As ISettings, ByRef ws As IWorkSpace, ByRef lvLeft As ILV, ByRef lvRight As ILV)

    ''' <summary>
    ''' ShowResult and VisualizeResult both return Boolean and take the workspace, views and
    ''' compared list ByRef.
    ''' </summary>
    Function ShowResult(ByRef ws As IWorkSpace, ByRef lvLeft As ILV, ByRef lvRight As ILV, ByRef comparedList As IList(Of IComparedPos)) As Boolean

    ''' <summary>
    ''' Returns a Double score; the compare unit and compared list are ByRef, so the caller's
    ''' references may be replaced.
    ''' </summary>
    Function AutoCompare(ByRef compareUnit As ICompareUnit, ByRef comparedList As IList(Of IComparedPos), template As ITemplate) As Double
    Function VisualizeResult(ByRef WS As IWorkSpace, ByRef comparedList As IList(Of IComparedPos),
                      ByRef lvLeft As ILV, ByRef lvRight As ILV) As Boolean

    Function ShowChartResult(frm As Form) As Boolean

    ''' <summary>
    ''' Returns the nodes of PosList selected with the compared list and an enTrigger value;
    ''' comparedList is ByRef.
    ''' </summary>
    Function GetPosWithoutPartner(PosList As IList(Of IListNode), ByRef comparedList As IList(Of IComparedPos), align As ISettings.enTrigger) As IList(Of IListNode)

    'protocol
    Sub WriteProtocol(ByRef protocol As UIControls.Contracts.IProtocol, comparedList As IList(Of IComparedPos), lvLeft As ILV, lvRight As ILV, settings As ISettings)

    ' Clear Protocolview while new protocol is compared
    Sub ClearProtocolView(view As IProtocolView)

    ' Close ProtocolView
    Sub CloseProtocolView(name As String, settings As ISettings)

    ''' <summary>
    ''' CloseForm takes any Form, so it can also close frmStatistik.
    ''' </summary>
    Sub CloseForm(form As Form)

    ' create a document that can be printed on printer
    Sub PrintProtocol(workSpace As IWorkSpace)


#End Region

End Interface
