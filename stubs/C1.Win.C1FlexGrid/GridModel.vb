' Stand-in for the ComponentOne grid's object model (C1.Win.C1FlexGrid: rows, columns, cell
' styles, the outline tree, cell ranges, column filters and the grid's enums and event arguments).
' Called members only; the rows hold their cell values and the grid draws them.
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Public Enum TextAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        GeneralTop
        GeneralCenter
        GeneralBottom
    End Enum

    Public Enum BorderStyleEnum
        None
        Flat
        Fillet
    End Enum

    Public Enum BorderDirEnum
        Both
        Horizontal
        Vertical
    End Enum

    <Flags>
    Public Enum TreeStyleFlags
        None = 0
        Lines = 1
        Symbols = 2
        Simple = 3
    End Enum

    Public Enum AllowMergingEnum
        None
        Free
        Nodes
    End Enum

    Public Enum SelectionModeEnum
        [Default]
        Cell
        Row
    End Enum

    Public Enum DrawModeEnum
        Normal
        OwnerDraw
    End Enum

    Public Enum AllowFiltering
        [Default]
        None
        ByValue
        ByCondition
    End Enum

    Public Enum VisualStyle
        Custom
        System
        Office2010Blue
        Office2010Silver
        Office2010Black
    End Enum

    Public Enum ConditionOperator
        None
        Equals
        NotEquals
        GreaterThan
        GreaterThanOrEqualTo
        LessThan
        LessThanOrEqualTo
        Contains
    End Enum

    ''' <summary>A rectangle of cells, from row r1 and column c1 to row r2 and column c2.</summary>
    Public Structure CellRange
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer

        Public ReadOnly Property TopRow As Integer
            Get
                Return Math.Min(r1, r2)
            End Get
        End Property
    End Structure

    Public Class RangeEventArgs
        Inherits EventArgs
        Public Sub New(oldRange As CellRange, newRange As CellRange)
            Me.OldRange = oldRange
            Me.NewRange = newRange
        End Sub
        Public ReadOnly Property OldRange As CellRange
        Public ReadOnly Property NewRange As CellRange
    End Class
    Public Delegate Sub RangeEventHandler(sender As Object, e As RangeEventArgs)

    Public Class DragRowColEventArgs
        Inherits EventArgs
        Public Sub New(col As Integer, position As Integer)
            Me.Col = col
            Me.Position = position
        End Sub
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Position As Integer
    End Class
    Public Delegate Sub DragRowColEventHandler(sender As Object, e As DragRowColEventArgs)

    Public Class Border
        Public Property Style As BorderStyleEnum = BorderStyleEnum.Flat
        Public Property Direction As BorderDirEnum = BorderDirEnum.Both
    End Class

    Public Class CellStyle
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
        Public Property BackColor As Color = SystemColors.Window
        Public Property ForeColor As Color = SystemColors.WindowText
        Public Property Font As Font
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public ReadOnly Property Border As New Border
    End Class

    Public Class CellStyleCollection
        Implements IEnumerable(Of CellStyle)

        Private ReadOnly m_Styles As New List(Of CellStyle)

        Friend Sub New()
            Add("Normal")
            Add("Fixed").BackColor = SystemColors.Control
            Add("Frozen")
        End Sub

        Public Function Add(name As String) As CellStyle
            Dim style As New CellStyle(name)
            m_Styles.Add(style)
            Return style
        End Function

        ''' <summary>The style of that name, or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                Return m_Styles.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public ReadOnly Property Normal As CellStyle
            Get
                Return Item("Normal")
            End Get
        End Property

        Public ReadOnly Property Fixed As CellStyle
            Get
                Return Item("Fixed")
            End Get
        End Property

        Public ReadOnly Property Frozen As CellStyle
            Get
                Return Item("Frozen")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of CellStyle) Implements IEnumerable(Of CellStyle).GetEnumerator
            Return m_Styles.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The outline settings of the grid; Show expands the nodes above a level.</summary>
    Public Class GridTree
        Private ReadOnly m_Grid As C1FlexGridBase

        Friend Sub New(grid As C1FlexGridBase)
            m_Grid = grid
        End Sub

        Public Property Column As Integer = -1
        Public Property Style As TreeStyleFlags = TreeStyleFlags.Simple
        Public Property LineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Dot
        Public Property LineColor As Color = Color.Gray

        ''' <summary>Expands every node whose level is below level and collapses the others.</summary>
        Public Sub Show(level As Integer)
            For Each r As Row In m_Grid.Rows
                If r.IsNode Then r.Node.Expanded = r.Node.Level < level
            Next
            m_Grid.Invalidate()
        End Sub
    End Class

    Public Class Node
        Private ReadOnly m_Row As Row
        Private m_Expanded As Boolean = True

        Friend Sub New(row As Row)
            m_Row = row
        End Sub

        Public Property Level As Integer

        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(value As Boolean)
                m_Expanded = value
                If m_Row.Grid IsNot Nothing Then m_Row.Grid.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>Members shared by rows and columns.</summary>
    Public MustInherit Class RowCol
        Friend m_Grid As C1FlexGridBase

        Public ReadOnly Property Grid As C1FlexGridBase
            Get
                Return m_Grid
            End Get
        End Property

        Public Property Visible As Boolean = True
        Public Property Style As CellStyle
        Public MustOverride ReadOnly Property Index As Integer
    End Class

    Public Class Row
        Inherits RowCol

        Private ReadOnly m_Values As New Dictionary(Of Integer, Object)
        Private m_Node As Node

        Public Property IsNode As Boolean

        ''' <summary>The outline node of this row (its level and expanded state).</summary>
        Public ReadOnly Property Node As Node
            Get
                If m_Node Is Nothing Then m_Node = New Node(Me)
                Return m_Node
            End Get
        End Property

        Public Overrides ReadOnly Property Index As Integer
            Get
                Return If(m_Grid Is Nothing, -1, m_Grid.Rows.IndexOf(Me))
            End Get
        End Property

        ''' <summary>The value in column col, or Nothing.</summary>
        Default Public Property Item(col As Integer) As Object
            Get
                Dim value As Object = Nothing
                m_Values.TryGetValue(col, value)
                Return value
            End Get
            Set(value As Object)
                m_Values(col) = value
                If m_Grid IsNot Nothing Then m_Grid.Invalidate()
            End Set
        End Property

        ''' <summary>The value in the column of that name; an unknown name throws.</summary>
        Default Public Property Item(colName As String) As Object
            Get
                Return Item(m_Grid.Cols.IndexOf(colName))
            End Get
            Set(value As Object)
                Item(m_Grid.Cols.IndexOf(colName)) = value
            End Set
        End Property
    End Class

    Public Class Column
        Inherits RowCol

        Public Property Name As String = String.Empty
        Public Property Caption As String = String.Empty
        Public Property Width As Integer = -1
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public Property AllowFiltering As AllowFiltering = AllowFiltering.Default
        Public Property DataType As Type
        ''' <summary>Maps a cell value to the image drawn for it.</summary>
        Public Property ImageMap As IDictionary
        Public Property ImageAndText As Boolean = True
        Public Property Filter As IC1ColumnFilter

        Public Overrides ReadOnly Property Index As Integer
            Get
                Return If(m_Grid Is Nothing, -1, m_Grid.Cols.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class RowCollection
        Implements IEnumerable(Of Row)

        Private ReadOnly m_Grid As C1FlexGridBase
        Private ReadOnly m_Rows As New List(Of Row)

        Friend Sub New(grid As C1FlexGridBase)
            m_Grid = grid
            Count = 1
        End Sub

        Public Property Fixed As Integer = 1
        Public Property Frozen As Integer
        Public Property DefaultSize As Integer = 19

        ''' <summary>Setting it adds empty rows at the end or removes the last ones.</summary>
        Public Property Count As Integer
            Get
                Return m_Rows.Count
            End Get
            Set(value As Integer)
                While m_Rows.Count < value
                    Add()
                End While
                If m_Rows.Count > value Then m_Rows.RemoveRange(value, m_Rows.Count - value)
                m_Grid.Invalidate()
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return m_Rows(index)
            End Get
        End Property

        Public Function Add() As Row
            Dim r As New Row With {.m_Grid = m_Grid}
            m_Rows.Add(r)
            m_Grid.Invalidate()
            Return r
        End Function

        Public Sub RemoveRange(index As Integer, count As Integer)
            m_Rows.RemoveRange(index, count)
            m_Grid.Invalidate()
        End Sub

        Friend Function IndexOf(r As Row) As Integer
            Return m_Rows.IndexOf(r)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return m_Rows.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ColumnCollection
        Implements IEnumerable(Of Column)

        Private ReadOnly m_Grid As C1FlexGridBase
        Private ReadOnly m_Cols As New List(Of Column)

        Friend Sub New(grid As C1FlexGridBase)
            m_Grid = grid
            Count = 1
        End Sub

        Public Property Fixed As Integer = 1

        ''' <summary>Setting it adds empty columns at the end or removes the last ones.</summary>
        Public Property Count As Integer
            Get
                Return m_Cols.Count
            End Get
            Set(value As Integer)
                While m_Cols.Count < value
                    Add()
                End While
                If m_Cols.Count > value Then m_Cols.RemoveRange(value, m_Cols.Count - value)
                m_Grid.Invalidate()
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return m_Cols(index)
            End Get
        End Property

        ''' <summary>The column of that name (ignoring case); an unknown name throws.</summary>
        Default Public ReadOnly Property Item(name As String) As Column
            Get
                Dim i As Integer = IndexOf(name)
                If i < 0 Then Throw New ArgumentException("Column not found: " & name, NameOf(name))
                Return m_Cols(i)
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return IndexOf(name) >= 0
        End Function

        Public Function IndexOf(name As String) As Integer
            Return m_Cols.FindIndex(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function IndexOf(c As Column) As Integer
            Return m_Cols.IndexOf(c)
        End Function

        Public Function Add() As Column
            Dim c As New Column With {.m_Grid = m_Grid}
            m_Cols.Add(c)
            m_Grid.Invalidate()
            Return c
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Column) Implements IEnumerable(Of Column).GetEnumerator
            Return m_Cols.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CellRangeCollection
        Private ReadOnly m_Ranges As New List(Of CellRange)

        Public Function Add(range As CellRange) As Integer
            m_Ranges.Add(range)
            Return m_Ranges.Count - 1
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_Ranges.Count
            End Get
        End Property
    End Class

    ''' <summary>A filter on one column: Apply tells whether a cell value passes.</summary>
    Public Interface IC1ColumnFilter
        Function Apply(value As Object) As Boolean
    End Interface

    Public Class FilterCondition
        Public Property [Operator] As ConditionOperator = ConditionOperator.None
        Public Property Parameter As Object

        Friend Function Apply(value As Object) As Boolean
            If [Operator] = ConditionOperator.None Then Return True
            Dim a As String = If(value Is Nothing OrElse IsDBNull(value), String.Empty, value.ToString())
            Dim b As String = If(Parameter Is Nothing, String.Empty, Parameter.ToString())
            Dim x, y As Double
            Dim cmp As Integer = If(Double.TryParse(a, x) AndAlso Double.TryParse(b, y), x.CompareTo(y), String.Compare(a, b, StringComparison.CurrentCultureIgnoreCase))
            Select Case [Operator]
                Case ConditionOperator.Equals : Return cmp = 0
                Case ConditionOperator.NotEquals : Return cmp <> 0
                Case ConditionOperator.GreaterThan : Return cmp > 0
                Case ConditionOperator.GreaterThanOrEqualTo : Return cmp >= 0
                Case ConditionOperator.LessThan : Return cmp < 0
                Case ConditionOperator.LessThanOrEqualTo : Return cmp <= 0
                Case ConditionOperator.Contains : Return a.IndexOf(b, StringComparison.CurrentCultureIgnoreCase) >= 0
            End Select
            Return True
        End Function
    End Class

    Public Class ConditionFilter
        Implements IC1ColumnFilter

        Public ReadOnly Property Condition1 As New FilterCondition
        ''' <summary>How a second condition would join the first; the callers set none.</summary>
        Public Property AndConditions As Boolean

        Public Function Apply(value As Object) As Boolean Implements IC1ColumnFilter.Apply
            Return Condition1.Apply(value)
        End Function
    End Class

    ''' <summary>A filter by a list of values; the callers create one and set nothing on it.</summary>
    Public Class ValueFilter
    End Class

End Namespace
