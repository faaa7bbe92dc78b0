' Declares a keyed collection of templates with a current name and index. Templates are looked up
' by key or position and added as an object or as a string. It saves one key or all under a part
' name, and Initialize takes an object factory and a part.
Imports ObjectFactory.Contracts

Public Interface ITemplates

  ''' <summary>
  ''' The list comes back through the ByRef parameter.
  ''' </summary>
  Delegate Sub LoadPosFieldSettings(currentTemplate As ITemplate, ByRef posFieldSettings As IList(Of IPosFieldSetting))
  Property TemplatesPart() As String
  Property CurrentTemplateName() As String
  ReadOnly Property Count As Integer
  Property CurrentIndex As Integer

  Sub Add(key As String, template As ITemplate)
  Sub Add(key As String, strTemplate As String)
  Function KeyList() As IList(Of String)
  Function ContainsKey(key As String) As Boolean
  Function Item(key As String) As ITemplate
  Function ItemAt(index As Integer) As ITemplate
  Function IndexOf(key As String) As Integer
  Function GetCurrentTemplate() As ITemplate
  Function CurrentTemplate() As ITemplate
  Function CurrentTemplate(key As String) As ITemplate
  Sub Remove(key As String)
  Sub Clear(part As String)
  Sub Initialize(factory As IObjectFactory, part As String)
  Sub Save()
  Sub SaveAll(part As String)
  Sub Save(key As String, part As String)


End Interface
