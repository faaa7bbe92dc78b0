Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports log4net
Imports ObjectFactory.Contracts
Imports ChangeTracker.Contracts
Imports EntityStore.Contracts
Imports UIControls.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Compare.Contracts

''' <summary>
''' Holds compare templates keyed by name and persists each one to the entity store as Base64 text
''' under a dot-separated part path. The public constructor must run Initialize before reading the
''' XML, because loading, adding and saving use the factory, store, log and part path that
''' Initialize sets. Each XML template is configured from its attributes and the native
''' field-settings callback, added, and saved at once. The current template is tracked separately by
''' position (CurrentIndex) and by name (CurrentTemplateName). Disposing saves every template again.
''' </summary>
<Serializable()> _
Public Class Templates
    Inherits Dictionary(Of String, ITemplate)
    Implements ITemplates, IDisposable

    ''' <summary>
    ''' The base restores the dictionary entries but none of the private fields; Initialize is what
    ''' fills them and re-attaches Owner and a change tracker to each restored template.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub


    Private _Log As ILog = Nothing
    Private _Store As IEntityStore = Nothing
    Private _Part As String = String.Empty
    Private _TemplatesPart As String = String.Empty
    Private _Factory As IObjectFactory = Nothing
    Private _Core As ICore = Nothing
    Private _Notifier As IPlugin = Nothing
    Private _Index As Integer = -1
    Private _LoadFieldSettings As ITemplates.LoadPosFieldSettings
    '
    Public Sub New(factory As IObjectFactory, part As String, location As DirectoryInfo, dlgPtr As IntPtr)
        '
        Try
            ' Ctor new Templates()
            Initialize(factory, part)

            ' dlgPtr must point to a native function matching the LoadPosFieldSettings signature;
            ' the resulting delegate is invoked once per loaded template to fill its
            ' PosFieldSettings.
            _LoadFieldSettings = CType(Marshal.GetDelegateForFunctionPointer(dlgPtr, GetType(ITemplates.LoadPosFieldSettings)), ITemplates.LoadPosFieldSettings)

            ' Reads a file named exactly "Templates" with no extension. Descendants starts below
            ' the root, so Template elements count only inside a nested Templates element and not
            ' directly under the root; ToList snapshots them before any are added.
            Dim doc As XDocument = XDocument.Load(Path.Combine(location.FullName, "Templates"))
            For Each xe As XElement In doc.Root.Descendants("Templates").Descendants("Template").ToList
                _LoadTemplates(xe, _LoadFieldSettings)
            Next
        Catch
            Throw
        End Try
    End Sub
    '
    ''' <summary>
    ''' Initialisierung, Instanziierung der Private Felder die initialisiert
    ''' werden können als New()
    ''' 
    ''' </summary>
    ''' <param name="factory"></param>
    ''' <param name="part"></param>
    ''' <remarks></remarks>
    Public Sub Initialize(factory As IObjectFactory, part As String) Implements ITemplates.Initialize
        ' The part path turns directory separators into dots, e.g. part "Compare\Settings" gives
        ' "Compare.Settings.Templates", which Save, Remove and Clear use as the store location.
        Try
            '
            ' Part
            _Part = part
            ' Factory
            _Factory = factory
            ' Initialisieren von Member
            _Core = _Factory.Resolve(Of ICore)("Core")
            ' Store
            _Store = _Core.Settings.All
            ' Notifier
            _Notifier = factory.Resolve(Of IPlugin)("Notifier", _Factory)
            ' TemplatesPart
            _TemplatesPart = Path.Combine(_Part, "Templates").Replace("\"c, "."c)
            ' Logger
            _Log = LogManager.GetLogger(GetType(Templates))
            '
            For Each xkvp As KeyValuePair(Of String, ITemplate) In Me
                ' Templates already in the dictionary, e.g. from deserialization, are linked back
                ' to this owner and each gets its own change tracker resolved for it.
                xkvp.Value.Owner = Me
                xkvp.Value.ChangeTracker = _Factory.Resolve(Of IChangeTracker)("ChangeTracker", xkvp.Value)
            Next
        Catch
            Throw
        End Try
    End Sub
    ' Meldungstext über den Notifier ermitteln
    Friend Function GetMessageText(text As String, key As String) As String
        Try
            ' Any failure, including a missing notifier, one that is not an INotifier, or an error
            ' in MsgText, falls back to returning the untranslated text.
            Return CType(_Notifier, INotifier).MsgText(text, key)
        Catch
            Return text
        End Try
    End Function
    ''' <summary>
    ''' Save() and Remove read this value at call time, so changing it redirects later store
    ''' operations.
    ''' </summary>
    Public Property TemplatesPart() As String Implements ITemplates.TemplatesPart
        Get
            Return _TemplatesPart
        End Get
        Set(value As String)
            _TemplatesPart = value
        End Set
    End Property
    ' Aktuelle Vorlage
    Public Property CurrentTemplateName As String Implements ITemplates.CurrentTemplateName
    '
    ReadOnly Property Count As Integer Implements ITemplates.Count
        Get
            Return MyBase.Count
        End Get
    End Property
    Public Property CurrentIndex() As Integer Implements ITemplates.CurrentIndex
        Get
            ' Stays -1 while empty; the first read after templates exist selects position 0.
            If _Index = -1 AndAlso Me.Count > 0 Then
                _Index = 0
            End If
            Return _Index
        End Get
        Set(value As Integer)
            ' Out-of-range values are ignored silently, e.g. with 3 templates, setting 3 or -1
            ' leaves the index unchanged.
            If value >= 0 And value < Me.Count Then
                _Index = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' A duplicate key raises ArgumentException from _LoadTemplate instead of the dictionary's own
    ''' error.
    ''' </summary>
    Overloads Sub Add(key As String, template As ITemplate) Implements ITemplates.Add
        Try
            _LoadTemplate(key, template)
        Catch
            Throw
        End Try
    End Sub
    ' LoadTemplate
    Private Sub _LoadTemplate(key As String, template As ITemplate)
        ' Hinzufügen eines Templates
        Try
            If MyBase.ContainsKey(key) Then
                Throw New ArgumentException("Ein Template namens" & key & " wurde bereits in die Liste aufgenommen.")
            End If
            ' The name is forced to match the key. The cast requires the concrete Template class.
            MyBase.Add(key, template)
            template.TemplateName = key
            CType(template, Template).Owner = Me
        Catch
            Throw
        End Try
    End Sub
    '
    Public Overloads Sub Add(key As String, strTemplate As String) Implements ITemplates.Add
        Try
            '
            _Add(key, strTemplate)
        Catch
            Throw
        End Try
    End Sub
    ' _Add
    Private Sub _Add(key As String, strTemplate As String)
        Try
            '
            Dim objTemplate = BinarySerializer.DeserializeFromBase64(strTemplate)
            Dim template As ITemplate = CType(objTemplate, ITemplate)
            CType(template, Template).Owner = Me
            ' Resolves to the ITemplate overload, so the duplicate check and naming in
            ' _LoadTemplate apply.
            Me.Add(key, template)
        Catch
            _Log.Warn("Die Vorlage namens: '" & key & "' ist nicht gültig.")
        End Try
    End Sub
    Public Function KeyList() As IList(Of String) Implements ITemplates.KeyList
        Try
            Return _KeyList()
        Catch
            Throw
        End Try
    End Function
    Private Function _KeyList() As IList(Of String)
        Try
            ' Keys come in the dictionary's enumeration order, the same order ItemAt and IndexOf
            ' walk.
            Dim retVal = New List(Of String)
            For Each xkvp As KeyValuePair(Of String, ITemplate) In Me
                retVal.Add(xkvp.Key)
            Next
            Return retVal
        Catch
            Throw
        End Try
    End Function
    '
    Public Overloads Function ContainsKey(key As String) As Boolean Implements ITemplates.ContainsKey
        For Each name As String In KeyList
            name.ToLower()
        Next
        ' Uses the dictionary's key comparer, which for instances built by the public constructor
        ' is the default case-sensitive one.
        Return MyBase.ContainsKey(key)
    End Function
    ' Liefert ein Element
    Shadows Function Item(key As String) As ITemplate Implements ITemplates.Item
        ' A missing key throws KeyNotFoundException from the dictionary indexer rather than
        ' returning Nothing.
        Return MyBase.Item(key)
    End Function
    ' Liefert ein Element, indexbasiert
    Function ItemAt(index As Integer) As ITemplate Implements ITemplates.ItemAt
        ' Walks the entries linearly so positions match IndexOf; an index outside 0 to Count-1
        ' returns Nothing.
        Dim n = 0
        For Each kvp As KeyValuePair(Of String, ITemplate) In Me
            If n = index Then
                Return kvp.Value
            End If
            n += 1
        Next
        Return Nothing
    End Function
    ' Liefert den Index zum Schlüssel
    Public Function IndexOf(key As String) As Integer Implements ITemplates.IndexOf
        Try
            Dim n = 0
            For Each kvp As KeyValuePair(Of String, ITemplate) In Me
                If kvp.Key = key Then Return n
                n += 1
            Next
            Return -1
        Catch
            Throw
        End Try
    End Function
    ' Gibt das Template am aktuellen Index zurück
    Public Function GetCurrentTemplate() As ITemplate Implements ITemplates.GetCurrentTemplate
        ' Reading CurrentIndex can itself move it from -1 to 0, so a non-empty collection always
        ' yields a template here.
        If CurrentIndex >= 0 Then
            Return ItemAt(CurrentIndex)
        End If
        Return Nothing
    End Function
    ' Gibt das aktuelle Template zurück
    Public Function CurrentTemplate() As ITemplate Implements ITemplates.CurrentTemplate
        ' Independent of CurrentIndex; a name set but not present throws from Item.
        If Not String.IsNullOrEmpty(CurrentTemplateName) Then
            Return Item(CurrentTemplateName)
        End If
        Return Nothing
    End Function
    ' Gibt das angegebene Template zurück. 
    ' Diese Methode über der generische Accessor Me.Item() 
    ' anstatt Me.Templates("Name")
    Public Function CurrentTemplate(key As String) As ITemplate Implements ITemplates.CurrentTemplate
        Return Item(key)
    End Function
    '
    Shadows Sub Remove(key As String) Implements ITemplates.Remove
        Try
            '
            _Store.Delete(key, _TemplatesPart)
            MyBase.Remove(key)
        Catch
            Throw
        End Try
    End Sub
    ' Prüft die Abhängigkeiten des Templates
    Private Sub _LoadTemplates(templates As ITemplates)
        Try
            _Log.Warn("Prüfe interne Abhängigkeiten.")
        Catch
            Throw
        End Try
    End Sub
    Public Overloads Sub Clear(part As String) Implements ITemplates.Clear
        Try
            ' Store entries under the current part path are cleared before the in-memory entries,
            ' so a store failure leaves the dictionary intact.
            _Store.ClearAll(_TemplatesPart, False)
            MyBase.Clear()
        Catch
            Throw
        End Try
    End Sub
    ' Speichert alle Templates
    Public Overloads Sub Save() Implements ITemplates.Save
        Try
            For Each kvp In Me
                ' Each template goes to the current TemplatesPart, not a caller-supplied path.
                Save(kvp.Key, _TemplatesPart)
            Next
        Catch
            Throw
        End Try
    End Sub
    ' Speichert das benannte Template
    Public Overloads Sub Save(key As String, templatesPart As String) Implements ITemplates.Save
        Try
            Dim structuredVorlage = CType(Item(key), Template)
            ' Only a key whose stored value is Nothing is skipped; a missing key already throws in
            ' Item.
            If structuredVorlage Is Nothing Then
                Return
            End If
            ' The whole template is binary-serialized to Base64 text and stored under its key,
            ' replacing or creating the entry in templatesPart.
            _Store.Store(BinarySerializer.SerializeToBase64(structuredVorlage), key, templatesPart)
        Catch
            Throw
        End Try
    End Sub


    Public Overloads Sub SaveAll(templatesPart As String) Implements ITemplates.SaveAll
        Try
            _Log.Debug("Prüfe interne Abhängigkeiten.")
        Catch
            Throw
        End Try
    End Sub
    '
    Private Sub _LoadTemplates(item As XElement, postfieldSettings As ITemplates.LoadPosFieldSettings)
        '
        Try

            Dim b As Boolean
            Dim key = CType(item.Attribute("name"), String)
            ' Templates without a name attribute are ignored, and for repeated names only the
            ' first occurrence is loaded.
            If key Is Nothing OrElse ContainsKey(key) Then
                Return
            End If
            ' Load template and add to the Templates dictionary
            Dim vorlage As ITemplate = New Template
            With vorlage
                .TemplateName = key
                .IsProtected = True
            End With
            ' 
            With vorlage
                .Load(_Factory)
                '
                b = .IsProtected
                ' Each setting follows the same pattern: TryParse resets b to False on failure, so
                ' the Then branch restores the loaded value. A missing attribute or text like
                ' "yes" keeps the current value, while "true" or "False" in any case is applied.
                If Not Boolean.TryParse(CType(item.Attribute("isProtected"), String), b) Then b = .IsProtected
                .IsProtected = b
                '
                b = .CheckOZFormat
                If Not Boolean.TryParse(CType(item.Attribute("checkOZFormat"), String), b) Then b = .CheckOZFormat
                .CheckOZFormat = b
                '
                b = .CaseSensitive
                If Not Boolean.TryParse(CType(item.Attribute("caseSensitive"), String), b) Then b = .CaseSensitive
                .CaseSensitive = b
                'DSpace
                b = .DSpace
                If Not Boolean.TryParse(CType(item.Attribute("dSpace"), String), b) Then b = .DSpace
                .DSpace = b
                'SpaceLines
                b = .SpaceLines
                If Not Boolean.TryParse(CType(item.Attribute("eliminateSpaceLines"), String), b) Then b = .SpaceLines
                .SpaceLines = b
                'ReplaceUnits
                b = .ReplaceUnits
                If Not Boolean.TryParse(CType(item.Attribute("replaceUnits"), String), b) Then b = .ReplaceUnits
                .ReplaceUnits = b
                'ReplaceUmlauts
                b = .ReplaceUmlauts
                If Not Boolean.TryParse(CType(item.Attribute("replaceUmlauts"), String), b) Then b = .ReplaceUmlauts
                .ReplaceUmlauts = b
                'Observe threshold
                b = .ObserveThreshold
                If Not Boolean.TryParse(CType(item.Attribute("observeThreshold"), String), b) Then b = .ObserveThreshold
                .ObserveThreshold = b
                'Method for comparing
                Dim cm = .CompareMethod
                Dim h = CType(item.Attribute("compareMethod"), String)
                ' The target enum type is inferred from cm; names and numeric strings are both
                ' accepted, and failure keeps the loaded method.
                If Not [Enum].TryParse(h, cm) Then cm = .CompareMethod
                .CompareMethod = cm
                'Sync
                Dim s = .Sync
                h = CType(item.Attribute("synchronizeMode"), String)
                If Not [Enum].TryParse(h, s) Then s = .Sync
                .Sync = s
                ' Weight
                b = .WeightTextLength
                If Not Boolean.TryParse(CType(item.Attribute("weightTextLength"), String), b) Then b = .WeightTextLength
                .WeightTextLength = b
                '
                b = .EOF
                ' The strictBoundaries attribute feeds the EOF property.
                If Not Boolean.TryParse(CType(item.Attribute("strictBoundaries"), String), b) Then b = .EOF
                .EOF = b
            End With
            ' Spezielle Feldeinstellungen laden.
            postfieldSettings(vorlage, vorlage.PosFieldSettings)

            ' Weight alternate
            _Weight(vorlage)
            ' Adding before saving is required because Save looks the template up by key; each XML
            ' template is written to the store during construction.
            Add(key, vorlage)
            Save(key, _TemplatesPart)
        Catch
            Throw
        End Try
    End Sub
    ' WeightMethod ableiten
    Private Sub _Weight(vorlage As ITemplate)
        Try
            ' WeightTextLength True selects length weighting, otherwise count weighting, so the
            ' attribute decides the method.
            If vorlage Is Nothing Then Return
            If vorlage.WeightTextLength Then
                vorlage.WeightMethod = Contracts.ISettings.enWeightMethod.length
            Else
                vorlage.WeightMethod = Contracts.ISettings.enWeightMethod.count
            End If
        Catch
            Throw
        End Try
    End Sub

#Region "IDisposable Support"
    ' Interne Eigenschaft, um Aufrufe redundanter Dispose-Member zu ermitteln. 
    Private disposedValue As Boolean

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only an explicit Dispose saves; exceptions from Save propagate out of Dispose.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Save()
            End If
        End If
        Me.disposedValue = True
    End Sub


    ' Dieser Code fügt Visual Basic hinzu, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
