' Applies GAEB 90 import rules to a target XML tree. Each ApplyRule call receives a target
' attributes element, a rule, a mask and the source tag, and dispatches on the rule's suffix to a
' handler that writes into the target through SetValue. Some handlers depend on state left by
' earlier calls, so the order of calls matters. The rank table and mask filled by aoRank are read
' by FormatStem and lengthOfTheParts, and the prefix cached by StemPrefix is prepended by
' StemWithPrefix. Text pieces gathered by AddTextPiece are written out by FlushTextBlock into the
' element captured at the previous flush. The AO type and the TML object are cached lazily on
' first use, and each handler catches and logs its own failures, so one bad rule does not stop the
' import.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.XPath
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports UIControls.Contracts
Imports ISettings = PrileTix.Import.Contracts.ISettings

''' <summary>
''' The current rule, target, source tag and mask are kept in fields that each ApplyRule call
''' overwrites, and handlers read them from there rather than from parameters, so calls on one
''' instance must not overlap.
''' </summary>
Friend NotInheritable Class GaebRuleProcessor

#Region "Variables"

    ''' <summary>instance of the logger</summary>
    Private _log As ILog = LogManager.GetLogger(GetType(GaebRuleProcessor))

    ''' <summary>Instance of the object factory</summary>
    Private _cof As IObjectFactory

    ''' <summary>
    ''' instance of the PrileTix core
    ''' </summary>
    ''' <remarks></remarks>
    Private _core As ICore

    ''' <summary>
    ''' Resolved in the constructor; supplies the import object with its notifications and buffer
    ''' file name, plus the TML support used to get or create TML objects.
    ''' </summary>
    Private _import As IImport

    ''' <summary>
    ''' The same resolved object as _import, used through IPlugin to reach Core.MsgText for message
    ''' texts.
    ''' </summary>
    Private _plugin As IPlugin

    ''' <summary>
    ''' Replaced by the constructor argument; FormatByCatalog reads a catalog entry and the Format
    ''' of one of its sub-objects from it.
    ''' </summary>
    Private _map As SortedList(Of String, CatalogObject) = New SortedList(Of String, CatalogObject)

    ''' <summary>actual object</summary>
    Private _ObjectXE As XElement = Nothing

    ''' <summary>actual attributes</summary>
    Private _attributesXE As XElement = Nothing

    ''' <summary>
    ''' Rule currently being applied; handlers read its Value, Suffix and ParameterAction.
    ''' </summary>
    Private _rule As Rule = Nothing

    ''' <summary>
    ''' Mask passed to ApplyRule as dp and used as the FormatText mask. Because FormatText takes the
    ''' mask ByRef, this field holds the expanded, upper-cased form after the first formatting call.
    ''' </summary>
    Private _lvPrefix As String = String.Empty

    ''' <summary>
    ''' Root of the target tree; XPath lookups in CheckForTextParts and the TML object lookup start
    ''' here.
    ''' </summary>
    Private _rootXE As XElement = Nothing

    ''' <summary>
    ''' Source element of the current rule; its name, value, siblings and attribute supply context
    ''' for the handlers.
    ''' </summary>
    Private _tagXE As XElement = Nothing

    ''' <summary>marks that the BoQ bases on AOs</summary>
    Private _baseOnAOs As Boolean

    ''' <summary>
    ''' Prefixed stem stored by StemPrefix and prepended to later stems by StemWithPrefix and by one
    ''' direct suffix case in ApplyRule.
    ''' </summary>
    Private _aoStem As String

    ''' <summary>array containing the length of the pos parts</summary>
    Private _aoRank(6) As Byte

    ''' <summary>mask for a-os</summary>
    Private _aoMask As String

    Private _Settings As Settings = Nothing

    ''' <summary>import ZA75?</summary>
    Private _importZA75 As Boolean

    ''' <summary>import ZA76?</summary>
    Private _importZA76 As Boolean

    ''' <summary>import ZA86?</summary>
    Private _importZA86 As Boolean

    ''' <summary>
    ''' Element that receives the next flushed text. It is set to the current target at each flush,
    ''' so pending pieces always land in the element captured at the previous flush.
    ''' </summary>
    Private _textXE As XElement

    ''' <summary>GAEB90Text objects, collected for a GAEB Text</summary>
    Private _GAEB90Texts As IList(Of GAEB90Text) = Nothing

    ''' <summary>Notification system for errors, warnings etc.</summary>
    Private _note As INotifications = Nothing

    ''' <summary>
    ''' Document structure that holds the AO template read by TypeOfAOs.
    ''' </summary>
    Private _ds As IDocumentStructure = Nothing

    ''' <summary>
    ''' Cache for TypeOfAOs; while it is empty, the lookup is repeated on every call.
    ''' </summary>
    Private _TypeOfAO As String = String.Empty

    ''' <summary>
    ''' Set only for the duration of RefreshTextBlock, so that FlushTextBlock writes regardless of
    ''' the current tag name.
    ''' </summary>
    Private _forceFlush As Boolean

    ''' <summary>
    ''' Read by IsBasedOnAOs; while it stays False, that function reads the document again on every
    ''' call.
    ''' </summary>
    Private _baseOnAOsChecked As Boolean = False

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Resolves the import, settings and core services by fixed keys and copies the three import
    ''' flags once, so later settings changes have no effect here. Any failure is only logged, which
    ''' leaves the remaining fields Nothing, so later handlers throw and log instead of writing.
    ''' </summary>
    Public Sub New(ByVal cof As IObjectFactory, ByVal ds As IDocumentStructure, ByVal map As SortedList(Of String, CatalogObject), ByVal root As XElement)
        Try
            _cof = cof
            _ds = ds
            _rootXE = root
            _map = map
            _import = _cof.Resolve(Of IImport)(StringDecoder.Decode(-2040205996))
            _plugin = _import
            _Settings = _cof.Resolve(Of ISettings)(StringDecoder.Decode(-2040208521), _cof)
            _core = _cof.Resolve(Of ICore)(StringDecoder.Decode(-2040205897))

            _importZA75 = _Settings.ImportZA75
            _importZA76 = _Settings.ImportZA76
            _importZA86 = _Settings.ImportZA86

            _note = _import.ImportObject.ImportProtocols(IImportObject.ProtocolKeys.ImportNotifications)

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Stores the call context in fields first, because every handler reads it from there, then
    ''' picks the handler from the rule suffix. Exceptions from handlers without their own catch,
    ''' such as aoMask and Dimension, end up in the catch at the end.
    ''' </summary>
    Public Sub ApplyRule(ByVal attributes As XElement,
                         ByVal rule As Rule,
                         ByVal dp As String,
                         ByVal parent As XElement)

        Dim newParameter As String = String.Empty

        Try

            Me._attributesXE = attributes
            Me._rule = rule
            Me._lvPrefix = dp
            Me._tagXE = parent

            ' A suffix starting with the fixed marker character is treated as an alias. Its first
            ' and last characters are stripped, and the inner text is written as the value. A
            ' suffix of length 5 yields its three middle characters, while a one-character suffix
            ' gives a negative length, which throws and is logged.
            If Left(rule.Suffix, 1) = StringDecoder.Decode(-2040208545) Then

                'kind of alias
                newParameter = rule.Suffix.Substring(1, Len(rule.Suffix) - 2)

                SetValue(attributes, newParameter, rule.ParameterAction)
                Exit Sub

            End If

            ' An empty suffix formats the rule value through the mask; every other suffix is
            ' matched against a fixed set of keys.
            Select Case rule.Suffix

                Case String.Empty
                    SetValue(attributes, Me.FormatText(rule.Value, dp), rule.ParameterAction)

                Case StringDecoder.Decode(-2040208984)
                    Me.stem()

                Case StringDecoder.Decode(-2040208569)
                    Me.aoType()
                Case StringDecoder.Decode(-2040208460)
                    Me.Dimension()
                Case StringDecoder.Decode(-2040208476)
                    Me.FlushTextBlock()
                Case StringDecoder.Decode(-2040208491)
                    Me.AddTextPiece()

                ' Runs only when ZA86 import is enabled: the right-trimmed rule value is appended
                ' to the source tag's own text, and the result replaces the target.
                Case StringDecoder.Decode(-2040208506)
                    If _importZA86 Then
                        SetValue(_attributesXE, _tagXE.Value & RTrim(_rule.Value), Rule.RuleParameterActions.replace)
                    End If

                Case StringDecoder.Decode(-2040208398)
                    Me.CheckForTextParts()
                Case StringDecoder.Decode(-2040208413)
                    Me.ValueByKind()
                Case StringDecoder.Decode(-2040208403)
                    Me.ParseCommandLine()
                Case StringDecoder.Decode(-2040208448)
                    Me.aoRank()

                ' Warns only for a non-empty rule value, reporting the tag name plus the source
                ' attribute as the location.
                Case StringDecoder.Decode(-2040202192)
                    If _rule.Value <> String.Empty Then
                        Dim m As String = StringDecoder.Decode(-2040209019)
                        _note.Warn(4011,
                                   _core.MsgText(m, m, _tagXE.Name.ToString),
                                   _tagXE.Attribute(StringDecoder.Decode(-2040207128)).Value)
                        _log.WarnFormat(m, _tagXE.Name.ToString)
                    End If

                Case StringDecoder.Decode(-2040202206)
                    'nothing to do

                Case StringDecoder.Decode(-2040202196)
                    Me.aoPartValue()
                Case StringDecoder.Decode(-2040202237)
                    Me.StemPrefix()
                Case StringDecoder.Decode(-2040202225)
                    Me.StemWithPrefix()

                ' Joins the stem cached by the last StemPrefix call with the unprefixed formatted
                ' stem; FormatStem needs aoRank to have run first.
                Case StringDecoder.Decode(-2040202118)
                    SetValue(_attributesXE, _aoStem & Me.FormatStem(_rule.Value, False, False), _rule.ParameterAction)

                Case StringDecoder.Decode(-2040202134)
                    Me.FormattedWithFlag()

                Case StringDecoder.Decode(-2040202150)
                    ' The rule value with a fixed text appended, written with the rule's own
                    ' action.
                    SetValue(_attributesXE, _rule.Value & StringDecoder.Decode(-2040202166), _rule.ParameterAction)

                Case StringDecoder.Decode(-2040202062)
                    Me.ItemKind()
                Case StringDecoder.Decode(-2040202077)
                    Me.MarkChoice()
                Case StringDecoder.Decode(-2040202096)
                    Me.ValueByState()
                Case StringDecoder.Decode(-2040202109)
                    Me.SplitCode()
                Case StringDecoder.Decode(-2040202098)
                    Me.SetChoice()

                ' When the value equals either of the two fixed codes, the target is set to the
                ' fixed flag value; any other value leaves the target unchanged.
                Case StringDecoder.Decode(-2040201985)
                    Select Case _rule.Value
                        Case StringDecoder.Decode(-2040209369), StringDecoder.Decode(-2040202007)
                            SetValue(_attributesXE, StringDecoder.Decode(-2040202031), Rule.RuleParameterActions.replace)
                    End Select

                ' Compares the upper-cased value, so the match ignores case. The notification is
                ' an error (4013), but the log entry is only a warning.
                Case StringDecoder.Decode(-2040202023)
                    If (Me._rule.Value.ToUpper = StringDecoder.Decode(-2040209369)) Then
                        Dim m As String = StringDecoder.Decode(-2040202040)
                        _note.Error(4013,
                                    _plugin.Core.MsgText(m, m),
                                    _tagXE.Attribute(StringDecoder.Decode(-2040207128)).Value)
                        _log.Warn(m)
                    End If

                Case StringDecoder.Decode(-2040201884)
                    Me.Pct()
                Case StringDecoder.Decode(-2040201899)
                    Me.NegativeAmount()

                ' Appends the rule value directly to the target text with no separator, unlike
                ' SetValue's append action, which inserts one.
                Case StringDecoder.Decode(-2040201910)
                    SetValue(_attributesXE, _attributesXE.Value & _rule.Value, Rule.RuleParameterActions.replace)

                Case StringDecoder.Decode(-2040201804)
                    Me.FormatByCatalog()
                Case StringDecoder.Decode(-2040201821)
                    Me.aoMask()
                Case StringDecoder.Decode(-2040201837)
                    Me.convertDate()
                Case StringDecoder.Decode(-2040201854)
                    Me.ValueIfAO()

                ' A non-blank value for this suffix is logged with the tag, suffix and value, and
                ' reported as error 4011.
                Case StringDecoder.Decode(-2040201844)
                    If _rule.Value.Trim.Length > 0 Then
                        Dim m As String = StringDecoder.Decode(-2040209019)
                        _log.Warn(String.Format(StringDecoder.Decode(-2040201732), _tagXE.Name.ToString, rule.Suffix, rule.Value))
                        _note.Error(4011,
                                    _core.MsgText(m, m, _tagXE.Name.ToString),
                                    _tagXE.Attribute(StringDecoder.Decode(-2040207128)).Value)
                    End If

                ' Unknown suffixes report error 4005 with the suffix and the tag name, but no
                ' source location.
                Case Else
                    Dim m As String = StringDecoder.Decode(-2040201691)
                    _note.Error(4005,
                                _core.MsgText(m, m, rule.Suffix, _tagXE.Name.ToString),
                                String.Empty)

            End Select

        Catch ex As Exception
            _log.Warn(ex)
        End Try

    End Sub

    ''' <summary>
    ''' copies the stem of the actual AO into the target XML (XElement)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub stem()
        Try
            ' When the parent's marker element holds the fixed marker and the rule value is blank,
            ' a fixed default text is formatted instead. If the parent lacks that element, reading
            ' Value throws and nothing is written.
            If _tagXE.Parent.Element(StringDecoder.Decode(-2040201603)).Value = StringDecoder.Decode(-2040201617) AndAlso
                _rule.Value.Trim.Length = 0 Then
                SetValue(_attributesXE, Me.FormatText(StringDecoder.Decode(-2040201638), _lvPrefix), _rule.ParameterAction)
                Exit Sub
            End If

            SetValue(_attributesXE, Me.FormatText(_rule.Value, _lvPrefix), _rule.ParameterAction)

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the formatted value only when the AO type equals one fixed type, or when an XPath
    ''' from the grandparent finds an element; otherwise the target stays unchanged. Failures are
    ''' logged only at debug level.
    ''' </summary>
    Private Sub ValueIfAO()
        Dim xe As XElement

        Try
            If TypeOfAOs() = StringDecoder.Decode(-2040208133) Then
                SetValue(_attributesXE, Me.FormatText(_rule.Value, _lvPrefix), Rule.RuleParameterActions.replace)
                Exit Sub
            End If

            xe = _tagXE.Parent.Parent.XPathSelectElement(StringDecoder.Decode(-2040201655))

            If xe IsNot Nothing Then
                SetValue(_attributesXE, Me.FormatText(_rule.Value, _lvPrefix), Rule.RuleParameterActions.replace)
            End If

        Catch ex As Exception
            _log.Debug(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cached type when set. Otherwise it reads the AO template from the document
    ''' structure and, when that is empty, falls back to the extension of the import buffer's file
    ''' name, which FileInfo returns with its leading dot. A failed lookup returns an empty string
    ''' without caching, so the next call tries again.
    ''' </summary>
    Private Function TypeOfAOs() As String

        If _TypeOfAO.Length > 0 Then
            Return _TypeOfAO
        End If

        Dim actAO As String = String.Empty

        Try
            Dim xeAOtemplate As XElement = _ds.Doc.XPathSelectElement(StringDecoder.Decode(-2040201539))
            actAO = xeAOtemplate.Value

            If actAO.Length = 0 Then
                Dim fi As New System.IO.FileInfo(_import.ImportObject.Buffer.FileName)
                actAO = fi.Extension
                _TypeOfAO = actAO
            Else
                _TypeOfAO = actAO
            End If

        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return actAO
    End Function

    ''' <summary>
    ''' Maps each of the two accepted rule values to its own fixed code; anything else reports error
    ''' 4008 and writes nothing.
    ''' </summary>
    Private Sub aoType()

        Dim m As String

        Try
            Dim ao As String = _rule.Value
            Select Case ao
                Case StringDecoder.Decode(-2040201572)
                    SetValue(_attributesXE, StringDecoder.Decode(-2040208229), Rule.RuleParameterActions.replace)
                Case StringDecoder.Decode(-2040201596)
                    SetValue(_attributesXE, StringDecoder.Decode(-2040208253), Rule.RuleParameterActions.replace)
                Case Else
                    'error, ao not supported
                    m = StringDecoder.Decode(-2040201588)
                    _note.Error(4008,
                                _plugin.Core.MsgText(m, m, _rule.Value),
                                String.Empty)
            End Select
        Catch ex As Exception
            _log.Warn(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the mask unconditionally. Only when its lower-cased form equals the fixed marker is
    ''' the sibling state rewritten: to one code if it currently holds a specific code, otherwise to
    ''' another. There is no local catch, so a missing sibling throws into ApplyRule after the mask
    ''' is already written.
    ''' </summary>
    Private Sub aoMask()
        Dim mask As String = String.Empty

        mask = _rule.Value

        SetValue(_attributesXE, mask, Rule.RuleParameterActions.replace)

        If mask.ToLower = StringDecoder.Decode(-2040201617) Then

            Dim xe As XElement = Sibling(_attributesXE, StringDecoder.Decode(-2040201492))

            If xe.Value = StringDecoder.Decode(-2040201510) Then
                SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040201492)),
                         StringDecoder.Decode(-2040201534),
                         Rule.RuleParameterActions.replace)
            Else
                SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040201492)),
                         StringDecoder.Decode(-2040201596),
                         Rule.RuleParameterActions.replace)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The first rule for an empty target writes the value and, for one special value, also sets a
    ''' flag element under the parent. Later rules combine with the value already present instead of
    ''' overwriting it blindly.
    ''' </summary>
    Private Sub ItemKind()
        Try
            Dim value As String
            Dim choice As String
            Dim xe As XElement
            Dim current As String = _attributesXE.Value
            xe = Nothing

            If current = String.Empty Then
                SetValue(_attributesXE, _rule.Value, Rule.RuleParameterActions.replace)
                value = _rule.Value
                If value = StringDecoder.Decode(-2040201526) Then
                    SetValue(_attributesXE.Parent.Element(XName.Get(StringDecoder.Decode(-2040201422))),
                             StringDecoder.Decode(-2040202031),
                             Rule.RuleParameterActions.replace)
                End If
            Else
                choice = _rule.Value
                Select Case choice
                    ' For these two choices, the choice goes into the sibling. The target keeps
                    ' the choice only if it currently holds the specific code, and otherwise
                    ' becomes the fixed mixed code.
                    Case StringDecoder.Decode(-2040201434), StringDecoder.Decode(-2040201426)
                        xe = Sibling(_attributesXE, StringDecoder.Decode(-2040201450))
                        SetValue(xe, _rule.Value, Rule.RuleParameterActions.replace)
                        If current = StringDecoder.Decode(-2040201510) Then
                            SetValue(_attributesXE, _rule.Value, Rule.RuleParameterActions.replace)
                        Else
                            SetValue(_attributesXE, StringDecoder.Decode(-2040201596), Rule.RuleParameterActions.replace)
                        End If
                    Case StringDecoder.Decode(-2040201510)
                        'nothing to do
                    Case Else
                        SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040201450)), _rule.Value, Rule.RuleParameterActions.replace)
                        SetValue(_attributesXE, StringDecoder.Decode(-2040201596), Rule.RuleParameterActions.replace)
                        Dim m As String = StringDecoder.Decode(-2040201469)
                        _note.Error(4015,
                                    _plugin.Core.MsgText(m, m, _rule.Value),
                                    String.Empty)
                End Select
            End If

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Determines the length of the pos parts from the mask
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub aoRank()
        ' Starts from a zeroed table on every call, so the ranks always describe the latest mask
        ' only.
        Try
            Dim part As String
            Dim i As Integer
            Dim idx As Integer

            For i = 0 To 6
                _aoRank(i) = 0
            Next

            ' Reads the cached _baseOnAOs flag directly rather than calling IsBasedOnAOs, so the
            ' flag must have been set by an earlier call.
            If _baseOnAOs Then
                _aoRank(0) = 2
            End If

            _aoMask = _rule.Value.ToUpper

            ' Reads exactly nine characters. The counts come from the rule value as given, while
            ' _aoMask keeps the upper-cased copy for FormatStem. A shorter mask throws at the
            ' first missing character and leaves the table partly filled, with no TML elements
            ' written. Characters outside the listed classes are ignored.
            For idx = 0 To 8
                part = _rule.Value.Substring(idx, 1)
                Select Case part
                    Case StringDecoder.Decode(-2040208229)
                        _aoRank(1) += 1
                    Case StringDecoder.Decode(-2040208253)
                        _aoRank(2) += 1
                    Case StringDecoder.Decode(-2040208245)
                        _aoRank(3) += 1
                    Case StringDecoder.Decode(-2040208141)
                        _aoRank(4) += 1
                    Case StringDecoder.Decode(-2040201534), StringDecoder.Decode(-2040201335)
                        _aoRank(5) += 1
                    Case StringDecoder.Decode(-2040201231), StringDecoder.Decode(-2040201223)
                        _aoRank(6) += 1
                End Select
            Next

            Dim xe As XElement
            Dim counter As Integer
            Dim valueXE As XElement
            Dim rank As Integer
            Dim tml As XElement = GetTMLObject()
            counter = 0

            ' Numbers only the present parts from 1 upward and writes each part's kind and length
            ' into the TML elements of that number. Example: based on AOs, with two class-1 and
            ' three class-5 characters, the table is {2,2,0,0,0,3,0}. Element 1 gets the rank-0
            ' kind with length 2, element 2 the kind for ranks 1 to 4 with length 2, and element 3
            ' the rank-5 kind with length 3.
            For rank = 0 To 6
                If _aoRank(rank) > 0 Then
                    counter += 1
                    xe = tml.Element(XName.Get(StringDecoder.Decode(-2040201247) & counter.ToString))
                    Select Case rank
                        Case 0
                            SetValue(xe, StringDecoder.Decode(-2040201258), Rule.RuleParameterActions.replace)
                        Case 1, 2, 3, 4
                            SetValue(xe, StringDecoder.Decode(-2040201252), Rule.RuleParameterActions.replace)
                        Case 5
                            SetValue(xe, StringDecoder.Decode(-2040201266), Rule.RuleParameterActions.replace)
                        Case 6
                            SetValue(xe, StringDecoder.Decode(-2040203207), Rule.RuleParameterActions.replace)
                    End Select
                    valueXE = tml.Element(XName.Get(StringDecoder.Decode(-2040203227) & counter.ToString))
                    SetValue(valueXE, CStr(_aoRank(rank)), _rule.ParameterAction)
                End If
            Next

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the prefixed stem so that later StemWithPrefix calls, and the direct suffix case in
    ''' ApplyRule, can prepend it.
    ''' </summary>
    Private Sub StemPrefix()
        Dim result As String

        Try
            result = Me.FormatStem(_rule.Value, False, True)
            _aoStem = result
            SetValue(_attributesXE, result, _rule.ParameterAction)
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' If StemPrefix never ran, _aoStem is Nothing, and VB concatenation treats it as empty, so
    ''' only the formatted part is written.
    ''' </summary>
    Private Sub StemWithPrefix()
        Dim result As String

        Try
            result = Me.FormatStem(_rule.Value, False, False)
            SetValue(_attributesXE, _aoStem & result, _rule.ParameterAction)
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the right-trimmed value into parts whose lengths come from _aoRank(1..6), skipping
    ''' absent parts. After a part, the separator marker is added unless the mask character at that
    ''' part's start is the fixed no-separator marker. Example with ranks 1=2 and 2=3 and the value
    ''' 0112345 with prefix: "01" plus separator, then "12" plus separator, then "345" plus
    ''' separator. Processing stops when the value runs out or is too short for the next part, and
    ''' an exception returns the text built so far.
    ''' </summary>
    Private Function FormatStem(ByRef value As String, ByVal fillZeros As Boolean, ByVal withPrefix As Boolean) As String
        Dim result As String = String.Empty

        Try
            value = RTrim(value)
            Dim idx As Integer
            Dim pos As Integer

            If withPrefix Then
                ' The prefix is always two characters wide: a one-character prefix is padded with
                ' a space on the left, and the prefix position count then starts at 2.
                result = Left(value, 2).PadLeft(2, " "c) & StringDecoder.Decode(-2040206355)
                pos = 2
            Else
                pos = 0
            End If

            For idx = 1 To 6
                If _aoRank(idx) > 0 Then
                    If pos + _aoRank(idx) > value.Length Then
                        Exit For
                    End If
                    result &= value.Substring(pos, _aoRank(idx))
                    If _aoMask.Substring(pos, 1) <> StringDecoder.Decode(-2040201231) Then
                        result &= StringDecoder.Decode(-2040206355)
                    End If
                    pos += _aoRank(idx)
                End If
                If pos >= value.Length Then
                    Exit For
                End If
            Next

            ' Replaces padding spaces by zeros only when fillZeros is set.
            If fillZeros Then
                Return result.Replace(" "c, "0"c)
            End If

        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Reads the four source elements numbered 1 to 4 and sums their parsed values. result stays
    ''' True only when all four are empty. If any is filled and the sum differs from the target's
    ''' child value, a fixed code is set as an attribute on the target. Example: 1, 2 and two
    ''' empties sum to 3, so nothing is marked when the child holds 3. There is no local catch, so a
    ''' missing element throws into ApplyRule.
    ''' </summary>
    Private Sub Dimension()

        Dim result As Boolean = True
        Dim d1 As Double
        Dim dI As Double
        Dim count As Long = 1

        While count <= 4
            Dim value As String = _tagXE.Element(StringDecoder.Decode(-2040203238) & CStr(count)).Value
            result = result And (value.Length = 0)

            dI = NumberParsing.ParseDouble(dI, value)
            d1 += dI

            count += 1
        End While

        If Not result And Not (d1 = ToDouble(_attributesXE.Element(XName.Get(StringDecoder.Decode(-2040209004))).Value)) Then
            _attributesXE.SetAttributeValue(XName.Get(StringDecoder.Decode(-2040208460)), StringDecoder.Decode(-2040208229))
        End If

    End Sub

    ''' <summary>
    ''' Parses with a starting value of 0, which NumberParsing receives as its first argument.
    ''' </summary>
    Private Function ToDouble(ByVal value As String) As Double
        Dim result As Double = 0
        result = NumberParsing.ParseDouble(result, value)
        Return result
    End Function

    ''' <summary>
    ''' Applies the mask character by character with 1-based Mid. The mask is expanded and
    ''' upper-cased first and written back through its ByRef parameter. Input beyond the mask length
    ''' is dropped. Once the input runs out, each position takes one of two fixed fill characters,
    ''' depending on the mask character. A blank value returns an empty string whatever the mask.
    ''' </summary>
    Public Function FormatText(ByRef value As String, ByRef mask As String) As String
        Dim result As String
        Dim pos As Integer
        Dim current As String = String.Empty
        Dim leading As Boolean
        Dim maskChar As String
        Dim idx As Integer
        Dim separator As String = String.Empty

        result = String.Empty
        separator = CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator

        ' Whitespace-only input returns early, so no mask characters or separators are emitted for
        ' it.
        If Trim(value) = String.Empty Then
            Return String.Empty
        End If

        mask = UCase(ExpandRepeat(mask))
        pos = 1
        leading = True

        For idx = 1 To Len(mask)
            If pos <= Len(value) Then
                current = Mid(value, pos, 1)
            ElseIf Mid(mask, idx, 1) = StringDecoder.Decode(-2040208944) Then
                current = StringDecoder.Decode(-2040208944)
            Else
                current = StringDecoder.Decode(-2040208671)
            End If

            maskChar = Mid(mask, idx, 1)

            ' Most mask characters consume one input character. The separator character inserts
            ' the current UI culture's decimal separator, and the skip character is passed over;
            ' neither of these consumes input. leading stays True only until the first input
            ' character actually kept.
            Select Case maskChar
                ' Suppresses the fixed fill character while still leading, so leading fill
                ' characters are dropped. After the first other character, they are copied.
                Case StringDecoder.Decode(-2040203260)
                    Select Case current
                        Case StringDecoder.Decode(-2040208944)
                            If leading Then
                                current = String.Empty
                            End If
                        Case Else
                            leading = False
                    End Select
                    result &= current
                    pos += 1
                Case StringDecoder.Decode(-2040208944)
                    result &= current
                    pos += 1
                    leading = False
                ' Keeps the input character only if it equals one specific character, but consumes
                ' it in every case.
                Case StringDecoder.Decode(-2040203252)
                    If current = StringDecoder.Decode(-2040208325) Then
                        result &= current
                    End If
                    pos += 1
                Case StringDecoder.Decode(-2040206355)
                    result &= separator
                    leading = False
                Case StringDecoder.Decode(-2040206363)
                    'skip this mask character
                Case StringDecoder.Decode(-2040203148)
                    result &= current
                    pos += 1
                    leading = False
                ' Emits a fixed character in place of the input character, which is consumed and
                ' discarded.
                Case StringDecoder.Decode(-2040203140)
                    result &= StringDecoder.Decode(-2040208671)
                    pos += 1
                    leading = False
                Case Else
                    result &= current
                    pos += 1
                    leading = False
            End Select
        Next

        Return result
    End Function

    ''' <summary>
    ''' Expands the first repeat marker that is followed only by digits into that many copies of the
    ''' character before the marker. With the marker at index 4 and the digits 3, the result is the
    ''' first 3 characters followed by three copies of the character at index 3.
    ''' </summary>
    Public Function ExpandRepeat(ByRef value As String) As String
        Dim result As String
        Dim pos As Integer
        Dim expanded As String = String.Empty
        Dim count As Long
        Dim repeated As String

        Try
            ' A marker at index 0 or no marker returns the value unchanged. A marker followed by
            ' anything other than digits leaves expanded empty, so an empty string is returned. A
            ' count too large for CInt throws, and the original value is returned.
            pos = value.IndexOf(StringDecoder.Decode(-2040206379))
            If pos > 0 Then
                If Me.IsDigitsOnly(value.Substring(pos + 1)) Then
                    count = NumberParsing.ParseLong(count, value.Substring(pos + 1))
                    repeated = value.Substring(pos - 1, 1)
                    If pos - 1 >= 0 Then
                        expanded = Left(value, pos - 1)
                    End If
                    expanded &= String.Concat(Enumerable.Repeat(repeated, CInt(count)))
                End If
            Else
                expanded = value
            End If
            result = expanded
        Catch ex As Exception
            _log.Warn(ex)
            result = value
        End Try

        Return result
    End Function

    ''' <summary>
    ''' An empty string is rejected; otherwise each character must occur in the fixed set of allowed
    ''' characters.
    ''' </summary>
    Public Function IsDigitsOnly(ByRef value As String) As Boolean
        If value.Length = 0 Then
            Return False
        End If

        For idx As Integer = 0 To value.Length - 1
            If Not StringDecoder.Decode(-2040203164).Contains(value.Substring(idx, 1)) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Reports a missing target as error 4017, naming the expected element, instead of letting the
    ''' write fail and be logged.
    ''' </summary>
    Private Sub SetValue(ByVal xe As XElement, ByVal value As String, ByVal action As Rule.RuleParameterActions, ByVal name As String)
        If xe Is Nothing Then
            Dim m As String = StringDecoder.Decode(-2040203179)
            _note.Error(4017,
                        _plugin.Core.MsgText(m, m, name),
                        String.Empty)
            Exit Sub
        End If

        SetValue(xe, value, action)
    End Sub

    ''' <summary>
    ''' Right-trims the value before every action. Append joins with the fixed separator only when
    ''' the element already has text, and ignoreIfPresent writes only into an empty element, so the
    ''' first value wins. A Nothing target throws inside the Try and is logged as an error.
    ''' </summary>
    Private Sub SetValue(ByVal xe As XElement, ByVal value As String, ByVal action As Rule.RuleParameterActions)
        Try
            value = RTrim(value)
            Select Case action
                Case Rule.RuleParameterActions.replace
                    xe.Value = value
                Case Rule.RuleParameterActions.append
                    If xe.Value.Length = 0 Then
                        xe.Value = value
                    Else
                        xe.Value = xe.Value & StringDecoder.Decode(-2040208238) & value
                    End If
                Case Rule.RuleParameterActions.ignoreIfPresent
                    If xe.Value.Length = 0 Then
                        xe.Value = value
                    End If
            End Select
        Catch ex As Exception
            _log.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets a caller write out pending pieces regardless of the current tag. The flush still reads
    ''' _tagXE.Name first, so before any ApplyRule call it throws, logs and writes nothing.
    ''' </summary>
    Public Sub RefreshTextBlock()
        _forceFlush = True
        FlushTextBlock()
        _forceFlush = False
    End Sub

    ''' <summary>
    ''' Writes the collected text pieces into the target element and starts a new collection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FlushTextBlock()
        Dim result As String = String.Empty
        Dim idx As Integer
        Dim sb As StringBuilder

        ' A flush happens for one tag name only while ZA86 import is off, for a second tag name
        ' always, and whenever a flush is forced.
        Try
            If (_tagXE.Name.ToString = StringDecoder.Decode(-2040208814) And Not _importZA86) OrElse
               _tagXE.Name.ToString = StringDecoder.Decode(-2040208797) OrElse
               _forceFlush Then

                ' The first flush has no captured element, so it writes nothing and only starts
                ' collecting.
                If _textXE IsNot Nothing Then

                    result = String.Empty

                    If _GAEB90Texts IsNot Nothing Then

                        sb = New StringBuilder

                        ' result collects the codes of pieces marked with either of the two
                        ' text-type codes. When any are present, ConvertText builds the text with
                        ' markup; otherwise the pieces are joined with the fixed separator.
                        For idx = 0 To _GAEB90Texts.Count - 1

                            Select Case _GAEB90Texts(idx).TextElement
                                Case StringDecoder.Decode(-2040201410), StringDecoder.Decode(-2040203075)
                                    result &= _GAEB90Texts(idx).TextElement
                            End Select

                            sb.Append(_GAEB90Texts(idx).Text)
                            If idx <> _GAEB90Texts.Count - 1 Then
                                sb.Append(StringDecoder.Decode(-2040208238))
                            End If
                        Next

                        If result <> String.Empty Then
                            SetValue(_textXE, ConvertText(_GAEB90Texts, True), Rule.RuleParameterActions.replace)
                        Else
                            SetValue(_textXE, sb.ToString, Rule.RuleParameterActions.replace)
                        End If

                        ' The first code takes precedence. Its flag goes to one of two siblings
                        ' chosen by the captured element's name, and only when the first code is
                        ' absent does the second code's flag get set. The named SetValue overload
                        ' reports a missing sibling.
                        If result <> String.Empty Then

                            If result.Contains(StringDecoder.Decode(-2040201410)) Then
                                If _textXE.Name.ToString = StringDecoder.Decode(-2040203099) Then
                                    SetValue(Sibling(_textXE, StringDecoder.Decode(-2040203116)),
                                             StringDecoder.Decode(-2040202031),
                                             Rule.RuleParameterActions.replace,
                                             StringDecoder.Decode(-2040203116))
                                Else
                                    SetValue(Sibling(_textXE, StringDecoder.Decode(-2040203131)),
                                             StringDecoder.Decode(-2040202031),
                                             Rule.RuleParameterActions.replace,
                                             StringDecoder.Decode(-2040203131))
                                End If

                            ElseIf result.Contains(StringDecoder.Decode(-2040203075)) Then
                                SetValue(Sibling(_textXE, StringDecoder.Decode(-2040203014)),
                                         StringDecoder.Decode(-2040202031),
                                         Rule.RuleParameterActions.replace,
                                         StringDecoder.Decode(-2040203014))
                            End If

                        End If

                    End If
                End If

                ' The current target becomes the destination of the next flush, and a fresh list
                ' replaces the written pieces.
                _textXE = _attributesXE
                _GAEB90Texts = New List(Of GAEB90Text)

            End If

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    Private Sub AddTextPiece()
        Try
            ' Collects pieces only while ZA86 import is off, or for the one tag name. Or evaluates
            ' both operands.
            If Not _importZA86 Or _tagXE.Name.ToString = StringDecoder.Decode(-2040208797) Then
                Dim element As New GAEB90Text
                element.Text = RTrim(_rule.Value)
                ' The piece keeps the sibling KNr, which ConvertText later uses to group
                ' consecutive pieces.
                element.KNr = Sibling(_tagXE, StringDecoder.Decode(-2040203029)).Value.Trim

                ' For this tag the piece gets the first text-type code only when a KNr is present;
                ' otherwise its code comes from a sibling element.
                If _tagXE.Name.ToString = StringDecoder.Decode(-2040208797) Then
                    If element.KNr.Length > 0 Then
                        element.TextElement = StringDecoder.Decode(-2040201410)
                    End If
                Else
                    element.TextElement = Sibling(_tagXE, StringDecoder.Decode(-2040203055)).Value.Trim
                End If

                ' The list exists only after a flush has created it; before that, Add throws and
                ' the piece is logged and lost.
                _GAEB90Texts.Add(element)
            End If
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one text out of the collected text pieces
    ''' </summary>
    ''' <param name="texts"></param>
    ''' <param name="onlyText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertText(ByVal texts As IList(Of GAEB90Text), ByVal onlyText As Boolean) As String

        Dim kNrBefore As String
        Dim kNrNext As String

        Dim oBefore As String
        Dim oNext As String
        Dim uLast As String
        Dim aoText As String

        Dim aktOeT2 As String
        Dim aktZeit As StringBuilder
        Dim element As GAEB90Text

        Dim _IsTextType02 As Boolean

        Dim index As Integer

        Try

            kNrBefore = String.Empty
            oBefore = String.Empty
            uLast = String.Empty
            oNext = String.Empty
            aoText = String.Empty

            aktZeit = New StringBuilder

            _IsTextType02 = False

            For index = 0 To texts.Count - 1

                element = texts(index)

                ' Square brackets in the pieces are replaced by braces; the pieces in the list are
                ' changed in place.
                element.Text = element.Text.Replace("["c, "{"c)
                element.Text = element.Text.Replace("]"c, "}"c)

                kNrNext = String.Empty

                If (index + 1 <= texts.Count - 1) Then
                    kNrNext = texts(index + 1).KNr
                End If

                ' Any piece with either text-type code makes the whole text go through
                ' CreateLongText afterwards.
                Select Case texts(index).TextElement
                    Case StringDecoder.Decode(-2040201410), StringDecoder.Decode(-2040203075)
                        _IsTextType02 = True
                End Select

                ' Opening markup carries the piece's code and KNr and is written only when the KNr
                ' changes and the piece has a code.
                If element.KNr = kNrBefore OrElse element.TextElement.Length = 0 Then
                    oBefore = String.Empty
                    uLast = String.Empty
                Else
                    oBefore = StringDecoder.Decode(-2040203044) & element.TextElement & element.KNr
                    uLast = StringDecoder.Decode(-2040203067)
                End If

                ' Closing markup is written on the last piece of a run of equal KNr.
                If (element.KNr = kNrNext) Then
                    oNext = String.Empty
                    aoText = String.Empty
                Else

                    If (element.KNr = kNrBefore AndAlso element.TextElement.Length = 0) Then
                        oNext = String.Empty
                        aoText = String.Empty
                    Else
                        oNext = StringDecoder.Decode(-2040203059)
                        aoText = StringDecoder.Decode(-2040203059)
                    End If
                End If

                ' No separator goes before the first piece; the integer length is treated as False
                ' when zero.
                If aktZeit.Length Then

                    If onlyText Then
                        If (element.TextElement.Length = 0) OrElse (element.KNr <> kNrBefore) Then
                            ' Linefeed only, if new KNr
                            aktZeit.Append(StringDecoder.Decode(-2040208238))
                        End If

                    Else
                        aktZeit.Append(StringDecoder.Decode(-2040208238))
                    End If
                End If

                aktZeit.Append(oBefore & uLast & element.Text & aoText & oNext)

                kNrBefore = element.KNr
            Next

            If _IsTextType02 Then
                aktOeT2 = CreateLongText(aktZeit)
            Else
                aktOeT2 = aktZeit.ToString
            End If

        Catch ex As Exception
            _log.Warn(ex)
            ' A piece without a code object throws at the length checks, and then an empty text is
            ' returned.
            aktOeT2 = String.Empty
        End Try

        Return aktOeT2

    End Function

    ''' <summary>
    ''' Returns the text unchanged unless the fixed pattern matches. Otherwise, for each opening
    ''' marker, it finds the following inner marker, the part-end marker, and two fixed delimiter
    ''' characters between them.
    ''' </summary>
    Private Function CreateLongText(ByVal aktZeit As StringBuilder) As String

        Dim actHC As String
        Dim actPositionOfMeta As Int32
        Dim posBeginOfPartEnd As Int32
        Dim posEndOfTextTypeEnd As Int32
        Dim posEndOfTextTypeBegin As Int32
        Dim actPART As String
        Dim actID As String
        Dim result As String

        Try
            actHC = aktZeit.ToString

            Dim matchCollection As MatchCollection
            Dim findMatchCollection As New Regex(StringDecoder.Decode(-2040202955))
            matchCollection = findMatchCollection.Matches(actHC)

            If matchCollection.Count = 0 Then
                Return actHC
            End If

            actPositionOfMeta = actHC.IndexOf(StringDecoder.Decode(-2040203044))
            actPositionOfMeta = actHC.IndexOf(StringDecoder.Decode(-2040203067), actPositionOfMeta + 3)
            posBeginOfPartEnd = actHC.IndexOf(StringDecoder.Decode(-2040202978), actPositionOfMeta)

            posEndOfTextTypeBegin = 0
            posEndOfTextTypeEnd = 0

            actPART = String.Empty
            actID = String.Empty

            While actPositionOfMeta > 0 AndAlso posBeginOfPartEnd > 0

                posEndOfTextTypeBegin = actHC.IndexOf(StringDecoder.Decode(-2040208545), actPositionOfMeta)
                posEndOfTextTypeEnd = actHC.IndexOf(StringDecoder.Decode(-2040208545), posEndOfTextTypeBegin + 1)

                ' The block is rewritten only when both delimiters lie before the part end;
                ' otherwise the scan moves on.
                If posEndOfTextTypeBegin > 0 And posEndOfTextTypeEnd > 0 AndAlso posEndOfTextTypeEnd < posBeginOfPartEnd Then

                    actPART = actHC.Substring(actPositionOfMeta + 1, posEndOfTextTypeBegin - actPositionOfMeta - 1)

                    ' Moves the character at the inner marker position behind the part text. The
                    ' length stays the same, so the delimiter and part-end positions found earlier
                    ' stay valid for the next step.
                    If actPART.Trim.Length > 0 Then
                        actHC = Left(actHC, actPositionOfMeta + 1) & actHC.Substring(actPositionOfMeta + 1 + Len(actPART))
                        actHC = Left(actHC, actPositionOfMeta) & actPART & actHC.Substring(actPositionOfMeta)
                    End If

                    actID = actHC.Substring(posEndOfTextTypeEnd + 1, posBeginOfPartEnd - posEndOfTextTypeEnd - 1)

                    ' Drops the second delimiter and the part-end character, and puts the closing
                    ' marker in front of the identifier text.
                    If actID.Trim.Length > 0 Then
                        actHC = Left(actHC, posEndOfTextTypeEnd) & StringDecoder.Decode(-2040203059) & actID & actHC.Substring(posBeginOfPartEnd + 1)
                    End If
                End If

                ' Searching resumes after the previous part end and stops when no further opening
                ' marker exists.
                actPositionOfMeta = actHC.IndexOf(StringDecoder.Decode(-2040203044), posBeginOfPartEnd + 1)
                If actPositionOfMeta = -1 Then
                    Exit While
                End If
                actPositionOfMeta = actHC.IndexOf(StringDecoder.Decode(-2040203067), actPositionOfMeta + 3)
                posBeginOfPartEnd = actHC.IndexOf(StringDecoder.Decode(-2040202978), actPositionOfMeta)

            End While

            result = actHC

        Catch ex As Exception
            _log.Warn(ex)
            Return String.Empty
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Copies the source text into the target and into a root element chosen by the target's name.
    ''' For one name, a second root value is copied as well. If that source path is missing, reading
    ''' Value throws, and the copy is skipped and logged.
    ''' </summary>
    Private Sub CheckForTextParts()
        Try
            Dim text As String = _tagXE.Value

            SetValue(_attributesXE, text, _rule.ParameterAction)

            If _attributesXE.Name.ToString = StringDecoder.Decode(-2040203001) Then
                SetValue(_rootXE.XPathSelectElement(StringDecoder.Decode(-2040202995)), text, _rule.ParameterAction)
                SetValue(_rootXE.XPathSelectElement(StringDecoder.Decode(-2040202909)), _rootXE.XPathSelectElement(StringDecoder.Decode(-2040202922)).Value, _rule.ParameterAction)
            Else
                SetValue(_rootXE.XPathSelectElement(StringDecoder.Decode(-2040202934)), text, _rule.ParameterAction)
            End If

        Catch ex As Exception
            _log.Warn(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A blank value writes nothing. A value without the separator marker gets warning 4016 and is
    ''' written unchanged.
    ''' </summary>
    Private Sub convertDate()
        Dim newDate As String
        Dim m As String
        Dim myDay As String
        Dim myMonth As String
        Dim myYear As String

        Try
            newDate = _rule.Value.Trim
            If newDate.Length = 0 Then
                Exit Sub
            End If

            If Not newDate.Contains(StringDecoder.Decode(-2040206355)) Then
                m = StringDecoder.Decode(-2040202817)
                _note.Warn(4016,
                           _plugin.Core.MsgText(m, m),
                           _tagXE.Attribute(StringDecoder.Decode(-2040207128)).Value)
                _log.WarnFormat(m, newDate)
            Else
                ' Expects two-digit day, month and year at fixed positions 0, 3 and 6; shorter
                ' input throws and nothing is written. DateSerial rolls out-of-range days or
                ' months over into the next month or year instead of failing.
                myDay = newDate.Substring(0, 2)
                myMonth = newDate.Substring(3, 2)
                myYear = newDate.Substring(6, 2)

                newDate = DateSerial(CInt(myYear), CInt(myMonth), CInt(myDay)).ToString(StringDecoder.Decode(-2040202851))
            End If

            SetValue(_attributesXE, newDate, Rule.RuleParameterActions.replace)
        Catch ex As Exception
            _log.Warn(ex)
        End Try

    End Sub

    ''' <summary>
    ''' For a numeric stem, the source value comes from a sibling whose name is derived from the tag
    ''' name by a fixed replacement, and it is formatted with the Format of one catalog entry.
    ''' Otherwise the rule value is formatted through the mask. A missing catalog key throws and
    ''' nothing is written.
    ''' </summary>
    Private Sub FormatByCatalog()
        Dim catalog As CatalogObject
        Dim xe As XElement
        Dim name As String

        Try
            If IsNumericStem() Then
                name = _tagXE.Name.ToString.Replace(StringDecoder.Decode(-2040209004), StringDecoder.Decode(-2040202766))
                xe = Sibling(_tagXE, name)
                Dim format As String
                Dim value As String = xe.Value
                catalog = CType(_map(StringDecoder.Decode(-2040202757)).SubObjects.Item(StringDecoder.Decode(-2040202766)), CatalogObject)
                format = catalog.Format
                SetValue(_attributesXE, Me.FormatText(value, format), _rule.ParameterAction)
                Exit Sub
            End If

            SetValue(_attributesXE, Me.FormatText(_rule.Value, _lvPrefix), _rule.ParameterAction)

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' True only for a blank rule value when the AO type equals the fixed type, or when the
    ''' parent's sibling holds the fixed marker. Lookup failures in the second test are swallowed,
    ''' which yields False.
    ''' </summary>
    Private Function IsNumericStem() As Boolean
        Try
            If _rule.Value.Trim.Length = 0 Then
                If TypeOfAOs() = StringDecoder.Decode(-2040208133) Then
                    Return True
                End If

                Try
                    Dim xe As XElement = Sibling(_tagXE.Parent, StringDecoder.Decode(-2040202778))
                    If xe.Element(StringDecoder.Decode(-2040201603)).Value = StringDecoder.Decode(-2040201617) Then
                        Return True
                    End If
                Catch
                End Try

                Return False
            End If

            Return False
        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Delegates to the core XML helper; callers pass the result on, so a missing sibling surfaces
    ''' in SetValue or in a Value read.
    ''' </summary>
    Private Function Sibling(ByVal xe As XElement, ByVal name As String) As XElement
        Return _core.XML.SiblingElem(xe, name)
    End Function

    ''' <summary>
    ''' Converts a factor into a percentage value
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Pct()
        Try
            Dim factor As Double
            ' Inserts the decimal marker after the first character. A factor of 0.875 gives (1 −
            ' 0.875) × 100 = 12.5, rounded to four places and written with the fixed suffix in the
            ' current culture's format. A factor of zero, a negative factor or an unparsable value
            ' writes nothing, and a factor above 1 yields a negative percentage.
            Dim value As String = _rule.Value.Substring(0, 1) & StringDecoder.Decode(-2040207562) & _rule.Value.Substring(1)
            factor = ToDouble(value)
            If factor > 0 Then
                factor = Math.Round((1 - factor) * 100, 4)
                SetValue(_attributesXE, factor.ToString & StringDecoder.Decode(-2040202771), Rule.RuleParameterActions.replace)
            End If
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    Private Sub NegativeAmount()
        Try
            ' Inserts the decimal marker before the last two characters and negates the result, so
            ' digits read as 123.45 give -123.45. A value shorter than two characters makes Left
            ' throw, and nothing is written.
            Dim value As String = Left(_rule.Value, _rule.Value.Length - 2) & StringDecoder.Decode(-2040207562) & Right(_rule.Value, 2)
            Dim amount As Double = ToDouble(value) * -1
            SetValue(_attributesXE, amount.ToString, Rule.RuleParameterActions.replace)
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the formatted value and then sets a fixed flag on a sibling; the flag is written even
    ''' when the value is blank.
    ''' </summary>
    Private Sub FormattedWithFlag()
        Try
            SetValue(_attributesXE, Me.FormatText(_rule.Value, _lvPrefix), _rule.ParameterAction)
            SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202795)), StringDecoder.Decode(-2040202031), Rule.RuleParameterActions.replace)
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the rule value first. If the state sibling holds the specific code, the state takes
    ''' the rule value, or another fixed code when the value equals the first text-type code.
    ''' Otherwise the value just written is replaced by the mixed code.
    ''' </summary>
    Private Sub ValueByState()
        Try
            SetValue(_attributesXE, _rule.Value, Rule.RuleParameterActions.replace)
            Dim xe As XElement = Sibling(_attributesXE, StringDecoder.Decode(-2040201492))

            If xe.Value = StringDecoder.Decode(-2040201510) Then
                If _rule.Value = StringDecoder.Decode(-2040201410) Then
                    SetValue(xe, StringDecoder.Decode(-2040202815), Rule.RuleParameterActions.replace)
                Else
                    SetValue(xe, _rule.Value, Rule.RuleParameterActions.replace)
                End If
            Else
                SetValue(_attributesXE, StringDecoder.Decode(-2040201596), Rule.RuleParameterActions.replace)
            End If
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first three characters go to the target and the last one to a sibling; for short values,
    ''' Left and Right return the whole string, so both receive it.
    ''' </summary>
    Private Sub SplitCode()
        Try
            Dim first As String = Left(_rule.Value, 3)
            Dim last As String = Right(_rule.Value, 1)
            SetValue(_attributesXE, first, Rule.RuleParameterActions.replace)
            SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202807)), last, Rule.RuleParameterActions.replace)
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    Private Sub SetChoice()
        Try
            Dim m As String
            Dim message As String

            ' One value is copied into three siblings, a second value sets the target flag, and
            ' any other value reports error 4018 with the tag name and value.
            Select Case _rule.Value
                Case StringDecoder.Decode(-2040202693)
                    SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040201492)), StringDecoder.Decode(-2040202693), Rule.RuleParameterActions.replace)
                    SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202717)), StringDecoder.Decode(-2040202693), Rule.RuleParameterActions.replace)
                    SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202733)), StringDecoder.Decode(-2040202693), Rule.RuleParameterActions.replace)
                Case StringDecoder.Decode(-2040201434)
                    SetValue(_attributesXE, StringDecoder.Decode(-2040202031), Rule.RuleParameterActions.replace)
                Case Else
                    m = StringDecoder.Decode(-2040202723)
                    _log.WarnFormat(m, _tagXE.Name, _rule.Value, StringDecoder.Decode(-2040208238))
                    message = _plugin.Core.MsgText(m, m, _tagXE.Name.ToString, _rule.Value, StringDecoder.Decode(-2040208238))
                    _note.Error(4018, message, _tagXE.Attribute(StringDecoder.Decode(-2040207128)).Value)
            End Select
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only one value has an effect: it flags the target and moves the state sibling to one of two
    ''' codes depending on its current content. Any other value is ignored without a message.
    ''' </summary>
    Private Sub MarkChoice()
        Dim xe As XElement

        Try
            Select Case _rule.Value
                Case StringDecoder.Decode(-2040201572)
                    SetValue(_attributesXE, StringDecoder.Decode(-2040202031), Rule.RuleParameterActions.replace)
                    xe = Sibling(_attributesXE, StringDecoder.Decode(-2040201492))
                    Select Case xe.Value
                        Case StringDecoder.Decode(-2040201510)
                            SetValue(xe, StringDecoder.Decode(-2040201572), Rule.RuleParameterActions.replace)
                        Case Else
                            SetValue(xe, StringDecoder.Decode(-2040201596), Rule.RuleParameterActions.replace)
                    End Select
            End Select
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the length of the right-trimmed sibling value to a part number, shifted by one when the
    ''' list is based on AOs. The rule value is written into that numbered TML element with
    ''' ignoreIfPresent, so the first value for a part wins.
    ''' </summary>
    Private Sub aoPartValue()
        Dim value As String
        Dim offset As Integer
        Dim length As Integer
        Dim partIndex As Integer

        Try
            offset = 0
            If IsBasedOnAOs() Then
                offset = 1
            End If

            value = Sibling(_tagXE, StringDecoder.Decode(-2040208173)).Value
            value = RTrim(value)
            length = value.Length

            If length > 0 Then
                partIndex = lengthOfTheParts(length)
                ' Called for its side effect of filling _ObjectXE, which is read directly on the
                ' next line.
                GetTMLObject()
                SetValue(_ObjectXE.Element(XName.Get(StringDecoder.Decode(-2040202608) & (partIndex + offset).ToString)),
                         _rule.Value,
                         Rule.RuleParameterActions.ignoreIfPresent)
            End If

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the pos part whose summed length matches the given length
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function lengthOfTheParts(ByVal length As Int32) As Int32
        Dim res As Int32
        Dim i As Integer = 0

        Try
            For i = 1 To 4
                res += _aoRank(i)
                If res = length Then
                    Return i
                End If
            Next
        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return i
    End Function

    Private Function IsBasedOnAOs() As Boolean
        Try
            If _baseOnAOsChecked Then
                Return _baseOnAOs
            End If

            ' Compares a document flag with a fixed code. If the flag is missing, the exception is
            ' logged and the previous value of _baseOnAOs is returned.
            Dim xe As XElement = _tagXE.Document.XPathSelectElement(StringDecoder.Decode(-2040202623))
            _baseOnAOs = (xe.Value = StringDecoder.Decode(-2040209369))
        Catch ex As Exception
            _log.Warn(ex)
        End Try

        Return _baseOnAOs
    End Function

    ''' <summary>
    ''' Gets or creates the TML object of a fixed type under the root once and reuses it. A failure
    ''' leaves it Nothing, so the next call tries again.
    ''' </summary>
    Private Function GetTMLObject() As XElement
        Try
            If _ObjectXE Is Nothing Then
                _ObjectXE = _import.TMLSupport.GetTMLObject(_rootXE, StringDecoder.Decode(-2040202521), True)
            End If
        Catch ex As Exception
            _log.Warn(ex)
            Return _ObjectXE
        End Try

        Return _ObjectXE
    End Function

    ''' <summary>
    ''' The kind sibling decides the destination: one kind writes into the target, a second into a
    ''' named sibling, and any other kind reports error 4009 with the source attribute.
    ''' </summary>
    Private Sub ValueByKind()
        Try
            Dim kind As String = Sibling(_tagXE, StringDecoder.Decode(-2040202544)).Value
            Dim m As String

            Select Case kind
                Case StringDecoder.Decode(-2040208229)
                    SetValue(_attributesXE, Me.FormatText(_rule.Value, _lvPrefix), Rule.RuleParameterActions.replace)
                Case StringDecoder.Decode(-2040208253)
                    SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202557)), Me.FormatText(_rule.Value, _lvPrefix), Rule.RuleParameterActions.replace)
                Case Else
                    m = StringDecoder.Decode(-2040202545)
                    _note.Error(4009,
                                _plugin.Core.MsgText(m, m, kind),
                                _core.XML.AttributeValue(_tagXE, StringDecoder.Decode(-2040207128)))
                    _log.WarnFormat(m, kind)
            End Select

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    Private Sub ParseCommandLine()
        Dim args As ArgumentParser
        Dim idx As Integer
        Dim sb As StringBuilder
        Dim xe As XElement
        Dim value As String
        Dim line As String
        Dim tml As XElement

        Try
            ' Only a rule value that ArgumentParser treats as a switch starts parsing; anything
            ' else leaves the target untouched.
            If Not ArgumentParser.IsSwitch(_rule.Value) Then
                Exit Sub
            End If

            sb = New StringBuilder
            xe = _tagXE
            line = String.Empty

            ' Collects the child text of the current tag and of following elements with the fixed
            ' name, appended without separators, until another switch line or a different element
            ' appears. A following non-element node fails the cast and throws, so nothing is
            ' written.
            Do
                line = _core.XML.ChildNodeText(xe, StringDecoder.Decode(-2040202491), String.Empty, StringDecoder.Decode(-2040208238))
                If sb.Length = 0 Then
                    sb.Append(line)
                Else
                    If ArgumentParser.IsSwitch(line) Then
                        Exit Do
                    End If
                    sb.Append(line)
                End If

                xe = CType(xe.NextNode, XElement)
                If xe Is Nothing Then
                    Exit Do
                End If
                If xe.Name.ToString <> StringDecoder.Decode(-2040209139) Then
                    Exit Do
                End If
            Loop

            value = _rule.Value
            ' Values longer than 12 characters are cut to the trimmed ten characters starting at
            ' index 2.
            If value.Length > 12 Then
                value = Trim(value.Substring(2, 10))
            End If

            args = New ArgumentParser(sb.ToString)

            SetValue(_attributesXE, value, Rule.RuleParameterActions.replace)
            SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202377)), args.GetFileName(), Rule.RuleParameterActions.replace)
            SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202394)), args.GetOutputPath(), Rule.RuleParameterActions.replace)
            SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202410)), args.GetMode(), Rule.RuleParameterActions.replace)
            SetValue(Sibling(_attributesXE, StringDecoder.Decode(-2040202403)), args.GetLanguage(), Rule.RuleParameterActions.replace)

            ' Each parsed item gets its own new TML object under the target's parent, holding its
            ' key, value and label.
            For idx = 0 To args.GetItems().Count - 1
                tml = _import.TMLSupport.GetTMLObject(_attributesXE.Parent, StringDecoder.Decode(-2040202418), False)
                SetValue(tml.Element(StringDecoder.Decode(-2040202307)), args.GetItems()(idx).GetKey(), Rule.RuleParameterActions.replace)
                SetValue(tml.Element(StringDecoder.Decode(-2040202327)), args.GetItems()(idx).GetValue(), Rule.RuleParameterActions.replace)
                SetValue(tml.Element(StringDecoder.Decode(-2040202342)), args.GetItems()(idx).GetLabel(), Rule.RuleParameterActions.replace)
            Next

        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

#End Region

End Class
