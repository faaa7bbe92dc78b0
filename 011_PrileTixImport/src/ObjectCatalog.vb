' Holds a catalog of XML object definitions taken from the children of one parent node. Each
' definition is kept both as the original element and as a trimmed template copy. Both lists are
' keyed by the lower-cased element name, so lookups ignore case. Template lookups hand out a fresh
' copy, so callers can change it without touching the catalog.
Imports log4net

Public Class ObjectCatalog
	Implements Contracts.IObjectCatalog

	Private _Log As ILog = log4net.LogManager.GetLogger(GetType(ObjectCatalog))

	''' <summary>
	''' xml structure of the objectcatalog
	''' </summary>
	Private _ObjectCatalogParent As XElement

	''' <summary>
	''' Both lists use the same keys. _Objects holds the original child elements, and
	''' _TemplateObjects holds copies stripped down to the allowed attributes.
	''' </summary>
	Private _Objects As Generic.SortedList(Of String, XElement)
	Private _TemplateObjects As Generic.SortedList(Of String, XElement)

	''' <summary>
	''' list all allowedattributes
	''' </summary>
	Private _allowedAttributes As String()
	Private _CurrentLevel As Integer

	Public ReadOnly Property Objects() As System.Collections.Generic.SortedList(Of String, System.Xml.Linq.XElement) Implements Contracts.IObjectCatalog.Objects
		Get
			Return _Objects
		End Get
	End Property

	Public ReadOnly Property TemplateObjects() As System.Collections.Generic.SortedList(Of String, System.Xml.Linq.XElement) Implements Contracts.IObjectCatalog.TemplateObjects
		Get
			Return _TemplateObjects
		End Get
	End Property


	''' <summary>
	''' Constructor: the first call
	''' </summary>
	''' <param name="objectCatalogParent">node 'ObjectCatalog'</param>
	Public Sub New(objectCatalogParent As XElement)
		Try
			' InitObjects reports failure through its return value. The constructor ignores that
			' value, and it also ignores any exception.
			InitObjects(objectCatalogParent)
		Catch e As Exception

		End Try
	End Sub

	''' <summary>
	''' init the objectcatalog
	''' </summary>
	''' <param name="objectCatalogParent">node 'ObjectCatalog'</param>
	Public Function InitObjects(ByRef objectCatalogParent As XElement) As Boolean Implements Contracts.IObjectCatalog.InitObjects
		Try
			_ObjectCatalogParent = objectCatalogParent

			_Objects = New SortedList(Of String, XElement)
			_TemplateObjects = New SortedList(Of String, XElement)

			_Objects.Capacity = _ObjectCatalogParent.Elements.Count
			_TemplateObjects.Capacity = _ObjectCatalogParent.Elements.Count

			' The first attribute on the parent node holds the allowed attribute names, separated
			' by semicolons. If the node has no attributes, First throws, and the method logs the
			' error and returns False.
			Dim allowedAttributeList As String = (From xAttr As XAttribute In objectCatalogParent.Attributes Where Not xAttr Is Nothing).First.Value
			Dim allowedAttributes As String() = allowedAttributeList.Split(New Char() {";"c})

			Dim q As IEnumerable(Of XElement) = objectCatalogParent.Elements
			For Each xObject As XElement In q
				' Two children whose names differ only by case map to the same key. Add then
				' throws, and initialisation stops with False after the error is logged.
				_Objects.Add(xObject.Name.ToString.ToLower, xObject)
				Me._TemplateObjects.Add(xObject.Name.ToString.ToLower, Me.ExtractTemplateObject(xObject, allowedAttributes))
			Next

			Return True
		Catch e As Exception
			_Log.Error(e)
			Return False
		End Try
	End Function

	''' <summary>
	'''return the element in the template tree
	''' </summary>
	''' <param name="sObjectName">tag</param>
	Public Function GetObject(ByVal sObjectName As String) As XElement Implements Contracts.IObjectCatalog.GetObject
		Try
			' A missing name is logged and returns Nothing. A found name returns the stored
			' element itself, not a copy.
			Dim index As Integer = _Objects.IndexOfKey(sObjectName.ToLower)
			If index < 0 Then
				_Log.Error(String.Format("#B2618: Object '<{0}>' is not valid.", sObjectName.ToLower))
				Return Nothing
			End If
			Return _Objects.Values(index)
		Catch ex As Exception
			_Log.Error(ex)
			Return Nothing
		End Try
	End Function

	''' <summary>
	'''return the element in the template tree
	''' </summary>
	''' <param name="sObjectName">tag</param>
	Public Function GetTemplateObject(ByVal sObjectName As String) As XElement Implements Contracts.IObjectCatalog.GetTemplateObject
		Try
			Dim index As Integer = _TemplateObjects.IndexOfKey(sObjectName.ToLower)
			If index < 0 Then
				_Log.WarnFormat("#E3569: Unknown object template '{0}'", sObjectName)
				Return Nothing
			End If
			' The template is parsed again from its string form, so every call returns an
			' independent element.
			Return XElement.Parse(_TemplateObjects.Values(index).ToString())
		Catch ex As Exception
			_Log.Error(ex)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' recursives rekursives Ausdünnen aller unved. Attributen
	''' </summary>
	''' <returns>
	''' Ein gebrauchtes Objekt
	''' </returns>
	Private Function ExtractTemplateObject(ByRef xmlNode As XElement, ByVal attr As String(), Optional ByVal cpy As Boolean = True) As XElement Implements Contracts.IObjectCatalog.ExtractTemplateObject
		Try

			Dim xmlnodeCopy As XElement

			If cpy Then
				' Only the top-level call makes a deep copy. The recursive calls pass cpy = False
				' and trim the children of that copy in place, so the catalog's original elements
				' stay unchanged.
				xmlnodeCopy = New XElement(xmlNode)
			Else
				xmlnodeCopy = xmlNode
			End If

			Dim attributes = xmlnodeCopy.Attributes

			' attribute Unbenötigter streichen
			Dim q = From attribute As XAttribute In attributes
					Where Not attr.Contains(attribute.Name.ToString)
					Select attribute

			' The unwanted attributes are gathered into a list before any are removed, because the
			' query is lazy and reads the same attribute sequence that Remove changes.
			Dim dq As List(Of XAttribute) = New List(Of XAttribute)
			For Each qq As XAttribute In q
				dq.Add(qq)
			Next

			' Unbenötigter streichen
			For Each xattribute As XAttribute In dq
				xattribute.Remove()
			Next

			Dim childs = xmlnodeCopy.Elements
			For Each x As XElement In childs
				' Each child element is trimmed in place, down to any depth.
				ExtractTemplateObject(x, attr, False)
			Next

			' All comment nodes below the copy are removed, so templates carry only elements,
			' allowed attributes and text.
			xmlnodeCopy.DescendantNodes.OfType(Of XComment).Remove()

			Return xmlnodeCopy
		Catch ex As Exception
			_Log.Error(ex)
			Return Nothing
		End Try
	End Function


End Class
