Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports PrileTix.UIControls.Contracts

''' <summary>
''' each Instance of this interface represents exactly two positions, which were compared by admin
''' </summary>
Public Interface IWorkSpace
#Region "properties"
    Property Name As String
    ''' <summary>
    ''' internal Property is not persisted to Disk
    ''' </summary>
    Property [Index] As Integer
    ''' <summary>
    ''' These are the two sides of the comparison. The Left and Right members below are paired with
    ''' them.
    ''' </summary>
    Property LVLeft As ILV
    Property LVRight As ILV
    ''' <summary>
    ''' Hierarchical List of nonTrial Positions in Left Positions
    ''' </summary>
    Property NotTrialListLeft As IList(Of IListNode)
    ''' <summary>
    ''' IList of TrialPositions in Left Position
    ''' </summary>
    Property TrialPosListLeft As IList(Of IListNode)
    ''' <summary>
    ''' IList of TrialPositions in Right Position
    ''' </summary>
    Property TrialPosListRight As IList(Of IListNode)
    ''' <summary>
    ''' Hierarchical List of nonTrial Positions in Right Positions
    ''' </summary>
    Property NotTrialListRight As IList(Of IListNode)
    ''' <summary>
    ''' Interface to TreeView Control displaying List of positions for existing Node in Left Lv
    ''' </summary>
    Property TvLeft As ITreeViewController
    ''' <summary>
    ''' Interface to TreeView Control displaying List of positions for existing Node in Right Lv
    ''' </summary>
    Property TvRight As ITreeViewController
    Property CurrentSettings As ISettings
    ''' <summary>
    ''' Property SelectedPos recieved from TextDiff Control
    ''' </summary>
    Property SelectedPosLeft As IListNode
    ''' <summary>
    ''' Property SelectedPos recieved from TV
    ''' </summary>
    Property SelectedPosRight As IListNode
#End Region

#Region "methods"
    ''' <summary>
    ''' Method clearing threadsafely a TextDiff Control
    ''' </summary>
    Sub ClearTextDiffControl(value As Boolean)
    ''' <summary>
    ''' Method clearing threadsafely a Treeview Control
    ''' </summary>
    Sub ClearTreeViewControl(tvController As ITreeViewController, value As Boolean)
    ''' <summary>
    ''' Method passing a ListView to the its associated Workspace
    ''' </summary>
    Sub ShowLV(ByVal lv As ILV, direction As ISettings.enDirection)
    ''' <summary>
    ''' Method passing an object reference to a list of Listnodes, which represents the hierarchical displayed position list. ListNode contains already a InteropPos 
    ''' </summary>
    Sub UpdateNavList(ByRef posList As IList(Of IListNode), showAllPos As Boolean, direction As ISettings.enTrigger)
    ''' <summary>
    ''' Method passing a Visual Style to the Workspace
    ''' </summary>
    Sub ApplyVisualStyle(ByVal style As UIControls.Contracts.Extensions.UIStyle, ByVal ParamArray params() As Object)
    ''' <summary>
    ''' Callers may leave out propertyName. VB compiles this default value into each call site, so
    ''' callers must be rebuilt if it changes here.
    ''' </summary>
    Sub ApplySettings(ByVal settings As ISettings, Optional propertyName As String = "")
    ''' <summary>
    ''' The optional propertyName follows the same call-site default rule as ApplySettings.
    ''' </summary>
    Sub ApplyTemplate(ByVal template As ITemplate, Optional propertyName As String = "")
    ''' <summary>
    ''' Method passing an object reference to a the comparison relevant passive controls to the Workspace.
    ''' </summary>
    Function VisualizeResult(ByRef comparedList As IList(Of IComparedPos), ByRef lvLeft As ILV, ByRef lvRight As ILV, ByVal settings As ISettings) As Boolean
    ''' <summary>
    ''' idLeft and idRight are ByRef, so the implementation can write back the ids it moves to. Pass
    ''' variables here, because any change made to a literal or an expression is lost. The list and
    ''' both ILV arguments are also ByRef, so the implementation can replace them as well.
    ''' </summary>
    Sub StartSlideShow(ByRef posList As IList(Of IListNode), ByRef lvLeft As ILV, ByRef lvRight As ILV, ByRef idLeft As Integer, ByRef idRight As Integer, ByVal method As ISettings.enCompareMethods, speed As Integer)
#End Region

#Region "Property Changed Events"
    ''' <summary>
    ''' Property setting id of corresponding list items and treeviewsNodes in SpLeft and SpRight by Action initiated via FrmDataDisplay
    ''' </summary>
    ''' <remarks>Syncronization is done inside setter of Property</remarks>
    WriteOnly Property SelectedId As Integer
    ''' <summary>
    ''' Called from frmMain to stop resources
    ''' </summary>
    Sub Terminate()
#End Region
End Interface
