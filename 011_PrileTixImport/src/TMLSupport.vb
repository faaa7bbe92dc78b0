' Builds and tidies XML documents from template elements supplied by an IObjectCatalog.
' LoadFromPattern assembles a new document from the templates listed under a named pattern, and
' GetTMLObject finds, replaces or appends a template-based child under a target element. CreateIDs
' gives elements that lack an ID the next value from a counter shared by all calls on this
' instance, while ResetIDs renumbers every element from 1 using a local counter.
' CleanUpPlaceHolders removes empty entry and model elements, and MockInputAssistantChoice
' overwrites four fields of the input-assistant element. Most methods log and swallow exceptions,
' but GetTMLObject and CreateIDs rethrow them.
Imports PrileTix.Import.Contracts
Imports System.Xml.Linq
Imports log4net

Public Class TMLSupport
    Implements ITMLSupport

    Private _log As ILog = LogManager.GetLogger(GetType(TMLSupport))
    '================================================================================================

    Private _catalog As IObjectCatalog = Nothing
    ''' <summary>
    ''' Persists across calls, including those made through CreateTMLObject. Only CreateIDs(elem,
    ''' True) sets it back to zero, and ResetIDs never touches it.
    ''' </summary>
    Private _idCounter As Long = 0
    '================================================================================================

    Public Sub New(tmlObjectCatalog As IObjectCatalog)
        _catalog = tmlObjectCatalog
    End Sub
    '================================================================================================

    Public ReadOnly Property Catalog() As IObjectCatalog Implements ITMLSupport.Catalog
        Get
            Return _catalog
        End Get
    End Property
    '================================================================================================

    Public Function LoadFromPattern(patternName As String) As XDocument Implements ITMLSupport.LoadFromPattern
        ' The document is built before the Try, so a failed lookup still returns a declaration and
        ' a root that is empty or partly filled.
        Dim xeRoot As XElement = New XElement(XMLNAME_TML)
        Dim xdDocument As XDocument = New XDocument(
            New XDeclaration(XML_VERSION, XML_ENCODING, XML_STANDALONE), xeRoot)

        Try
            Dim xePatterns As XElement = _catalog.GetTemplateObject(XMLNAME_TML_Pattern)
            ' An unknown pattern leaves xePattern as Nothing. The loop then throws, and the catch
            ' returns the document with an empty root.
            Dim xePattern As XElement = xePatterns.Element(patternName)

            For Each xeObject In xePattern.Elements
                ' Only the names of the pattern's children are used. Each child is replaced by a
                ' copy of the catalog template with that name, so the template itself is not
                ' attached to this document.
                xeRoot.Add(New XElement(_catalog.GetTemplateObject(xeObject.Name.ToString)))
            Next

        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return xdDocument
    End Function
    '================================================================================================

    Public Sub CleanUpPlaceHolders(doc As XDocument) Implements ITMLSupport.CleanUpPlaceHolders
        Try
            ' Selects elements whose type attribute is the entry or model value and that have no
            ' descendant nodes at all, so even a text node keeps an element. A parent whose only
            ' content is such placeholders is kept, and it stays in the tree even after they are
            ' removed.
            Dim xePlaceHolders As IEnumerable(Of XElement) =
                From xe As XElement In doc.Descendants
                Where ((xe.Attribute(XName.Get(ATTRIBUTE_TYPE)) IsNot Nothing AndAlso
                        (xe.Attribute(XName.Get(ATTRIBUTE_TYPE)).Value = TYPE_ENTRY OrElse
                         xe.Attribute(XName.Get(ATTRIBUTE_TYPE)).Value = TYPE_MODEL)) And
                       xe.DescendantNodes.Count = 0)
                Select xe

            ' The Remove extension snapshots the sequence before detaching anything, so the lazy
            ' query is not disturbed by the removals.
            xePlaceHolders.Remove()

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub
    '================================================================================================

    Private Function IsPlaceHolder(xeElement As XElement) As Boolean
        Try
            ' A missing type attribute throws here, which is logged as a warning and gives False.
            Dim sTypeOf As String = xeElement.Attribute(XName.Get(ATTRIBUTE_TYPE)).Value
            If sTypeOf = TYPE_ENTRY OrElse sTypeOf = TYPE_MODEL Then
                Return True
            End If
        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return False
    End Function
    '================================================================================================

    Public Sub MakeDemo(doc As XDocument) Implements ITMLSupport.MakeDemo
        Try
        Catch ex As Exception

        End Try
    End Sub
    '================================================================================================

    Public Sub ResetIDs(doc As XDocument) Implements ITMLSupport.ResetIDs
        Try
            Dim lCounter As Long = 0
            Dim xAttr As XAttribute = Nothing
            Dim xeElement As XElement = Nothing
            ' The first 250 characters are logged before and after renumbering, so the debug log
            ' shows the change at the start of the document.
            _log.Debug(Left(doc.ToString, 250))

            ' Descendants yields elements in document order, parent before children. For example,
            ' <a><b/><c><d/></c></a> gets IDs a=1, b=2, c=3, d=4, and any existing IDs are
            ' overwritten.
            For Each xeElement In doc.Descendants
                lCounter += 1
                xAttr = xeElement.Attribute(XName.Get(ATTRIBUTE_ID))
                If xAttr Is Nothing Then
                    xeElement.SetAttributeValue(XName.Get(ATTRIBUTE_ID), lCounter.ToString)
                Else
                    xAttr.Value = lCounter.ToString
                End If
            Next
            _log.Debug(Left(doc.ToString, 250))

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub
    '================================================================================================

    Public Sub MockInputAssistantChoice(doc As XDocument,
                                        textFormat As String,
                                        ia_state As String,
                                        ia_format As String,
                                        ia_dp As String) Implements ITMLSupport.MockInputAssistantChoice

        Dim xeInputAssistant As XElement
        ' Names are resolved without a namespace, so a document whose elements use a default
        ' namespace does not match and the lookup throws.
        Dim xnNamespace As XNamespace = XNamespace.Get(String.Empty)
        Dim xnInputAssistant As XName = xnNamespace.GetName(XMLNAME_TML_InputAssistant)
        Dim xnEntries As XName = xnNamespace.GetName(XMLNAME_TML)

        Try
            ' doc.Elements holds only the root, so the root must have the TML name. The first
            ' input-assistant child under it is the one that is changed.
            xeInputAssistant = doc.Elements(xnEntries)(0).Elements(xnInputAssistant)(0)
            xeInputAssistant.Element(XName.Get(XMLNAME_TEXT_format)).Value = textFormat
            xeInputAssistant.Element(XName.Get(XMLNAME_TEXT_state)).Value = ia_state
            xeInputAssistant.Element(XName.Get(XMLNAME_TEXT_strict_format)).Value = ia_format
            ' If a later field element is missing, the exception is logged, and fields assigned
            ' before it keep their new values.
            xeInputAssistant.Element(XName.Get(XMLNAME_TEXT_decimal_places)).Value = ia_dp

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub
    '================================================================================================

    Friend Function GetTMLObject(xeTargetElement As XElement, sTMLObject As String, bMustExist As Boolean) As XElement Implements ITMLSupport.GetTMLObject
        Dim xeObject As XElement = Nothing
        Dim xeTML As XElement
        Dim xeTMLClean As XElement = Nothing

        Try
            xeObject = xeTargetElement.Element(XName.Get(sTMLObject))
            ' An absent child is created from its template and appended. XContainer.Add ignores
            ' Nothing, so a missing template leaves the target unchanged and returns Nothing.
            If (xeObject Is Nothing) Then
                '
                'Element doesn't exist in target doc -> create container (empty)
                '
                xeTMLClean = CreateTMLObject(sTMLObject)
                xeTargetElement.Add(xeTMLClean)
                xeTML = xeTMLClean

            Else
                ' A child with no element children counts as empty even if it holds text, and it
                ' is swapped for a fresh template element.
                If xeObject.Elements.Count = 0 Then
                    '
                    'Element has no child elements (not containing any content)
                    '
                    xeTMLClean = CreateTMLObject(sTMLObject)
                    xeObject.ReplaceWith(xeTMLClean)
                    xeTML = xeTMLClean

                Else
                    ' When bMustExist is False, a populated child is left in place and a second
                    ' element with the same name is appended and returned. When it is True, the
                    ' existing child is returned.
                    If (Not bMustExist) Then
                        xeTMLClean = CreateTMLObject(sTMLObject)
                        xeTargetElement.Add(xeTMLClean)
                        xeTML = xeTMLClean
                    Else
                        xeTML = xeObject
                    End If
                End If
            End If

        Catch ex As Exception
            ' Unlike most methods here, failures are rethrown after logging, so callers see them.
            _log.Error(ex)
            Throw
        End Try

        Return xeTML
    End Function
    '================================================================================================

    Private Function CreateTMLObject(sObjectName As String) As XElement
        Dim xePatterns As XElement
        Dim xe As XElement

        Try
            xePatterns = _catalog.GetTemplateObject(sObjectName)
            ' A missing template is only logged. CreateIDs ignores Nothing, so the method then
            ' returns Nothing.
            If (xePatterns Is Nothing) Then
                _log.ErrorFormat("TMLObject '{0}' Not Found", sObjectName)
            End If
            ' IDs continue from the shared counter, so templates created one after another get
            ' increasing numbers.
            CreateIDs(xePatterns)
            xe = xePatterns

        Catch ex As Exception
            _log.Error(ex)
            Return Nothing
        End Try

        Return xe
    End Function
    '================================================================================================

    Public Sub CreateIDs(elem As XElement, reset As Boolean) Implements ITMLSupport.CreateIDs
        If reset Then
            ' Resetting to 0 makes the first element numbered next receive 1.
            _idCounter = 0
        End If
        CreateIDs(elem)
    End Sub

    Public Sub CreateIDs(elem As XElement) Implements ITMLSupport.CreateIDs
        Try
            Dim xAttr As XAttribute
            Dim xe As XElement

            ' A Nothing element is accepted and ignored.
            If (Not elem Is Nothing) Then
                '--- Set Attribute -------
                xAttr = elem.Attribute(XName.Get(ATTRIBUTE_ID))
                ' Existing IDs are kept, and only missing ones draw the next value. For example,
                ' with a fresh counter, <a><b/><c id="9"/><d/></a> gives a=1, b=2, c keeps 9, and
                ' d=3.
                If xAttr Is Nothing Then
                    xAttr = New XAttribute(XName.Get(ATTRIBUTE_ID), NextIDValue)
                    elem.Add(xAttr)
                End If

                '--- Loop thru Elements ---
                For Each xe In elem.Elements
                    ' Recursion visits each element before its children, and its depth follows the
                    ' nesting depth.
                    CreateIDs(xe)
                Next

            End If

        Catch ex As Exception
            _log.Error(ex)
            Throw
        End Try
    End Sub
    '================================================================================================

    Private Function NextIDValue() As Long
        ' Pre-increment means the first value handed out after a reset is 1.
        _idCounter = _idCounter + 1

        Return _idCounter
    End Function
    '================================================================================================

End Class
