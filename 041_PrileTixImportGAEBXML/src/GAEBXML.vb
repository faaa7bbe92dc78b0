' Imports a GAEB-XML file into the PrileTix import pipeline in two stages that share the base
' class's Structure document and state fields. MakeStructure parses the loaded buffer text, wraps
' it in a new root, gives every element a sequential id attribute and its source line number, and
' puts the result in place of the root of Structure. MakeTML runs only after a loaded buffer and a
' StructureComplete state. It passes Structure and a version-specific template path to
' GaebTmlImporter, stores the resulting TML document, and then runs a license check that may add a
' MakeDemoTML pass with plug-in progress. The file also holds the Image metadata class for
' embedded base64 images and the MySettings accessor.
Imports PrileTix.Import.Contracts
Imports PrileTix.Contracts
Imports System.Xml
Imports System.Xml.Linq
Imports Security.Contracts
Imports System.IO
Imports System.Text
Imports ObjectFactory.Contracts
Imports System.Runtime.InteropServices

Public Class GAEBXML
    Inherits ImportBase
    Dim formatID As Guid = Guid.NewGuid

    ''' <summary>
    ''' Filled from settings.StructureType in the constructor; SecurityCheck sends it as the format
    ''' label in both the security question and the answer.
    ''' </summary>
    Dim formatName As String

    Dim newAllocationID As Guid = Guid.NewGuid
    ''' <summary>
    ''' A fresh value per instance; MakeTML passes it to SecurityCheck as the operator id, so each
    ''' importer instance uses its own id in the question and answer exchange.
    ''' </summary>
    Dim newLocationID As Guid = Guid.NewGuid
    Dim newTextID As Guid = Guid.NewGuid
    Dim newTraitID As Guid = Guid.NewGuid
    Dim newNumberID As Guid = Guid.NewGuid

#Region "Protokolle für Formatnachrichten vorbereiten"
    ''' <summary>
    ''' myImport is the same plug-in object as myPlugIn, seen through IImport. myDialogs writes to
    ''' the Info protocol, and myMSG reports to the Error protocol.
    ''' </summary>
    Private myImport As IImport
    Private myPlugIn As IPlugin
    Private myHost As ICore
    Private myDialogs As UIControls.Contracts.INotifications
    Private myMSG As MessageNotifier
#End Region

    ''' <summary>
    ''' Created by the import plug-in through the factory with its factory, the settings and itself
    ''' (Import.Create, "IGAEBImport").
    ''' </summary>
    Public Sub New(ByVal factory As IObjectFactory, ByVal settings As PrileTix.Import.Contracts.ISettings, ByVal plugIn As IPlugin)
        MyBase.New(factory, settings)
        _Log = log4net.LogManager.GetLogger(GetType(GAEBXML))
        myPlugIn = plugIn
        ' DirectCast throws if the plug-in does not implement IImport, so construction fails
        ' before any import stage can run.
        myImport = DirectCast(plugIn, IImport)
        myHost = plugIn.Core
        myDialogs = GetProtocol(IImportObject.ProtocolKeys.Info)
        myMSG = New MessageNotifier(plugIn, GetProtocol(IImportObject.ProtocolKeys.Error))
        formatName = settings.StructureType.ToString()
        ' The factory must be set before ResolveService is called in IsGaebXMLPlugIn and
        ' GetReaderFromFile.
        SecureAssemblyLoader.SetObjectFactory(factory)
    End Sub

    ''' <summary>
    ''' No viewer is produced; callers always get an empty string.
    ''' </summary>
    Public Overrides Function CreateViewer(ByRef SecurityToken As String) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' The test always passes, and the token is left unchanged.
    ''' </summary>
    Public Overrides Function DoTest(ByRef SecurityToken As String) As Boolean
        Return True
    End Function



    ''' <summary>
    ''' SecurityCheck vomachen (veraltet)
    ''' </summary>
    ''' <param name="SecurityToken"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SecurityCheck(ByRef SecurityToken As String, ByVal OperatorID As Guid) As Boolean
        Try
            ' A buffer file that matches the fixed size and hash in IsGaebXMLPlugIn clears the
            ' token and passes at once, without any license round trip.
            If IsGaebXMLPlugIn() Then
                SecurityToken = Nothing
                Return True
            End If

            ' An empty or missing token is logged and fails the check without contacting the host.
            If String.IsNullOrEmpty(SecurityToken) = False Then
                Dim instruction As String = StringTable.GetString(-1602950172)
                Dim content = String.Empty
                Dim tokenID = New Guid
                ' The question is built by Security, sent through License, and an answer is then
                ' decoded by ReadAnswer. The content string it produces decides the outcome below.
                Dim question As String = myHost.Security.WriteQuestion(OperatorID, formatName, tokenID, instruction, SecurityToken)
                Dim answer As String = myHost.License.HandeCriticalFunctionCall(question)
                If String.IsNullOrEmpty(answer) = False Then
                    SecurityToken = myHost.Security.ReadAnswer(OperatorID, formatName, tokenID, content, answer)

                    ' A non-null token means the answer was read. Only content equal to one
                    ' string-table entry returns True. Content that starts with a four-character
                    ' marker entry is logged as a warning with its last four characters removed
                    ' (10 characters in gives 6 out), and the method then falls through to False.
                    If SecurityToken IsNot Nothing Then
                        If content = StringTable.GetString(-1602950154) Then
                            Return True
                        ElseIf content.Substring(0, 4) = StringTable.GetString(-1602950195) Then
                            GetProtocol(IImportObject.ProtocolKeys.Info).Warn(content.Substring(0, content.Length - 4))
                        End If

                    Else
                        ' The split yields at most two parts, so only the first separator counts.
                        ' When the separator is present, the full content goes to debug and only a
                        ' fixed message goes to error; otherwise the content itself is logged as
                        ' the error.
                        Dim aContents = content.Split(New String() {StringTable.GetString(-1602950184)}, 2, StringSplitOptions.None)
                        If aContents.Count > 1 Then
                            _Log.Debug(content)
                            _Log.Error(StringTable.GetString(-1602950188))
                        Else
                            _Log.Error(content)
                        End If
                    End If
                Else
                    _Log.Error(StringTable.GetString(-1602950333))
                End If

                ' Every path with a token that does not return at the match above ends here with
                ' False.
                Return False
            Else
                _Log.Error(StringTable.GetString(-1602950385))
                Return False
            End If


        Catch ex As Exception
            _Log.Error(StringTable.GetString(-1602950444), ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' GaebTMLPlugIn (OHNE TextConverter) (veraltet)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsGaebXMLPlugIn() As Boolean
        ' Compares the buffer file with one fixed length and, only on a match, with one fixed
        ' integer derived by ISecurity from the base64 form of the file hash. Any mismatch, or any
        ' exception (logged as a warning), yields False.
        Try
            Dim mySec As ISecurity
            mySec = SecureAssemblyLoader.ResolveService(Of ISecurity)(_Log, StringTable.GetString(-1602950528), New Object() {})
            Dim FullXmlPath As String = myImport.ImportObject.Buffer.FileName
            Dim fi As New FileInfo(FullXmlPath)
            ' The size test comes first so that other files are never read in full or hashed.
            Select Case fi.Length
                Case 63856
                    Select Case mySec.GetIntHash(mySec.ToBase64(mySec.GetHash(File.ReadAllBytes(FullXmlPath))))
                        Case 1506537
                            Return True
                    End Select
            End Select
        Catch ex As Exception
            _Log.Warn(ex)
        End Try
        Return False
    End Function

#Region "Struktur"


    Private Function isReadyToMakeStructure() As Boolean
        ' Records FileNotLoaded through SetMakeStructureState, so MakeStructure can return
        ' MakeStructureState directly.
        If Buffer.Loaded = False Then
            SetMakeStructureState(IImportObject.MakeStructureResults.FileNotLoaded)
            Return False
        End If
        Return True
    End Function

    Private Sub InfoProtocolTest()
        ' Clears the Info protocol and writes four fixed entries, with code 101 three times and
        ' code 102 once.
        With ImportProtocols.Item(IImportObject.ProtocolKeys.Info)
            .Clear()


            .Info(101, StringTable.GetString(-1602950509))
            .Info(102, StringTable.GetString(-1602950579))
            .Info(101, StringTable.GetString(-1602950509))
            .Info(101, StringTable.GetString(-1602950509))
        End With
    End Sub
    Private Sub ErrorProtocolTest()
        ' Clears the Error protocol, writes 1000 identical error entries, and then adds two info
        ' entries.
        With ImportProtocols.Item(IImportObject.ProtocolKeys.Error)
            .Clear()
            For i As Integer = 1 To 1000
                .Error(12345, StringTable.GetString(-1602950624))
            Next
            .Info(101, StringTable.GetString(-1602950626))
            .Info(102, StringTable.GetString(-1602950635))
        End With
    End Sub
    ''' <summary>
    ''' erzeuge Struktur
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Hier muss entschieden werden, wie tief die Struktur in die einzelnen
    ''' Knoten/Leafs angelegt wird. Es ist also eine Zwischenlösung auf die Eigentlich
    ''' TML-Elemente zu finden.
    ''' Es ist also der Mittelweg zu finden.
    ''' </remarks>
    Public Overrides Function MakeStructure(ByRef SecurityToken As String) As IImportObject.MakeStructureResults

        Try
            ' Without a loaded buffer the method returns FileNotLoaded and leaves Structure
            ' untouched.
            If isReadyToMakeStructure() = False Then Return MakeStructureState
            'Neue xml einlesen
            Dim structDtx As XDocument
            Dim aDocElement As XElement
            Dim oXObject As System.Xml.Linq.XObject
            Dim nodeList As IList(Of XElement)
            Dim scopeID As Long

            Dim oNode As XElement

            Dim Cancel As Boolean = False
            Dim statusText As String = String.Empty
            Dim userCancelText As String = String.Empty
            ' If the message texts fail, the failure is only logged at debug level, and the
            ' progress dialog then uses empty texts.
            Try
                statusText = DirectCast(myPlugIn, INotifier).MsgText(StringTable.GetString(-1602949637), StringTable.GetString(-1602949682))
                userCancelText = DirectCast(myPlugIn, INotifier).MsgText(StringTable.GetString(-1602949722), StringTable.GetString(-1602949747))
            Catch ex As Exception
                _Log.DebugFormat(StringTable.GetString(-1602949785), ex.Message.ToString)
            End Try

            structDtx = New XDocument
            'lädt das XML
            aDocElement = New XElement(StringTable.GetString(-1602949846))
            structDtx.Add(aDocElement)
            ' SetLineInfo keeps the source positions that the second loop reads. Malformed XML
            ' throws here and ends as UnknownError.
            aDocElement.Add(XElement.Parse(Me.Buffer.SB.ToString, LoadOptions.SetLineInfo))

            ' erzeuge eine Liste der möglichen nodes, die fortlaufend
            ' ID erhalten sollen
            nodeList = structDtx.DescendantNodes.OfType(Of XElement).ToList


            ' Each element moves the progress bar twice, once in each loop. For example, 50
            ' elements (wrapper included) give 100 steps.
            myPlugIn.StartProgress(myPlugIn, nodeList.Count * 2, 5, INotifier.CancelBy.byEsc, userCancelText, True, True, statusText)

            ' Ids start at 1 in document order. The wrapper gets 1, the file's root element gets
            ' 2, and so on.
            For Each aNode In nodeList
                scopeID += 1
                aNode.Add(New XAttribute(StringTable.GetString(-1602949849), scopeID.ToString))
                myPlugIn.SuccProgress(myPlugIn, Cancel)
                ' A cancel returns UserInterrupted before the replacement at the end, so the
                ' existing Structure document is kept as it was.
                If Cancel Then Return SetMakeStructureState(IImportObject.MakeStructureResults.UserInterrupted)
            Next
            ' Only elements get a line-number attribute, while text and comment nodes are skipped.
            ' The wrapper was built in code and has no line info, so its LineNumber is 0.
            For Each oXObject In structDtx.DescendantNodes
                Select Case oXObject.NodeType
                    Case System.Xml.XmlNodeType.Element
                        oNode = DirectCast(oXObject, XElement)
                        oNode.Add(New XAttribute(StringTable.GetString(-1602949828), DirectCast(oXObject, IXmlLineInfo).LineNumber))
                        myPlugIn.SuccProgress(myPlugIn, Cancel)
                        If Cancel Then Return SetMakeStructureState(IImportObject.MakeStructureResults.UserInterrupted)
                End Select

            Next



            ' The new tree takes the place of the root of the shared Structure document, so
            ' Structure.Doc must already have a root element.
            [Structure].Doc.Root.ReplaceWith(structDtx.Root)

            Dim rootText As String = structDtx.Root.ToString
            ' Logs at most 250 characters, starting after the first character. A 1000-character
            ' root gives characters 1 to 250, and a 40-character root gives 39.
            _Log.Debug(StringTable.GetString(-1602949877) & rootText.Substring(1, Math.Min(250, rootText.Length - 1)))

            ' The document is saved to a fixed path only while a debugger is attached and the
            ' instance name contains a string-table entry.
            If System.Diagnostics.Debugger.IsAttached Then
                If InstanceAccessors.GetAeInstance().Name.ToLower.Contains(StringTable.GetString(-1602949891)) Then
                    [Structure].Doc.Root.Save(StringTable.GetString(-1602949940))
                End If
            End If
            myPlugIn.ClearProgress(myPlugIn)

            ' The info dialog header is built from a message text and the bare file name of the
            ' buffer.
            myDialogs.Haeder = myHost.MsgText(StringTable.GetString(-1602949962), StringTable.GetString(-1602949962), New System.IO.FileInfo(myImport.ImportObject.Buffer.FileName).Name)
            ' The success path records the state None.
            Return SetMakeStructureState(IImportObject.MakeStructureResults.None)
        Catch ex As Exception
            _Log.Warn(ex)
            Return SetMakeStructureState(IImportObject.MakeStructureResults.UnknownError)

        End Try
    End Function

#End Region


#Region "Generisch"

    ''' <summary>
    ''' erzeugt die generischen Codes für die erfassten Leistungen/Positionen (ab V4.0)
    ''' Für GAEB-DA-XML4.0-Dateien ist das Makegeneric OBLIGATORISCH.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function MakeGeneric(ByRef SecurityToken As String) As IImportObject.MakeGenericResults
        Try
            ' No generic codes are produced; the result is always None.
            Return IImportObject.MakeGenericResults.None
        Catch ex As Exception
            Return IImportObject.MakeGenericResults.UnknownError
        End Try
    End Function

#End Region

#Region "TML-Struktur erzeugen"

    ''' <summary>
    ''' Makeup der TML-Datei (Variante 2)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function MakeTML(ByRef SecurityToken As String) As IImportObject.MakeTMLResults
        Try
            ' Requires a loaded buffer and a MakeStructureState of exactly StructureComplete;
            ' otherwise the recorded failure state is returned.
            If isReadyToMakeTML() = False Then Return MakeTMLState
            Dim result As IImportObject.MakeTMLResults

            Dim tmlConverter = New GaebTmlImporter(_factory, Me, [Structure])
            ' The template path may be Nothing, or may point to a missing file, when
            ' GetTMLTemplatePath could not resolve it. The converter receives it as it is.
            result = tmlConverter.MakeTml(GetTMLTemplatePath())
            ' The converted document is stored before the license check, so the demo pass below
            ' works on this stored result.
            _TMLStructure = tmlConverter.GetResultDocument()

            ' A failed check starts MakeDemoTML with the three progress handlers. The returned
            ' state still comes from the converter result.
            If SecurityCheck(SecurityToken, newLocationID) = False Then

                MakeDemoTML(AddressOf HandleProgressStart, _
                                AddressOf HandleProgress, _
                                AddressOf HandleTerminate)

            End If

            Return SetMakeTMLState(result)

        Catch ex As Exception
            _Log.Warn(ex)
            Return SetMakeTMLState(IImportObject.MakeTMLResults.UnknownError)
        End Try
    End Function

    Private Sub HandleProgressStart(ByVal count As Integer)
        ' Progress moves one step per callback, with no status or cancel text.
        myPlugIn.StartProgress(myPlugIn, count, 1, INotifier.CancelBy.byEsc, String.Empty, True, True, String.Empty)
    End Sub
    Private Sub HandleProgress()
        ' The cancel flag is a local that is never read, so Esc does not stop the pass that uses
        ' this callback.
        Dim cancel As Boolean = False
        myPlugIn.SuccProgress(myPlugIn, cancel)
    End Sub
    Private Sub HandleTerminate()
        myPlugIn.ClearProgress(myPlugIn)
    End Sub


    Private Function isReadyToMakeTML() As Boolean
        If Buffer.Loaded = False Then
            SetMakeTMLState(IImportObject.MakeTMLResults.FileNotLoaded)
            Return False
        End If
        If MakeStructureState <> IImportObject.MakeStructureResults.StructureComplete Then
            SetMakeTMLState(IImportObject.MakeTMLResults.MakeStructureIncomplete)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Readers for TML-Strukture
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetReaderFromFile(ByVal path As String) As XmlReader
        ' The file is decrypted or read through ISecurity and cSecuredFile, written into a
        ' MemoryStream by a StreamWriter with its default UTF-8 encoding, and rewound to 0. The
        ' writer is not disposed, so the stream stays open for the reader, and CloseInput then
        ' closes it when the reader closes.
        Dim mySec As ISecurity = SecureAssemblyLoader.ResolveService(Of ISecurity)(_Log, StringTable.GetString(-1602950528), New Object() {})
        Dim securedFile As ICommon.ISecuredFile = New Common.cSecuredFile()
        Dim fileContent As String = securedFile.ReadFile(mySec, path)
        Dim FileStream As New MemoryStream
            Dim streamWriter = New StreamWriter(FileStream)
            streamWriter.Write(fileContent)
            streamWriter.Flush()
            FileStream.Position = 0
            Return XmlReader.Create(FileStream, New XmlReaderSettings With {.CloseInput = True})
    End Function

    Private Function GetTMLTemplatePath() As String
        Try
            Dim currentDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            ' The config directory is two string-table path segments below the folder of the
            ' executing assembly.
            Dim configDirectory As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(System.IO.Path.GetFullPath(currentDirectory), StringTable.GetString(-1602949995), StringTable.GetString(-1602950045)))
            Dim importFileType As String = String.Empty

            ' The structure version selects the template file. Version 3.1 also reports a warning
            ' to the Error protocol and to the log. Any other type leaves importFileType empty, so
            ' the combined path is the config directory itself.
            Select Case [Structure].ThisStructureType
                Case IDocumentStructure.StructureType.gaebXML20
                    importFileType = StringTable.GetString(-1602950018)
                Case IDocumentStructure.StructureType.gaebXML21
                    importFileType = StringTable.GetString(-1602950067)
                Case IDocumentStructure.StructureType.gaebXML30
                    importFileType = StringTable.GetString(-1602950058)
                Case IDocumentStructure.StructureType.gaebXML31
                    myMSG.ReportWarning(MessageFormatter.MessageCode.ValueMessage, New Object() {})
                    _Log.Warn(StringTable.GetString(-1602950085))
                    importFileType = StringTable.GetString(-1602949148)
            End Select

            Dim tmlTemplatePath = IO.Path.Combine(configDirectory, importFileType)
            _Log.DebugFormat(StringTable.GetString(-1602949175), tmlTemplatePath)


            ' File.Exists is False for a missing file or for a directory. That case is only
            ' reported, and the path is still returned.
            If IO.File.Exists(tmlTemplatePath) = False Then
                myMSG.ReportError(MessageFormatter.MessageCode.CheckedMessage, New Object() {tmlTemplatePath})
                _Log.ErrorFormat(myMSG.GetMessageText(MessageFormatter.MessageCode.CheckedMessage, New Object() {tmlTemplatePath}))
            End If
            Return tmlTemplatePath
        Catch ex As Exception
            _Log.Warn(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole file as text, writes it back as UTF-8 bytes, and returns a new MemoryStream
    ''' over a copy of those bytes, independent of the closed writer. Any failure returns an empty
    ''' stream.
    ''' </summary>
    Private Function getStreamFromFile(ByVal path As String) As Stream
        Dim streamWriter As StreamWriter = Nothing
        Try

            Dim aStream As New MemoryStream
            streamWriter = New StreamWriter(aStream)
            streamWriter.Write(File.ReadAllText(path))
            streamWriter.Flush()
            aStream.Position = 0

            streamWriter.Close()
            Return New MemoryStream(aStream.ToArray())

        Catch ex As Exception

            Return New MemoryStream
        Finally
            If streamWriter IsNot Nothing Then
                ' Dispose after the earlier Close has no further effect. It matters only when an
                ' exception skipped that Close.
                streamWriter.Dispose()
            End If
        End Try

    End Function


#End Region
End Class


#Region "GAEBXML-Image-Extension-Class"
''' <summary>
''' GAEBXML-Image-Class for Metadata from Type 'ExtendTypeImage' 
''' </summary>
''' <remarks>groups base64-Image</remarks>
Public Class Image
    ''' <summary>
    ''' the base file node
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Node As XElement

    ''' <summary>
    ''' Element-Attribute::align
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property align As String = String.Empty

    ''' <summary>
    ''' Element-Attribute::border
    ''' </summary>
    ''' <value>numeric</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property border As Integer = 0

    ''' <summary>
    ''' Element-Attribute::hspace
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property hspace As String = String.Empty

    ''' <summary>
    ''' Element-Attribute::vspace
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property vspace As String = String.Empty

    ''' <summary>
    ''' Element-Attribute::Width
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property width As String = String.Empty

    ''' <summary>
    ''' Element-Attribute::MimeType
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property type As String = String.Empty

    ''' <summary>
    ''' Element-Attribute::Name
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name As String = String.Empty

    ''' <summary>
    ''' Element-Attribute::Encoding
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Encoding As String = String.Empty

    ''' <summary>
    ''' Kodierter Base64-Inhalt
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Text As String = String.Empty

    ''' <summary>
    ''' Filename extension
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Extension As String
        Get
            ' The match ignores case because type is lowered first. Two string-table substrings
            ' are tested in order, and anything else gets the default suffix. A type set to
            ' Nothing makes ToLower throw.
            If type.ToLower.Contains(StringTable.GetString(-1602949164)) Then
                ' The result starts with Name, so Extension is a whole file name and not just a
                ' suffix.
                Return (Name + StringTable.GetString(-1602949214))

            ElseIf type.ToLower.Contains(StringTable.GetString(-1602949191)) Then
                Return (Name + StringTable.GetString(-1602949193))

            End If
            Return (Name + StringTable.GetString(-1602949246))
        End Get
    End Property

    ''' <summary>
    ''' Filename and Extension
    ''' </summary>
    ''' <param name="defaultName">default name if Name not set</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NameAndExtension(ByVal defaultName As String) As String
        ' A Name that already contains the string-table marker is returned as it is.
        If Name.Contains(StringTable.GetString(-1602950814)) Then
            Return Name
        End If
        If Name.Length > 0 Then
            ' The returned value is Name followed by Extension, and Extension itself begins with
            ' Name.
            Return Name & Extension
        End If
        ' An empty Name gives defaultName.
        Return defaultName


    End Function

End Class
#End Region

Namespace My
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized wraps the one shared instance so that all threads use the same settings object
    ''' with locked access.
    ''' </summary>
    Private Shared defaultInstance As MySettings = _
        CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
End Class
End Namespace
