''' <summary>
''' Holds one step of the walk that matches a template tree to a source document tree. It pairs the
''' template element (first) with the source element (second), each with a numeric level that the
''' caller reads from that element's ID attribute. The importer keeps these frames on a stack. It
''' builds new template containers under the top frame's first element. It pops frames while a
''' source parent's level is below the top frame's second value. The two-argument constructor sets
''' both levels to 0. The setters store any value unchecked, Nothing included.
''' </summary>
Friend NotInheritable Class ImportFrame

    ''' <summary>
    ''' Knoten der Vorlage
    ''' </summary>
    ''' <remarks></remarks>
    Private m_vorlageKnoten As XElement

    ''' <summary>
    ''' Knoten des Elementes von Gaeb
    ''' </summary>
    ''' <remarks></remarks>
    Private m_gaebKnoten As XElement

    ''' <summary>
    ''' Level den der Vorlageknoten hat
    ''' </summary>
    ''' <remarks></remarks>
    Private m_vorlageLevel As Long

    ''' <summary>
    ''' Level den akt Knotenpunkt des Elementes von Gaeb
    ''' </summary>
    ''' <remarks></remarks>
    Private m_gaebLevel As Long

    Public Sub New(ByVal p_vknoten As XElement, ByVal p_gaebknoten As XElement)
        Me.New(p_vknoten, p_gaebknoten, 0, 0)
    End Sub

    Public Sub New(ByVal p_vknoten As XElement, ByVal p_gaebknoten As XElement, ByVal p_levelVktn As Long, ByVal p_levelgbknten As Long)

        SetFirstElement(p_vknoten)
        SetSecondElement(p_gaebknoten)
        SetFirstValue(p_levelVktn)
        SetSecondValue(p_levelgbknten)

    End Sub

    Public Function GetFirstElement() As XElement
        Return m_vorlageKnoten
    End Function

    Public Sub SetFirstElement(ByVal p_vknoten As XElement)
        m_vorlageKnoten = p_vknoten
    End Sub

    Public Function GetSecondElement() As XElement
        Return m_gaebKnoten
    End Function

    Public Sub SetSecondElement(ByVal p_gaebknoten As XElement)
        m_gaebKnoten = p_gaebknoten
    End Sub

    Public Function GetFirstValue() As Long
        Return m_vorlageLevel
    End Function

    Public Sub SetFirstValue(ByVal p_levelVktn As Long)
        m_vorlageLevel = p_levelVktn
    End Sub

    Public Function GetSecondValue() As Long
        Return m_gaebLevel
    End Function

    Public Sub SetSecondValue(ByVal p_levelgbknten As Long)
        m_gaebLevel = p_levelgbknten
    End Sub

End Class
