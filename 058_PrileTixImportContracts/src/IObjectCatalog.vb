Imports System.Xml.Linq

''' <summary>
''' Implementations keep template objects apart from ordinary objects and expose them through
''' separate lists and getters.
''' </summary>
Public Interface IObjectCatalog
#Region "Properties"
    ''' <summary>
    ''' SortedList with the default string comparer is case-sensitive, and adding a second entry
    ''' under an existing key throws.
    ''' </summary>
    ReadOnly Property Objects() As SortedList(Of String, XElement)
    ReadOnly Property TemplateObjects() As SortedList(Of String, XElement)
#End Region

#Region "Methods"
    ''' <summary>
    ''' ByRef lets an implementation replace the caller's element variable, not only read it.
    ''' </summary>
    Overloads Function InitObjects(ByRef objectCatalogParent As XElement) As Boolean
    Overloads Function GetObject(ByVal sObjectName As String) As XElement
    Overloads Function GetTemplateObject(ByVal sObjectName As String) As XElement

    ''' <summary>
    ''' Removes undesired attributes from template catalog objects 
    ''' </summary>
    ''' <param name="createCopyOfCatObj">If true, a copy of the catObjectElem object will be created and used instead of the original
    ''' when removing template attributes</param>
    Function ExtractTemplateObject(ByRef catObjectElem As XElement, TemplateAttributesToPreserve() As String,
                                   Optional createCopyOfCatObj As Boolean = True) As XElement

#End Region

End Interface
