' Declares one compare template: sync mode and fields, compare and weight methods, per-field
' settings and text normalisation flags, with an owning ITemplates collection. Load takes an
' object factory, and so does Clone, which also takes the new name. Serialize returns a string
' form. WillSerialize takes a SubWillSerialize callback, which receives the template.
Imports ObjectFactory.Contracts
Imports ChangeTracker.Contracts
Imports System.ComponentModel

Public Interface ITemplate
  Inherits INotifyPropertyChanged
  Inherits IChangeTracker

  Sub Load(factory As IObjectFactory)
  Function Templates() As ITemplates

  Property Owner As ITemplates
  ''' <summary>
  ''' Separate from the IChangeTracker that the interface itself inherits.
  ''' </summary>
  Property ChangeTracker As IChangeTracker

  Delegate Sub SubWillSerialize(template As ITemplate)
  Sub WillSerialize(OnWillSerialize As SubWillSerialize)

  Property IsProtected As Boolean
  Function IsModified() As Boolean
  Property Sync As ISettings.enSynchronize
  ReadOnly Property SyncName As String
  Property CompareMethod As ISettings.enCompareMethods
  ReadOnly Property CompareMethodName As String
  Property SyncFieldLeft() As String
  Property SyncFieldRight() As String
  Property TemplateName() As String
  Property PosFieldSettings As IList(Of IPosFieldSetting)
  Property CheckOZFormat As Boolean
  Property ReplaceUnits As Boolean
  Property ReplaceUmlauts As Boolean
  Property ObserveThreshold As Boolean
  Property SpaceLines As Boolean
  Property DSpace As Boolean
  Property CaseSensitive As Boolean
  Property EOF As Boolean
  Property WeightMethod As ISettings.enWeightMethod
  Property WeightTextLength As Boolean

  Sub Save(part As String)
  Function Clone(factory As IObjectFactory, newName As String) As ITemplate

  Function Serialize() As String

End Interface
