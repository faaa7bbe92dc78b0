' Stand-in for the ComponentOne True DBGrid's columns, styles and event arguments
' (C1.Win.C1TrueDBGrid: C1DataColumn, C1DisplayColumn, Split, Style, ValueItems, ...).
' Called members only.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Enum VisualStyle
        Custom = 0
        System = 1
        Office2007Blue = 2
        Office2007Black = 3
        Office2007Silver = 4
        Office2010Blue = 5
        Office2010Black = 6
        Office2010Silver = 7
    End Enum

    Public Enum AlignHorzEnum
        General = 0
        Near = 1
        Center = 2
        Far = 3
        Justify = 4
    End Enum

    Public Enum PresentationEnum
        Normal = 0
        ComboBox = 1
        SortedComboBox = 2
        CheckBox = 3
        RadioButton = 4
    End Enum

    Public Enum MultiSelectEnum
        None = 0
        [Simple] = 1
        Extended = 2
    End Enum

    Public Enum DataViewEnum
        Normal = 0
        Hierarchical = 1
        GroupBy = 2
    End Enum

    ''' <summary>Colours, font and alignment of cells.</summary>
    Public Class Style
        Public Property Name As String
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Font As Font
        Public Property HorizontalAlignment As AlignHorzEnum
        ''' <summary>A locked cell cannot be edited.</summary>
        Public Property Locked As Boolean
    End Class

    ''' <summary>Named styles; an unknown name adds a style under it.</summary>
    Public Class GridStyleCollection
        Inherits KeyedCollection(Of String, Style)

        Default Public Overloads ReadOnly Property Item(name As String) As Style
            Get
                If Not Contains(name) Then Add(New Style() With {.Name = name})
                Return MyBase.Item(name)
            End Get
        End Property

        Protected Overrides Function GetKeyForItem(item As Style) As String
            Return item.Name
        End Function
    End Class

    ''' <summary>A stored value and the text shown for it.</summary>
    Public Class ValueItem
        Public Sub New()
        End Sub

        Public Sub New(value As Object, displayValue As Object)
            Me.Value = value
            Me.DisplayValue = displayValue
        End Sub

        Public Property Value As Object
        Public Property DisplayValue As Object
    End Class

    Public Class ValueItemCollection
        Inherits Collection(Of ValueItem)
    End Class

    ''' <summary>A column's value items; with Translate the grid shows each value's display text.</summary>
    Public Class ValueItems
        Public Property Values As New ValueItemCollection
        Public Property Translate As Boolean
        Public Property Presentation As PresentationEnum

        Friend Function TranslateValue(value As Object) As Object
            If Not Translate Then Return value
            For Each vi In Values
                If Object.Equals(vi.Value, value) OrElse (vi.Value IsNot Nothing AndAlso value IsNot Nothing AndAlso vi.Value.ToString() = value.ToString()) Then Return vi.DisplayValue
            Next
            Return value
        End Function
    End Class

    ''' <summary>A data column: bound to a field of the data source, or unbound (values from UnboundColumnFetch).</summary>
    Public Class C1DataColumn
        Private m_Caption As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub New(caption As String, dataType As Type)
            m_Caption = caption
            Me.DataType = dataType
        End Sub

        Public Property DataField As String = String.Empty
        Public Property DataType As Type = GetType(String)
        Public Property NumberFormat As String
        Public Property ValueItems As New ValueItems
        Public Property Tag As Object
        Friend Property Grid As C1TrueDBGrid

        Public Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(value As String)
                m_Caption = value
                If Grid IsNot Nothing Then Grid.LayoutChanged()
            End Set
        End Property

        ''' <summary>The value in the grid's current row.</summary>
        Public Property Value As Object
            Get
                Return CellValue(Grid.Row)
            End Get
            Set(value As Object)
                Grid.SetCellValue(Grid.Row, Grid.Columns.IndexOf(Me), value)
            End Set
        End Property

        Public Function CellValue(row As Integer) As Object
            Return Grid.GetCellValue(row, Grid.Columns.IndexOf(Me))
        End Function

        ''' <summary>The text shown in a row: the value, translated by the value items.</summary>
        Public Function CellText(row As Integer) As String
            Dim v = ValueItems.TranslateValue(CellValue(row))
            If v Is Nothing OrElse v Is DBNull.Value Then Return String.Empty
            If Not String.IsNullOrEmpty(NumberFormat) AndAlso TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(NumberFormat, Nothing)
            Return v.ToString()
        End Function

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    Public Class C1DataColumnCollection
        Inherits CollectionBase

        Private ReadOnly m_Grid As C1TrueDBGrid

        Friend Sub New(grid As C1TrueDBGrid)
            m_Grid = grid
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As C1DataColumn
            Get
                Return CType(List(index), C1DataColumn)
            End Get
        End Property

        ''' <summary>Finds a column by caption, then by data field; throws when there is none.</summary>
        Default Public ReadOnly Property Item(name As String) As C1DataColumn
            Get
                For Each c As C1DataColumn In List
                    If c.Caption = name Then Return c
                Next
                For Each c As C1DataColumn In List
                    If c.DataField = name Then Return c
                Next
                Throw New ArgumentException(name)
            End Get
        End Property

        Public Function Add(column As C1DataColumn) As Integer
            Return List.Add(column)
        End Function

        Public Sub Insert(index As Integer, column As C1DataColumn)
            List.Insert(index, column)
        End Sub

        Public Function IndexOf(column As C1DataColumn) As Integer
            Return List.IndexOf(column)
        End Function

        Protected Overrides Sub OnInsertComplete(index As Integer, value As Object)
            Dim c = CType(value, C1DataColumn)
            c.Grid = m_Grid
            m_Grid.Splits(0).DisplayColumns.AddFor(c)
            m_Grid.LayoutChanged()
        End Sub

        Protected Overrides Sub OnRemoveComplete(index As Integer, value As Object)
            m_Grid.Splits(0).DisplayColumns.RemoveFor(CType(value, C1DataColumn))
            m_Grid.LayoutChanged()
        End Sub

        Protected Overrides Sub OnClearComplete()
            m_Grid.Splits(0).DisplayColumns.Clear()
            m_Grid.LayoutChanged()
        End Sub
    End Class

    ''' <summary>How a data column is shown in a split: visibility, width and styles.</summary>
    Public Class C1DisplayColumn
        Private m_Visible As Boolean = True
        Private m_Width As Integer = 100

        Friend Sub New(column As C1DataColumn)
            DataColumn = column
        End Sub

        Public ReadOnly Property DataColumn As C1DataColumn
        Public Property MinWidth As Integer
        Public Property AllowSizing As Boolean = True
        Public Property AllowFocus As Boolean = True
        Public Property Locked As Boolean
        Public Property FetchStyle As Boolean
        Public Property Style As New Style
        Public Property HeadingStyle As New Style
        Public Property EditorStyle As New Style

        Public ReadOnly Property Name As String
            Get
                Return DataColumn.Caption
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If DataColumn.Grid IsNot Nothing Then DataColumn.Grid.LayoutChanged()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_Width
            End Get
            Set(value As Integer)
                m_Width = Math.Max(value, MinWidth)
                If DataColumn.Grid IsNot Nothing Then DataColumn.Grid.LayoutChanged()
            End Set
        End Property

        ''' <summary>Sizes the column to its widest text.</summary>
        Public Sub AutoSize()
            Dim g = DataColumn.Grid
            If g Is Nothing Then Return
            Dim w = TextRenderer.MeasureText(Name, g.Font).Width
            For r = 0 To g.RowCount - 1
                w = Math.Max(w, TextRenderer.MeasureText(DataColumn.CellText(r), g.Font).Width)
            Next
            Width = w + 8
        End Sub
    End Class

    ''' <summary>The display columns of a split, in display order; by index, caption or data column.</summary>
    Public Class C1DisplayColumnCollection
        Inherits Collection(Of C1DisplayColumn)

        Default Public Overloads ReadOnly Property Item(name As String) As C1DisplayColumn
            Get
                For Each c In Me
                    If c.Name = name Then Return c
                Next
                For Each c In Me
                    If c.DataColumn.DataField = name Then Return c
                Next
                Throw New ArgumentException(name)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(column As C1DataColumn) As C1DisplayColumn
            Get
                For Each c In Me
                    If c.DataColumn Is column Then Return c
                Next
                Return Nothing
            End Get
        End Property

        Friend Sub AddFor(column As C1DataColumn)
            Add(New C1DisplayColumn(column))
        End Sub

        Friend Sub RemoveFor(column As C1DataColumn)
            Dim c = Item(column)
            If c IsNot Nothing Then Remove(c)
        End Sub
    End Class

    ''' <summary>A split (a pane of the grid); the grid has one.</summary>
    Public Class GridSplit
        Public ReadOnly Property DisplayColumns As New C1DisplayColumnCollection
    End Class

    Public Class SplitCollection
        Inherits Collection(Of GridSplit)
    End Class

    Public Class PrintInfo
        Public Property PageSettings As Printing.PageSettings
    End Class

    Public Class PreviewInfo
        Public Property Location As Point
        Public Property Size As Size
        Public Property ZoomFactor As Double = 75
    End Class

    Public Class ColEventArgs
        Inherits EventArgs

        Public Sub New(colIndex As Integer, column As C1DisplayColumn)
            Me.ColIndex = colIndex
            Me.Column = column
        End Sub

        Public ReadOnly Property ColIndex As Integer
        Public ReadOnly Property Column As C1DisplayColumn
    End Class

    Public Class BeforeColEditEventArgs
        Inherits ColEventArgs

        Public Sub New(colIndex As Integer, column As C1DisplayColumn)
            MyBase.New(colIndex, column)
        End Sub

        Public Property Cancel As Boolean
    End Class

    Public Class CancelEventArgs
        Inherits Global.System.ComponentModel.CancelEventArgs
    End Class

    Public Class BandEventArgs
        Inherits Global.System.ComponentModel.CancelEventArgs
    End Class

    Public Class FetchCellStyleEventArgs
        Inherits EventArgs

        Public Sub New(row As Integer, col As Integer, column As C1DisplayColumn, cellStyle As Style)
            Me.Row = row
            Me.Col = col
            Me.Column = column
            Me.CellStyle = cellStyle
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Column As C1DisplayColumn
        Public ReadOnly Property CellStyle As Style
    End Class

    ''' <summary>Arguments of an unbound column's fetch (set Value) and update (read Value).</summary>
    Public Class UnboundColumnFetchEventArgs
        Inherits EventArgs

        Public Sub New(row As Integer, col As Integer, column As C1DataColumn, value As Object)
            Me.Row = row
            Me.Col = col
            Me.Column = column
            Me.Value = value
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Column As C1DataColumn
        Public Property Value As Object
    End Class

End Namespace
