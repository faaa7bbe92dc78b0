''' <summary>
''' Wraps one named property of a source object, reading and writing it through PropertyAccess.
''' Reads fall back to the constructor default, and SetValue writes the property, then raises
''' ValueChanged.
''' </summary>
Friend NotInheritable Class PropertyBinding(Of T)
    Inherits Control
    Public Delegate Sub ValueChangedHandler(ByVal newValue As Object)

    Private _bingSource As Object = Nothing
    Private _name As String
    Private _default As T

    Public Sub New(ByVal bindingSourceVariable As Object, ByVal variableName As String, ByVal defaultValue As T)
        _bingSource = bindingSourceVariable
        _name = variableName
        _default = defaultValue
    End Sub

    Public Event ValueChanged As ValueChangedHandler

    Public Function GetSource() As Object
        Return _bingSource
    End Function

    Public Function GetPropertyName() As String
        Return _name
    End Function

    ''' <summary>
    ''' Returns the constructor default, not the property's current value.
    ''' </summary>
    Public Function GetStoredValue() As T
        Return _default
    End Function

    Public Function GetSourceValue() As T
        ' CType converts the returned object to T; a missing or Nothing property yields _default.
        Return CType(PropertyAccess.GetPropertyValueOrDefault(_bingSource, _name, _default), T)
    End Function

    Public Sub SetValue(ByVal newValue As T)
        PropertyAccess.SetPropertyValue(_bingSource, _name, newValue)
        RaiseEvent ValueChanged(newValue)
    End Sub

End Class
