' Scores how alike two positions are, field by field, on a scale from 0 to 100, and records where
' their texts differ. ComparePos hands the two nodes to ComparePosCore. That method walks the
' fields in parallel, calls FieldSimilarity for each, weights and averages the results, and
' returns them in an IComparedPos. For text fields, FieldSimilarity picks the character, word or
' line comparison set on the template. Each of those runs the diff engine, stores its output in
' _diffs and rebuilds ResultNavListLeft and ResultNavListRight from scratch, so these shared lists
' only ever hold the result of the most recent text comparison. The directory helpers and
' AverageFieldWeight stand apart from this path and only share the class's logger.
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.TextCompare.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports UIControls.Contracts
Imports DiffMethods
Imports ISettings = PrileTix.Compare.Contracts.ISettings

Partial Public Class TextCompare
    Inherits PluginBase
    Implements ITextCompare

#Region "Fields"

#End Region

    ''' <summary>
    ''' Copies only the files directly inside srcDir, without subdirectories, and never overwrites:
    ''' a file whose name already exists in dstDir is left as it is. If srcDir does not exist,
    ''' nothing happens at all.
    ''' </summary>
    Private Sub CopyDirectory(ByVal srcDir As IO.DirectoryInfo, ByVal dstDir As IO.DirectoryInfo)
        Try
            If srcDir.Exists Then
                If Not dstDir.Exists Then
                    dstDir.Create()
                    Log.Debug("Verzeichnis erstellt: " + dstDir.ToString)
                End If
                For Each fFrom In srcDir.GetFiles
                    ' Only the file name is kept, so the copy lands flat in dstDir under the same
                    ' name.
                    Dim fTo = IO.Path.Combine(dstDir.FullName, IO.Path.GetFileName(fFrom.FullName))
                    If Not IO.File.Exists(fTo) Then
                        fFrom.CopyTo(fTo)
                    End If
                Next
                Log.Debug("Verzeichnisinhalte: " + srcDir.ToString + " kopiert in " + dstDir.ToString)
            End If
        Catch
            ' A bare Throw passes the exception on unchanged with its original stack trace; the
            ' same Catch/Throw pattern in the other methods here adds no handling either.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike CopyDirectory, this empties dstDir first, so afterwards dstDir holds exactly the
    ''' top-level files of srcDir. If srcDir is missing, dstDir is not touched.
    ''' </summary>
    Private Sub ReplaceDirectory(ByVal srcDir As IO.DirectoryInfo, ByVal dstDir As IO.DirectoryInfo)
        Try
            If srcDir.Exists Then
                ' Wenn das Verzeichnis existiert, löschen und neu anlegen
                If (dstDir.Exists) Then
                    ' The recursive delete also removes subdirectories, so dstDir is always new
                    ' and empty when the copy starts.
                    dstDir.Delete(True)
                    Log.Debug("Verzeichnis gelöscht:" + dstDir.ToString)
                End If
                dstDir.Create()
                Log.Debug("Verzeichnis erstellt: " + dstDir.ToString)

                ' Danach Inhalt komplett kopieren
                For Each fFrom In srcDir.GetFiles
                    Dim fTo = IO.Path.Combine(dstDir.FullName, IO.Path.GetFileName(fFrom.FullName))
                    ' CopyTo without overwrite cannot hit an existing file here, because the
                    ' target directory was just recreated empty.
                    fFrom.CopyTo(fTo)
                    Log.Debug("File:" + fTo + "; kopiert aus: " + srcDir.ToString + ") nach:" + dstDir.ToString)
                Next
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes deldir by hand: first its own files, then each direct subdirectory after that
    ''' subdirectory's files. A Nothing or non-existing directory is a silent no-op.
    ''' </summary>
    Private Sub DeleteDirectory(ByVal deldir As IO.DirectoryInfo)
        Try
            If deldir Is Nothing Then
                Exit Sub
            End If
            If deldir.Exists Then
                For Each fi In deldir.GetFiles
                    fi.Delete()
                Next

                ' Only one level of subdirectories is emptied. The parameterless Delete on each
                ' subdirectory and on deldir needs that directory to be empty, so a deeper nested
                ' folder makes it throw an IOException.
                For Each di In deldir.GetDirectories
                    If di.Exists Then
                        For Each fi In di.GetFiles
                            fi.Delete()
                        Next
                        di.Delete()
                    End If
                Next
                deldir.Delete()
                Exit Sub
            End If
        Catch
            Throw
        End Try
    End Sub

#Region "Régelungen welche geprüft werden müssen"

    Private Sub ApplyFlag(ByVal bvalue As Boolean)
        Try

        Catch
            Throw
        End Try

    End Sub

#End Region

#Region "Vergleichsalgorithmus"
    ''' <summary>
    ''' Returns 100 for identical strings before looking at the field type, so two Nothing values or
    ''' two equal hidden fields also score 100. Otherwise the type decides how close texts are
    ''' measured.
    ''' </summary>
    Private Function FieldSimilarity(ByVal oTemplate As ITemplate, ByVal Text1 As String, ByVal Text2 As String, ByVal fieldType As IPosFieldSetting.enFieldType) As Double
        Try
            If String.Equals(Text1, Text2) Then
                Return 100
            Else
                Select Case fieldType

                    ' Both texts only need to contain an upper-case "L" somewhere to count as a
                    ' full match, for example "L" and "L2"; the result is all or nothing.
                    Case IPosFieldSetting.enFieldType.BuchstabenkreisL
                        If Text1.Contains("L") AndAlso Text2.Contains("L") Then
                            Return 100.0
                        Else
                            Return 0.0
                        End If
                    ' A hidden field reaches this point only when the texts differ, so it scores
                    ' either 100 (equal) or 0. ComparePosCore uses this to demand an exact match.
                    Case IPosFieldSetting.enFieldType.Verborgen
                        Return 0
                    Case IPosFieldSetting.enFieldType.Text
                        ' One empty side scores 0 without running a diff; the both-empty case was
                        ' already caught by the equality check above.
                        If String.IsNullOrEmpty(Text1) Or String.IsNullOrEmpty(Text2) Then
                            Return 0
                        Else
                            ' The comparison mode comes from the template passed in. Every branch
                            ' overwrites _diffs and the two navigation lists as a side effect.
                            Select Case oTemplate.CompareMethod
                                Case ISettings.enCompareMethods.Zeichenbasiert
                                    Return CompareMethodByChar(Text1, Text2, True)
                                Case ISettings.enCompareMethods.Wortbasiert
                                    ' The word mode catches its own errors and returns -1.0, so
                                    ' this function can return a negative value.
                                    Return CompareMethodByWord(Text1, Text2)
                                Case ISettings.enCompareMethods.Zeilenbasiert
                                    Return CompareMethodByLine(Text1, Text2)
                                Case Else
                                    Return 0
                            End Select
                        End If
                    Case Else
                        Return 0

                End Select
            End If

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' DirectCast checks the type without converting: a node that is not an ILVPos throws
    ''' InvalidCastException, and Nothing passes through as Nothing.
    ''' </summary>
    Private Function AsLvPos(ByVal pos As IListNode) As ILVPos
        Dim oLVPos As ILVPos
        Try
            oLVPos = DirectCast(pos, ILVPos)
            Return oLVPos
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Records a changed segment as an offset plus length in the text being rebuilt. It must be
    ''' called before str is appended to sb, because Pos is sb's current length, which is exactly
    ''' where the segment starts.
    ''' </summary>
    Private Function CreateDiffItem(ByVal sb As System.Text.StringBuilder, ByVal str As String) As IDiffItem
        Try

            Dim di As IDiffItem = _compareService.GetObject(Of IDiffItem)(Factory)
            With di
                .Pos = sb.Length
                .Length = str.Length
            End With

            Return di
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Zeichenbasierter Vergleich zweier Texte
    ''' </summary>
    ''' <param name="TextLeft">Text der linken Seite</param>
    ''' <param name="TextRight">Text der rechten Seite</param>
    ''' <param name="SpaceLines">Leerzeilen im DiffString trotzdem übernehemen?</param>
    ''' <returns>ein Double</returns>
    Public Function CompareMethodByChar(ByVal TextLeft As String, ByVal TextRight As String,
                                 Optional ByVal SpaceLines As Boolean = False) As Double Implements ITextCompare.CompareMethodByChar
        Try
            ' The result is 100 minus the share of changed characters, taken from both texts added
            ' together.
            Return CompareCharsCore(TextLeft, TextRight, SpaceLines)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Zeichenbasierter Vergleich zweier Texte
    ''' </summary>
    ''' <param name="strLeft">Text der linken Seite</param>
    ''' <param name="strRight">Text der rechten Seite</param>
    ''' <returns>ein Double</returns>
    Private Function CompareCharsCore(ByVal strLeft As String, ByVal strRight As String,
                                      ByVal bSpaceLines As Boolean) As Double

        Dim Diff As Diff
        Dim z As String
        Dim direct As String
        Dim sbBefore As System.Text.StringBuilder
        Dim sbAfter As System.Text.StringBuilder
        Dim pos As Integer

        Try

            sbBefore = New System.Text.StringBuilder()
            sbAfter = New System.Text.StringBuilder()

            z = String.Empty

            pos = 0

            ResultNavListLeft.Clear()
            ResultNavListRight.Clear()

            ' diff_main with checklines True runs the diff-match-patch character diff and may do a
            ' faster line-level pass first on long texts. The result stays a character-level diff
            ' list whose Equal plus Delete parts rebuild the left text and whose Equal plus Insert
            ' parts rebuild the right text.
            _diffs = _diffEngine.diff_main(strLeft, strRight, True)

            For Each Diff In _diffs
                z = Diff.text
                direct = Diff.operation.ToString

                ' The operation is matched by its name against enDiffTypes, so this only works
                ' while both enums use the same member names.
                Select Case direct
                    Case enDiffTypes.Equal.ToString
                        ' Equal text goes into both builders, so each builder's length stays the
                        ' current offset into its own side.
                        sbBefore.Append(z)
                        sbAfter.Append(z)

                    Case enDiffTypes.Delete.ToString
                        ' Deleted characters exist only on the left, so they advance only sbBefore
                        ' and are listed only in ResultNavListLeft; inserts below are the mirror
                        ' image for the right side.
                        pos += z.Length

                        Dim ItemLeft = CreateDiffItem(sbBefore, z)
                        ResultNavListLeft.Add(ItemLeft)

                        sbBefore.Append(z)

                    Case enDiffTypes.Insert.ToString
                        pos += z.Length

                        Dim ItemRight = CreateDiffItem(sbAfter, z)
                        ResultNavListRight.Add(ItemRight)

                        sbAfter.Append(z)

                End Select
            Next

            ' No deletes or inserts means the texts are equal. This includes two empty texts, and
            ' returning early avoids dividing by a zero length.
            If (pos = 0) Then
                Return 100.0
            End If

            ' Deleted characters can be at most the left length and inserted ones at most the
            ' right length, so the result lies between 0 and 100. Example: "abc" vs "abd" gives
            ' Equal "ab", Delete "c", Insert "d", so pos = 2 and 100 - 2/6*100 = 66.67. Both
            ' navigation items then have Pos 2 and Length 1.
            Dim ResultConformity = Math.Round(100.0 - pos / (strLeft.Length + strRight.Length) * 100, 2)
            Return ResultConformity


        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    '''  Wortbasierter Vergleich zweier Texte
    ''' </summary>
    ''' <param name="TextLeft">Text der linken Seite</param>
    ''' <param name="TextRight">Text der rechten Seite</param>
    ''' <returns>ein Double</returns>
    Public Function CompareMethodByWord(ByVal TextLeft As String, ByVal TextRight As String) As Double Implements ITextCompare.CompareMethodByWord
        ' Errors are logged and turned into -1.0 instead of being rethrown, which sets this method
        ' apart from the character and line modes.
        Dim ConParam As Double 'wird beim Vergleich ermittelt (diff)

        Try
            ConParam = CompareWordsCore(TextLeft, TextRight)
        Catch ex As Exception
            Log.Error(ex.Message)
            Return -1.0
        End Try

        Return ConParam
    End Function

    Private Function CompareWordsCore(strLeft As String, strRight As String) As Double

        Dim allcount As Integer
        Dim str As String
        Dim ConParam As Double 'wird beim Vergleich ermittelt (diff)

        Try
            Dim sbBefore As New System.Text.StringBuilder()
            Dim sbAfter As New System.Text.StringBuilder()

            str = String.Empty
            allcount = 0
            ConParam = 0

            ' A Nothing text scores 0 and leaves the navigation lists and _diffs as they were.
            ' Concatenating Nothing with "&" gives just the prefix, so the warning reads "Left: "
            ' or "Right: ".
            If (strLeft Is Nothing) Then
                Log.Warn("Left: " & strLeft)
                Return 0.0
            End If
            If (strRight Is Nothing) Then
                Log.Warn("Right: " & strRight)
                Return 0.0
            End If

            ResultNavListLeft.Clear()
            ResultNavListRight.Clear()

            ' Uses the engine's word-mode diff. Counting and offsets below still work in
            ' characters of the diff text, so a changed word counts its full length.
            _diffs = _diffEngine.diff_wordMode(strLeft, strRight)

            For Each Diff As Diff In _diffs

                str = Diff.text
                Select Case Diff.operation

                    Case Operation.Equal
                        ' Empty diff segments are skipped, so they produce no zero-length
                        ' navigation items.
                        If Not String.IsNullOrEmpty(str) Then
                            sbBefore.Append(str)
                            sbAfter.Append(str)
                        End If
                    Case Operation.Delete
                        If Not String.IsNullOrEmpty(str) Then
                            allcount += str.Length

                            Dim ItemLeft = CreateDiffItem(sbBefore, str)
                            ResultNavListLeft.Add(ItemLeft)

                            sbBefore.Append(str)

                        End If
                    Case Operation.Insert
                        If Not String.IsNullOrEmpty(str) Then
                            allcount += str.Length

                            Dim ItemRight = CreateDiffItem(sbAfter, str)
                            ResultNavListRight.Add(ItemRight)
                            sbAfter.Append(str)

                        End If
                End Select
            Next

            ' An unchanged text, including two empty texts, scores 100 here before the division.
            If (allcount = 0) Then
                Return 100
            End If

            ' Same formula as the character mode. Example: 10 changed characters over texts of 30
            ' and 20 characters gives 100 - 10/50*100 = 80. Results at or below 0 are clamped to
            ' 0.
            ConParam = Math.Round(100 - allcount / (strLeft.Length + strRight.Length) * 100, 2)

            If (ConParam <= 0.0) Then
                ConParam = 0
            End If
            Return ConParam
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Zeilenbasierter Vergleich zweier Texte
    ''' </summary>
    ''' <param name="TextLeft">Text der linken Seite</param>
    ''' <param name="TextRight">Text der rechten Seite</param>
    ''' <returns>ein Double</returns>
    Public Function CompareMethodByLine(ByVal TextLeft As String, ByVal TextRight As String) As Double Implements ITextCompare.CompareMethodByLine
        ' Errors are logged and then rethrown, so callers see the exception, unlike
        ' CompareMethodByWord.
        Try
            Return CompareLinesCore(TextLeft, TextRight)

        Catch ex As Exception
            Log.Error(ex.Message)
            Throw
        End Try
    End Function

    Private Function CompareLinesCore(ByVal strLeft As String, ByVal strRight As String) As Double
        Dim Diff As Diff
        Dim str As String
        Dim direct As String
        Dim allcount As Integer
        Dim sbBefore As System.Text.StringBuilder
        Dim sbAfter As System.Text.StringBuilder

        Try
            sbBefore = New System.Text.StringBuilder()
            sbAfter = New System.Text.StringBuilder()

            str = String.Empty
            allcount = 0

            ResultNavListLeft.Clear()
            ResultNavListRight.Clear()

            ' diff_lineMode compares whole lines, so a single changed character marks its complete
            ' line, line break included, as deleted on the left and inserted on the right.
            _diffs = _diffEngine.diff_lineMode(strLeft, strRight)

            For Each Diff In _diffs

                str = Diff.text
                direct = Diff.operation.ToString

                Select Case direct
                    Case enDiffTypes.Equal.ToString
                        sbBefore.Append(str)
                        sbAfter.Append(str)
                    Case enDiffTypes.Delete.ToString
                        ' Changed lines add their full character length. Example: left "a\nb\n"
                        ' and right "a\nc\n" give Delete "b\n" and Insert "c\n", so allcount = 4
                        ' and the score is 100 - 4/8*100 = 50.
                        allcount = allcount + str.Length

                        Dim ItemLeft = CreateDiffItem(sbBefore, str)
                        ResultNavListLeft.Add(ItemLeft)

                        sbBefore.Append(str)

                    Case enDiffTypes.Insert.ToString
                        allcount = allcount + str.Length

                        Dim ItemRight = CreateDiffItem(sbAfter, str)
                        ResultNavListRight.Add(ItemRight)

                        sbAfter.Append(str)

                End Select
            Next

            ' Identical texts return 100 without dividing, which also covers two empty strings.
            If allcount = 0 Then
                Return 100
            End If

            Dim result As Double = Math.Round(100.0 - allcount / (strLeft.Length + strRight.Length) * 100, 2)

            Return result
        Catch ex As Exception
            Log.Error(ex.Message)
            Throw
        End Try
    End Function
#End Region

#Region "Verarbeiten des Langtexts"

    ''' <summary>
    ''' Averages the Conformity values of the Text-type entries only; entries of any other field
    ''' type are ignored. Example: Text conformities 80 and 90 give 85.
    ''' </summary>
    Private Function AverageFieldWeight(ByVal CompDiffItems As IList(Of IPosFieldSetting)) As Double
        Try

            Dim CompareLV As IList(Of Double)
            Dim result As Double = 0

            'Conformity values in List speichern
            CompareLV = CompDiffItems.Where(Function(x) x.FieldType = IPosFieldSetting.enFieldType.Text).Select(Function(x) x.Conformity).AsEnumerable.ToList

            Dim i As Integer

            For i = 0 To CompareLV.Count - 1
                result = result + CompareLV.Item(i)
            Next

            If (CompareLV.Count > 0) Then
                result = result / CompareLV.Count
                result = Math.Round(result, 2)
            Else
                ' This branch runs only when there are no Text entries, so FirstOrDefault on an
                ' empty sequence gives 0. An empty or text-less list therefore returns 0.
                result = CompDiffItems.Where(Function(x) x.FieldType = IPosFieldSetting.enFieldType.Text).Select(Function(x) x.Conformity).FirstOrDefault
            End If

            Return result
        Catch
            Throw
        End Try

    End Function

#End Region

#Region "Langtext Vergleich"

    Public Function ComparePos(ByVal PosLeft As IListNode,
                               ByVal PosRight As IListNode,
                               ByVal template As ITemplate) As IComparedPos Implements ITextCompare.ComparePos
        Try
            Return ComparePosCore(PosLeft, PosRight, template)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing when a position or the template is missing. Otherwise it always returns a
    ''' result object, with Conformity 0 when no field could be scored.
    ''' </summary>
    Private Function ComparePosCore(ByVal PosLeft As IListNode,
                                    ByVal PosRight As IListNode,
                                    ByVal template As ITemplate) As IComparedPos

        Dim new_Conformity As Double = 0
        Dim conformity As Double = 0
        Dim ConfVal As Double = 0
        Dim iFactor As IList(Of IPosFieldSetting)
        Dim dividend As Integer = 0
        Dim SumFactor As Integer = 0
        Dim FactorCount As Integer = 0

        Try

            If PosLeft Is Nothing OrElse PosRight Is Nothing Then
                Log.Warn("PosLeft or PosRight is nothing")
                Return Nothing
            End If

            ' Both nodes must be ILVPos, or DirectCast throws. Only the first Min(left, right)
            ' fields are compared, so extra fields on the longer side are ignored.
            Dim PosLeftCount As Integer = DirectCast(PosLeft, ILVPos).PosFieldList.Count
            Dim PosRightCount As Integer = DirectCast(PosRight, ILVPos).PosFieldList.Count

            If template Is Nothing Then
                Log.Warn("Template is nothing")
                Return Nothing
            End If

            'Selektion der Positionsfeldeinstellungen
            iFactor = template.PosFieldSettings.Where(Function(fs) fs.FieldName <> "Pos.-Nr").Select(Function(fs) fs).AsEnumerable.ToList

            If iFactor Is Nothing Then
                Log.Warn("FactorList is nothing")
                Return Nothing
            End If

            If iFactor.Count = 0 Then
                Log.Warn("No Factors found")
            End If

            Dim MaxCount As Integer = Math.Min(PosLeftCount, PosRightCount)

            ' With no field settings the loop is skipped and ConfVal stays 0.
            If (iFactor.Count > 0) Then
                ' Erster Schritt: Abweichung der einzelnen Felder ermitteln
                Dim CountFieldPos As Integer
                For CountFieldPos = 0 To MaxCount - 1

                    ' A field that is empty on both sides is left out completely: it adds nothing
                    ' to conformity and does not count in any divisor.
                    If String.IsNullOrEmpty(DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content) AndAlso String.IsNullOrEmpty(DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content) Then
                        new_Conformity = 0.0
                    Else
                        ' The field type is read from the left position only.
                        Select Case DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).FieldType
                            Case IPosFieldSetting.enFieldType.Verborgen, IPosFieldSetting.enFieldType.BuchstabenkreisL
                                new_Conformity = FieldSimilarity(template,
                                                           DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content,
                                                           DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content,
                                                           DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).FieldType)


                                ' Weighting applies only with the Advanced license. The method is
                                ' read from CurrentSettings.Templates.CurrentTemplate, not from
                                ' the template parameter.
                                If CurrentSettings.License = ISettings.enLicense.Advanced Then
                                    Select Case CurrentSettings.Templates.CurrentTemplate.WeightMethod
                                        Case ISettings.enWeightMethod.FaktorGewichtung
                                            ' A field whose factor is 0 or less still adds its
                                            ' unweighted similarity to conformity but nothing to
                                            ' SumFactor.
                                            If iFactor(CountFieldPos).WeightFactor > 0 Then
                                                new_Conformity = new_Conformity * iFactor(CountFieldPos).WeightFactor
                                                SumFactor += iFactor(CountFieldPos).WeightFactor
                                            End If
                                        Case ISettings.enWeightMethod.LängeGewichtung
                                            ' Length weighting multiplies by the combined content
                                            ' length of both sides, so long fields count more.
                                            ' Example: fields scoring 100 (lengths 4+4) and 50
                                            ' (lengths 1+1) give (800+100)/10 = 90 in the
                                            ' averaging step.
                                            Dim length = DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content.Length + DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content.Length
                                            new_Conformity = new_Conformity * length
                                            FactorCount += length
                                        Case Else
                                            Log.Warn("Unknown WeightMethod: " + CurrentSettings.Templates.CurrentTemplate.WeightMethod.ToString)
                                    End Select
                                End If
                                ' dividend counts every scored field, whatever the weighting; it
                                ' is the divisor when no weighting applies.
                                dividend += 1

                            Case IPosFieldSetting.enFieldType.Text
                                ' For Text fields the position category decides the rule. Titles,
                                ' lots, material groups and materials always get a fuzzy text
                                ' comparison.
                                Select Case DirectCast(PosLeft, ILVPos).PosType
                                    Case ISettings.enPosCategory.Titel,
                                        ISettings.enPosCategory.Los,
                                        ISettings.enPosCategory.Stoffgruppe,
                                        ISettings.enPosCategory.Stoff

                                        new_Conformity = FieldSimilarity(template,
                                                                       DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content,
                                                                       DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content,
                                                                       IPosFieldSetting.enFieldType.Text)
                                        If CurrentSettings.License = ISettings.enLicense.Advanced Then
                                            Select Case CurrentSettings.Templates.CurrentTemplate.WeightMethod
                                                Case ISettings.enWeightMethod.FaktorGewichtung
                                                    If iFactor(CountFieldPos).WeightFactor > 0 Then
                                                        new_Conformity = new_Conformity * iFactor(CountFieldPos).WeightFactor
                                                        SumFactor += iFactor(CountFieldPos).WeightFactor
                                                    End If
                                                Case ISettings.enWeightMethod.LängeGewichtung
                                                    Dim length = DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content.Length + DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content.Length
                                                    new_Conformity = new_Conformity * length
                                                    FactorCount += length
                                                Case Else
                                                    Log.Warn("Unknown WeightMethod: " + CurrentSettings.Templates.CurrentTemplate.WeightMethod.ToString)
                                            End Select
                                        End If

                                        dividend += 1
                                    Case Else
                                        ' For other positions, a field threshold of 100 or more
                                        ' demands an exact match: hidden-field scoring returns
                                        ' only 100 or 0.
                                        If DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Threshold >= 100 Then
                                            new_Conformity = FieldSimilarity(template,
                                                                       DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content,
                                                                       DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content,
                                                                       IPosFieldSetting.enFieldType.Verborgen)
                                        Else
                                            new_Conformity = FieldSimilarity(template,
                                                                       DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content,
                                                                       DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content,
                                                                       IPosFieldSetting.enFieldType.Text)
                                        End If

                                        If CurrentSettings.License = ISettings.enLicense.Advanced Then
                                            Select Case CurrentSettings.Templates.CurrentTemplate.WeightMethod
                                                Case ISettings.enWeightMethod.FaktorGewichtung
                                                    If iFactor(CountFieldPos).WeightFactor > 0 Then
                                                        new_Conformity = new_Conformity * iFactor(CountFieldPos).WeightFactor
                                                        SumFactor += iFactor(CountFieldPos).WeightFactor
                                                    End If
                                                Case ISettings.enWeightMethod.LängeGewichtung
                                                    Dim length = DirectCast(PosLeft, ILVPos).PosFieldList(CountFieldPos).Content.Length + DirectCast(PosRight, ILVPos).PosFieldList(CountFieldPos).Content.Length
                                                    new_Conformity = new_Conformity * length
                                                    FactorCount += length
                                                Case Else
                                                    Log.Warn("Unknown WeightMethod: " + CurrentSettings.Templates.CurrentTemplate.WeightMethod.ToString)
                                            End Select
                                        End If
                                        dividend += 1
                                End Select

                        End Select
                        ' Because FieldSimilarity runs for each field, the navigation lists and
                        ' _diffs end up holding only the last text diff made in this loop.
                        conformity += new_Conformity
                    End If
                Next


                'Zweiter Schritt: Durchschnittsbildung
                Select Case CurrentSettings.License
                    Case ISettings.enLicense.Advanced
                        Select Case CurrentSettings.Templates.CurrentTemplate.WeightMethod
                            ' Factor weighting gives a weighted mean. Example: scores 100 with
                            ' factor 2 and 50 with factor 1 give (200+50)/3 = 83.33.
                            Case ISettings.enWeightMethod.FaktorGewichtung
                                If SumFactor > 0 Then
                                    ConfVal = Math.Round(conformity / SumFactor, 2)
                                End If
                            Case ISettings.enWeightMethod.LängeGewichtung
                                If FactorCount > 0 Then
                                    ConfVal = Math.Round(conformity / FactorCount, 2)
                                End If
                            Case Else
                                If dividend > 0 Then
                                    ConfVal = Math.Round(conformity / dividend, 2)
                                End If
                        End Select
                    ' Without the Advanced license, the result is the plain mean of the scored
                    ' fields.
                    Case Else
                        If dividend > 0 Then
                            ConfVal = Math.Round(conformity / dividend, 2)
                        End If

                End Select
                ' A divisor of 0 leaves ConfVal at 0. Negative values, such as a -1 from a failed
                ' word comparison, are raised to 0 here.
                If ConfVal < 0 Then
                    ConfVal = 0
                End If

            End If
            ' The result object comes from the compare service and carries the two position Ids
            ' along with the rounded score.
            Dim CP = _compareService.GetObject(Of IComparedPos)(Factory)
            CP.IdLeft = DirectCast(PosLeft, ILVPos).Id
            CP.IdRight = DirectCast(PosRight, ILVPos).Id
            CP.Conformity = ConfVal
            Return CP
        Catch
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Writes a single info line with both Ids and the score; a Nothing result is ignored.
    ''' </summary>
    Private Sub LogComparedPos(ByVal cP As IComparedPos)
        Try
            If cP Is Nothing Then
                Return
            End If
            Log.Info("IdLeft=" & cP.IdLeft.ToString & "; IdRight=" & cP.IdRight.ToString & "; Conform: " & cP.Conformity.ToString)
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
