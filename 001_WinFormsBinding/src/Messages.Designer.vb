Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the strings of Messages.resx.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Messages

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WinForms.Binding.Messages", GetType(Messages).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The end of the message when a binder cannot take the new data source.
        '''</summary>
        Friend ReadOnly Property DataSource() As String
            Get
                Return ResourceManager.GetString("DataSource")
            End Get
        End Property
    End Module
End Namespace
