' Holds a machine's KeyGroups and a combined hash, loaded from and saved as a Machine element.
' Save writes whatever _Hash currently holds, and ReHash refreshes it from the groups.
Imports System.Text
Imports System.Xml.Linq
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects.Common

Public Class Machine
  Implements Contracts.ILoadable

  Protected Friend _Hash As Integer = 0
  Protected Friend _KeyGroups As IList

  ''' <summary>
  ''' ReHash and Save both iterate _KeyGroups, and in this class only Load creates that list.
  ''' </summary>
  Protected Friend Sub ReHash()
    Dim input As New StringBuilder
    ' Each group is rehashed first, then its integer hash is appended as decimal text with no
    ' separator, so hashes 12 and 345 give the input "12345".
    For Each grp As KeyGroup In _KeyGroups
      grp.ReHash()
      input.Append(grp._Hash)
    Next
    Dim tmp As New Security.Security
    _Hash = tmp.GetIntHash(input.ToString)
  End Sub

  Protected Friend Overridable Function Load(ClientFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Try
      Dim ExList As New List(Of Exception)
      If ClientFile IsNot Nothing Then
        FillAttribute(ClientFile, "Hash", _Hash, ExList)

        _KeyGroups = New List(Of KeyGroup)
        FillList(ClientFile, "KeyGroup", DirectCast(_KeyGroups, List(Of KeyGroup)), ExList)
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
                                          New XAttribute("Hash".ToLower, _Hash)
                                      }

      Dim el = New XElement(XName.Get("Machine"))
      el.Add(Attributes)

      Dim res = el
      For Each grp In _KeyGroups
        res.Add(DirectCast(grp, KeyGroup).Save())
      Next

      Return res

    Catch ex As Exception
      Throw
    End Try

  End Function

End Class
