' Contract for a grid control that displays IProtocol instances on a C1FlexGrid. It reports
' progress, loading, selection, column and filter changes through events, and it takes visual
' style, scrollbar, column-layout and filter settings. A protocol is handed over with ShowProtocol
' and later found by its Guid through FindProtocol.
Imports System.Drawing
Imports C1.Win.C1FlexGrid

Public Interface IProtocolView

    Enum ViewStyle
        System = 1
        Office2010Blue = 5
        Office2010Silver = 6
        Office2010Black = 7
    End Enum

    Enum VScrollBars
        ''' <summary>
        ''' Each member takes the value of the matching Windows Forms ScrollBars member, so the two
        ''' convert to each other by a plain cast.
        ''' </summary>
        None = Global.System.Windows.Forms.ScrollBars.None
        Horizontal = Global.System.Windows.Forms.ScrollBars.Horizontal
        Vertical = Global.System.Windows.Forms.ScrollBars.Vertical
        Both = Global.System.Windows.Forms.ScrollBars.Both
    End Enum

    Event OnProgress(percentage As Integer)
    Event AfterLoading(count As Integer)
    Event BeforeSelectedItemChanged(protocol As IProtocol, msg As IMessage)
    Event AfterSelectedItemChanged(protocol As IProtocol, msg As IMessage)
    Event ColumnVisibleChanged(columnName As String, visible As Boolean)
    Event AfterDragColumn(columnInfo As String)
    Event AfterRemoveProtocol(protocol As IProtocol)
    Event FilterChanged(filterDefinition As String)

    Sub SetStatusInfo(level As IMessage.MessageLevel, image As Image, Optional caption As String = "")
    Sub ShowProtocol(protocol As IProtocol, style As Extensions.UIStyle _
                             , StyleParams As Object() _
                             , columnInfo As String _
                             , Optional showGroupColumn As Boolean = True)

    Sub ClearAll()
    Sub Clear(protocol As IProtocol)
    Function SelectItem(Id As Integer, Optional disableSelectedItemEvents As Boolean = False) As Boolean
    Function Count() As Integer
    Function FindProtocol(id As Guid) As IProtocol
    Property ColumnInfo As String


    ''' <summary>
    ''' Takes the same UIStyle and parameter array as ShowProtocol, here passed as a ParamArray.
    ''' </summary>
    Sub ApplyVisualStyle(style As Extensions.UIStyle, ParamArray params As Object())
    WriteOnly Property Scrollbars As VScrollBars
    Property FlexGrid As C1FlexGrid
    Property FilterDefinition As String


End Interface
