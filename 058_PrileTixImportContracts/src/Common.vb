' Decrypts and applies XSLT stylesheets to XDocument inputs. Common creates one cSecuredFile and
' one cStylesheet and exposes them through read-only properties. cStylesheet takes a stylesheet
' from decrypted text, a file path, a string or a reader and loads it into XslCompiledTransform.
' It writes the output into a StringBuilder and parses it back into an XDocument. Every transform
' method catches all exceptions: the encrypted variant logs and returns Nothing, and the others
' return an empty XDocument, so callers must check the result.
Imports PrileTix.Security.Contracts
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.Linq
Imports System.ComponentModel
Imports System.Security
Imports System.Xml.XPath
Imports PrileTix.ApplicationFolder.Contracts
Imports PrileTix.ObjectFactory.Contracts
Imports PrileTix.GAEB.Contracts

Public Class Common
    Implements ICommon

    ''' <summary>
    ''' Both helpers are created once in the constructor, and every property read returns the same
    ''' instance.
    ''' </summary>
    Dim _StyleSheet As ICommon.IStylesheet
    Dim _SecuredFile As ICommon.ISecuredFile

#Region "Tools"
    Public Sub New()
        _StyleSheet = New cStylesheet
        _SecuredFile = New cSecuredFile
    End Sub
#End Region

    Public ReadOnly Property Stylesheet As ICommon.IStylesheet Implements ICommon.Stylesheet
        Get
            Return _StyleSheet
        End Get
    End Property

    Public ReadOnly Property Secured As ICommon.ISecuredFile Implements ICommon.Secured
        Get
            Return _SecuredFile
        End Get
    End Property

    Public Class cSecuredFile
        Implements ICommon.ISecuredFile

        ''' <summary>
        ''' The built-in key string is Base64-decoded and turned into text by sec, the whole file is
        ''' read into memory, and sec.DecryptData decrypts it with that text. The bytes are then
        ''' converted to a string. File.ReadAllBytes throws for a missing file, and nothing here
        ''' catches it.
        ''' </summary>
        Public Function ReadFile(ByVal sec As ISecurity, ByVal encryptedFile As String) As String Implements ICommon.ISecuredFile.ReadFile
            Dim order() As Byte
            Dim secMaterial As String
            Dim dataBytes As Byte()

            secMaterial = sec.GetString(sec.FromBase64(getHardcodedSecureKey))
            dataBytes = System.IO.File.ReadAllBytes(encryptedFile)
            order = sec.DecryptData(dataBytes, secMaterial)
            Return sec.GetString(order)
        End Function

        ''' <summary>
        ''' Copies the key characters into a SecureString and marshals them back into a managed
        ''' string. A marshalling failure is swallowed and leaves the initial value in place, while
        ''' Finally zeroes and frees the unmanaged copy in either case.
        ''' </summary>
        Private Function getHardcodedSecureKey() As String
            Dim pwString As String = String.Empty

            ' Bereich nur für Entwickler
            Using secureString As New SecureString()
                For Each keyChar As Char In "BASE64_KEY_PLACEHOLDER"
                    secureString.AppendChar(keyChar)
                Next

                Dim ptr As System.IntPtr = IntPtr.Zero

                Try
                    ptr = System.Runtime.InteropServices.Marshal.SecureStringToGlobalAllocUnicode(secureString)
                    ' unmanaged string to managed string
                    pwString = System.Runtime.InteropServices.Marshal.PtrToStringUni(ptr)
                Catch ' Ignore 
                Finally
                    ' zero-out and free the unmanaged string reference
                    System.Runtime.InteropServices.Marshal.ZeroFreeGlobalAllocUnicode(ptr)
                End Try
            End Using

            ' Ende Bereich nur für Entwickler

            Return pwString
        End Function

    End Class

    Public Class cStylesheet
        Implements ICommon.IStylesheet
        Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Common))

        Public Event ReportProgress(ByVal sender As Object, ByVal e As EventArgs) Implements ICommon.IStylesheet.ReportProgress

#Region "XDocument"
        ''' <summary>
        ''' Runs for each xsl:message, but only in the string-content overload of
        ''' TransformXDocument, which wires it up. A message starting with "Progress:" raises
        ''' ReportProgress with an empty EventArgs, so subscribers never see the message text.
        ''' Exceptions thrown by subscribers are logged at debug level.
        ''' </summary>
        Private Sub _messageReceivedHandler(sender As Object, e As XsltMessageEncounteredEventArgs)
            Try
                If e.Message.StartsWith("Progress:") Then
                    RaiseEvent ReportProgress(Me, New EventArgs)
                End If
            Catch ex As Exception
                _log.DebugFormat("Error on message instruction of stylesheet. Error: {0}", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Decrypts the stylesheet through a fresh cSecuredFile rather than the shared instance.
        ''' Unlike the other transform methods, it logs a warning and returns Nothing on any
        ''' failure, including decryption or parse errors.
        ''' </summary>
        Public Function TransformXDocumentWithEncryptedStylesheet(sec As ISecurity, inputXML As XDocument, xsltEncryptedFile As String) As XDocument Implements ICommon.IStylesheet.TransformXDocumentWithEncryptedStylesheet
            Try

                Dim myXslTran As New XslCompiledTransform()
                Dim sb As New System.Text.StringBuilder()

                Dim _cSecuredFile As ICommon.ISecuredFile = New Common.cSecuredFile
                Dim stylesheetContent As String = _cSecuredFile.ReadFile(sec, xsltEncryptedFile)

                Using memStream As New MemoryStream
                    ' The text goes into a memory stream with the StreamWriter's default UTF-8
                    ' encoding. The stream is then rewound, because XmlReader.Create reads from
                    ' the current position and would otherwise see no data.
                    Dim sw As New StreamWriter(memStream)
                    sw.Write(stylesheetContent)
                    sw.Flush()
                    memStream.Position = 0

                    Dim xsltReader As XmlReader = XmlReader.Create(memStream)

                    myXslTran.Load(xsltReader)

                    Dim myWriter As XmlWriter = XmlWriter.Create(sb)

                    myXslTran.Transform(inputXML.CreateReader, myWriter)

                    Return XDocument.Parse(sb.ToString())
                End Using

            Catch ex As Exception
                _log.Warn(ex.Message)
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' The writer is flushed and closed before the StringBuilder is read, so the parsed output
        ''' is complete. A missing file or invalid XSLT is swallowed, and an empty XDocument with no
        ''' root is returned.
        ''' </summary>
        Public Function TransformXDocument(ByVal inputXML As XDocument, ByVal xsltFile As System.IO.FileInfo) As XDocument Implements ICommon.IStylesheet.TransformXDocument

            Try
                Dim myXslTran As New XslCompiledTransform()
                Dim sb As New StringBuilder()
                Using myWriter As XmlWriter = XmlWriter.Create(sb)

                    myXslTran.Load(xsltFile.FullName)
                    myXslTran.Transform(inputXML.CreateReader, myWriter)
                    myWriter.Flush()
                    myWriter.Close()
                End Using
                Return XDocument.Parse(sb.ToString())
            Catch ' ignore
                Return New XDocument
            End Try
        End Function


        ''' <summary>
        ''' Takes the stylesheet as plain text by the same memory-stream route and attaches
        ''' _messageReceivedHandler through an XsltArgumentList. It is the only overload that can
        ''' raise ReportProgress, and failures are not logged.
        ''' </summary>
        Public Function TransformXDocument(ByVal inputXML As XDocument, ByVal xsltContent As String) As XDocument Implements ICommon.IStylesheet.TransformXDocument
            Try
                Dim myXslTran As New XslCompiledTransform()
                Dim sb As New StringBuilder()

                Using memStream As New MemoryStream
                    Dim sw As New StreamWriter(memStream)
                    sw.Write(xsltContent)
                    sw.Flush()
                    memStream.Position = 0

                    Dim xsltReader As XmlReader = XmlReader.Create(memStream)

                    myXslTran.Load(xsltReader)

                    Dim argList As New XsltArgumentList
                    AddHandler argList.XsltMessageEncountered, AddressOf _messageReceivedHandler

                    Dim myWriter As XmlWriter = XmlWriter.Create(sb)

                    myXslTran.Transform(inputXML.CreateReader, argList, myWriter)
                    Return XDocument.Parse(sb.ToString())
                End Using
            Catch ' ignore
                Return New XDocument
            End Try
        End Function


        ''' <summary>
        ''' Materializes the reader into an XPathDocument before compiling, so the reader is
        ''' consumed at this point. A failure is logged as a warning and an empty XDocument is
        ''' returned.
        ''' </summary>
        Public Function TransformXDocument(inputXML As XDocument, xsltReader As XmlReader) As XDocument Implements ICommon.IStylesheet.TransformXDocument
            Try
                Dim myXPathDoc As New XPathDocument(xsltReader)
                Dim sb As New StringBuilder()
                Using myWriter As XmlWriter = XmlWriter.Create(sb)
                    Dim myXslTran As New XslCompiledTransform()
                    xsltReader.Read()
                    xsltReader.Read()
                    myXslTran.Load(myXPathDoc)
                    myXslTran.Transform(inputXML.CreateReader, myWriter)
                    myWriter.Flush()
                    myWriter.Close()
                End Using
                Return XDocument.Parse(sb.ToString())

            Catch ex As Exception
                _log.Warn(ex.Message)
                Return New XDocument
            End Try
        End Function
#End Region

#Region "With configured namespaces"

        ''' <summary>
        ''' Lets the input XML use namespace prefixes declared on the stylesheet's root without
        ''' declaring them itself. To do this, the XSL file is loaded twice: once compiled and once
        ''' as an XDocument to read those declarations. Any exception yields an empty XDocument.
        ''' </summary>
        Public Function TransformXDocumentWithNS(inputXml As String, xslFile As String) As XDocument Implements ICommon.IStylesheet.TransformXDocumentWithNS
            Try
                Dim docOutput As XDocument = New XDocument
                Dim xslt As XslCompiledTransform = New XslCompiledTransform
                xslt.Load(xslFile)

                Using stream As Stream = GetStreamByString(inputXml)
                    Using srdr As New StreamReader(stream, True)
                        Dim _xdoc As XDocument = XDocument.Load(xslFile)
                        ' The root's xmlns attributes become a prefix map: the default declaration
                        ' is keyed by an empty string and each prefixed one by its prefix, and
                        ' GroupBy/First keeps one entry per key. For xmlns="urn:a" and
                        ' xmlns:g="urn:b" the map is {"" → urn:a, "g" → urn:b}. Without a root,
                        ' the transform is skipped and the empty docOutput is returned.
                        If (Not _xdoc.Root Is Nothing) Then

                            ' Hier extrahieren wir die Namespaces von der Wurzel der XSL-Datei:
                            Dim map As Dictionary(Of String, XNamespace) = _xdoc.Root.Attributes.Where(Function(p) p.IsNamespaceDeclaration).GroupBy(Function(p) If(p.Name.[Namespace] = XNamespace.None, String.Empty, p.Name.LocalName), Function(p) XNamespace.[Get](p.Value)).ToDictionary(Function(p) p.Key, Function(p) p.First)

                            Dim readerTable As NameTable = New NameTable()
                            Dim manager As XmlNamespaceManager = New XmlNamespaceManager(readerTable)

                            ' Entries keyed "xml" and entries with an empty namespace are skipped.
                            ' When present, the empty key sets the default namespace the reader
                            ' assumes.
                            For Each xmlns As KeyValuePair(Of String, XNamespace) In map.Where(Function(p) p.Key <> "xml" AndAlso p.Value <> "")
                                ' hier fügen wir die Namespaces in den XmlNamespaceManager ein:
                                manager.AddNamespace(xmlns.Key, xmlns.Value.ToString())
                            Next

                            ' Passing the manager through the parser context makes the input's
                            ' prefixes resolve against the stylesheet's declarations while the
                            ' input is read as a full document.
                            Dim context As XmlParserContext = New XmlParserContext(readerTable, manager, String.Empty, XmlSpace.Default)
                            Dim rs As XmlReaderSettings = New XmlReaderSettings With {
                                .ConformanceLevel = ConformanceLevel.Document
                            }

                            Using _xdr As XmlReader = XmlReader.Create(srdr, rs, context)

                                Dim RESULT_BUFFER As StringBuilder = New StringBuilder()
                                Using strWriter As XmlWriter = XmlWriter.Create(RESULT_BUFFER)
                                    ' Hier geben die Namespaces aus dem xmlns: und dem XSLT auseinander
                                    xslt.Transform(_xdr, New XsltArgumentList, strWriter)
                                    strWriter.Flush()
                                    strWriter.Close()
                                End Using

                                docOutput = XDocument.Parse(RESULT_BUFFER.ToString())
                                _xdr.Close()
                            End Using
                        End If

                        srdr.Close()
                    End Using
                    stream.Close()
                End Using
                Return docOutput
            Catch ' ignore
                Return New XDocument
            End Try
        End Function

        ''' <summary>
        ''' Encodes the content as UTF-8 without a byte-order mark, and throwOnInvalidBytes makes
        ''' unencodable characters raise an error. leaveOpen keeps the stream usable after the
        ''' writer closes, and the stream is rewound to 0. The caller owns the returned stream, and
        ''' a failure returns an empty MemoryStream.
        ''' </summary>
        Private Shared Function GetStreamByString(content As String) As Stream
            ' Should use the using statement, but don't know how to get around the shadow warning
            Dim writer As StreamWriter = Nothing
            Try
                Dim _stream As Stream = New MemoryStream
                writer = New StreamWriter(_stream, New UTF8Encoding(False, True), 1024, True)
                writer.Write(content)
                writer.Flush()
                _stream.Position = 0
                writer.Close()
                writer.Dispose()
                Return _stream
            Catch ' ignore
                Return New MemoryStream
            Finally
                If (Not writer Is Nothing) Then
                    writer.Dispose()
                End If
            End Try
        End Function

#End Region

    End Class

End Class
