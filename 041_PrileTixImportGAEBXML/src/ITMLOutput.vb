' Declares XML output: build a writer from settings, write to a file, or return an XDocument.
Imports System.Xml
Imports System.IO

Public Interface ITMLOutput
  Function CreateXMLWriter(ByVal settings As XmlWriterSettings) As XmlWriter
  Sub WriteToFile(ByVal path As String, ByVal writer As XmlWriter)
  Function ToXDocument() As Xml.Linq.XDocument
End Interface
