' Pairs a name string with an XmlDocument in one mutable holder.
Imports System.Xml

Public Class FileListItem
  Public Property name() As String
  Public Property doc() As XmlDocument
End Class
