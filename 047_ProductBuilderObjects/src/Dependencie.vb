' Reads one dependency from XML as a Guid attribute plus a Binding child, and writes the same
' shape back as a Dependencie element. Save uses the Bindings object that Load creates, so it
' needs a loaded instance.
Imports System.Xml.Linq
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects.Common

Public Class Dependencie
  Implements Contracts.ILoadable

  Protected _Guid As Guid = Guid.Empty
  Protected _Bindings As Binding

  Friend ReadOnly Property Guid As Guid
    Get
      Return _Guid
    End Get
  End Property

  Friend ReadOnly Property Bindings As Binding
    Get
      Return _Bindings
    End Get
  End Property

  ''' <summary>
  ''' A missing Binding child passes Nothing to Binding.Load, and whatever that returns is merged
  ''' into the same problem list.
  ''' </summary>
  Protected Friend Overridable Function Load(ProductFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Try
      Dim ExList As New List(Of Exception)
      If ProductFile IsNot Nothing Then
        FillAttribute(ProductFile, "Guid", _Guid, ExList)

        _Bindings = New Binding
        ExList.AddRange(_Bindings.Load(ProductFile.Element("Binding")))
      Else
        ExList.Add(New Exception("Uncomplete ProductFile"))
      End If
      Return ExList
    Catch ex As Exception
      Throw
    End Try
  End Function

  Protected Friend Overridable Function Save() As XElement
    Try
      Dim Attributes() = {
                                        New XAttribute("Guid".ToLower, Guid)
                                    }

      Dim el = New XElement(XName.Get("Dependencie"))
      el.Add(Attributes)

      Dim res = el
      res.Add(Bindings.Save())

      Return res
    Catch ex As Exception
      Throw
    End Try

  End Function

End Class
