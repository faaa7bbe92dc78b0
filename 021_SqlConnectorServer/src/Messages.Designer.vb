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
                resourceMan = New Global.System.Resources.ResourceManager("SqlConnector.Server.Messages", GetType(Messages).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  The message when a transaction is begun while another one is active.
    '''</summary>
    Friend ReadOnly Property TransactionAlreadyActive() As String
        Get
            Return ResourceManager.GetString("TransactionAlreadyActive")
        End Get
    End Property
End Module
