Imports NavigationList.Contracts
Imports Xunit

Public Class NavigationListTests

    ' The compare job refills its difference list through INavigationList (Clear, then Add), and
    ' the viewer then reads list(list.Pos): the cursor must start afresh, not stay past the end.
    <Fact>
    Public Sub RefilledDifferenceListStartsItsCursorAfresh()
        Dim diffs As INavigationList(Of String) = New Global.NavigationList.NavigationList(Of String)()
        For Each d In {"a", "b", "c", "d"}
            diffs.Add(d)
        Next
        diffs.MoveLast()
        Assert.Equal(3, diffs.Pos)

        diffs.Clear()
        diffs.Add("x")
        diffs.Add("y")

        Assert.True(diffs.eol)
        Assert.Equal("x", diffs.MoveNext())
        Assert.Equal("y", diffs.MoveNext())
        Assert.Equal(Nothing, diffs.MoveNext())
        Assert.True(diffs.eol)
    End Sub

End Class
