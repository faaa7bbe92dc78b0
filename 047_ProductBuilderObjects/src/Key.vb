' Represents one named key value with group, type and source enums and a Hidden flag, loaded from
' and saved to a Key element. Load reads every field through FillAttribute and takes the enums as
' integers. Save produces two shapes: the full form mirrors what Load reads. The hidden form
' blanks the value, writes enum names instead of numbers and leaves out the Hidden attribute.
Imports System.Xml.Linq
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects.Common

Public Class Key
  Implements Contracts.IKey, Contracts.ILoadable

  Protected Friend _Group As Contracts.IKey.KeyGroup
  Protected Friend _Type As Contracts.IKey.KeyType
  Protected Friend _Source As Contracts.IKey.KeySource
  Protected Friend _Hidden As Boolean
  Protected Friend _Name As String
  Protected Friend _Value As String

  Public Sub New(Group As Contracts.IKey.KeyGroup, Type As Contracts.IKey.KeyType, Source As Contracts.IKey.KeySource, Hidden As Boolean, Name As String, Value As String)
    _Group = Group
    _Type = Type
    _Source = Source
    _Hidden = Hidden
    _Name = Name
    _Value = Value
  End Sub

  Public ReadOnly Property Group As IKey.KeyGroup Implements IKey.Group
    Get
      Return _Group
    End Get
  End Property

  Public ReadOnly Property Hidden As Boolean Implements IKey.Hidden
    Get
      Return _Hidden
    End Get
  End Property

  Public ReadOnly Property Name As String Implements IKey.Name
    Get
      Return _Name
    End Get
  End Property

  Public ReadOnly Property Source As IKey.KeySource Implements IKey.Source
    Get
      Return _Source
    End Get
  End Property

  Public ReadOnly Property Type As IKey.KeyType Implements IKey.Type
    Get
      Return _Type
    End Get
  End Property

  Public ReadOnly Property Value As String Implements IKey.Value
    Get
      Return _Value
    End Get
  End Property

  ''' <summary>
  ''' FillList's New constraint requires this parameterless constructor. It sets Hidden to True and
  ''' the strings to empty, so FillAttribute sees String values rather than Nothing.
  ''' </summary>
  Public Sub New()
    _Group = 0
    _Type = 0
    _Source = 0
    _Hidden = True
    _Name = ""
    _Value = ""
  End Sub

  Protected Friend Overridable Function Load(ProductFile As XElement) As Generic.IList(Of Exception) Implements Contracts.ILoadable.Load
    Try
      Dim ExList As New List(Of Exception)
      If ProductFile IsNot Nothing Then
        ' Each FillAttribute call is independent, so one bad attribute leaves only its own field
        ' at the previous value and the others still load.
        FillAttribute(ProductFile, "Group", _Group, ExList)
        FillAttribute(ProductFile, "Type", _Type, ExList)
        FillAttribute(ProductFile, "Source", _Source, ExList)
        FillAttribute(ProductFile, "Hidden", _Hidden, ExList)
        FillAttribute(ProductFile, "Name", _Name, ExList)
        FillAttribute(ProductFile, "Value", _Value, ExList)
      Else
        ExList.Add(New Exception("Uncomplete ProductFile"))
      End If
      Return ExList
    Catch ex As Exception
      Throw
    End Try
  End Function

  Protected Friend Overridable Function Save() As XElement
    Return Save(False)
  End Function

  Protected Friend Overridable Function Save(HideValue As Boolean) As XElement
    Try
      ' Attributes(arrLen) declares arrLen + 1 slots, so 7 or 6, which is one more than gets
      ' filled. The last slot stays Nothing, and XElement.Add skips null content.
      Dim arrLen As Integer = 6
      If HideValue Then
        arrLen = 5
      End If

      Dim Attributes(arrLen) As XAttribute

      If HideValue Then
        Attributes(0) = (New XAttribute("Group".ToLower, [Group].ToString))
        Attributes(1) = (New XAttribute("Type".ToLower, [Type].ToString))
        Attributes(2) = (New XAttribute("Source".ToLower, [Source].ToString))
        Attributes(3) = (New XAttribute("Name".ToLower, [Name]))
        Attributes(4) = (New XAttribute("Value".ToLower, ""))
      Else
        ' In the full form the enums are written as integers, which is what FillAttribute's enum
        ' branch reads back.
        Attributes(0) = (New XAttribute("Group".ToLower, Convert.ToInt32([Group])))
        Attributes(1) = (New XAttribute("Type".ToLower, Convert.ToInt32([Type])))
        Attributes(2) = (New XAttribute("Source".ToLower, Convert.ToInt32([Source])))
        Attributes(3) = (New XAttribute("Hidden".ToLower, [Hidden]))
        Attributes(4) = (New XAttribute("Name".ToLower, [Name]))
        Attributes(5) = (New XAttribute("Value".ToLower, [Value]))
      End If

      Dim el = New XElement(XName.Get("Key"))
      el.Add(Attributes)

      Dim res = el
      Return res
    Catch ex As Exception
      Throw
    End Try
  End Function

End Class
