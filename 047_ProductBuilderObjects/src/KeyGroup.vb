' Groups Keys under an integer ID with a stored integer hash. Both numbers load from attributes
' and the keys from Key children, and Save writes them back as a KeyGroup element. Load keeps the
' hash exactly as stored, and only ReHash recomputes it.
Imports System.Text
Imports System.Xml.Linq
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects.Common

Public Class KeyGroup
  Implements Contracts.ILoadable

  Protected Friend _ID As Integer = 0
  Protected Friend _Hash As Integer = 0
  Protected Friend _Keys As IList

  Protected Friend Sub ReHash()
    Dim input As New StringBuilder
    ' Values are joined in list order with no separator, so reordering the keys changes the input.
    ' Keys "ab" + "c" and "a" + "bc" give the same input and so the same hash.
    For Each keyItem As Key In _Keys
      input.Append(keyItem.Value)
    Next
    Dim tmp As New Security.Security
    _Hash = tmp.GetIntHash(input.ToString)
  End Sub

  Protected Friend Overridable Function Load(ClientFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Try
      Dim ExList As New List(Of Exception)
      If ClientFile IsNot Nothing Then
        FillAttribute(ClientFile, "ID", _ID, ExList)
        FillAttribute(ClientFile, "Hash", _Hash, ExList)

        _Keys = New List(Of Key)
        FillList(ClientFile, "Key", DirectCast(_Keys, List(Of Key)), ExList)
      Else
        ExList.Add(New Exception("Uncomplete ProductFile"))
      End If
      Return ExList
    Catch ex As Exception
      Throw
    End Try
  End Function

  Protected Friend Function Save() As XElement
    Try
      Dim Attributes() = {
                                          New XAttribute("ID".ToLower, _ID),
                                          New XAttribute("Hash".ToLower, _Hash)
                                      }

      Dim el = New XElement(XName.Get("KeyGroup"))
      el.Add(Attributes)

      Dim res = el
      For Each keyItem In _Keys
        res.Add(DirectCast(keyItem, Key).Save())
      Next

      Return res
    Catch ex As Exception
      Throw
    End Try
  End Function
End Class
