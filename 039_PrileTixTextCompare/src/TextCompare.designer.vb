Imports ChangeTracker.Contracts
Imports C1.Win.C1FlexGrid
Imports ConfigReader.Contracts
Imports EntityStore.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.TextCompare.My.Resources
Imports NavigationList.Contracts
Imports Security.Contracts
Imports TextDiff
Imports UIControls.Contracts


Partial Public Class TextCompare
    Inherits PluginBase
    Implements ITextCompare

    Partial Friend NotInheritable Class NameFilter

        Public CandidateNames As List(Of String)

        Public Function MatchesSyncValue(e As IListNode) As Boolean
            Return CandidateNames.Contains(DirectCast(e, ILVPos).SyncFieldValue)
        End Function

        Public Function MatchesSyncValueAlt(e As IListNode) As Boolean
            Return CandidateNames.Contains(DirectCast(e, ILVPos).SyncFieldValue)
        End Function

    End Class

    Friend NotInheritable Class PosIdFilter

        Public RightId As Integer

        Public Function MatchesRightId(e As IComparedPos) As Boolean
            Return e.IdRight = RightId
        End Function

    End Class

    Friend NotInheritable Class DirectionFilter

        Public Id As Integer

        Public Function MatchesRightIdOnly(e As IComparedPos) As Boolean
            Return e.IdRight = Id
        End Function

        Public Function MatchesLeftId(e As IComparedPos) As Boolean
            Return e.IdLeft = Id
        End Function

    End Class

    Friend NotInheritable Class DataRowIdFilter

        Public RowKey As Integer

        Public Function MatchesPrimaryKey(e As DataRow) As Boolean
            Return e(16) = CObj(RowKey.ToString())
        End Function

        Public Function MatchesSecondaryKey(e As DataRow) As Boolean
            Return e(14) = CObj(RowKey.ToString())
        End Function

    End Class

    Friend NotInheritable Class IgnoredIdFilter

        Public IgnoredIds As List(Of Integer)

        Public Function IsNotIgnored(e As IListNode) As Boolean
            Return Not IgnoredIds.Contains(e.Id)
        End Function

    End Class

    Friend NotInheritable Class ExcludedIdFilter

        Public ExcludedIds As List(Of Integer)

        Public Function IsNotExcluded(e As IListNode) As Boolean
            Return Not ExcludedIds.Contains(e.Id)
        End Function

    End Class

    Friend NotInheritable Class LeftPosFilter

        Public Result As ResultMessage

        Public Function MatchesLeftPos(e As IListNode) As Boolean
            Return e.Id = Result.PosLeftId
        End Function

    End Class

    Friend NotInheritable Class ComparisonFilters

        Public LeftValues As List(Of String)
        Public RightValues As List(Of String)
        Public IgnoredNames As List(Of String)
        Public SyncValueSet As List(Of String)
        Public Owner As TextCompare

        Public Function IsIgnoredName(e As String) As Boolean
            Return IgnoredNames.Contains(e)
        End Function

        Public Function IsSyncValueInSet(e As IListNode) As Boolean
            Return SyncValueSet.Contains(DirectCast(e, ILVPos).SyncFieldValue)
        End Function

        Public Function IsSyncValueInSetAlt(e As IListNode) As Boolean
            Return SyncValueSet.Contains(DirectCast(e, ILVPos).SyncFieldValue)
        End Function

        Public Function IsRightValue(e As String) As Boolean
            Return RightValues.Contains(e)
        End Function

        Public Function IsLeftValueMatch(e As IListNode) As Boolean
            Return LeftValues.Contains(Owner.AsLvPos(e).SyncFieldValue)
        End Function

        Public Function IsLeftValueMatchAlt(e As IListNode) As Boolean
            Return LeftValues.Contains(Owner.AsLvPos(e).SyncFieldValue)
        End Function

    End Class

End Class
