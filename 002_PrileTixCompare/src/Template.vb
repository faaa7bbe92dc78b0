Imports PrileTix.Compare.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports ChangeTracker.Contracts
Imports System.ComponentModel

''' <summary>
''' Implements the ITemplate interface.
''' </summary>
<Serializable()> _
Partial Public Class Template
    Implements Contracts.ITemplate
    Implements INotifyPropertyChanging

    ''' <summary>
    ''' Keeps one named comparison template: how positions are synchronized and compared, how fields
    ''' are weighted, text normalization flags and per-field settings. Load must run with an object
    ''' factory to obtain the compare plugin and the default field setting. Owner, the ITemplates
    ''' collection, must be set for Save, Clone and the localized names to work. Most setters that
    ''' use ChangeProperty skip unchanged values, and undo, redo and change queries go to an
    ''' attached IChangeTracker. Clone serializes the template to a Base64 string and deserializes
    ''' it, which drops every NonSerialized field and attaches a new tracker.
    ''' </summary>
    <NonSerialized()> Private _Owner As ITemplates
    ''' <summary>
    ''' Callback run after the owner has saved this template; being NonSerialized, it is Nothing
    ''' again in any clone or deserialized copy.
    ''' </summary>
    <NonSerialized()> Private _SubSerialize As ITemplate.SubWillSerialize
    ''' <summary>
    ''' Set only by Load; a deserialized template has Nothing here until Load is called on it.
    ''' </summary>
    <NonSerialized()> Protected _Factory As ObjectFactory.Contracts.IObjectFactory = Nothing

    ''' <summary>
    ''' Set directly without ChangeProperty, so toggling protection is not recorded by the change
    ''' tracker; Clone resets it to False in the copy.
    ''' </summary>
    Private _IsProtected As Boolean = False

#Region "Properties Membervariables"

    ''' <summary>
    ''' Compare plugin resolved in Load; it stays Nothing when Load gets no factory.
    ''' </summary>
    <NonSerialized()> Private _Compare As ICompare = Nothing

    Private _Log As log4net.ILog = Nothing


    Private _EOF As Boolean = False

    Private _WeightMethod As ISettings.enWeightMethod = ISettings.enWeightMethod.FieldWeight

    ''' <summary>
    ''' Read and written only through the private _WeightTextLength property.
    ''' </summary>
    Private __WeightTextLength As Boolean = False

    Private _CaseSensitive As Boolean = False
    Private _CheckOZFormat As Boolean = False
    Private _CompareMethod As Contracts.ISettings.enCompareMethods = Contracts.ISettings.enCompareMethods.Reality

    Private _DSpace As Boolean = False
    Private _ReplaceUnits As Boolean = True
    Private _ReplaceUmlauts As Boolean = True
    Private _ObserveThreshold As Boolean = False

    Private _PosFieldSetting As IPosFieldSetting = Nothing
    ''' <summary>
    ''' Load replaces this with a new empty list, so settings added before Load are discarded.
    ''' </summary>
    Private _PosFieldSettings As IList(Of IPosFieldSetting) = New List(Of IPosFieldSetting)
    Private _Spacelines As Boolean = False
    Private _Sync As ISettings.enSynchronize = Contracts.ISettings.enSynchronize.OrderNumber

    ''' <summary>
    ''' Both sync fields start with the resource TextError text until a real field name is assigned.
    ''' </summary>
    Private _SyncFieldLeft As String = My.Resources.ctlPosSyncFieldList.TextError
    Private _SyncFieldRight As String = My.Resources.ctlPosSyncFieldList.TextError

    Private _TemplateName As String = My.Resources.ctlLogging.TemplateName


#End Region

    Public Sub Load(ByVal factory As ObjectFactory.Contracts.IObjectFactory) Implements Contracts.ITemplate.Load
        Try
            iLoad(factory)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Steps run in order: the factory is kept, the compare plugin is resolved by the class name
    ''' from the resources and cast to ICompare (throwing if it is not one), and that plugin creates
    ''' the default field setting. With a Nothing factory none of these happen and only the list
    ''' reset below runs.
    ''' </summary>
    Private Sub iLoad(ByVal factory As ObjectFactory.Contracts.IObjectFactory)
        Try
            _Factory = factory

            If Not _Factory Is Nothing Then
                _Compare = CType(factory.Resolve(Of PrileTix.Contracts.IPlugin)(My.Resources.EntityInfo.CompareClassName, _
                                                                                  factory), Contracts.ICompare)
                ' Assigned to the field directly, so the change tracker does not see this default.
                _PosFieldSetting = _Compare.GetObject(Of IPosFieldSetting)(_Factory)

            End If

            ' Runs whether or not a factory was given.
            _PosFieldSettings = New List(Of IPosFieldSetting)
        Catch
            Throw
        End Try
    End Sub

    Public Function Templates() As Contracts.ITemplates Implements Contracts.ITemplate.Templates
        Return Me._Owner
    End Function

    Public Property IsProtected() As Boolean Implements Contracts.ITemplate.IsProtected
        Get
            Return _IsProtected
        End Get
        Set(ByVal value As Boolean)
            _IsProtected = value
        End Set
    End Property

    ''' <summary>
    ''' False whenever no tracker is attached, for example on a template created with New and never
    ''' deserialized.
    ''' </summary>
    Public Function IsModified() As Boolean Implements Contracts.ITemplate.IsModified
        Return Not (Me.ChangeTracker Is Nothing) AndAlso Me.ChangeTracker.IsChanged
    End Function

    Public Sub WillSerialize(ByVal OnWillSerialize As Contracts.ITemplate.SubWillSerialize) Implements ITemplate.WillSerialize
        Try
            _SubSerialize = OnWillSerialize
        Catch
            Throw
        End Try
    End Sub

    Public Sub Save(ByVal part As String) Implements Contracts.ITemplate.Save
        Try
            iSave(part)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves the Template
    ''' </summary>
    ''' <param name="part">TemplateName</param>
    ''' <remarks></remarks>
    Private Sub iSave(ByVal part As String)
        Try
            ' Without an owner, Save does nothing and the callback is not run; the owner does the
            ' actual saving under TemplateName with the given part, and the callback runs only if
            ' that returns without an exception.
            If Not (Templates() Is Nothing) Then
                Templates.Save(TemplateName, part)
                If Not (_SubSerialize Is Nothing) Then
                    _SubSerialize(Me)
                End If

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a resource item. If the lookup fails the key is returned instead
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="text">Original text</param>
    ''' <returns>translated text or key</returns>
    ''' <remarks></remarks>
    Private Function _GT(ByVal key As String, ByVal text As String) As String
        Try
            ' Owner is cast to the concrete Templates class; any exception, including a Nothing
            ' owner or an owner of another ITemplates type, returns the key argument instead of
            ' the text.
            Return CType(_Owner, Templates).GetMessageText(key, text)
        Catch
            Return key
        End Try
    End Function

    Public Property Owner() As ITemplates Implements Contracts.ITemplate.Owner
        Get
            Return _Owner
        End Get
        Set(ByVal value As ITemplates)
            _Owner = value
        End Set
    End Property

    Public Property EOF() As Boolean Implements Contracts.ITemplate.EOF
        Get
            Return _EOF
        End Get
        Set(ByVal value As Boolean)
            ' Equal values return early, so no change reaches ChangeProperty and the tracker sees
            ' nothing; the same check guards the other setters that start with Equals.
            If _EOF.Equals(value) Then Exit Property
            ChangeProperty(_EOF, "EOF", value)
        End Set
    End Property

    Public Property WeightMethod() As ISettings.enWeightMethod Implements Contracts.ITemplate.WeightMethod
        Get
            Return _WeightMethod
        End Get
        Set(ByVal value As ISettings.enWeightMethod)
            If _WeightMethod.Equals(value) Then Exit Property
            ChangeProperty(_WeightMethod, "WeightMethod", value)
        End Set
    End Property

    ''' <summary>
    ''' Private wrapper over __WeightTextLength; WeightTextLength hands this property, not the
    ''' field, to ChangeProperty.
    ''' </summary>
    Private Property _WeightTextLength() As Boolean
        Get
            Return __WeightTextLength
        End Get
        Set(ByVal value As Boolean)

            __WeightTextLength = value

        End Set
    End Property

    Public Property WeightTextLength() As Boolean Implements Contracts.ITemplate.WeightTextLength
        Get
            Return _WeightTextLength
        End Get
        Set(ByVal value As Boolean)
            If _WeightTextLength.Equals(value) Then Exit Property
            ChangeProperty(_WeightTextLength, "WeightTextLength", value)
        End Set
    End Property

    Public Property CaseSensitive() As Boolean Implements Contracts.ITemplate.CaseSensitive
        Get
            Return _CaseSensitive
        End Get
        Set(ByVal value As Boolean)
            If _CaseSensitive.Equals(value) Then Exit Property
            ChangeProperty(_CaseSensitive, "CaseSensitive", value)
        End Set
    End Property

    Public Property CheckOZFormat() As Boolean Implements Contracts.ITemplate.CheckOZFormat
        Get
            Return _CheckOZFormat
        End Get
        Set(ByVal value As Boolean)
            If _CheckOZFormat.Equals(value) Then Exit Property
            ChangeProperty(_CheckOZFormat, "CheckOZFormat", value)
        End Set
    End Property

    Public Property CompareMethod() As Contracts.ISettings.enCompareMethods Implements Contracts.ITemplate.CompareMethod
        Get
            Return _CompareMethod
        End Get
        Set(ByVal value As Contracts.ISettings.enCompareMethods)
            If _CompareMethod.Equals(value) Then Exit Property
            ChangeProperty(_CompareMethod, "CompareMethod", value)
        End Set
    End Property

    Public Property DSpace() As Boolean Implements Contracts.ITemplate.DSpace
        Get
            Return _DSpace
        End Get
        Set(ByVal value As Boolean)
            ' Unlike EOF, this setter has no equality check, so every assignment, even of the
            ' current value, is passed to ChangeProperty; ReplaceUnits, ReplaceUmlauts and
            ' SpaceLines behave the same way.
            ChangeProperty(_DSpace, "DSpace", value)
        End Set
    End Property

    Public Property ReplaceUnits() As Boolean Implements Contracts.ITemplate.ReplaceUnits
        Get
            Return _ReplaceUnits
        End Get
        Set(ByVal value As Boolean)
            ChangeProperty(_ReplaceUnits, "ReplaceUnits", value)
        End Set
    End Property

    Public Property ReplaceUmlauts() As Boolean Implements Contracts.ITemplate.ReplaceUmlauts
        Get
            Return _ReplaceUmlauts
        End Get
        Set(ByVal value As Boolean)
            ChangeProperty(_ReplaceUmlauts, "ReplaceUmlauts", value)
        End Set
    End Property

    Public Property ObserveThreshold() As Boolean Implements Contracts.ITemplate.ObserveThreshold
        Get
            Return _ObserveThreshold
        End Get
        Set(ByVal value As Boolean)
            If _ObserveThreshold.Equals(value) Then Exit Property
            ChangeProperty(_ObserveThreshold, "ObserveThreshold", value)
        End Set
    End Property

    Private Property PosFieldSetting() As IPosFieldSetting
        Get
            Return _PosFieldSetting
        End Get
        Set(ByVal value As IPosFieldSetting)
            ' The field is assigned before ChangeProperty is called, so ChangeProperty receives a
            ' field that already holds value.
            _PosFieldSetting = value
            ChangeProperty(_PosFieldSetting, "PosFieldSetting", value)
        End Set
    End Property

    Public Property PosFieldSettings() As System.Collections.Generic.IList(Of Contracts.IPosFieldSetting) Implements Contracts.ITemplate.PosFieldSettings
        Get
            Return _PosFieldSettings
        End Get
        Set(ByVal value As System.Collections.Generic.IList(Of Contracts.IPosFieldSetting))
            ' Replacing the list or editing its items bypasses ChangeProperty, so neither is
            ' tracked.
            _PosFieldSettings = value
        End Set
    End Property

    Public Property SpaceLines() As Boolean Implements Contracts.ITemplate.SpaceLines
        Get
            Return _Spacelines
        End Get
        Set(ByVal value As Boolean)
            ChangeProperty(_Spacelines, "SpaceLines", value)
        End Set
    End Property

    Public Property Sync() As ISettings.enSynchronize Implements Contracts.ITemplate.Sync
        Get
            Return _Sync
        End Get
        Set(ByVal value As ISettings.enSynchronize)
            If _Sync.Equals(value) Then Exit Property
            ChangeProperty(_Sync, "Sync", value)
        End Set
    End Property

    Public ReadOnly Property SyncName() As String Implements Contracts.ITemplate.SyncName
        Get
            ' The enum name is passed as the text to translate under the key EnumSynchonize.
            Return _GT("EnumSynchonize", Sync.ToString)
        End Get
    End Property

    Public Property SyncFieldLeft() As String Implements Contracts.ITemplate.SyncFieldLeft
        Get
            Return _SyncFieldLeft
        End Get
        Set(ByVal value As String)
            ' String.Equals compares ordinally and case-sensitively, so changing only the case,
            ' e.g. from abc to ABC, counts as a change.
            If _SyncFieldLeft.Equals(value) Then Exit Property
            ChangeProperty(_SyncFieldLeft, "SyncFieldLeft", value)
        End Set
    End Property

    Public Property SyncFieldRight() As String Implements Contracts.ITemplate.SyncFieldRight
        Get
            Return _SyncFieldRight
        End Get
        Set(ByVal value As String)
            If _SyncFieldRight.Equals(value) Then Exit Property
            ChangeProperty(_SyncFieldRight, "SyncFieldRight", value)
        End Set
    End Property

    Public Property TemplateName() As String Implements Contracts.ITemplate.TemplateName
        Get
            Return _TemplateName
        End Get
        Set(ByVal value As String)
            ' The name comparison here is case-sensitive, while Clone rejects a new name that
            ' matches an existing one ignoring case.
            If _TemplateName.Equals(value) Then Exit Property
            ChangeProperty(_TemplateName, "TemplateName", value)
        End Set
    End Property

    Public ReadOnly Property CompareMethodName() As String Implements Contracts.ITemplate.CompareMethodName
        Get
            Return _GT("EnumCompareMethods", CompareMethod.ToString)
        End Get
    End Property

    Public Function Clone(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal templateName As String) As Contracts.ITemplate Implements Contracts.ITemplate.Clone
        Try
            Return iClone(factory, templateName)
        Catch
            Throw
        End Try
    End Function

    Private Function iClone(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal templateName As String) As Contracts.ITemplate
        Try
            ' A copy is made only when the template has an owner and the new name is not yet in
            ' the owner's key list, compared ignoring case; e.g. with an existing name Default,
            ' cloning to default returns Nothing, as does a template without an owner.
            If Not (Templates() Is Nothing) AndAlso _
             Not (Templates().KeyList().Contains(templateName, StringComparer.OrdinalIgnoreCase)) Then
                ' Serializing and deserializing gives a separate copy of all serializable fields;
                ' owner, factory, compare plugin, callback and event handlers are dropped, and
                ' DeserializeTemplate attaches a fresh tracker before the rename below, so the
                ' rename goes through ChangeProperty with that tracker in place.
                Dim obj As Contracts.ITemplate = DeserializeTemplate(Me.Serialize, factory)
                obj.TemplateName = templateName
                CType(obj, Template).IsProtected = False
                ' Only the owner is restored; _Factory and _Compare stay Nothing in the copy until
                ' Load is called on it.
                CType(obj, Template).Owner = Templates()
                Return obj
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

#Region "INotifyPropertyChanged Implementation"

    ''' <summary>
    ''' Events are NonSerialized, so handlers are neither serialized with the template nor present
    ''' on a clone; listeners must subscribe to the copy again.
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanging(sender As Object, e As PropertyChangingEventArgs) Implements INotifyPropertyChanging.PropertyChanging

    <NonSerialized()> _
    Public Event PropertyChanged(sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Not serialized; DeserializeTemplate resolves a new tracker for each deserialized object.
    ''' </summary>
    <NonSerialized()> _
    Private _ChangeTracker As ChangeTracker.Contracts.IChangeTracker = Nothing

    Public Property ChangeTracker() As ChangeTracker.Contracts.IChangeTracker Implements Contracts.ITemplate.ChangeTracker
        Get
            Return _ChangeTracker
        End Get
        Set(value As ChangeTracker.Contracts.IChangeTracker)
            _ChangeTracker = value
        End Set
    End Property


    Private Sub RaisePropertyChanging(ByVal name As String)
        RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(name))
    End Sub

    Private Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

#End Region

#Region "Implements IChangeTracking"

    ''' <summary>
    ''' This and the following change-tracking members only forward to ChangeTracker: without one,
    ''' commands do nothing, Boolean queries return False and Buffer and OrigValues return Nothing.
    ''' </summary>
    Public Sub AcceptChanges() Implements Contracts.ITemplate.AcceptChanges, IChangeTracking.AcceptChanges
        If (Not (ChangeTracker Is Nothing)) Then ChangeTracker.AcceptChanges()
    End Sub

    Public Sub BeginEdit() Implements Contracts.ITemplate.BeginEdit
        If (Not (ChangeTracker Is Nothing)) Then ChangeTracker.BeginEdit()
    End Sub

    Public Function Buffer() As System.Collections.Generic.IList(Of System.Collections.Generic.KeyValuePair(Of String, Object)) Implements Contracts.ITemplate.Buffer
        If (Not (ChangeTracker Is Nothing)) Then Return ChangeTracker.Buffer

        Return Nothing
    End Function

    Public Sub EndEdit() Implements Contracts.ITemplate.EndEdit
        If (Not (ChangeTracker Is Nothing)) Then ChangeTracker.EndEdit()
    End Sub

    Public ReadOnly Property IsChanged() As Boolean Implements Contracts.ITemplate.IsChanged, IChangeTracking.IsChanged
        Get
            Return (Not (ChangeTracker Is Nothing)) AndAlso ChangeTracker.IsChanged
        End Get
    End Property

    Public Function Redo() As Boolean Implements Contracts.ITemplate.Redo
        Return (Not (ChangeTracker Is Nothing)) AndAlso ChangeTracker.Redo
    End Function

    Public Sub RollbackChanges() Implements Contracts.ITemplate.RollbackChanges
        If (Not (ChangeTracker Is Nothing)) Then ChangeTracker.RollbackChanges()
    End Sub

    Public Function Undo() As Boolean Implements Contracts.ITemplate.Undo
        Return (Not (ChangeTracker Is Nothing)) AndAlso ChangeTracker.Undo
    End Function

    Public Function OrigValues() As System.Collections.Generic.IDictionary(Of String, Object) Implements Contracts.ITemplate.OrigValues
        If (Not (ChangeTracker Is Nothing)) Then Return ChangeTracker.OrigValues

        Return Nothing
    End Function

#End Region

#Region "Serialization"

    Public Function Serialize() As String Implements Contracts.ITemplate.Serialize
        Try
            ' Clone feeds this string to DeserializeTemplate; fields marked NonSerialized are not
            ' included.
            Return BinarySerializer.SerializeToBase64(Me)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deserializes a Template from its persistant string and links a change tracker from the factory
    ''' </summary>
    ''' <param name="persistant">String represenation of the serialized template</param>
    ''' <param name="Factory">ObjectFactory (container)</param>
    ''' <returns>Template</returns>
    ''' <remarks></remarks>
    Friend Shared Function DeserializeTemplate(ByVal persistant As String, ByVal Factory As ObjectFactory.Contracts.IObjectFactory) As ITemplate
        Try
            ' The tracker is resolved by the class name from the resources and receives the new
            ' object, so it is bound to this copy; a Nothing factory makes the call throw, and the
            ' exception propagates to the caller.
            Dim obj As Contracts.ITemplate = CType(BinarySerializer.DeserializeFromBase64(persistant), ITemplate)
            CType(obj, Template).ChangeTracker = Factory.Resolve(Of IChangeTracker)( _
                                                    My.Resources.ChangeTrackerClassname, _
                                                    obj)
            Return obj
        Catch
            Throw
        End Try
    End Function


#End Region

End Class
