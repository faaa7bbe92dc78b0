Imports System.Xml.Linq
Imports ProductBuilder.Contracts

''' <summary>
''' A bundle of a product (see IBundle), read from a "Bundle" element.
''' </summary>
Public Class Bundle
  Implements Contracts.ILoadable

  Protected _Name As String = ""
  Protected _Unit As String = ""
  Protected _Price As Double = 0.0
  Protected _Value As Integer = 0
  Protected _Description As String = ""

  Protected Friend Overridable Function Load(ProductFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Dim ExList As New List(Of Exception)
    If ProductFile IsNot Nothing Then
      FillAttribute(ProductFile, "Name", _Name, ExList)
      FillAttribute(ProductFile, "Unit", _Unit, ExList)
      FillAttribute(ProductFile, "Price", _Price, ExList)
      FillAttribute(ProductFile, "Value", _Value, ExList)
      FillAttribute(ProductFile, "Description", _Description, ExList)
    Else
      ExList.Add(New Exception("Uncomplete ProductFile"))
    End If
    Return ExList
  End Function

End Class
