' Reads one client plugin record from XML and writes it back. Load fills the Guid and public key
' from attributes. It builds the functionality and dependency lists from child elements through
' FillList, then loads the Activation child, recording each problem as an Exception instead of
' stopping. Save rebuilds a Plugin element from that same state, so it depends on Load having
' created the Activation object and both lists first. Equality, hashing and both operators compare
' only the Guid, so plugins with equal Guids but different contents are equal.
Imports System.Xml.Linq
Imports System.Collections.Generic
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects.Common

''' <summary>
''' $Client_Plugin_Objekt
''' </summary>
Public Class CLPlugin
  Implements Contracts.ILoadable, IEquatable(Of CLPlugin)

  Protected Friend _Guid As Guid = Guid.Empty
  Protected Friend _PublicKey As String = ""
  Protected Friend _Activation As Activation
  Protected Friend _Functionalities As IList
  Protected Friend _Dependencie As IList

  ''' <summary>
  ''' Returns the collected problems, and an empty list means every part loaded. A Nothing element
  ''' gives the single "Uncomplete ProductFile" entry and leaves the fields untouched.
  ''' </summary>
  Protected Friend Overridable Function Load(ClientFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Try
      Dim ex As New List(Of Exception)
      If ClientFile IsNot Nothing Then
        FillAttribute(Of Guid)(ClientFile, "Guid", _Guid, ex)
        FillAttribute(Of String)(ClientFile, "PublicKey", _PublicKey, ex)

        ' The fields are declared as untyped IList but are created here as typed lists, which the
        ' DirectCast calls here and in Save rely on.
        _Functionalities = New List(Of CLFunctionality)()
        FillList(Of CLFunctionality)(ClientFile, "Functionality", DirectCast(_Functionalities, List(Of CLFunctionality)), ex)

        _Dependencie = New List(Of Dependencie)()
        FillList(Of Dependencie)(ClientFile, "Dependencie", DirectCast(_Dependencie, List(Of Dependencie)), ex)

        _Activation = New Activation
        ex.AddRange(_Activation.Load(ClientFile.Element("Activation")))
      Else
        ex.Add(New Exception("Uncomplete ProductFile"))
      End If
      Return ex
    Catch ex As Exception
      Throw
    End Try
  End Function

  Protected Friend Function Save() As XElement
    Try
      Dim Attributes() = {
                                          New XAttribute("Guid".ToLower, _Guid),
                                          New XAttribute("PublicKey".ToLower, _PublicKey)
                                      }
      Dim el = New XElement(XName.Get("Plugin"))
      el.Add(Attributes)

      Dim res = el

      res.Add(_Activation.Save())
      For Each func In _Functionalities
        res.Add(DirectCast(func, CLFunctionality).Save())
      Next

      For Each Depend In _Dependencie
        res.Add(DirectCast(Depend, Dependencie).Save())
      Next

      Return res
    Catch ex As Exception
      Throw
    End Try
  End Function

#Region "IEquatable Implementation"

  Public Overloads Function Equals(other As CLPlugin) As Boolean Implements IEquatable(Of CLPlugin).Equals
    If other Is Nothing Then
      Return False
    End If

    If Me._Guid = other._Guid Then
      Return True
    Else
      Return False
    End If

  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Nothing Then
      Return False
    End If

    Dim other_Plugin = TryCast(obj, CLPlugin)
    If other_Plugin Is Nothing Then
      Return False
    Else
      Return Equals(other_Plugin)
    End If
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return _Guid.GetHashCode()
  End Function

  ''' <summary>
  ''' Object.Equals handles the Nothing cases: two Nothing operands are equal, and exactly one
  ''' Nothing operand is not.
  ''' </summary>
  Public Shared Operator =(PluginA As CLPlugin, PluginB As CLPlugin) As Boolean
    If PluginA Is Nothing OrElse PluginB Is Nothing Then
      Return Object.Equals(PluginA, PluginB)
    End If

    Return PluginA.Equals(PluginB)
  End Operator

  Public Shared Operator <>(PluginA As CLPlugin, PluginB As CLPlugin) As Boolean
    If PluginA Is Nothing OrElse PluginB Is Nothing Then
      Return Not Object.Equals(PluginA, PluginB)
    End If

    Return Not PluginA.Equals(PluginB)
  End Operator

#End Region

End Class
