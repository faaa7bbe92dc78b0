Imports System.Xml.Linq
Imports ProductBuilder.Contracts

''' <summary>
''' Activation of a client plugin: its Binding, read from and written to the "Activation" element.
''' </summary>
Public Class Activation
  Implements Contracts.ILoadable

  Protected Friend _Bindings As Binding

  Protected Friend Overridable Function Load(ClientFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Dim ExList As New List(Of Exception)
    If ClientFile IsNot Nothing Then
      _Bindings = New Binding
      ExList.AddRange(_Bindings.Load(ClientFile.Element("Binding")))
    Else
      ExList.Add(New Exception("Uncomplete ClientFile"))
    End If
    Return ExList
  End Function

  Protected Friend Function Save() As XElement
    Return New XElement(XName.Get("Activation"), _Bindings.Save())
  End Function

End Class
