Imports System.Xml.Linq
Imports ProductBuilder.Contracts

''' <summary>
''' Expiry date and use counter of a product, plugin, module, functionality, dependency or
''' activation, read from and written to its "Binding" element.
''' </summary>
Public Class Binding
  Implements Contracts.ILoadable

  Protected _Expirationdatetime As DateTime = DateTime.MinValue
  Protected _Counter As Integer = 0

  Friend ReadOnly Property Expirationdatetime As DateTime
    Get
      Return _Expirationdatetime
    End Get
  End Property

  Friend ReadOnly Property Counter As Integer
    Get
      Return _Counter
    End Get
  End Property

  Protected Friend Overridable Function Load(ProductFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Dim ExList As New List(Of Exception)
    If ProductFile IsNot Nothing Then
      FillAttribute(ProductFile, "Expirationdatetime", _Expirationdatetime, ExList)
      FillAttribute(ProductFile, "Counter", _Counter, ExList)
    Else
      ExList.Add(New Exception("Uncomplete ProductFile"))
    End If
    Return ExList
  End Function

  Protected Friend Function Save() As XElement
    Return New XElement(XName.Get("Binding"),
                        New XAttribute("Expirationdatetime".ToLower, DateTimeToString(_Expirationdatetime)),
                        New XAttribute("Counter".ToLower, _Counter))
  End Function

End Class
