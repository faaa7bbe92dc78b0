''' <summary>
''' Declares a class with no fields, constructors or methods.
''' </summary>
Friend NotInheritable Class Placeholder

#Region "Variables"


#End Region

#Region "Constructor"

#End Region

#Region "Methods"


#End Region

End Class
