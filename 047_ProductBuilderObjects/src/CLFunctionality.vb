Imports System.Xml.Linq

''' <summary>
''' A functionality of a client plugin: read as Functionality, and written back as a
''' "Functionality" element.
''' </summary>
Public Class CLFunctionality
  Inherits Functionality

  Protected Friend Function Save() As XElement
    Return New XElement(XName.Get("Functionality"),
                        New XAttribute("Guid".ToLower, _Guid),
                        New XAttribute("Name".ToLower, _Name),
                        New XAttribute("Index".ToLower, _Index),
                        _Bindings.Save())
  End Function

End Class
