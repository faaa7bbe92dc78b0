' Compares two parallel lists of positions pair by pair and turns the summed conformity into an
' average rounded to one decimal, which is kept in _averageConformity. ComputeConformity and
' RunComparison both call ComparePositionPairs and then CalculateAverageConformity; the first
' returns the average and the second returns the raw total. The same class also shows the
' statistics dialog, which may then start a dia show from the workspace's compare unit. It also
' clears and closes protocol views held in UIControls, and turns a notification click into a
' selected element id.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.TextCompare.Controls
Imports UIControls.Contracts
Imports IProtocolView = PrileTix.TextCompare.Contracts.IProtocolView
Imports ISettings = PrileTix.Compare.Contracts.ISettings

Partial Public Class TextCompare
    Inherits PluginBase
    Implements ITextCompare


#Region "Members"

#End Region
#Region "Properties"
#End Region
#Region "Private"

#End Region

#Region "Methods"
#Region "Private"
    ''' <summary>
    ''' Returns the average rather than the total, and returns 0 whenever the summed conformity is
    ''' not positive, which covers cancel, an empty list and a missing field list. For example,
    ''' lists of 3 and 2 positions with pair scores 80 and 100 give 180 / 3 = 60.0.
    ''' </summary>
    Private Function ComputeConformity(ByRef comparedList As IList(Of IComparedPos), template As ITemplate, lvPositionsCustomerList As IList(Of IListNode), lvPositionsElementList As IList(Of IListNode)) As Double

        Try
            Dim totalConformity As Double = 0
            Dim conformity As Double = 0
            totalConformity = ComparePositionPairs(comparedList, template, lvPositionsCustomerList, lvPositionsElementList, totalConformity)

            If IsNumeric(totalConformity) Then
                If totalConformity > 0 Then
                    conformity = CalculateAverageConformity(comparedList, template.TemplateName, lvPositionsCustomerList, lvPositionsElementList, totalConformity)
                End If
            Else
                Log.Warn("Total Conformity not numeric")
            End If

            Return conformity
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the first Math.Min(count) index pairs are compared; extra positions on the longer side
    ''' are skipped here. Each compared pair is appended to comparedList, and the caller's
    ''' totalConformity variable also grows because it is passed ByRef.
    ''' </summary>
    Private Function ComparePositionPairs(ByRef comparedList As IList(Of IComparedPos), template As ITemplate, lvPositionsCustomerList As IList(Of IListNode), lvPositionsElementList As IList(Of IListNode), ByRef totalConformity As Double) As Double

        Try
            Dim i As Integer

            Dim canceled = False

            ' Customer lists of 5 and element lists of 3 give 3 pairs and 3 progress steps.
            Dim countPos = Math.Min(lvPositionsCustomerList.Count, lvPositionsElementList.Count)

            ' The progress run counts one step per pair, and Esc can cancel it.
            StartProgress(CType(Me, IPlugin), countPos, 1, INotifier.CancelBy.esc, "Comparing positions", False, True, String.Empty)

            If countPos > 0 Then
                For i = 0 To countPos - 1
                    ' Stops with 0 as soon as either side lacks a field list. Pairs already added
                    ' to comparedList stay in it.
                    If CType(lvPositionsCustomerList(i), ILVPos).PosFieldList Is Nothing OrElse AsLvPos(lvPositionsElementList(i)).PosFieldList Is Nothing Then
                        Return 0
                    End If

                    Dim comparedPosition = _compareService.GetObject(Of IComparedPos)(Factory)
                    comparedPosition = ComparePos(lvPositionsCustomerList(i), lvPositionsElementList(i), template)


                    totalConformity += comparedPosition.Conformity
                    comparedList.Add(comparedPosition)
                    SuccProgress(CType(Me, IPlugin), canceled)
                    ' When the progress step reports cancel, the run stops with 0, so no average
                    ' is computed for a partial list.
                    If canceled Then
                        Return 0
                    End If
                Next

                Return totalConformity
            End If
            Return 0
        Catch
            Throw
        Finally

        End Try



    End Function


    ''' <summary>
    ''' Follows the same path as ComputeConformity but returns the summed total. The rounded average
    ''' is only stored in _averageConformity as a side effect.
    ''' </summary>
    Private Function RunComparison(ByRef comparedList As IList(Of IComparedPos), template As ITemplate, lvPositionsCustomerList As IList(Of IListNode), lvPositionsElementList As IList(Of IListNode)) As Double
        Try
            Dim totalConformity As Double = 0
            totalConformity = ComparePositionPairs(comparedList, template, lvPositionsCustomerList, lvPositionsElementList, totalConformity)

            If IsNumeric(totalConformity) Then
                If totalConformity > 0 Then
                    CalculateAverageConformity(comparedList, template.TemplateName, lvPositionsCustomerList, lvPositionsElementList, totalConformity)
                End If
            Else
                Log.Warn("Total Conformity not numeric")
            End If

            Return totalConformity

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Divides by the longer list's count, so unmatched positions count as zero conformity. With a
    ''' total of 100 and counts of 3 and 2, 100 / 3 gives 33.33, which rounds to 33.3. Math.Round
    ''' uses round-half-to-even by default.
    ''' </summary>
    Private Function CalculateAverageConformity(ByRef comparedList As IList(Of IComparedPos), template As String, lvPositionsCustomerList As IList(Of IListNode), lvPositionsElementList As IList(Of IListNode), totalConformity As Double) As Double


        Try
            Dim conformity As Double = 0
            ' An empty or missing comparedList returns 0 and leaves _averageConformity unchanged.
            ' A non-empty list also means posCount is at least 1, so the division cannot be by
            ' zero.
            If comparedList Is Nothing OrElse comparedList.Count = 0 Then
                Return 0
            End If
            Dim posCount = Math.Max(lvPositionsCustomerList.Count, lvPositionsElementList.Count)
            conformity = totalConformity / posCount
            conformity = Math.Round(conformity, 1)
            _averageConformity = conformity
            Return conformity
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Public"



    Public Function ShowChartResult(frm As Form) As Boolean Implements ITextCompare.ShowChartResult
        Try
            Return ShowStatistics(frm)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Closes any earlier statistics form before a new one is created. Errors are logged at debug
    ''' level and reported as False instead of being rethrown.
    ''' </summary>
    Private Function ShowStatistics(frm As Form) As Boolean


        Try
            LogDebug("_ShowChartResult. Start")
            CloseForm(_statisticsForm)
            If Not CurrentSettings Is Nothing Then

                ' When the current template synchronizes automatically, no dialog is shown and the
                ' method returns False.
                If CurrentSettings.Templates.CurrentTemplate.Sync = ISettings.enSynchronize.auto Then
                    LogDebug("AutoSynchronize. Leave.")
                    Return False
                End If

            End If

            _statisticsForm = New frmStatistik(CType(Me, ITextCompare))
            _statisticsForm.StartPosition = FormStartPosition.CenterScreen
            ' The dialog is modal, so the dia-show check below runs only after the user closes it.
            _statisticsForm.ShowDialog()

            If HasWorkSpace() Then
                If RetrieveWorkSpace().CurrentSettings.StartDiaShow Then

                    ' The dia show takes its compared list, left and right lists, compare method
                    ' and speed from the workspace's compare unit, not from this instance.
                    RetrieveWorkSpace().StartDiaShow(RetrieveWorkSpace().CompareUnit.ComparedList, RetrieveWorkSpace().CompareUnit.LVLeft, RetrieveWorkSpace().CompareUnit.LVRight, RetrieveWorkSpace().CompareUnit.Settings.Templates.CurrentTemplate.CompareMethod, RetrieveWorkSpace().CompareUnit.Settings.Speed)
                End If
            End If
            LogDebug("AutoSynchronize. Leave.")
            Return True
        Catch ex As Exception
            Log.Debug(ex.Message)
            Return False
        End Try

    End Function

#End Region

#End Region
    Protected Overrides ReadOnly Property Location As DirectoryInfo
        Get
            ' Resolves to the folder containing the executing assembly's file.
            Return New DirectoryInfo(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location()))
        End Get
    End Property

    Public Sub ClearProtocolView(view As IProtocolView) Implements ITextCompare.ClearProtocolView

        Try
            ClearAllViews(view)
        Catch
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Does nothing for a missing view or missing inner View. Unlike the other methods here, it
    ''' logs exceptions instead of rethrowing them.
    ''' </summary>
    Private Sub ClearAllViews(view As IProtocolView)

        Try

            If view Is Nothing Then
                Exit Sub
            End If

            If Not view.View Is Nothing Then
                view.View.ClearAll()
            End If


        Catch ex As Exception
            Log.Debug(ex.Message, ex)
        End Try

    End Sub
    Private Sub CloseProtocolView(ByVal key As String, ByVal settings As ISettings) Implements ITextCompare.CloseProtocolView
        Try

            Dim protocol As UIControl = Nothing

            ' An unknown key is a no-op.
            If Not UIControls.ContainsKey(key) Then Exit Sub

            protocol = UIControls(key)

            ' The entry is removed before the Nothing check, so a key mapped to Nothing is still
            ' dropped from UIControls.
            UIControls.Remove(key)


            If protocol Is Nothing Then Exit Sub
            CloseTabPage(protocol)

        Catch

            Throw

        End Try
    End Sub

    Public Overrides Sub OnNotificationClick(notification As INotification)

        Try
            ' Or does not short-circuit, so RetrieveWorkSpace is called even when notification is
            ' Nothing.
            If Not (Not notification Is Nothing) Or RetrieveWorkSpace() Is Nothing Then
                Exit Sub
            End If
            Dim id As Integer = 0
            ' A link that is not numeric leaves id at 0, so the current selection stays unchanged.
            Integer.TryParse(notification.Link, id)
            'im Link steht die Id des Elements
            If id > 0 Then
                RetrieveWorkSpace().SelectedId = id
            End If


        Catch

            Throw

        End Try
    End Sub

End Class
