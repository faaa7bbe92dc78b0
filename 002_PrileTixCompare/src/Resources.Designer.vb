Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the strings of Resources.resx.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PrileTix.Compare.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The factory key of the change tracker that a deserialized template gets.
        '''</summary>
        Friend ReadOnly Property ChangeTrackerClassname() As String
            Get
                Return ResourceManager.GetString("ChangeTrackerClassname")
            End Get
        End Property
    End Module

    '''<summary>
    '''  The factory key of the compare plugin.
    '''</summary>
    Friend NotInheritable Class EntityInfo
        Friend Shared ReadOnly Property CompareClassName() As String
            Get
                Return Resources.ResourceManager.GetString("CompareClassName")
            End Get
        End Property
    End Class

    '''<summary>
    '''  The name a new template starts with.
    '''</summary>
    Friend NotInheritable Class ctlLogging
        Friend Shared ReadOnly Property TemplateName() As String
            Get
                Return Resources.ResourceManager.GetString("TemplateName")
            End Get
        End Property
    End Class

    '''<summary>
    '''  Sync field default, the line character replaced in position texts, and the id attribute of a
    '''  position element.
    '''</summary>
    Friend NotInheritable Class ctlPosSyncFieldList
        Friend Shared ReadOnly Property TextError() As String
            Get
                Return Resources.ResourceManager.GetString("TextError")
            End Get
        End Property

        Friend Shared ReadOnly Property LineChar() As String
            Get
                Return Resources.ResourceManager.GetString("LineChar")
            End Get
        End Property

        Friend Shared ReadOnly Property Id() As String
            Get
                Return Resources.ResourceManager.GetString("Id")
            End Get
        End Property
    End Class
End Namespace
