' Generic mutable holder for two values of independent types, read and replaced through getter and
' setter methods.
Option Compare Text

Friend NotInheritable Class Pair(Of TFirst, TSecond)

#Region "Fields"
    Private m_objFirst As TFirst
    Private m_objSecond As TSecond
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Stores both values as given, with no null checks, so either may be Nothing.
    ''' </summary>
    Public Sub New(first As TFirst, second As TSecond)
        Me.m_objFirst = first
        Me.m_objSecond = second
    End Sub
#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        ' The text is built from resource strings fetched by numeric key: a prefix, then each
        ' value formatted together with its own label, then a closing brace.
        Dim sbText As New System.Text.StringBuilder(StringResources.GetString(1793907490))
        sbText.AppendFormat(StringResources.GetString(1793907499), CObj(StringResources.GetString(1793902118)), CObj(Me.m_objFirst))
        sbText.AppendFormat(StringResources.GetString(1793907485), CObj(StringResources.GetString(1793902120)), CObj(Me.m_objSecond))
        sbText.Append("}"c)
        Return sbText.ToString()
    End Function

    Public Function GetFirst() As TFirst
        Return Me.m_objFirst
    End Function

    Public Sub SetFirst(value As TFirst)
        Me.m_objFirst = value
    End Sub

    Public Function GetSecond() As TSecond
        Return Me.m_objSecond
    End Function

    Public Sub SetSecond(value As TSecond)
        Me.m_objSecond = value
    End Sub
#End Region

End Class
