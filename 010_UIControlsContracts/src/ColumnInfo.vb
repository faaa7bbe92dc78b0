Imports System.ComponentModel

''' <summary>
''' Display settings of one protocol column; each change is reported through PropertyChanged with the
''' property's name.
''' </summary>
<Serializable()>
Public Class ColumnInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Visible As Boolean
    Private _Caption As String
    Private _Width As Integer?
    Private _TextAlign As IProtocol.TextAlign?
    Private _Key As String

    Public Sub New(protocol As ProtocolBase, pos As Integer, columnName As String)
        Me.Protocol = protocol
        Me.Pos = pos
        Me.Name = columnName
    End Sub

    Public ReadOnly Property Protocol As ProtocolBase
    Public ReadOnly Property Pos As Integer
    Public ReadOnly Property Name As String

    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            _Visible = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Visible)))
        End Set
    End Property

    Public Property Caption As String
        Get
            Return _Caption
        End Get
        Set(value As String)
            _Caption = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Caption)))
        End Set
    End Property

    Public Property Width As Integer?
        Get
            Return _Width
        End Get
        Set(value As Integer?)
            _Width = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Width)))
        End Set
    End Property

    Public Property TextAlign As IProtocol.TextAlign?
        Get
            Return _TextAlign
        End Get
        Set(value As IProtocol.TextAlign?)
            _TextAlign = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(TextAlign)))
        End Set
    End Property

    ''' <summary>
    ''' Navigation key of the column on the receiving side.
    ''' </summary>
    Public Property Key As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Key)))
        End Set
    End Property
End Class

''' <summary>
''' One cell of a protocol row: the column's name and caption and the cell's value.
''' </summary>
Public Class ColumnCell(Of TName, TCaption, TValue)
    Public Sub New(name As TName, caption As TCaption, value As TValue)
        Me.Name = name
        Me.Caption = caption
        Me.Value = value
    End Sub

    Public ReadOnly Property Name As TName
    Public ReadOnly Property Caption As TCaption
    Public ReadOnly Property Value As TValue
End Class
