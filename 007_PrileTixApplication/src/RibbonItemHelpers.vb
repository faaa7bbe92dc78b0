Imports C1.Win.C1Ribbon
Imports PrileTix.Contracts

Module RibbonItemHelpers

    Public Sub EnsureGroupPlugin(ByVal group As RibbonGroup, ByVal pluginController As IPluginController, ByVal name As String)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Module
