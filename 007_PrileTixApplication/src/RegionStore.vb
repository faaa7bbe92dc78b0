Imports PrileTix.Contracts

Friend Module RegionStore

    ''' <summary>
    ''' Set paramenter region
    ''' </summary>
    Public Sub SetDockRegion(ByVal dock As C1.Win.C1Command.C1CommandDock, ByVal region As IPlugin.UIRegion)
        ' One value is shared by every dock and the latest call wins.
        mRegion = region
    End Sub

    ''' <summary>
    ''' Get seted region
    ''' </summary>
    Public Function GetDockRegion(ByVal dock As C1.Win.C1Command.C1CommandDock) As IPlugin.UIRegion
        ' Before any SetDockRegion call, this returns the enum's default zero value.
        Return mRegion
    End Function

    ''' <summary>
    ''' The UI region
    ''' </summary>
    Private mRegion As IPlugin.UIRegion
End Module
