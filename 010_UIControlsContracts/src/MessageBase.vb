' Wraps one DataRow as a message, with typed properties over its columns, and turns it into an XML
' element for a receiving side. Column metadata (caption, visibility and navigation key) is looked
' up in the extensions dictionary by "table.column" in lower case. Items is built on first use
' from paired "nrN"/"msgN" columns and then cached. ToXml reads the properties and Items and needs
' a metadata entry for id, Source, Level and every item column. Property setters write straight
' into the row.
Imports System.Xml

Imports UIControls.Contracts.DataExtensions

<Serializable()>
Public Class MessageBase
    Implements IMessage

#Region "Переменные"

    ''' <summary>
    ''' The row holds all of the message's state, so a setter's change shows at once to anyone else
    ''' reading the same row.
    ''' </summary>
    Private _Row As DataRow = Nothing
    ''' <summary>
    ''' Filled on the first Items call and never refreshed, so later edits to the nrN/msgN cells are
    ''' not seen.
    ''' </summary>
    Private _Items() As ProtocolItem = Nothing
    ''' <summary>
    ''' Lookups lowercase the whole key, so entries must be findable under keys such as
    ''' "table.msg0".
    ''' </summary>
    Private _Extensions As IDictionary(Of String, ColumnInfo) = Nothing

#End Region

#Region "Конструктор"
    ''' <param name="row">Дата-строка сообщения</param>
    ''' <param name="extensions">Расширенные описания полей таблиц для реализации навигации на приемной стороне</param>
    Sub New(row As DataRow, extensions As IDictionary(Of String, ColumnInfo))
        _Row = row
        _Extensions = extensions
    End Sub
#End Region

#Region "IMessage - Интерфейс сообщения"

#Region "Публичные свойства"

    Public ReadOnly Property Id As Integer Implements IMessage.Id
        Get
            ' Converts the Object cell implicitly, so a DBNull id makes the conversion throw.
            Return _Row.Item("id")
        End Get
    End Property

    Public ReadOnly Property ProtocolId As Guid Implements IMessage.ProtocolId
        Get
            Return _Row.Item("ProtocolId")
        End Get
    End Property

    Public Property Visible As Boolean Implements IMessage.Visible
        Get
            Return _Row.Item("Visible")
        End Get
        Set(value As Boolean)
            _Row.Item("Visible") = value
        End Set
    End Property

    Public Property Source As String Implements IMessage.Source
        Get
            Return _Row.Item("Source")
        End Get
        Set(value As String)
            _Row.Item("Source") = value
        End Set
    End Property

    Public Property Level As IMessage.MessageLevel Implements IMessage.Level
        Get
            ' The stored text is parsed case-sensitively, so a value that names no member throws.
            ' The setter stores the member name, so values written here read back unchanged.
            Return [Enum].Parse(GetType(IMessage.MessageLevel), _Row.Item("Level"))
        End Get
        Set(value As IMessage.MessageLevel)
            _Row.Item("Level") = value.ToString
        End Set
    End Property

#End Region

#End Region

#Region "Вспомогательные методы"

    Private Sub SetCaption(e As XmlElement, id As String)
        Dim c = _Row.Table.Columns.Item(id)
        ' The caption attribute is added only when the column exists and its caption differs from
        ' its name.
        If c IsNot Nothing AndAlso c.Caption <> id Then
            e.SetAttribute("column-caption", c.Caption)
        End If
    End Sub

    ''' <summary>
    ''' Nothing gives an empty string, so the XML text node is empty instead of missing.
    ''' </summary>
    Private Function ToText(value As Integer?) As String
        If value.HasValue AndAlso value.HasValue Then
            Return value.Value.ToString()
        End If
        Return String.Empty
    End Function

    Private Function GetColunmInfo(tableName As String, ColumnName As String) As ColumnInfo
        Try
            ' A missing key raises KeyNotFoundException, which the catch passes on unchanged.
            Return _Extensions((tableName + "." + ColumnName).ToLower())
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Процедуры и функции"

    ''' <summary>
    ''' Формирование XML-элемента, который представляет данное сообщение
    ''' </summary>
    Public Overridable Function ToXml() As Xml.XmlElement Implements IMessage.ToXml
        Dim doc As XmlDocument, tname As String, x, xmsg, xitems As XmlElement, xitem As XmlElement, key As XmlElement, txt As XmlElement
        Try
            doc = New XmlDocument
            x = doc.CreateElement("элемент")
            ' Lowercased here, though GetColunmInfo lowercases the joined key again anyway.
            tname = _Row.Table.TableName.ToLower
            x.SetAttribute("видно", Visible.ToString)

            key = doc.CreateElement("рзопертур_расч_id")
            ' Every field needs a metadata entry; one missing lookup aborts the whole ToXml call.
            key.SetAttribute("column-caption", GetColunmInfo(tname, "id").Caption)
            key.SetAttribute("видно", GetColunmInfo(tname, "id").Visible.ToString)
            key.AppendChild(doc.CreateTextNode(Id.ToString))
            x.AppendChild(key)

            txt = doc.CreateElement("источник")
            txt.SetAttribute("column-caption", GetColunmInfo(tname, "Source").Caption)
            txt.SetAttribute("видно", GetColunmInfo(tname, "Source").Visible.ToString)
            txt.AppendChild(doc.CreateTextNode(Source))
            x.AppendChild(txt)

            txt = doc.CreateElement("степень")
            txt.SetAttribute("column-caption", GetColunmInfo(tname, "Level").Caption)
            txt.SetAttribute("видно", GetColunmInfo(tname, "Level").Visible.ToString)
            txt.AppendChild(doc.CreateTextNode(Level.ToString))
            x.AppendChild(txt)

            xitems = doc.CreateElement("элементы")
            ' Items is called on each pass, but after the first call it only returns the cached
            ' array.
            For i As Integer = 0 To Items.Count - 1
                xitem = doc.CreateElement("элемент")
                xmsg = doc.CreateElement("рзопертур_расч_id")
                xmsg.AppendChild(doc.CreateTextNode(ToText(Items(i).MsgNo)))
                ' The caption and visibility of the item number come from the "nrN" column,
                ' even though the element is named "рзопертур_расч_id".
                xmsg.SetAttribute("column-caption", GetColunmInfo(tname, "nr" + i.ToString).Caption)
                xmsg.SetAttribute("видно", GetColunmInfo(tname, "nr" + i.ToString).Visible.ToString)
                xitem.AppendChild(xmsg)
                txt = doc.CreateElement("сообщение")
                txt.AppendChild(doc.CreateTextNode(Items(i).Msg))
                txt.SetAttribute("column-caption", GetColunmInfo(tname, "msg" + i.ToString).Caption)
                txt.SetAttribute("видно", GetColunmInfo(tname, "msg" + i.ToString).Visible.ToString)

                ' The navigation key of each item is taken from its "msgN" column description.
                xitem.SetAttribute("key", GetColunmInfo(tname, "msg" + i.ToString).Key)
                xitem.AppendChild(txt)

                xitems.AppendChild(xitem)
            Next
            x.AppendChild(xitems)

            ' Makes x the root of a new document. Callers putting it into another XmlDocument must
            ' import it first.
            doc.AppendChild(x)

            Return x
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' DBNull becomes Nothing; any other value passes through unchanged.
    ''' </summary>
    Private Function RemoveNull(value) As Object
        If Not IsDBNull(value) Then
            Return value
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Формирование массива элементов сообщения
    ''' </summary>
    Function Items() As ProtocolItem() Implements IMessage.Items
        Dim arr() As ProtocolItem, i As Integer
        Try
            If _Items Is Nothing Then

                ' Five columns are held outside the item pairs. With 11 columns, (11-5)\2-1 = 2
                ' gives three items, nr0..nr2. With exactly 5 columns the upper bound is -1 and
                ' the array is empty. An odd extra column is dropped by integer division.
                ReDim arr((_Row.Table.Columns.Count - 5) \ 2 - 1)
                For i = 0 To arr.Length - 1
                    ' DBNull becomes Nothing, so ProtocolItem never receives DBNull. A missing
                    ' "nrN" or "msgN" column throws.
                    arr(i) = New ProtocolItem(RemoveNull(_Row.Item("nr" + i.ToString)), RemoveNull(_Row.Item("msg" + i.ToString)), Nothing)
                Next
                _Items = arr
            End If
            ' Callers get the cached array itself, so changes they make to its elements stay in
            ' later results.
            Return _Items
        Catch
            Throw
        End Try
    End Function

#End Region

End Class
