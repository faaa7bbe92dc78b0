''' <summary>
''' Builds a path-style name for a WinForms control by walking up its Parent chain and putting each
''' ancestor's name in front, joined by a separator from StringResources.
''' </summary>
Module ControlPathHelper
    Public Function GetFullControlName(ByVal control As Control) As String
        Dim current As Control
        Dim fullName As String = control.Name
        current = control
        Try
            Do While current.Parent IsNot Nothing
                ' For a control "Ok" in panel "Body" on form "Main", the result is Main,
                ' separator, Body, separator, Ok.
                fullName = current.Parent.Name & StringResources.GetString(1793911573) & fullName
                current = current.Parent
            Loop
            Return fullName
        Catch ex As Exception
            ' If any step throws, only the control's own name is returned.
            Return control.Name
        End Try
    End Function
End Module
