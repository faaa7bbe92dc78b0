Imports DiffMethods
Imports Xunit

Public Class DiffModeTests

    Private Shared Function Changes(diffs As List(Of Diff)) As String()
        Return diffs.Where(Function(d) d.operation <> Operation.EQUAL).Select(Function(d) d.operation.ToString & ":" & d.text).ToArray()
    End Function

    <Fact>
    Public Sub LineModeReportsWholeLines()
        Dim diffs = New diff_match_patch().diff_lineMode("a" & vbLf & "bb" & vbLf, "a" & vbLf & "bc" & vbLf)
        Assert.Equal({"DELETE:bb" & vbLf, "INSERT:bc" & vbLf}, Changes(diffs))
    End Sub

    <Fact>
    Public Sub WordModeReportsWholeWords()
        Dim diffs = New diff_match_patch().diff_wordMode("Beton C20 liefern", "Beton C25 liefern")
        Assert.Equal({"DELETE:C20", "INSERT:C25"}, Changes(diffs))
        Assert.Equal(enDiffTypes.EQUAL.ToString, diffs(0).operation.ToString)
    End Sub

End Class
