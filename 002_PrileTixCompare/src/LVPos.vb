''' <summary>
''' Holds one position of a compared list as a list node: a sync field value, Art, OZ, a category, a
''' trial flag, a single-line text and a list of per-field entries. It is built either from a bare
''' Id or from an XML element whose Id attribute is parsed with CInt, with the parent Id passed in.
''' Clone creates a new LVPos with the same Id and lets CopyTo fill in the rest, so the copy is a
''' separate object from the original.
''' </summary>
Public Class LVPos
    Inherits UIControls.Contracts.ListNodeBase
    Implements Contracts.ILVPos

#Region "Memebrvariables"

    Private _strSyncFieldValue As String = String.Empty
    Private _strArt As String = String.Empty
    Private _strOZ As String = String.Empty
    ''' <summary>
    ''' Starts as Nothing, not as an empty list, so code reading PosFieldList must assign a list
    ''' before iterating it.
    ''' </summary>
    Private _liPosFieldList As IList(Of Contracts.ILVPosField) = Nothing
    Private _enumPosType As Contracts.ISettings.enPosCategory = Contracts.ISettings.enPosCategory.None
    Private _boolTrial As Boolean = False
    Private _PosText As String = String.Empty
#End Region

#Region "ctors"

    ''' <summary>
    ''' Sets only the Id; ParentId and every field keep their defaults.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
        _Id = Id
    End Sub

    Public Sub New(ByVal Node As System.Xml.XmlNode, ByVal ParentId As Integer)
        Try
            ' The node must be an XmlElement, otherwise CType throws; a non-numeric Id attribute
            ' makes CInt throw, and either exception reaches the caller through the rethrow.
            Dim xmlElem As System.Xml.XmlElement = CType(Node, Xml.XmlElement)
            Me._Id = CInt(xmlElem.GetAttribute(My.Resources.ctlPosSyncFieldList.Id))
            Me._ParentId = ParentId
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "properties"

    Public Property SyncFieldValue() As String Implements Contracts.ILVPos.SyncFieldValue
        Get
            Return Me._strSyncFieldValue
        End Get
        Set(ByVal value As String)
            Me._strSyncFieldValue = value
        End Set
    End Property

    Public Property Art() As String Implements Contracts.ILVPos.Art
        Get
            Return Me._strArt
        End Get
        Set(ByVal value As String)
            Me._strArt = value
        End Set
    End Property

    Public Property OZ() As String Implements Contracts.ILVPos.OZ
        Get
            Return Me._strOZ
        End Get
        Set(ByVal value As String)
            Me._strOZ = value
        End Set
    End Property


    Public Property PosFieldList() As IList(Of Contracts.ILVPosField) Implements Contracts.ILVPos.PosFieldList
        Get
            Return Me._liPosFieldList
        End Get
        Set(ByVal value As System.Collections.Generic.IList(Of Contracts.ILVPosField))
            Me._liPosFieldList = value
        End Set
    End Property


    Public Property PosType() As Contracts.ISettings.enPosCategory Implements Contracts.ILVPos.PosType
        Get
            Return Me._enumPosType
        End Get
        Set(ByVal value As Contracts.ISettings.enPosCategory)
            Me._enumPosType = value
        End Set
    End Property

    Public Property Trial() As Boolean Implements Contracts.ILVPos.Trial
        Get
            Return _boolTrial
        End Get
        Set(ByVal value As Boolean)
            _boolTrial = value
        End Set
    End Property

    Public Property PosText() As String Implements Contracts.ILVPos.PosText
        Get
            Return _PosText
        End Get
        Set(ByVal value As String)
            ' Every LineChar from the resources becomes a space, so PosText stays on one line;
            ' because Replace is called on value itself, assigning Nothing throws instead of
            ' clearing the text.
            _PosText = value.Replace(My.Resources.ctlPosSyncFieldList.LineChar, " ")
        End Set
    End Property

#End Region

#Region "Functions"

    Public Function Clone() As Contracts.ILVPos Implements Contracts.ILVPos.Clone
        Try
            Return iClone()
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Helper Functions"

    Private Function iClone() As Contracts.ILVPos
        Try
            Dim retItem As Contracts.ILVPos = New LVPos(Me.Id)
            Me.CopyTo(retItem)
            Return retItem
        Catch
            Throw
        End Try
    End Function

#End Region

End Class
