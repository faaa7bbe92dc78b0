Imports System.Xml
Imports ttActivator.Contracts
Imports Xunit

Public Class ActivatorTests

    ' StringDecoder is a stand-in (CONVENTIONS, hidden strings): the file header -1768981192
    ' comes out as its own digits instead of the two characters that LoadProduct strips.
    Private Const Header As String = "-1768981192"

    Private Shared Function NewActivator(ByVal Key As String) As IActivator
        Dim a As IActivator = New GO.Activator.Activator()
        a.CryptKey = Key
        Return a
    End Function

    Private Shared Function ProductElement() As XmlElement
        Dim doc As New XmlDocument
        doc.LoadXml("<Licence Ident=""P-1"" Name=""PrileTix"" Version=""4.5.1""><Product><ValidationKeys>" &
                    "<Key ForHash=""1"" KeySource=""0"" Type=""2"" Name=""username"" Source=""1"" Value=""anna""/>" &
                    "</ValidationKeys></Product></Licence>")
        Return doc.DocumentElement
    End Function

    <Fact>
    Public Sub ProductIsEncodedAndDecodedBack()
        Dim a = NewActivator("product key")
        Dim buffer As String = a.ProductHexBuffer(a.LoadProduct(ProductElement()))
        Assert.StartsWith(Header, buffer)

        Dim p = a.LoadProduct(buffer.Substring(Header.Length))
        Assert.Equal("P-1", p.Ident)
        Assert.Equal("PrileTix", p.Name)
        Assert.Equal(4, p.MainVersion())
        Dim k = Assert.Single(p.ValidationKeys)
        Assert.Equal("username", k.Name)
        Assert.Equal("anna", k.Value)
        Assert.Equal(IValidationKey.EKeyType.Application, k.KeyType)
        Assert.True(k.ForHash)

        ' Another key does not read the buffer.
        Assert.ThrowsAny(Of Exception)(Function() NewActivator("other key").LoadProduct(buffer.Substring(Header.Length)))
    End Sub

End Class
