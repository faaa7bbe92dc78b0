' Stores protocol entries as a typed list that numbers each added item and can write the list out
' as XML. Add casts each item to ProtocolItemBase to set its Id from a running counter that Clear
' resets, so T must derive from that class. Serialize reflects over the first item's public
' properties to build one XML element per entry, with id, class, message and source placed first.
' Deserialize is left to subclasses.
Imports System.Xml
Imports System.Reflection

Public MustInherit Class ProtocolBase(Of T) : Inherits List(Of T)
  Implements IProtocol(Of T)

  '********************************************************************
  ' Variables
  Protected _Name As String = String.Empty
  ''' <summary>
  ''' Last Id handed out; -1 means none yet, so the first Add gives Id 0.
  ''' </summary>
  Private iIndex As Integer = -1

  Public MustOverride Sub Deserialize(serialized As String) Implements IProtocol(Of T).Deserialize

  ''' <summary>
  ''' Ids keep counting up across removals: after adding three items (0, 1, 2) and removing one, the
  ''' next gets 3. A T not derived from ProtocolItemBase throws InvalidCastException before anything
  ''' is added.
  ''' </summary>
  Public Overloads Sub Add(Item As T) Implements IProtocol(Of T).Add
    Try
      'provide a unique id
      Dim PI As ProtocolItemBase = DirectCast(DirectCast(Item, Object), ProtocolItemBase)
      PI.iId = iIndex + 1
      MyBase.Add(Item)
      iIndex += 1
    Catch
      Throw
    End Try
  End Sub

  Public Overloads Sub Clear() Implements IProtocol(Of T).Clear
    MyBase.Clear()
    iIndex = -1
  End Sub

  Public Shadows Function Count() As Integer Implements IProtocol(Of T).Count
    Return MyBase.Count
  End Function

  ''' <summary>
  ''' Returns the first item matching predicate, or the default of T when none does.
  ''' </summary>
  Public Overloads Function Find(predicate As System.Func(Of T, Boolean)) As T Implements IProtocol(Of T).Find
    Return (From m In Me Select m).Where(predicate).FirstOrDefault
  End Function

  Public ReadOnly Property Name As String
    Get
      Return _Name
    End Get
  End Property

  Public Shadows Function Item(index As Integer) As T Implements IProtocol(Of T).Item
    Return MyBase.Item(index)
  End Function

  Public Overloads Sub Remove(Item As T) Implements IProtocol(Of T).Remove
    MyBase.Remove(Item)
  End Sub

  Public Shadows Function ToList() As System.Collections.IList Implements IProtocol(Of T).ToList
    Return Enumerable.ToList(Of T)(Me)
  End Function

  ''' <summary>
  ''' Builds a ProtocolList root with Name and Type, and one ProtocolItem per entry whose attributes
  ''' are the lowercased property names with ToString values, Nothing becoming an empty string; an
  ''' empty list gives only the root, without Type.
  ''' </summary>
  Public Overloads Function Serialize() As String Implements IProtocol(Of T).Serialize
    Try
      Dim xmlDoc As New XmlDocument
      Dim rootNode As XmlElement = xmlDoc.CreateElement("ProtocolList")
      rootNode.SetAttribute("Name", Name)
      xmlDoc.AppendChild(rootNode)
      Dim typeObj As System.Type = Nothing
      Dim pi As PropertyInfo() = Nothing

      ' The type and property list come from the first item and are reused for every later item.
      For Each item As Object In Me
        If typeObj Is Nothing Then
          typeObj = item.GetType
          rootNode.SetAttribute("Type", typeObj.ToString)
          pi = typeObj.GetProperties
        End If
        Dim node As XmlElement = xmlDoc.CreateElement("ProtocolItem")
        For Each p As PropertyInfo In pi
          Dim key As String = p.Name.ToLower
          Dim value As Object = p.GetValue(item, Nothing)
          Dim sValue As String = String.Empty
          If Not value Is Nothing Then
            sValue = value.ToString
          End If
          Dim attrib As XmlAttribute = xmlDoc.CreateAttribute(key)
          attrib.AppendChild(xmlDoc.CreateTextNode(sValue))
          node.Attributes.Append(attrib)
        Next
        ' Moves id, class, message and source to the front in that order, whatever order
        ' reflection returned; ProtocolItemBase defines those four properties, so each attribute
        ' is present.
        Dim pAttrib As XmlAttribute = DirectCast(node.Attributes.RemoveNamedItem("id"), XmlAttribute)
        pAttrib = node.Attributes.InsertBefore(pAttrib, node.Attributes(0))
        Dim pAttrib1 As XmlAttribute = DirectCast(node.Attributes.RemoveNamedItem("class"), XmlAttribute)
        pAttrib1 = node.Attributes.InsertAfter(pAttrib1, pAttrib)
        Dim pAttrib2 As XmlAttribute = DirectCast(node.Attributes.RemoveNamedItem("message"), XmlAttribute)
        pAttrib2 = node.Attributes.InsertAfter(pAttrib2, pAttrib1)
        Dim pAttrib3 As XmlAttribute = DirectCast(node.Attributes.RemoveNamedItem("source"), XmlAttribute)
        pAttrib3 = node.Attributes.InsertAfter(pAttrib3, pAttrib2)
        rootNode.AppendChild(node)
      Next

      Return xmlDoc.OuterXml
    Catch
      Throw
    End Try
  End Function
End Class
