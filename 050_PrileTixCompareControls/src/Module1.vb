Namespace Global.PrileTix.Compare.Contracts.LV

    ''' <summary>
    ''' Text constants of the compare controls, and the factory key of the text class.
    ''' </summary>
    Public Module Module1
        ''' <summary>A line break as the position texts carry it.</summary>
        Public Const NEW_STRING As String = vbLf
        Public Const CRLF As String = vbCrLf
        Public Const MULTI_SPACE As String = "  "
        ''' <summary>Factory key of IText: the mapped class's full name (PrileTix.Compare.Text).</summary>
        Public Const OF_CLASS_TEXT As String = "PrileTix.Compare.Text"
    End Module

End Namespace
