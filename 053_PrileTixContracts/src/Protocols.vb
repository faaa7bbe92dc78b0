' Holds named protocols in a dictionary and exposes add, remove, clear, count and a snapshot list
' through IProtocols.
Imports UIControls.Contracts

Public Class Protocols : Inherits Dictionary(Of String, IProtocol)
   Implements IProtocols

   Public Sub New()
     MyBase.New()
   End Sub

   ''' <summary>
   ''' Adding a name already present throws ArgumentException, as Dictionary does.
   ''' </summary>
   Public Shadows Sub Add(name As String, protocol As IProtocol) Implements IProtocols.Add
     MyBase.Add(name, protocol)
   End Sub

   Public Shadows Sub Clear() Implements IProtocols.Clear
     MyBase.Clear()
   End Sub

   Public Function Items() As IList(Of KeyValuePair(Of String, IProtocol)) Implements IProtocols.Items
     Return Me.ToList
   End Function

   Public Shadows Function Count() As Integer Implements IProtocols.Count
     Return MyBase.Count()
   End Function

   Public Sub Remove(name As String) Implements IProtocols.Remove
     MyBase.Remove(name)
   End Sub
 End Class
