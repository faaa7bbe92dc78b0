Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the strings of My/Resources.resx.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PrileTix.Application.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property S0001_LogFileNotFound() As String
            Get
                Return ResourceManager.GetString("S0001_LogFileNotFound")
            End Get
        End Property

        Friend ReadOnly Property S0005_FileNotFound() As String
            Get
                Return ResourceManager.GetString("S0005_FileNotFound")
            End Get
        End Property

        Friend ReadOnly Property S0006_NotFound() As String
            Get
                Return ResourceManager.GetString("S0006_NotFound")
            End Get
        End Property

        Friend ReadOnly Property S0016_FatalAppException() As String
            Get
                Return ResourceManager.GetString("S0016_FatalAppException")
            End Get
        End Property

        Friend ReadOnly Property S0017_GeneralExceptionMessage() As String
            Get
                Return ResourceManager.GetString("S0017_GeneralExceptionMessage")
            End Get
        End Property

        Friend ReadOnly Property S0027_CommandLineParsingFailed() As String
            Get
                Return ResourceManager.GetString("S0027_CommandLineParsingFailed")
            End Get
        End Property

        Friend ReadOnly Property S0030_DataLoad() As String
            Get
                Return ResourceManager.GetString("S0030_DataLoad")
            End Get
        End Property

        Friend ReadOnly Property S0045_SampleWebBrowserDebugMsg() As String
            Get
                Return ResourceManager.GetString("S0045_SampleWebBrowserDebugMsg")
            End Get
        End Property

        Friend ReadOnly Property S0047_WorkerCompleted() As String
            Get
                Return ResourceManager.GetString("S0047_WorkerCompleted")
            End Get
        End Property

        Friend ReadOnly Property S0048_CheckNetworkWebReq() As String
            Get
                Return ResourceManager.GetString("S0048_CheckNetworkWebReq")
            End Get
        End Property

        Friend ReadOnly Property S0057_ErrorInitPlugin() As String
            Get
                Return ResourceManager.GetString("S0057_ErrorInitPlugin")
            End Get
        End Property

        Friend ReadOnly Property ceCopyright() As String
            Get
                Return ResourceManager.GetString("ceCopyright")
            End Get
        End Property

    End Module

End Namespace
