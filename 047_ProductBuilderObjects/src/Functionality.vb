' Loads a functionality's Guid, Name and Index from lower-cased attributes and its Binding child,
' and exposes them through read-only properties. This class has no Save of its own.
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects.Common

Public Class Functionality
  Implements Contracts.ILoadable

  Protected _Guid As Guid = Guid.Empty
  Protected _Name As String = ""
  Protected _Index As Integer = 0

  Protected _Bindings As Binding

  Friend ReadOnly Property Guid As Guid
    Get
      Return _Guid
    End Get
  End Property

  Friend ReadOnly Property Name As String
    Get
      Return _Name
    End Get
  End Property

  Friend ReadOnly Property Index As Integer
    Get
      Return _Index
    End Get
  End Property

  Friend ReadOnly Property Bindings As Binding
    Get
      Return _Bindings
    End Get
  End Property

  Protected Friend Overridable Function Load(ProductFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Try
      Dim ExList As New List(Of Exception)
      If ProductFile IsNot Nothing Then
        FillAttribute(ProductFile, "Guid", _Guid, ExList)
        FillAttribute(ProductFile, "Name", _Name, ExList)
        ' Index starts at 0 and Name as an empty string. A missing attribute keeps that default
        ' and adds a "has no entry" problem.
        FillAttribute(ProductFile, "Index", _Index, ExList)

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

End Class
