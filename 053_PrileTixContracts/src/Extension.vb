' Extension methods that build a path-like full name for C1Ribbon items and groups by joining
' ancestor names with Path.Combine. An item's name follows its parent item's or group's full name.
' A group's name follows its tab name and, when the tab has a ribbon, the full name of the
' ribbon's parent control. Any exception returns the bare name.
Option Explicit On
Imports C1.Win.C1Ribbon

Public Module Extension

    <System.Runtime.CompilerServices.Extension> _
    Public Function FullName(ByVal this As RibbonItem) As String
        Dim Result As String = this.Name
        Try
            If TypeOf this.Parent Is RibbonItem Then
                Return IO.Path.Combine(CType(this.Parent, RibbonItem).FullName, Result)
            ElseIf TypeOf this.Parent Is RibbonGroup Then
                Return IO.Path.Combine(CType(this.Parent, RibbonGroup).FullName, Result)
            Else
                Return Result
            End If
        Catch
            Return Result
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function FullName(ByVal this As RibbonGroup) As String
        Dim Result As String = this.Name
        Try
            Dim tab As RibbonTab = this.Tab
            If Not tab Is Nothing Then
                ' Group G on tab T under a ribbon whose parent resolves to F gives F\T\G on
                ' Windows.
                Result = IO.Path.Combine(tab.Name, Result)
                Dim ribbon As C1Ribbon = tab.Ribbon
                If Not ribbon Is Nothing Then
                    Result = System.IO.Path.Combine(Global.UIControls.Contracts.Extensions.FullName(ribbon.Parent), Result)
                    Return Result
                Else
                    Return Result
                End If
            Else
                Return Result
            End If
        Catch
            Return Result
        End Try
    End Function

End Module
