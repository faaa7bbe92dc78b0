' Builds a tree from an XML element. Each node keeps the element name, an optional format
' attribute and a validation rule, and turns each child element into a nested node stored under
' the child's name.
Option Strict On
Public Class CatalogObject
    Private _name As String = String.Empty
    Private _format As String = String.Empty
    Private _rule As Rule
    Private _subObjects As System.Collections.Hashtable = New System.Collections.Hashtable

    Public Sub New(ByVal parent As System.Xml.Linq.XElement)
        Try

            ' Lese Daten des Knotens
            _name = parent.Name.ToString
            Dim tmp As System.Xml.Linq.XAttribute = parent.Attribute(System.Xml.Linq.XName.Get(lng.CatalogItemAttribute_Format))
            If Not tmp Is Nothing Then
                _format = tmp.Value
            End If
            ' A Rule is always created, but Init runs only when the attribute exists.
            _rule = New Rule
            tmp = parent.Attribute(System.Xml.Linq.XName.Get(lng.CatalogItemAttribute_ValidationRule))
            If Not tmp Is Nothing Then
                _rule.Init(tmp.Value)
            End If

            ' Unterknoten
            For Each child In parent.Elements
                ' Hashtable.Add throws on a second child with the same name; the empty Catch then
                ' skips that child and all later siblings.
                _subObjects.Add(child.Name.ToString, New CatalogObject(child))
            Next

        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Format() As String
        Get
            Return _format
        End Get
    End Property

    Public ReadOnly Property Rule() As Rule
        Get
            Return _rule
        End Get
    End Property

    Public ReadOnly Property SubObjects() As Hashtable
        Get
            Return _subObjects
        End Get
    End Property

End Class 'CatalogObject
