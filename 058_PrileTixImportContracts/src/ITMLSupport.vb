' Declares operations on XML documents: loading one from a named pattern, looking up a child
' object by name under a parent, and exposing an object catalog. The Sub members that take a
' document return nothing, so any effect of placeholder cleanup, demo conversion, ID creation or
' reset, or a mocked input-assistant choice lands on the passed XDocument or XElement.
Imports System.Xml.Linq

Public Interface ITMLSupport
    Function LoadFromPattern(ByVal patternName As String) As XDocument

    Function GetTMLObject(ByVal parentTMLObject As XElement, ByVal objectName As String,
                          ByVal isUnique As Boolean) As XElement

    ReadOnly Property Catalog As IObjectCatalog

    Sub CleanUpPlaceHolders(ByVal doc As XDocument)

    Sub MakeDemo(ByVal doc As XDocument)

    Sub ResetIDs(ByVal doc As XDocument)

    Sub MockInputAssistantChoice(ByVal doc As XDocument, ByVal format As String, ByVal ia_state As String,
                                 ByVal ia_format As String, ByVal ia_dp As String)

    Sub CreateIDs(ByVal elem As XElement)

    Sub CreateIDs(ByVal elem As XElement, ByVal reset As Boolean)

End Interface
