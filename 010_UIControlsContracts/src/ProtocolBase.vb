' Keeps a protocol of messages in three DataTables, one each for header, body and footer, inside a
' private DataSet, and returns rows wrapped as MessageBase objects. Add writes five fixed columns
' per row and widens the region's table with an nrN/msgN column pair for every ProtocolItem beyond
' the pairs already present. Each described column gets a ColumnInfo in one shared dictionary
' keyed "region.column", and changes to any ColumnInfo are raised again as ColumnPropertyChanged.
' Ids come from one counter for all regions, and XML export walks the regions in header, body,
' footer order.
Imports System.Xml
Imports System.Text
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' One message entry of a protocol row: Add puts MsgNo in an nr column and Msg in the matching msg
''' column; the constructor leaves Caption and Width unset.
''' </summary>
Public Class ProtocolItem
    Property MsgNo As Nullable(Of Integer)
    Property Msg As String
    Property Caption As String
    Property Width As Nullable(Of Integer)

    Public Sub New(msgno As Nullable(Of Integer), msg As String, ParamArray params() As Object)

        ' Either branch leaves MsgNo equal to msgno, so a missing number stays empty.
        If msgno.HasValue Then
            Me.MsgNo = msgno.Value
        Else
            Dim nullInteger As Nullable(Of Integer)
            Me.MsgNo = nullInteger
        End If

        ' params is Nothing only when a caller passes Nothing explicitly; with no extra arguments
        ' it is an empty array, so msg still goes through String.Format and braces in it are read
        ' as format items, e.g. "{{0}}" becomes "{0}".
        If Not params Is Nothing Then
            Me.Msg = String.Format(msg, params)
        Else
            Me.Msg = msg
        End If
    End Sub
End Class

''' <summary>
''' interface to display event protocols in Windows Forms
''' </summary>
<Serializable()>
Public MustInherit Class ProtocolBase : Implements IProtocol

    ''' <summary>
    ''' Raised with the ColumnInfo and the property name whenever a registered column's properties
    ''' change, via ColExtensionPropertyChanged.
    ''' </summary>
    Public Event ColumnPropertyChanged As IProtocol.ColumnPropertyChangedEventHandler Implements IProtocol.ColumnPropertyChanged
    ''' <summary>
    ''' Raised only by the full Clear, after all three tables are emptied; Clear(region) does not
    ''' raise it.
    ''' </summary>
    Public Event AfterProtocolClear As IProtocol.AfterProtocolClearEventHandler Implements IProtocol.AfterProtocolClear

    ''' <summary>
    ''' Stays Date.MinValue until the parameterless constructor sets it to the creation time.
    ''' </summary>
    Protected Created As Date = Nothing
    ''' <summary>
    ''' Delegates supplied through the constructors; Caption calls GetHeader and GetFooter with this
    ''' protocol, and each of them may be Nothing.
    ''' </summary>
    Protected GetMessageText As IProtocol.GetMessageText = Nothing
    Protected GetHeader As IProtocol.GetCaption = Nothing
    Protected GetFooter As IProtocol.GetCaption = Nothing
#Region " private fields "
    ''' <summary>
    ''' Shortcuts to the three region tables inside _Data, set once by CreateDataTables.
    ''' </summary>
    Protected dtHeader As DataTable = Nothing
    Protected dtBody As DataTable = Nothing
    Protected dtFooter As DataTable = Nothing

    ''' <summary>
    ''' Last id handed out by Add; one counter for all regions that Clear never resets, so ids stay
    ''' unique within this instance.
    ''' </summary>
    Private _MaxId As Integer = 0
    ''' <summary>
    ''' Holds the tables "header", "body" and "footer" in that order, which the full Clear relies on
    ''' when it clears tables 0 to 2.
    ''' </summary>
    Private _Data As New DataSet
    ''' <summary>
    ''' One ColumnInfo per described column, keyed by lower-case "region.columnname", e.g.
    ''' "body.msg0"; the Visible column has no entry.
    ''' </summary>
    Private _ColumnExtensions As IDictionary(Of String, ColumnInfo) = Nothing
    Private _Id As Guid = Guid.Empty
    Private _Name As String = String.Empty
    Private _filterDefinitions As String = String.Empty
#End Region

    ''' <summary>
    ''' The dictionary must exist before CreateDataTables runs, because building each table
    ''' registers column extensions in it.
    ''' </summary>
    Public Sub New()
        _Id = Guid.NewGuid
        _ColumnExtensions = New Dictionary(Of String, ColumnInfo)
        CreateDataTables()
        Created = Now
    End Sub

    ''' <summary>
    ''' Chains to New() first, so the id, tables and creation time exist before the name and
    ''' delegates are stored.
    ''' </summary>
    Public Sub New(name As String, getMessageText As IProtocol.GetMessageText, getHeader As IProtocol.GetCaption, getFooter As IProtocol.GetCaption)
        Me.New()
        Me._Name = name
        MyClass.GetMessageText = getMessageText
        MyClass.GetHeader = getHeader
        MyClass.GetFooter = getFooter
    End Sub

    ''' <summary>
    ''' Passes no header or footer delegate, so Caption returns empty strings for both regions.
    ''' </summary>
    Public Sub New(name As String, getMessageText As IProtocol.GetMessageText)
        Me.New(name, getMessageText, Nothing, Nothing)
    End Sub

    Private Sub SetCaption(col As DataColumn, ByVal caption As String)
        If Not String.IsNullOrEmpty(caption) Then
            col.Caption = caption
        End If
    End Sub
    ''' <summary>
    ''' Adds the nr/msg column pair for item index pos where a column is missing and registers a
    ''' ColumnInfo for each new column: the number column hidden, the text column visible, both with
    ''' the given caption. Each registration follows its Columns.Add directly, because
    ''' AddColumnExtension describes the table's last column.
    ''' </summary>
    Private Sub CreateExtensionFields(ByVal tab As DataTable, ByVal pos As Integer, caption As String)
        Try
            With tab
                Dim column As DataColumn = .Columns("nr" & pos.ToString)
                If column Is Nothing Then
                    .Columns.Add(New DataColumn("nr" & pos.ToString, GetType(Integer)))
                    Dim nrColumn As DataColumn = tab.Columns(tab.Columns.Count - 1)
                    nrColumn.AllowDBNull = True
                    ' Builds the same key AddColumnExtension uses, since table names are the
                    ' lower-case region names.
                    Dim name As String = (tab.TableName & "." & tab.Columns(tab.Columns.Count - 1).ColumnName).ToLower
                    If Not _ColumnExtensions.ContainsKey(name) Then
                        AddColumnExtension(tab, pos, False, caption, Nothing, Nothing)
                    End If
                End If
                column = .Columns("msg" & pos.ToString)
                If column Is Nothing Then
                    .Columns.Add(New DataColumn("msg" & pos.ToString, GetType(String)))
                    Dim name As String = (tab.TableName & "." & tab.Columns(tab.Columns.Count - 1).ColumnName).ToLower
                    If Not _ColumnExtensions.ContainsKey(name) Then
                        AddColumnExtension(tab, pos, True, caption, Nothing, Nothing)
                    End If
                End If
            End With
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Registers a ColumnInfo for the table's last column, so it must be called straight after that
    ''' column is added; a key already present makes Dictionary.Add throw. The handler lets the
    ''' protocol raise the column's property changes as its own event.
    ''' </summary>
    Private Sub AddColumnExtension(region As IProtocol.MsgRegion, tab As DataTable, pos As Integer, visible As Boolean, caption As String, width As Nullable(Of Integer), textAlign As Nullable(Of IProtocol.TextAlign))
        Try
            Dim key As String = (region.ToString & "." & tab.Columns(tab.Columns.Count - 1).ColumnName).ToLower
            Dim item As ColumnInfo = New ColumnInfo(Me, pos, tab.Columns(tab.Columns.Count - 1).ColumnName) With {.Visible = visible, .Caption = caption, .Width = width, .TextAlign = textAlign}
            _ColumnExtensions.Add(key, item)
            AddHandler item.PropertyChanged, AddressOf ColExtensionPropertyChanged
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Works out the region from the table name and hands over to the other overload; a name that
    ''' matches none of the three regions leaves region at its default value.
    ''' </summary>
    Private Sub AddColumnExtension(tab As DataTable, pos As Integer, visible As Boolean, caption As String, width As Nullable(Of Integer), textAlign As Nullable(Of IProtocol.TextAlign))
        Try
            Dim region As IProtocol.MsgRegion
            Dim tableName As String = tab.TableName.ToLower
            Select Case tableName
                Case IProtocol.MsgRegion.Header.ToString.ToLower : region = IProtocol.MsgRegion.Header
                Case IProtocol.MsgRegion.Body.ToString.ToLower : region = IProtocol.MsgRegion.Body
                Case IProtocol.MsgRegion.Footer.ToString.ToLower : region = IProtocol.MsgRegion.Footer
            End Select
            AddColumnExtension(region, tab, pos, visible, caption, width, textAlign)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates the region's table in _Data with the five fixed columns id, ProtocolId, Source,
    ''' Level and Visible, the first five values Add fills; the first four get ColumnInfo positions
    ''' 0 to 3, and Visible gets none.
    ''' </summary>
    Private Function CreateDataTable(region As IProtocol.MsgRegion) As DataTable
        Try
            Dim resultTable As DataTable = _Data.Tables.Add(region.ToString.ToLower)
            With resultTable
                .Columns.Add(New DataColumn("id", GetType(Integer)))
                ' The id column is hidden and right-aligned; ProtocolId below is hidden as well.
                AddColumnExtension(region, resultTable, 0, False, Nothing, Nothing, IProtocol.TextAlign.RightCenter)

                .Columns.Add(New DataColumn("ProtocolId", GetType(Guid)))
                AddColumnExtension(region, resultTable, 1, False, Nothing, Nothing, Nothing)

                .Columns.Add(New DataColumn("Source", GetType(String)))
                AddColumnExtension(region, resultTable, 2, True, Nothing, Nothing, Nothing)

                .Columns.Add(New DataColumn("Level", GetType(String)))
                ' Level is shown with an empty caption, a fixed width of 24 and centered text.
                AddColumnExtension(region, resultTable, 3, True, String.Empty, 24, IProtocol.TextAlign.CenterCenter)

                .Columns.Add(New DataColumn("Visible", GetType(Boolean)))
            End With
            Return resultTable
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' This order gives the tables the indexes 0, 1 and 2 that the full Clear uses.
    ''' </summary>
    Private Sub CreateDataTables()
        Try
            dtHeader = CreateDataTable(IProtocol.MsgRegion.Header)
            dtBody = CreateDataTable(IProtocol.MsgRegion.Body)
            dtFooter = CreateDataTable(IProtocol.MsgRegion.Footer)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Only ColumnInfo objects are hooked to this handler, so the cast holds for every sender it
    ''' receives.
    ''' </summary>
    Private Sub ColExtensionPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            RaiseEvent ColumnPropertyChanged(DirectCast(sender, ColumnInfo), e.PropertyName)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing for any value other than the three regions.
    ''' </summary>
    Private Function GetDataTable(region As IProtocol.MsgRegion) As DataTable
        Select Case region
            Case IProtocol.MsgRegion.Header
                Return dtHeader
            Case IProtocol.MsgRegion.Body
                Return dtBody
            Case IProtocol.MsgRegion.Footer
                Return dtFooter
            Case Else
                Return Nothing
        End Select
    End Function

    Public ReadOnly Property Id As Guid Implements IProtocol.Id
        Get
            Return _Id
        End Get
    End Property
    Public ReadOnly Property Name As String Implements IProtocol.Name
        Get
            Return Me._Name
        End Get
    End Property
    Public Property FilterDefinitions As String Implements IProtocol.FilterDefinitions
        Get
            Return Me._filterDefinitions
        End Get
        Set(ByVal value As String)
            Me._filterDefinitions = value
        End Set
    End Property
    Public Function Add(region As IProtocol.MsgRegion, source As String, level As IMessage.MessageLevel, visible As Boolean, caption As String, ParamArray items() As ProtocolItem) As IMessage Implements IProtocol.Add
        Try
            Return AddItem(region, source, level, visible, caption, items)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reserves the next id, makes sure the region table has a column pair for every item, fills
    ''' the five fixed values and the item pairs, adds the row and returns it wrapped in a
    ''' MessageBase.
    ''' </summary>
    Private Function AddItem(region As IProtocol.MsgRegion, source As String, level As IMessage.MessageLevel, visible As Boolean, caption As String, items As ProtocolItem()) As IMessage
        Try
            Dim stp As New System.Diagnostics.Stopwatch()
            Dim result As IMessage

            ' The id is used up even if a later step throws.
            _MaxId = _MaxId + 1

            Dim table As DataTable = GetDataTable(region)
            Select Case region
                Case IProtocol.MsgRegion.Header : table = dtHeader
                Case IProtocol.MsgRegion.Body : table = dtBody
                Case IProtocol.MsgRegion.Footer : table = dtFooter
            End Select

            ' Number of columns before the first nr/msg pair; it must match the columns
            ' CreateDataTable adds.
            Const fixedColumnCount As Integer = 5

            ' Pairs already present, e.g. 9 columns give (9 - 5) \ 2 = 2, so three items create
            ' only pair 2 (nr2, msg2); with no more items than pairs the loop does nothing.
            Dim itemsCnt As Integer = (table.Columns.Count - fixedColumnCount) \ 2

            For i = itemsCnt To items.Length - 1
                ' caption belongs to the current Add call and reaches only columns created now.
                CreateExtensionFields(table, i, caption)
            Next

            ' Sized to the current column count, so slots of pairs for which this row has no item
            ' stay Nothing.
            Dim values(table.Columns.Count - 1) As Object

            values(0) = _MaxId
            values(1) = Me._Id
            values(2) = source
            ' Level is stored by name, which the level overload of Count compares against.
            values(3) = level.ToString
            values(4) = visible

            ' Item i goes to column 5 + 2i for its number and 6 + 2i for its text, e.g. item 1 to
            ' columns 7 and 8.
            For i = 0 To items.Length - 1
                values(fixedColumnCount + i * 2) = items(i).MsgNo
                values(fixedColumnCount + 1 + i * 2) = items(i).Msg
            Next

            Dim dataRow As DataRow = table.Rows.Add(values)
            ' The message gets the same _ColumnExtensions dictionary the protocol uses.
            result = New MessageBase(dataRow, _ColumnExtensions)

            Return result
        Catch
            Throw
        End Try
    End Function

    Public Function Items(region As IProtocol.MsgRegion) As IList(Of Object) Implements IProtocol.Items
        Try
            Return ItemList(region)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns one list per row, each holding a ColumnCell of name, caption and value for every
    ''' column, fixed and extension, in column order; a DataColumn's caption defaults to its name.
    ''' </summary>
    Private Function ItemList(region As IProtocol.MsgRegion) As IList(Of Object)
        Try
            Dim table As DataTable = GetDataTable(region)
            Dim items As New List(Of Object)
            For row As Integer = 0 To table.Rows.Count - 1
                Dim subList As New List(Of Object)
                For col As Integer = 0 To table.Columns.Count - 1
                    Dim header As String = table.Columns(col).ColumnName
                    Dim caption As String = table.Columns(col).Caption
                    Dim colValue As Object = table.Rows(row)(col)
                    Dim mapping As ColumnCell(Of String, String, Object) = New ColumnCell(Of String, String, Object)(header, caption, colValue)
                    subList.Add(mapping)
                Next
                items.Add(subList)
            Next
            Return items
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Hands out the region's DataTable itself, so callers see and can change the rows this
    ''' protocol holds.
    ''' </summary>
    Public Function Data(region As IProtocol.MsgRegion) As DataTable Implements IProtocol.Data
        Try
            Return RegionData(region)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks the table up by lower-case region name; a name that matches no table gives Nothing
    ''' from the DataSet.
    ''' </summary>
    Private Function RegionData(region As IProtocol.MsgRegion) As DataTable
        Try
            Return _Data.Tables(region.ToString.ToLower)
        Catch
            Throw
        End Try
    End Function
    Public Function Item(region As IProtocol.MsgRegion, index As Integer) As IMessage Implements IProtocol.Item
        Try
            Return Item1(region, index)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' index is a row position in the region's table, not a message id; outside 0 to Count - 1 the
    ''' result is Nothing.
    ''' </summary>
    Private Function Item1(region As IProtocol.MsgRegion, index As Integer) As IMessage
        Try
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)
            If index >= 0 And index < table.Rows.Count Then
                Return New MessageBase(table.Rows(index), _ColumnExtensions)
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function ItemById(region As IProtocol.MsgRegion, Id As Integer) As IMessage Implements IProtocol.ItemById
        Try
            Return ItemById1(region, Id)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Searches only the given region's table and returns the first row with that id, or Nothing;
    ''' ids do not repeat across regions because Add uses one counter.
    ''' </summary>
    Private Function ItemById1(region As IProtocol.MsgRegion, Id As Integer) As IMessage
        ' precondition: valid protocol name
        Try
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)

            Dim row As DataRow = (From dataRow In table Where CInt(dataRow("id")) = Id Select dataRow).FirstOrDefault

            If Not row Is Nothing Then
                Return New MessageBase(row, _ColumnExtensions)
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function
    Public Function Remove(Id As Integer) As IMessage Implements IProtocol.Remove
        Try
            Return Remove1(Id)
        Catch
            Throw
        End Try
    End Function
    Private Function Remove1(Id As Integer) As IMessage
        Try
            Throw New NotImplementedException("Diese Operation kann nicht durchgeführt werden.")
        Catch
            Throw
        End Try
    End Function
    Public Sub Clear() Implements IProtocol.Clear
        Try
            Clear1()
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Tables 0, 1 and 2 are header, body and footer, in the order CreateDataTables added them;
    ''' only rows go, while columns, column extensions and the id counter stay.
    ''' </summary>
    Private Sub Clear1()
        Try
            _Data.Tables(0).Clear()
            _Data.Tables(1).Clear()
            _Data.Tables(2).Clear()
            RaiseEvent AfterProtocolClear(Me)
        Catch
            Throw
        End Try
    End Sub
    Public Sub Clear(region As IProtocol.MsgRegion) Implements IProtocol.Clear
        Try
            Clear1(region)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Empties one region without raising AfterProtocolClear.
    ''' </summary>
    Private Sub Clear1(region As IProtocol.MsgRegion)
        Try
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)
            table.Clear()
        Catch
            Throw
        End Try
    End Sub
    Public Function Fields(region As IProtocol.MsgRegion) As String Implements IProtocol.Fields
        Try
            Return Fields1(region)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Joins the region's column names with commas, leaving out names that start with "column"; a
    ''' fresh table gives "id,ProtocolId,Source,Level,Visible". Column 0 is always id, so the first
    ''' name, written without a comma, is never left out.
    ''' </summary>
    Private Function Fields1(region As IProtocol.MsgRegion) As String
        Try
            Dim sb As New StringBuilder
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)
            For col As Integer = 0 To table.Columns.Count - 1
                Dim columnName As String = table.Columns(col).ColumnName
                If Left(columnName, 6) <> "column" Then
                    If col = 0 Then
                        sb.Append(columnName)
                    Else
                        sb.Append("," & columnName)
                    End If
                End If
            Next col
            Return sb.ToString
        Catch
            Throw
        End Try
    End Function
    Public Overridable Function ToXml() As String Implements IProtocol.ToXml
        Try
            Return ToXml1()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds a protocol element with id, name and type attributes, then header, body and footer
    ''' elements holding each message's XML in row order. ImportNode makes a deep copy of each
    ''' message element that belongs to this document, so it can be appended.
    ''' </summary>
    Private Function ToXml1() As String
        Try
            Dim document As New XmlDocument
            Dim elProtocol As XmlElement = document.CreateElement("protocol")
            ' GetType returns the runtime class, so the type attribute names the concrete derived
            ' protocol class.
            Dim type As Type = Me.GetType
            elProtocol.SetAttribute("id", Me.Id.ToString)
            elProtocol.SetAttribute("name", Me.Name)
            elProtocol.SetAttribute("type", type.Name)
            Dim elHeader As XmlElement = document.CreateElement("header")
            Dim idx As Integer
            For idx = 0 To Me.Count(IProtocol.MsgRegion.Header) - 1
                Dim item As IMessage = Me.Item(IProtocol.MsgRegion.Header, idx)
                elHeader.AppendChild(document.ImportNode(item.ToXml, True))
            Next
            elProtocol.AppendChild(elHeader)
            Dim elBody As XmlElement = document.CreateElement("body")
            For idx = 0 To Me.Count(IProtocol.MsgRegion.Body) - 1
                Dim item As IMessage = Me.Item(IProtocol.MsgRegion.Body, idx)
                elBody.AppendChild(document.ImportNode(item.ToXml, True))
            Next
            elProtocol.AppendChild(elBody)
            Dim elFooter As XmlElement = document.CreateElement("footer")
            For idx = 0 To Me.Count(IProtocol.MsgRegion.Footer) - 1
                Dim item As IMessage = Me.Item(IProtocol.MsgRegion.Footer, idx)
                elFooter.AppendChild(document.ImportNode(item.ToXml, True))
            Next
            elProtocol.AppendChild(elFooter)
            document.AppendChild(elProtocol)
            Return document.OuterXml
        Catch
            Throw
        End Try
    End Function
    Public Sub WriteToXml(fileName As String) Implements IProtocol.WriteToXml
        Try
            WriteToXml1(fileName)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Goes through Me.ToXml, so an override of ToXml decides what is saved; the string is parsed
    ''' back into a document and then written to the file.
    ''' </summary>
    Private Sub WriteToXml1(fileName As String)
        Try
            Dim document As New XmlDocument
            document.LoadXml(Me.ToXml)
            document.Save(fileName)
        Catch
            Throw
        End Try
    End Sub

    Public Function Caption(region As IProtocol.MsgRegion) As String Implements IProtocol.Caption
        Try
            Return Caption1(region)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Header and footer captions come from the constructor delegates, called with this protocol;
    ''' Body, any other region and a missing delegate give an empty string.
    ''' </summary>
    Private Function Caption1(region As IProtocol.MsgRegion) As String
        Try
            Select Case region
                Case IProtocol.MsgRegion.Header
                    If GetHeader IsNot Nothing Then
                        Return GetHeader(Me)
                    Else
                        Return String.Empty
                    End If
                Case IProtocol.MsgRegion.Footer
                    If GetFooter IsNot Nothing Then
                        Return GetFooter(Me)
                    Else
                        Return String.Empty
                    End If
                Case Else
                    Return String.Empty
            End Select
        Catch
            Throw
        End Try
    End Function
    Public Function Count(region As IProtocol.MsgRegion) As Integer Implements IProtocol.Count
        Try
            Return Count1(region)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Total rows in the region, hidden ones included.
    ''' </summary>
    Private Function Count1(region As IProtocol.MsgRegion) As Integer
        Try
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)
            Return table.Rows.Count
        Catch
            Throw
        End Try
    End Function

    Public Function Count(region As IProtocol.MsgRegion, visible As Boolean) As Integer Implements IProtocol.Count
        Try
            Return Count1(region, visible)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Counts rows whose Visible column equals visible; Add sets this value on every row it writes.
    ''' </summary>
    Private Function Count1(region As IProtocol.MsgRegion, visible As Boolean) As Integer
        ' precondition: valid protocol name
        Try
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)
            Return (From dataRow In table Where CBool(dataRow("Visible")) = visible Select dataRow).AsEnumerable.Count
        Catch
            Throw
        End Try
    End Function

    Public Function Count(region As IProtocol.MsgRegion, level As IMessage.MessageLevel) As Integer Implements IProtocol.Count
        Try
            Return Count1(region, level)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Compares the stored level name with level.ToString; each alias has the same value as its
    ''' level and so gives the same string, so an alias counts the same rows as its level.
    ''' </summary>
    Private Function Count1(region As IProtocol.MsgRegion, level As IMessage.MessageLevel) As Integer
        ' precondition: valid protocol name
        Try
            Dim table As DataTable = _Data.Tables(region.ToString.ToLower)
            Return (From dataRow In table Where dataRow.Field(Of String)("Level") = level.ToString Select dataRow).AsEnumerable.Count
        Catch
            Throw
        End Try
    End Function
    Public Function ColProperties(region As IProtocol.MsgRegion, index As Integer) As ColumnInfo Implements IProtocol.ColProperties
        Try
            Return ColProperties1(region, index)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' column extension properties
    ''' </summary>
    Private Function ColProperties1(region As IProtocol.MsgRegion, index As Integer) As ColumnInfo
        ' Turns a column position into its lower-case name and looks that up; an index outside the
        ' columns, or any other failure, throws inside the Try and yields Nothing.
        Try
            Dim name As String = _Data.Tables(region.ToString).Columns(index).ColumnName.ToLower
            Return ColProperties(region, name)
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ColProperties(region As IProtocol.MsgRegion, name As String) As ColumnInfo Implements IProtocol.ColProperties
        Try
            Return ColProperties1(region, name)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The key is "region.name" in lower case, so name matches without regard to case, e.g. Body
    ''' with "MSG0" gives "body.msg0"; the Visible column and unknown names give Nothing.
    ''' </summary>
    Private Function ColProperties1(region As IProtocol.MsgRegion, name As String) As ColumnInfo
        Dim key As String = (region.ToString & "." & name).ToLower
        If _ColumnExtensions.ContainsKey(key) Then
            Return _ColumnExtensions(key)
        Else
            Return Nothing
        End If
    End Function
End Class
