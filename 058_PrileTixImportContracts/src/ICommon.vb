' Declares the shared services an import can reach through ICommon: a nested stylesheet contract
' that turns an XDocument into a new XDocument, and a nested contract that reads an encrypted file
' back as text. Both are exposed as read-only properties. The encrypted variants take the
' ISecurity object from Security.Contracts as their first argument, next to the encrypted file
' name.
Imports Security.Contracts

Public Interface ICommon
    ''' <summary>
    ''' Stylesheet-Transfomation
    ''' </summary>
    ReadOnly Property Stylesheet As IStylesheet

    Interface IStylesheet
        ''' <summary>
        ''' Input-Transformation laufend melden
        ''' </summary>
        Event ReportProgress(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Takes the stylesheet as an encrypted file together with the ISecurity needed to read it,
        ''' whereas the TransformXDocument overloads take the XSLT as content, file or reader.
        ''' </summary>
        Function TransformXDocumentWithEncryptedStylesheet(ByVal security As ISecurity, _
                        ByVal inputXML As System.Xml.Linq.XDocument, _
                        ByVal xsltEncryptedFile As String) As System.Xml.Linq.XDocument

        Overloads Function TransformXDocument(ByVal inputXML As System.Xml.Linq.XDocument, _
                        ByVal xsltFileContent As String) As System.Xml.Linq.XDocument

        Overloads Function TransformXDocument(ByVal inputXML As System.Xml.Linq.XDocument, _
              ByVal xsltFile As System.IO.FileInfo) As System.Xml.Linq.XDocument

        Overloads Function TransformXDocument(ByVal inputXML As System.Xml.Linq.XDocument, _
              ByVal xsltReader As System.Xml.XmlReader) As System.Xml.Linq.XDocument

         ''' <summary>
         ''' Unlike the other overloads, both the input and the stylesheet are passed as strings
         ''' here.
         ''' </summary>
         Overloads Function TransformXDocumentWithNS(ByVal inputXml As String, ByVal xslFile As String) As System.Xml.Linq.XDocument

    End Interface

    ''' <summary>
    ''' Für Verschlüsselung
    ''' </summary>
    ReadOnly Property Secured As ISecuredFile

    Interface ISecuredFile
        Function ReadFile(ByVal security As Security.Contracts.ISecurity, ByVal encryptedFile As String) As String
    End Interface
End Interface
