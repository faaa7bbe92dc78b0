' Declares generic object creation, either through an IObjectFactory with parameters or from a
' string, plus turning an object into a string.
Imports ObjectFactory.Contracts

Public Interface ICompare
  Function GetObject(Of T)(factory As IObjectFactory, ParamArray params As Object()) As T
  Function GetObject(Of T)(serialized As String) As T
  Function Serialize(obj As Object) As String
End Interface
