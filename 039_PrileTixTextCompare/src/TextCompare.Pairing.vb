' Pairs positions from a left and a right node list, stores one IComparedPos per pairing and adds
' the conformity values into a running total. CompareLists runs three stages in order.
' CompareBestMatch tries every left node against every right node and keeps the strongest claim on
' each right node. ComparePairwise then pairs nodes index by index, first those sharing a short
' text and then those without diff fields that share an order number. All stages append to the
' same comparedList, which ComparePairwise replaces with a copy sorted by IdLeft, while
' SyncManualCompare compares one chosen pair on its own.
Option Strict On
Option Explicit On
Option Infer Off

Imports PrileTix.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Import.Contracts
Imports PrileTix.TextCompare.Contracts
Imports NavigationList.Contracts
Imports ObjectFactory.Contracts
Imports ChangeTracker.Contracts
Imports UIControls.Contracts

Partial Public Class TextCompare
    Inherits PrileTix.Contracts.PluginBase

    ''' <summary>
    ''' Each stage gets its input from fresh queries over leftNodes and rightNodes, so earlier
    ''' matches do not remove nodes from later stages. Only ITextDiffNode entries take part. The
    ''' return value is the conformity summed over all three stages.
    ''' </summary>
    Private Function CompareLists(ByRef comparedList As IList(Of IComparedPos),
                                  ByVal template As ITemplate,
                                  ByVal leftNodes As IList(Of IListNode),
                                  ByVal rightNodes As IList(Of IListNode)) As Double
        Try
            Dim result As Double = 0
            ' Shows the wait cursor; nothing in this method switches it back.
            Cursor.Current = Cursors.WaitCursor
            Dim sortedLeft As IList(Of UIControls.Contracts.IListNode)
            ' Ordering by OrgNr fixes the order in which CompareBestMatch visits left nodes. A
            ' later left node only takes a right node on strictly higher conformity, so on a tie
            ' the node that comes first by OrgNr keeps it.
            sortedLeft = (From x In leftNodes Where (TypeOf (x) Is ITextDiffNode) Select x Order By (CType(x, ITextDiffNode).OrgNr)).ToList

            Dim sortedRight As IList(Of UIControls.Contracts.IListNode)
            sortedRight = (From x In rightNodes Where (TypeOf (x) Is ITextDiffNode) Select x Order By (CType(x, ITextDiffNode).OrgNr)).ToList

            ' The stopwatch only feeds the log and debug output and has no effect on the result.
            Dim watch As Stopwatch = Stopwatch.StartNew()

            ' Each stage receives the running total and returns it. A cancelled or empty stage
            ' returns 0. The second and third stages keep the running total through their ByRef argument.
            result = CompareBestMatch(comparedList, template, sortedLeft, sortedRight, result)

            watch.Stop()
            Log.DebugFormat("Matching mit Ordnungszahl dauerte {0}ms.", watch.ElapsedMilliseconds.ToString)
            Debug.Print("OrderID Match in {0}ms", watch.ElapsedMilliseconds.ToString)

            Dim sortedLeftShortText As IList(Of UIControls.Contracts.IListNode)
            sortedLeftShortText = (From x In leftNodes Where (TypeOf (x) Is ITextDiffNode) Select x Order By (CType(x, ITextDiffNode).OrgNr)).ToList
            Dim sortedRightShortText As IList(Of UIControls.Contracts.IListNode)
            sortedRightShortText = (From x In rightNodes Where (TypeOf (x) Is ITextDiffNode) Select x Order By (CType(x, ITextDiffNode).OrgNr)).ToList

            Dim leftShortTexts As List(Of String)
            ' Short texts are collected only from nodes that have a DiffFieldList. The
            ' intersection built next keeps right short texts that also occur on the left,
            ' including duplicates as they appear on the right.
            leftShortTexts = (From x In sortedLeftShortText Where Not CType(x, ITextDiffNode).DiffFieldList Is Nothing Select CType(x, ITextDiffNode).ShortText).ToList
            Dim sortedRightHasShortText As List(Of String)
            sortedRightHasShortText = (From x In sortedRightShortText Where Not CType(x, ITextDiffNode).DiffFieldList Is Nothing Select CType(x, ITextDiffNode).ShortText).ToList

            Dim SyncValueSet As List(Of String)
            SyncValueSet = (From x In sortedRightHasShortText Where leftShortTexts.Contains(x) Select x).ToList

            Dim sortedLeftHasNoOrderNumber As IList(Of UIControls.Contracts.IListNode)
            ' Unlike the text collection above, this selection does not test DiffFieldList. A node
            ' without diff fields is still taken if its short text is in SyncValueSet. Ordering by
            ' Position lets ComparePairwise pair the nth left node with the nth right node.
            ' Example: left texts B,B,C and right texts B,C give the pairs B–B and B–C, and the
            ' left C stays unpaired.
            sortedLeftHasNoOrderNumber = (From x In sortedLeftShortText Where SyncValueSet.Contains(CType(x, ITextDiffNode).ShortText) Select x Order By CType(x, ITextDiffNode).Position).ToList

            Dim sortedNewRightHasNoOrderNumber As IList(Of UIControls.Contracts.IListNode)
            sortedNewRightHasNoOrderNumber = (From x In sortedRightShortText Where SyncValueSet.Contains(CType(x, ITextDiffNode).ShortText) Select x Order By CType(x, ITextDiffNode).Position).ToList

            watch.Restart()

            ' The return value is discarded. result grows through the ByRef total by each pair's
            ' conformity.
            ComparePairwise(comparedList, template, sortedLeftHasNoOrderNumber, sortedNewRightHasNoOrderNumber, result)

            watch.Stop()
            Log.DebugFormat("Matching ohne Ordnungszahl und mit Kurztext dauerte {0}ms.", watch.ElapsedMilliseconds.ToString)
            Debug.Print("OrderNumbeMatchText in {0}ms", watch.ElapsedMilliseconds.ToString)

            Dim sortedLeftFinishWithOrderNumber As IList(Of UIControls.Contracts.IListNode)
            sortedLeftFinishWithOrderNumber = (From x In leftNodes Where (TypeOf (x) Is ITextDiffNode) Select x Order By (CType(x, ITextDiffNode).OrgNr)).ToList
            Dim sortedRightFinishWithOrderNumber As IList(Of UIControls.Contracts.IListNode)
            sortedRightFinishWithOrderNumber = (From x In rightNodes Where (TypeOf (x) Is ITextDiffNode) Select x Order By (CType(x, ITextDiffNode).OrgNr)).ToList

            Dim leftOrderNumbers As List(Of String)
            ' Both lists only include nodes whose DiffFieldList is Nothing.
            leftOrderNumbers = (From x In sortedLeftFinishWithOrderNumber Where CType(x, ITextDiffNode).DiffFieldList Is Nothing Select CType(x, ITextDiffNode).OrderNumber).ToList
            Dim fetchedRightOrderNumberList As List(Of String)
            fetchedRightOrderNumberList = (From x In sortedRightFinishWithOrderNumber Where CType(x, ITextDiffNode).DiffFieldList Is Nothing Select CType(x, ITextDiffNode).OrderNumber).ToList

            Dim sharedOrderNumbers As List(Of String)
            ' These are right order numbers that also occur on the left. Both sides come only from
            ' nodes without a DiffFieldList, which the short-text stage could not key on because
            ' it collects texts only from nodes that have one.
            sharedOrderNumbers = (From x In fetchedRightOrderNumberList Where leftOrderNumbers.Contains(x) Select x).ToList

            Dim sortedLeftHasNoShortTextButOrderNumber As IList(Of UIControls.Contracts.IListNode)
            ' Filtered by order number, taking only nodes whose DiffFieldList is Nothing.
            sortedLeftHasNoShortTextButOrderNumber = (From x In sortedLeftFinishWithOrderNumber Where CType(x, ITextDiffNode).DiffFieldList Is Nothing AndAlso sharedOrderNumbers.Contains(CType(x, ITextDiffNode).OrderNumber) Select x Order By CType(x, ITextDiffNode).Position).ToList
            Dim sortedRightHasOrderNumber As IList(Of UIControls.Contracts.IListNode)
            sortedRightHasOrderNumber = (From x In sortedRightFinishWithOrderNumber Where CType(x, ITextDiffNode).DiffFieldList Is Nothing AndAlso sharedOrderNumbers.Contains(CType(x, ITextDiffNode).OrderNumber) Select x Order By CType(x, ITextDiffNode).Position).ToList

            watch.Restart()

            ' ComparePairwise does not check comparedList for existing entries. A node already
            ' paired in an earlier stage can therefore receive another entry here.
            ComparePairwise(comparedList, template, sortedLeftHasNoShortTextButOrderNumber, sortedRightHasOrderNumber, result)

            watch.Stop()
            Log.DebugFormat("Matching ohne Kurztext und mit Ordnungszahl dauerte {0}ms.", watch.ElapsedMilliseconds.ToString)
            Debug.Print("NoShortTextMatchOrderNumber in {0}ms", watch.ElapsedMilliseconds.ToString)
            If IsNumeric(result) Then
                ' The average is computed over the full input lists and only when the summed
                ' conformity is above zero.
                If result > 0 Then CalculateAverageConformity(comparedList, template.TemplateName, leftNodes, rightNodes, result)
            Else
                Log.Debug("Could not calculate total result after compare, result was not numeric.")
            End If
            Return result
        Catch
            ' The Catch rethrows unchanged, so exceptions reach the caller with their original
            ' stack; the same holds for every method below.
            Throw
        End Try
    End Function

    Private Function CompareSinglePos(ByRef comparedList As IList(Of IComparedPos),
                                      ByVal template As ITemplate,
                                      ByVal posLeft As IListNode,
                                      ByVal posRight As IListNode,
                                      ByRef conformity As Double) As Double
        Try
            Dim actCompare As IComparedPos = Nothing
            ' The factory object only serves as a check that the compare service can supply an
            ' IComparedPos. It is replaced by ComparePos's result on the next step.
            actCompare = _compareService.GetObject(Of IComparedPos)(Factory)
            If Not actCompare Is Nothing Then
                actCompare = ComparePos(posLeft, posRight, template)

                If Not comparedList Is Nothing Then
                    ' Clearing the caller's list means it holds just this one comparison
                    ' afterwards.
                    comparedList.Clear()
                End If
                If Not actCompare Is Nothing Then
                    comparedList.Add(actCompare)
                End If

                ' conformity is written back through ByRef and also returned, so callers receive
                ' the value either way.
                conformity = actCompare.Conformity
                Return conformity
            Else
                Return 0
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This is the public entry for comparing one manually chosen left/right pair. Afterwards
    ''' comparedList holds only that pair's result, and result holds its conformity.
    ''' </summary>
    Public Function SyncManualCompare(ByRef comparedList As IList(Of IComparedPos),
                                      ByVal template As ITemplate,
                                      ByVal posLeft As IListNode,
                                      ByVal posRight As IListNode,
                                      ByRef result As Double) As Double Implements ITextCompare.SyncManualCompare
        Try
            Return CompareSinglePos(comparedList, template, posLeft, posRight, result)
        Catch
            Throw
        End Try
    End Function

    Private Function ComparePairwise(ByRef comparedList As IList(Of IComparedPos),
                                     ByVal template As ITemplate,
                                     ByVal leftNodes As IList(Of IListNode),
                                     ByVal rightNodes As IList(Of IListNode),
                                     ByRef total As Double) As Double
        Try
            Dim i As Integer
            Dim mustExit As Boolean = False
            Dim actCompare As IComparedPos = Nothing
            ' Nodes are paired strictly by index. With 5 left and 3 right nodes only indices 0 to
            ' 2 are compared, and the last two left nodes get no entry.
            Dim count As Integer = Math.Min(leftNodes.Count, rightNodes.Count)
            ' The progress range is one step per pair. The Finally block clears it on every exit,
            ' including early returns and exceptions.
            StartProgress(Me, count, 1, INotifier.CancelBy.All, "Compare in progress.", True, True, String.Empty)
            If count > 0 Then
                For i = 0 To count - 1
                    ' A node without a PosFieldList stops the stage with 0. Pairs already added
                    ' stay in comparedList, and their conformity stays in total.
                    If CType(leftNodes(i), ILVPos).PosFieldList Is Nothing Then Return 0
                    If AsLvPos(rightNodes(i)).PosFieldList Is Nothing Then Return 0

                    actCompare = _compareService.GetObject(Of IComparedPos)(Factory)
                    actCompare = ComparePos(leftNodes(i), rightNodes(i), template)
                    comparedList.Add(actCompare)
                    ' total is ByRef, so the caller sees the running sum even when this method
                    ' returns 0. Example: conformities 0.8 and 0.5 on a caller total of 1.0 leave
                    ' total at 2.3.
                    total += actCompare.Conformity

                    ' SuccProgress advances one step and sets mustExit when the user cancels.
                    ' Cancelling returns 0 but keeps the entries added so far.
                    SuccProgress(Me, mustExit)
                    If mustExit Then Return 0
                Next

                Dim compares As IList(Of IComparedPos) = (From x In comparedList Select x Order By x.IdLeft).ToList

                ' Because comparedList is ByRef, the caller's variable now points to this new list
                ' sorted by IdLeft, and later stages add to it.
                comparedList = compares
                Return total
            End If
            Return 0
        Catch
            Throw
        Finally
            ClearProgress(Me)
        End Try
    End Function

    ''' <summary>
    ''' Matches nodes that share a short text in their input order, without sorting, and runs
    ''' ComparePairwise once over them. The average is then computed over just the matched subsets.
    ''' </summary>
    Private Function CompareByShortText(ByRef comparedList As IList(Of IComparedPos),
                                        ByRef template As ITemplate,
                                        ByRef leftNodes As IList(Of IListNode),
                                        ByRef rightNodes As IList(Of IListNode)) As Double
        Try
            Dim result As Double = 0

            Dim sortedLeft As List(Of IListNode) = (From x In leftNodes Where TypeOf (x) Is ITextDiffNode Select x).ToList

            Dim sortedRight As List(Of IListNode) = (From x In rightNodes Where TypeOf (x) Is ITextDiffNode Select x).ToList

            Dim AllowedNames As List(Of String)
            AllowedNames = (From x In sortedLeft Where Not CType(x, ITextDiffNode).DiffFieldList Is Nothing Select CType(x, ITextDiffNode).ShortText).ToList

            Dim sortedRightHasShortText As List(Of String)
            sortedRightHasShortText = (From x In sortedRight Where Not CType(x, ITextDiffNode).DiffFieldList Is Nothing Select CType(x, ITextDiffNode).ShortText).ToList

            Dim CandidateNames As List(Of String)

            CandidateNames = (From x In sortedRightHasShortText Where AllowedNames.Contains(x) Select x).ToList

            ' As in CompareLists, DiffFieldList is not tested here, so any node whose short text
            ' is a candidate is taken. Duplicate texts shift the index pairing.
            Dim leftHasShortText As List(Of IListNode) = (From x In sortedLeft Where CandidateNames.Contains(CType(x, ITextDiffNode).ShortText) Select x).ToList
            Dim rightHasShortText As List(Of IListNode) = (From x In sortedRight Where CandidateNames.Contains(CType(x, ITextDiffNode).ShortText) Select x).ToList

            If Not leftHasShortText Is Nothing AndAlso Not rightHasShortText Is Nothing Then
                ' result serves both as the ByRef running total, starting at 0, and as the target
                ' of the return value. An early stop therefore leaves result at 0 even though the
                ' ByRef total had grown.
                result = ComparePairwise(comparedList, template, leftHasShortText, rightHasShortText, result)
                If IsNumeric(result) Then
                    If result > 0 Then CalculateAverageConformity(comparedList, template.TemplateName, leftHasShortText, rightHasShortText, result)
                Else
                    Log.Debug("Could not calculate total result after compare, result was not numeric.")
                End If
                Return result
            Else
                Return 0
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function GetBetterCompare(ByRef bestCompare As IComparedPos,
                                      ByRef candidate As IComparedPos) As IComparedPos
        Try

            ' With no best yet, a fresh factory object is the baseline. The first candidate wins
            ' only if its conformity beats whatever that object starts with.
            If bestCompare Is Nothing Then bestCompare = _compareService.GetObject(Of IComparedPos)(Factory)

            ' The comparison is strictly greater, so on equal conformity the earlier compare is
            ' kept.
            If candidate.Conformity > bestCompare.Conformity Then bestCompare = candidate

            ' bestCompare is ByRef, so the caller's variable is already updated. The return value
            ' allows the call to be used in an assignment.
            Return bestCompare
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Each left node is compared with every right node, which makes left count times right count
    ''' ComparePos calls. The winner for each left node may take a right node away from an earlier
    ''' left node.
    ''' </summary>
    Private Function CompareBestMatch(ByRef comparedList As IList(Of IComparedPos),
                                      ByVal template As ITemplate,
                                      ByVal leftNodes As IList(Of IListNode),
                                      ByVal rightNodes As IList(Of IListNode),
                                      ByRef total As Double) As Double
        Try
            Dim i As Integer
            Dim u As Integer
            Dim zzBestCompare As IComparedPos
            Dim actCompare As IComparedPos
            Dim actBestCompare As IComparedPos
            ' Nothing assigned to a Double yields 0.
            Dim result As Double = Nothing
            zzBestCompare = Nothing
            actCompare = Nothing
            Dim mustExit As Boolean = False
            ' Progress advances once per left node, against a range one larger than the left
            ' count.
            StartProgress(Me, leftNodes.Count + 1, 1, INotifier.CancelBy.All, "Compare in progress.", True, True, String.Empty)
            If leftNodes.Count > 0 AndAlso rightNodes.Count > 0 Then
                If leftNodes.Count > 0 AndAlso rightNodes.Count > 0 Then

                    ' Durchlaufe alle vorhandenen Textdifferenzen und vergleiche diese mit allen neuen Textdifferenzen
                    For i = 0 To leftNodes.Count - 1
                        ' Resetting per left node makes the best compare be chosen only among this
                        ' node's comparisons.
                        zzBestCompare = Nothing
                        For u = 0 To rightNodes.Count - 1

                            actCompare = _compareService.GetObject(Of IComparedPos)(Factory)
                            actCompare = ComparePos(leftNodes(i), rightNodes(u), template)
                            result = actCompare.Conformity

                            'Wenn schon einmal verglichen, ob der neue Vergleich besser ist.
                            If HasRight(comparedList, rightNodes(u).Id) Then

                                'Bereits verglichen. Ermittle höchste Übereinstimmung
                                actBestCompare = GetComparedPos(comparedList, rightNodes(u).Id, PrileTix.Compare.Contracts.ISettings.enDirection.Right)

                                If Not actBestCompare Is Nothing Then

                                    If result > actBestCompare.Conformity Then
                                        zzBestCompare = GetBetterCompare(zzBestCompare, actCompare)
                                    End If
                                End If
                            Else
                                'Neuer Vergleich der bessere und einzige
                                zzBestCompare = GetBetterCompare(zzBestCompare, actCompare)
                            End If
                        Next

                        If Not zzBestCompare Is Nothing Then
                            ' Only entries with positive ids on both sides and positive conformity
                            ' add to total. Entries with conformity 0 are still stored by the next
                            ' block.
                            If zzBestCompare.IdLeft > 0 AndAlso zzBestCompare.IdRight > 0 AndAlso zzBestCompare.Conformity > 0 Then
                                total += zzBestCompare.Conformity
                            End If
                            If zzBestCompare.IdLeft > 0 AndAlso zzBestCompare.IdRight > 0 Then
                                ' The winner takes over the right node: its previous entry is
                                ' removed, so the earlier left node loses its pair. Example: A–X
                                ' at 0.6 is stored, then B–X at 0.9 beats 0.6, so A–X is removed
                                ' and B–X is added.
                                actBestCompare = GetComparedPos(comparedList, zzBestCompare.IdRight, PrileTix.Compare.Contracts.ISettings.enDirection.Right)
                                If Not actBestCompare Is Nothing Then comparedList.Remove(actBestCompare)
                                comparedList.Add(zzBestCompare)
                            End If
                        End If

                        SuccProgress(Me, mustExit)
                        ' Cancelling returns 0, and entries already placed in comparedList remain.
                        If mustExit Then Return 0
                    Next
                    Return total
                Else

                    Return 0
                End If

            Else
                Return 0
            End If
        Catch
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the first entry whose left or right id matches. Left and LeftToRight both search
    ''' IdLeft, Right searches IdRight, and any other direction is logged and yields Nothing.
    ''' </summary>
    Friend Function GetComparedPos(ByVal comparedList As IList(Of IComparedPos),
                                   ByVal Id As Integer,
                                   ByVal direction As PrileTix.Compare.Contracts.ISettings.enDirection) As IComparedPos
        Try


            Dim result As IComparedPos = Nothing
            Select Case direction
                Case PrileTix.Compare.Contracts.ISettings.enDirection.Left, PrileTix.Compare.Contracts.ISettings.enDirection.LeftToRight
                    result = (From x In comparedList Where x.IdLeft = Id Select x).FirstOrDefault


                Case PrileTix.Compare.Contracts.ISettings.enDirection.Right
                    result = (From x In comparedList Where x.IdRight = Id Select x).FirstOrDefault


                Case Else
                    Log.Warn("No such keyfield or not implemented yet: " & direction.ToString)
                    result = Nothing
            End Select
            Return result
        Catch
            Throw
        End Try
    End Function

    Private Function GetLeftConformity(ByVal comparedList As IList(Of IComparedPos),
                                       ByVal PosId As Integer) As Double
        Try
            Dim result As Double = Nothing

            ' FirstOrDefault over Double gives 0 when no entry matches, so a missing entry and
            ' zero conformity look the same.
            result = (From x In comparedList Where x.IdLeft = PosId Select x.Conformity).FirstOrDefault

            Return result
        Catch
            Throw
        End Try
    End Function

    Private Function HasRight(ByVal comparedList As IList(Of IComparedPos),
                              ByVal RightId As Integer) As Boolean
        Try
            Dim result As IComparedPos = Nothing

            ' CompareBestMatch relies on this to tell whether a right node has already been
            ' claimed by an earlier left node.
            result = (From x In comparedList Where x.IdRight = RightId Select x).FirstOrDefault

            If Not result Is Nothing Then
                Return True
            Else
                Return False
            End If
        Catch
            Throw
        End Try
    End Function

End Class
