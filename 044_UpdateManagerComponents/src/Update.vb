Imports System.Xml.Linq

''' <summary>
''' Contains information about update.
''' </summary>
Public Class Update

    Private _Item As XElement = Nothing

    ''' <summary>
    ''' Create instance of update information.
    ''' </summary>
    ''' <param name="update">Xml node.</param>
    Sub New(update As XElement)
        _Item = update
    End Sub

    ''' <summary>
    ''' Get update version.
    ''' </summary>
    Public ReadOnly Property Version() As Version
        Get
            Dim temp As String
            Dim tempver As Version = New Version

            temp = _Item.Attribute("version").Value

            ' TryParse always overwrites tempver. On bad text it yields Nothing, not 0.0. A
            ' missing version attribute throws on the line above.
            Version.TryParse(temp, tempver)

            Return tempver
        End Get
    End Property

    ''' <summary>
    ''' Is standart release.
    ''' </summary>
    Public ReadOnly Property Release() As Boolean
        Get
            Dim temp As Boolean = False

            ' A missing attribute converts to Nothing. Only "true" in any letter case counts
            ' as release.
            Boolean.TryParse(CType(_Item.Attribute("release"), String), temp)

            Return temp
        End Get
    End Property

    ''' <summary>
    ''' Address of new version.
    ''' </summary>
    Public ReadOnly Property Address() As String
        Get
            ' A text child returns its unescaped value; an element child returns its markup.
            Dim uri As String = If(TypeOf _Item.FirstNode Is XText, DirectCast(_Item.FirstNode, XText).Value, _Item.FirstNode.ToString())

            Return uri
        End Get
    End Property

    ''' <summary>
    ''' What is new.
    ''' </summary>
    Public ReadOnly Property Changes() As String
        Get
            ' The last child must be an element. Any other node throws InvalidCastException.
            Dim desc As XElement = CType(_Item.LastNode, XElement)
            Dim changesText As String = desc.Value

            Return changesText
        End Get
    End Property

End Class
