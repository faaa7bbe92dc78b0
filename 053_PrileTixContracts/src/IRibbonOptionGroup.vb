''' <summary>
''' Implemented by RibbonOptionGroup: radio options mapping captions to values, the selected value
''' and a change event.
''' </summary>
Public Interface IRibbonOptionGroup

    Event ValueChanged(ByVal SelectdedValue As Object)

    Sub AddRadioButton(ByVal caption As String, ByVal value As Object)
    Property SelectedValue() As Object

End Interface
