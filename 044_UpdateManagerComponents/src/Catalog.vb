Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' Contains information about product.
''' </summary>
Public Class Catalog

    Private _ProductId As Guid = Nothing
    Private _CurrentVersion As Version = Nothing
    Private _Release As Boolean = False
    Private _CheckOnlyRelease As Boolean = True
    Private _Language As String = String.Empty

    Private _Catalog As XDocument = Nothing

    ''' <summary>
    ''' Read product catalog.
    ''' </summary>
    ''' <param name="productId">Product ID.</param>
    ''' <param name="currentVersion">Current version.</param>
    ''' <param name="release">Standart release or beta.</param>
    Sub New(productId As Guid, currentVersion As Version, release As Boolean, language As String, data As Byte())

        Try

            _ProductId = productId
            _CurrentVersion = currentVersion
            _Language = language
            _Release = release

            ' Null data or malformed XML throws here, and the Catch rethrows it unchanged.
            _Catalog = XDocument.Load(New MemoryStream(data))

        Catch exc As Exception

            Throw

        End Try

    End Sub

    Private Function GetProduct() As XElement

        If Not _Catalog Is Nothing Then

            'Получаем продукты
            Return (From element In _Catalog.Descendants("product").Descendants()
                    Where CStr(element.Attribute("id")) = _ProductId.ToString()
                    Select element).FirstOrDefault()

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Allow or disallow to visualize new versions.
    ''' </summary>
    ''' <value>If <i>True</i> then show only release versions.</value>
    Public Property CheckOnlyRelease() As Boolean
        Set(value As Boolean)
            _CheckOnlyRelease = value
        End Set
        Get
            Return _CheckOnlyRelease
        End Get
    End Property

    ''' <summary>
    ''' Get product name.
    ''' </summary>
    Public ReadOnly Property ProductName() As String
        Get
            If Not GetProduct() Is Nothing Then

                ' Returns the matched element's tag name, not its text. The catalog is queried
                ' twice.
                Return GetProduct().Name.ToString

            End If

            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Get product id.
    ''' </summary>
    Public ReadOnly Property ProductId() As Guid
        Get
            Return _ProductId
        End Get
    End Property

    ''' <summary>
    ''' Get current version
    ''' </summary>
    Public ReadOnly Property CurrentVersion() As Version
        Get
            Return _CurrentVersion
        End Get
    End Property

    ''' <summary>
    ''' Get updates.
    ''' </summary>
    Public Function Updates() As IList(Of Update)

        Dim _Updates As IList(Of Update) = New List(Of Update)

        GetProduct()

        'Если продукт найден получаем обновления
        If Not GetProduct() Is Nothing Then

            'Получаем обновления
            Dim updlist As List(Of XElement) = (From element In _Catalog.Descendants("update").Descendants()
                                                Where element.Name = "update").ToList()

            For Each element In updlist

                ' An update is kept if it is marked release, or if the catalog was built with
                ' release = True, in which case every update passes. CheckOnlyRelease is not
                ' read here.
                If New Update(element).Release = True Or _Release = True Then
                    _Updates.Add(New Update(element))
                End If

            Next

            ' Newest first. An update whose version fails to parse has a Nothing version and
            ' sorts last; equal versions keep catalog order.
            _Updates = (From newver In _Updates Select newver Order By newver.Version Descending).ToList

        End If

        ' Empty when there is no catalog or no product matches.
        Return _Updates

    End Function

End Class
