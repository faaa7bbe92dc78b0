' Converts product and installation records between XML elements and encoded string buffers, using
' a codec built from the key given to CryptKey. CryptKey must be set before any hex-buffer load or
' serialize call, because _Codec starts as Nothing. The encode paths take the element from a
' Product or Installation, encode it in binary transfer format and put the prefix from
' StringDecoder.GetString(-1768981192) in front. The decode paths remove the first two characters
' and wrap the decoded element in a Product or Installation; for products this happens only when
' those characters match the prefix, for installations it always happens. The shared helpers
' LoadItems and FindAttribute build child-object lists and do attribute lookups for the model
' classes.
Imports log4net
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Xml
Imports ttActivator.Contracts

Partial Public Class Activator
    Implements IActivator

    ''' <summary>
    ''' Created together with _Codec each time CryptKey is set, from the same key.
    ''' </summary>
    Private _Crypt As ICrypt = Nothing
    Private _CryptKey As String = String.Empty
    ''' <summary>
    ''' Used by every encode and decode path; while no key has been set it is Nothing, and those
    ''' paths fail with NullReferenceException.
    ''' </summary>
    Private _Codec As ICodec = Nothing

    '---------------------------------------------------------------------------
    Private Sub CreateCoDec(ByVal Key As String)
        ' All three fields are replaced on each call, so setting a new key discards the services
        ' built from the previous key.
        _CryptKey = Key
        _Crypt = New CryptService(_CryptKey)
        _Codec = New XmlCipherCodec(_CryptKey)
    End Sub

    '---------------------------------------------------------------------------
    Public Function LoadProduct(ByVal XmlBuffer As System.Xml.XmlElement) As ttActivator.Contracts.IProduct Implements ttActivator.Contracts.IActivator.LoadProduct
        ' The element is already decoded XML, so this overload needs no codec or key.
        Return New Product(XmlBuffer)
    End Function

    '---------------------------------------------------------------------------
    Private Function InstallHexBuffer2(ByVal Installation As ttActivator.Contracts.IInstallation) As Object
        Try
            ' The cast to the concrete Installation is needed to reach the Friend GetElement; any
            ' other IInstallation implementation raises InvalidCastException here.
            Dim xInstal As XmlElement = CType(Installation, Installation).GetElement()

            ' LoadInstallation2 later drops the first two characters of this string before
            ' decoding, so this prefix and that substring length must stay in step.
            Return StringDecoder.GetString(-1768981192) & _Codec.Encode(IActivator.EObjectType.INSTALLATION, xInstal, IActivator.ETransferFormat.BINARY)


        Catch
            Throw
        End Try
    End Function

    '---------------------------------------------------------------------------
    Public Function LoadInstallation(ByVal HexBuffer As String) As ttActivator.Contracts.IInstallation Implements ttActivator.Contracts.IActivator.LoadInstallation
        Return CType(LoadInstallation2(HexBuffer, System.Guid.NewGuid.ToString), IInstallation)
    End Function

    '-------------------------------------------------------------------------------
    Friend Shared Sub LoadItems(Of ItemType, ListType)(ByVal XmlBuffer As System.Xml.XmlNode, ByRef List As IList(Of ListType))
        Try
            ' A node with no children gives Nothing here, the loop is skipped and the list is left
            ' as it was; a Nothing XmlBuffer throws NullReferenceException.
            Dim xItem As XmlElement = CType(XmlBuffer.FirstChild, XmlElement)

            While xItem IsNot Nothing
                Dim Type As Type = GetType(ItemType)
                Dim lItem As ListType = Nothing
                Dim Params(0) As Object

                Params(0) = xItem

                ' Reflection requires ItemType to have a public constructor taking one XmlElement,
                ' and the new object must be convertible to ListType or CType throws.
                lItem = CType(System.Activator.CreateInstance(Type, Params), ListType)
                ' Items are appended, so entries already in List are kept.
                List.Add(lItem)

                ' A sibling that is not an element, such as a comment, makes this cast throw
                ' InvalidCastException instead of ending the loop.
                xItem = CType(xItem.NextSibling, XmlElement)
            End While
        Catch
            Throw
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    Friend Shared Function FindAttribute(ByVal XmlBuffer As System.Xml.XmlElement, ByVal Name As String) As XmlAttribute
        Try
            For Each attribute As XmlAttribute In XmlBuffer.Attributes
                ' Both sides are lower-cased, so the match ignores case; the first matching
                ' attribute wins, and Nothing is returned when none matches.
                If attribute.Name.ToLower = Name.ToLower Then
                    Return attribute
                End If
            Next

            Return Nothing
        Catch
            Throw
        End Try
    End Function

    '-------------------------------------------------------------------------------
    Private Shared Function LoadProduct2(ByVal _Codec As ICodec, ByVal HexBuffer As String) As IProduct
        Try
            Dim eType As IActivator.EObjectType = Nothing
            Dim xmlBuffer As XmlElement = Nothing

            ' The prefix is optional for products: a buffer starting with it has the two
            ' characters skipped, any other buffer is decoded whole. A buffer shorter than two
            ' characters throws ArgumentOutOfRangeException.
            If HexBuffer.Substring(0, 2) = StringDecoder.GetString(-1768981192) Then
                xmlBuffer = _Codec.Decode(HexBuffer.Substring(2), ttActivator.Contracts.IActivator.ETransferFormat.BINARY, eType)
            Else
                xmlBuffer = _Codec.Decode(HexBuffer, ttActivator.Contracts.IActivator.ETransferFormat.BINARY, eType)
            End If

            Return New Product(xmlBuffer)
        Catch
            Throw
        End Try
    End Function

    '-------------------------------------------------------------------------------
    Private Shared Function LoadInstallation2(ByVal _Codec As ICodec, ByVal HexBuffer As String) As IInstallation
        Try
            Dim eType As IActivator.EObjectType = Nothing

            ' Unlike LoadProduct2, the first two characters are removed without checking them, so
            ' installation buffers must carry the prefix.
            Dim Installation = New Installation(IActivator.EVersion.CURRENT, _Codec.Decode(HexBuffer.Substring(2), ttActivator.Contracts.IActivator.ETransferFormat.BINARY, eType))

            Return Installation
        Catch
            Throw
        End Try
    End Function

    '---------------------------------------------------------------------------
    Private Function LoadInstallation2(ByVal HexBuffer As String, ByVal GUID As String) As Object
        Try
            Dim Installation As IInstallation = Nothing

            Installation = LoadInstallation2(_Codec, HexBuffer)
            ' The loaded installation is always marked CURRENT, whatever version the buffer was
            ' written with.
            Installation.Version = IActivator.EVersion.CURRENT

            Return Installation
        Catch
            Throw
        End Try
    End Function

    '---------------------------------------------------------------------------
    Public Function LoadProduct(ByVal HexBuffer As String) As ttActivator.Contracts.IProduct Implements ttActivator.Contracts.IActivator.LoadProduct
        Return LoadProduct2(_Codec, HexBuffer)
    End Function

    '-------------------------------------------------------------------------------
    Private Function SerializeInstallation2(ByVal Installation As ttActivator.Contracts.IInstallation) As String
        ' Data returns the element's outer XML, which SerializeInstallation parses again.
        Return Installation.Data
    End Function

    '---------------------------------------------------------------------------
    Public Function SerializeInstallation(ByVal Installation As ttActivator.Contracts.IInstallation, ByVal Version As ttActivator.Contracts.IActivator.EVersion) As String Implements ttActivator.Contracts.IActivator.SerializeInstallation
        ' Round trip: installation to XML text, parsed into a new Installation that carries the
        ' requested Version, then encoded with the prefix.
        Return SerializeInstallation(SerializeInstallation2(Installation), Version, System.Guid.NewGuid.ToString)
    End Function

    '---------------------------------------------------------------------------
    Private Function SerializeInstallation(ByVal XmlBuffer As String, ByVal Version As ttActivator.Contracts.IActivator.EVersion, ByVal GUID As String) As String
        Try
            Dim xDoc As New XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
            ' input.
            xDoc.XmlResolver = Nothing

            xDoc.LoadXml(XmlBuffer)
            Dim installation As ttActivator.Contracts.IInstallation = New Installation(Version, xDoc.DocumentElement)
            installation.Version = Version

            ' InstallHexBuffer2 returns Object, but its value is always a String, so CStr only
            ' converts the type.
            Return CStr(InstallHexBuffer2(installation))
        Catch
            Throw
        End Try
    End Function

    '---------------------------------------------------------------------------
    Public Function SerializeInstallation(ByVal XmlBuffer As String, ByVal Version As ttActivator.Contracts.IActivator.EVersion) As String Implements ttActivator.Contracts.IActivator.SerializeInstallation
        Return SerializeInstallation(XmlBuffer, Version, System.Guid.NewGuid.ToString)
    End Function

    '-------------------------------------------------------------------------------
    Private Function ProductHexBuffer2(ByVal Product As ttActivator.Contracts.IProduct, ByVal GUID As String) As String
        Try
            Dim xProduct As XmlElement = CType(Product, Product).GetElement()

            ' Uses the same prefix as installations, so LoadProduct2 recognises the buffer and
            ' skips it.
            Return StringDecoder.GetString(-1768981192) & _Codec.Encode(IActivator.EObjectType.PRODUCT, xProduct, IActivator.ETransferFormat.BINARY)
        Catch
            Throw
        End Try
    End Function

    '-------------------------------------------------------------------------------
    Public ReadOnly Property ProductHexBuffer(ByVal Product As ttActivator.Contracts.IProduct) As String Implements ttActivator.Contracts.IActivator.ProductHexBuffer
        Get
            Return ProductHexBuffer2(Product, System.Guid.NewGuid.ToString)
        End Get
    End Property

    Public WriteOnly Property CryptKey() As String Implements ttActivator.Contracts.IActivator.CryptKey
        Set(ByVal value As String)
            ' The setter is the only place the codec and crypt service are created.
            CreateCoDec(value)
        End Set
    End Property
End Class
