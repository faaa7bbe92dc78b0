Imports System.Collections.Generic
Imports PrileTix.Contracts

Friend Module RegionStore

    ''' <summary>
    ''' Set paramenter region
    ''' </summary>
    Public Sub SetDockRegion(ByVal dock As C1.Win.C1Command.C1CommandDock, ByVal region As IPlugin.UIRegion)
        ' Each dock keeps its own value; the latest call is also used for docks without one.
        mRegion = region
        If dock IsNot Nothing Then mRegions(dock) = region
    End Sub

    ''' <summary>
    ''' Get seted region
    ''' </summary>
    Public Function GetDockRegion(ByVal dock As C1.Win.C1Command.C1CommandDock) As IPlugin.UIRegion
        ' Before any SetDockRegion call, this returns the enum's default zero value.
        Dim found As IPlugin.UIRegion
        If dock IsNot Nothing AndAlso mRegions.TryGetValue(dock, found) Then Return found
        Return mRegion
    End Function

    ''' <summary>
    ''' The UI region
    ''' </summary>
    Private mRegion As IPlugin.UIRegion

    ''' <summary>
    ''' The UI region of each dock
    ''' </summary>
    Private ReadOnly mRegions As New Dictionary(Of C1.Win.C1Command.C1CommandDock, IPlugin.UIRegion)
End Module
