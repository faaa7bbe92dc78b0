Namespace My

    Partial Friend NotInheritable Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase

        ''' <summary>
        ''' Parameterless constructor that adds nothing beyond the ApplicationBase construction.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
