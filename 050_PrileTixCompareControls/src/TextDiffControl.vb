' Shows two texts side by side in LeftTextBox and RightTextBox, paints the ranges of two diff
' lists with the settings' background colour, and lets buttons step through those ranges one side
' at a time. The caller wires the control up through the write-only Settings, Template and Factory
' properties. Settings and Factory must be assigned before the Load event, because Load copies the
' settings onto the boxes and uses the factory to create empty TextLeft and TextRight objects;
' ShowResult also does nothing while _Settings is Nothing. ShowResult stores the two lists in
' _resultLeft and _resultRight, and the First/Prev/Next/Last handlers then walk them. Vertical
' scrolling is mirrored between the boxes by adding one box's scroll delta to the other, with two
' re-entrancy flags stopping the echo.
Option Compare Text

Imports PrileTix.Compare.Contracts
Imports PrileTix.Compare.Contracts.LV.Module1
Imports NavigationList.Contracts

Public Class TextDiffControl

#Region "Fields"
    ''' <summary>
    ''' Einstellungen
    ''' </summary>
    ''' <remarks></remarks>
    Private _ObjectFactory As ObjectFactory.Contracts.IObjectFactory = Nothing
    ''' <summary>
    ''' Read by Load, ShowText, ShowResult_ and the scroll handlers, each of which skips its
    ''' settings-dependent work while this is Nothing.
    ''' </summary>
    Private _Settings As ISettings = Nothing
    Private _Template As ITemplate = Nothing
    ''' <summary>
    ''' Diff ranges for each side: replaced by ShowResult_, emptied by ShowText when a new text is
    ''' loaded on that side, and walked by the navigation buttons through the list's current
    ''' position.
    ''' </summary>
    Private _resultLeft As INavigationList(Of IDiffItem) = Nothing
    Private _resultRight As INavigationList(Of IDiffItem) = Nothing
    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(TextDiffControl))

#End Region

    Public Sub New()
        ' InitializeComponent must run first so the designer-created boxes, buttons and split
        ' container exist before any property or event touches them. Like every Try block here,
        ' the Catch only rethrows, so exceptions reach the caller unchanged.
        Try
            InitializeComponent()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>Gets or sets the setting.</summary>
    Public WriteOnly Property Settings() As ISettings
        Set(ByVal value As ISettings)
            _Settings = value
            ' CType throws InvalidCastException unless the object implements
            ' INotifyPropertyChanged, and assigning Nothing fails on AddHandler. Each assignment
            ' adds a subscription and none is removed, so an earlier object keeps raising into
            ' this control, and assigning the same object twice runs every change twice.
            AddHandler CType(_Settings, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf _Settings_PropertyChanged
        End Set
    End Property

    Public WriteOnly Property Template() As ITemplate
        Set(ByVal value As ITemplate)
            _Template = value
            ' Passing String.Empty falls into Case Else of ApplyTemplate, so assigning a template
            ' only stores it and changes no text; the normalisations run only when ApplyTemplate
            ' is called with a property name.
            ApplyTemplate(_Template, String.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Text Wort für Wort vergleichen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ChangeWordWrap As Boolean = True

    ''' <summary>
    ''' Hat der Text 0 oder 1,5-zeiligen Abstand
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LineHeight As Double = 0

    ''' <summary>
    ''' Set by a TextSyncScroll change in the settings and by SyncScrollCheckBox; the scroll
    ''' handlers decide by reading _Settings.TextSyncScroll directly.
    ''' </summary>
    Public Property SyncScroll As Boolean = True
    ''' <summary>Gets or sets the text preview.</summary>
    Public Property TextPreview As Boolean

    ''' <summary>
    ''' Created empty in Load when a factory is set, replaced by LoadText, and given new Content by
    ''' ShowText and ShowResult_; ApplyTemplate rewrites their ContentTxt.
    ''' </summary>
    Public Property TextLeft As IText = Nothing
    Public Property TextRight As IText = Nothing

    ''' <summary>
    ''' Only PlainTextCheckBox writes this, and only ever to True.
    ''' </summary>
    Public Property plainText As Boolean = True
    ''' <summary>
    ''' RTBLeft and RTBRight return the designer controls LeftTextBox and RightTextBox themselves,
    ''' so calls through either name act on the same box.
    ''' </summary>
    Public ReadOnly Property RTBLeft As RichTextBox
        Get
            Return LeftTextBox
        End Get
    End Property
    Public ReadOnly Property RTBRight As RichTextBox
        Get
            Return RightTextBox
        End Get
    End Property

    Public WriteOnly Property Factory() As ObjectFactory.Contracts.IObjectFactory
        Set(ByVal value As ObjectFactory.Contracts.IObjectFactory)
            Try
                _ObjectFactory = value
            Catch
                Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Aktualisiere den ContextMenueStrip-Eigenschaften, wenn die Einstellung sich ändert.
    ''' </summary>
    ''' <param name="sender">Events ausgelöst von der Einstellugn</param>
    ''' <param name="e">Kontainer mit dem Name der verändert Eigenschaft</param>
    ''' <remarks></remarks>
    Private Sub _Settings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            ' Eigenschaftsnamen:
            Dim Setting As ISettings = DirectCast(sender, ISettings)
            ' Each setting name maps to one control update. Under Option Compare Text the match
            ' ignores case, so "wordwrap" also matches; names not listed, and the empty name used
            ' when all properties change, cause no update.
            Select Case e.PropertyName
                Case "WordWrap"
                    ' Einstellung: Umbruchformat ändern
                    ' Zeilenumbrüche
                    Me.RTBLeft.WordWrap = Setting.WordWrap
                    Me.RTBRight.WordWrap = Setting.WordWrap

                Case "TextSyncScroll"
                    SyncScroll = Setting.TextSyncScroll

                Case "Font"
                    ' ShowText and ShowResult_ also reapply _Settings.Font each time text is
                    ' shown.
                    Me.RTBLeft.Font = Setting.Font
                    Me.RTBRight.Font = Setting.Font
                Case "FontColor"

                    Me.RTBLeft.ForeColor = Setting.FontColor
                    Me.RTBRight.ForeColor = Setting.FontColor
                Case "BackGroundColor"

                    ' SelectionBackColor colours only the range currently selected in each box, or
                    ' the insertion point when nothing is selected, so this affects the present
                    ' selection and not the diff ranges painted earlier by ShowResult_.
                    Me.RTBLeft.SelectionBackColor = Setting.BackGroundColor
                    Me.RTBRight.SelectionBackColor = Setting.BackGroundColor
                    Me.LeftTextBox.SelectionBackColor = Setting.BackGroundColor
                    Me.RightTextBox.SelectionBackColor = Setting.BackGroundColor

                    Me.RightTextBox.Update()
                Case String.Empty

            End Select
        Catch
            Throw
        End Try
    End Sub

    Public Sub ApplyTemplate(ByVal template As ITemplate, Optional ByVal propertyName As String = "")
        Try
            ' A Nothing template is ignored, which also makes assigning Nothing to Template
            ' harmless.
            If template Is Nothing Then
                Exit Sub
            End If
            Select Case propertyName
                Case "CaseSensitive"

                    ' When case is to be ignored, ContentTxt is rebuilt from Content in lower
                    ' case. This discards any DSpace or MultiSpace replacements made earlier on
                    ' ContentTxt. Both texts must exist, and their Content must not be Nothing,
                    ' since ToLower is called on it.
                    If Not template.CaseSensitive Then

                        If Not TextLeft Is Nothing And Not TextRight Is Nothing Then
                            If Not TextLeft.ContentTxt Is Nothing Then TextLeft.ContentTxt = TextLeft.Content.ToLower()
                            If Not TextRight.ContentTxt Is Nothing Then TextRight.ContentTxt = TextRight.Content.ToLower()
                            TextLeft.ContentTxt = TextLeft.Content.ToLower()
                            TextRight.ContentTxt = TextRight.Content.ToLower()
                        End If
                    End If
                Case "DSpace"
                    ' DSpace and MultiSpace edit ContentTxt in place, so their effect builds on
                    ' whatever earlier calls left there. Both texts must exist or neither is
                    ' changed.
                    If template.DSpace Then
                        If Not TextLeft Is Nothing And Not TextRight Is Nothing Then
                            TextLeft.ContentTxt = Replace(TextLeft.ContentTxt, NEW_STRING, CRLF)
                            TextRight.ContentTxt = Replace(TextRight.ContentTxt, NEW_STRING, CRLF)
                        End If
                    End If

                Case "MultiSpace"
                    ' The MultiSpace case is gated by template.SpaceLines. Runs of MULTI_SPACE
                    ' become NEW_STRING, the marker the DSpace case turns into CRLF, so calling
                    ' MultiSpace before DSpace carries both through to CRLF.
                    If template.SpaceLines Then
                        If Not TextLeft Is Nothing And Not TextRight Is Nothing Then
                            TextLeft.ContentTxt = Replace(TextLeft.ContentTxt, MULTI_SPACE, NEW_STRING)
                            TextRight.ContentTxt = Replace(TextRight.ContentTxt, MULTI_SPACE, NEW_STRING)
                        End If
                    End If
                Case Else

            End Select

        Catch
            Throw
        End Try
    End Sub

    Public Sub clearText()
        Try
            ' Exits only when neither box exists; otherwise both boxes are cleared.
            If Me.LeftTextBox Is Nothing AndAlso Me.RightTextBox Is Nothing Then
                Exit Sub
            End If
            LeftTextBox.Clear()

            RightTextBox.Clear()
            Me.RTBLeft.Clear()
            Me.RTBRight.Clear()

        Catch
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Loeschen Text Windows-Text
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub clearTextLeft()
        Try
            If Not Me.RTBLeft Is Nothing Then
                Me.RTBLeft.Clear()
            End If


        Catch
            Throw
        End Try


    End Sub


    Public Sub clearTextRight()
        Try
            If Not Me.RTBRight Is Nothing Then
                Me.RTBRight.Clear()
            End If

        Catch
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Gibt konvertierten Text zurück
    ''' </summary>
    ''' <param name="Content"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertText(ByVal Content As String) As String
        Try
            ' Nothing or empty input returns an empty string without touching the box.
            If String.IsNullOrEmpty(Content) Then
                Return String.Empty
            End If
            ' The input is treated as RTF: it is loaded into LeftTextBox, replacing what the left
            ' box shows, and the box's plain Text is read back, so the result carries no
            ' formatting codes. Setting Rtf throws ArgumentException for text that is not valid
            ' RTF; that error is logged at Debug level and rethrown.
            LeftTextBox.Rtf = Trim(Content)
            ConvertText = Trim(LeftTextBox.Text)


        Catch ex As Exception
            _log.Debug(ex)
            Throw
        End Try

    End Function

    Private Function replaceContent(ByVal Content As String) As String
        Try
            ' Carriage returns are removed before NEW_STRING is replaced, so whatever CRLF inserts
            ' is not stripped again. Example: "a" & vbCr & vbLf & "b" becomes "a" & CRLF & "b".
            ' Content must not be Nothing.
            If Content.Contains(vbCr) Then
                Content = Replace(Content, vbCr, String.Empty)
            End If
            If Content.Contains(NEW_STRING) Then
                Content = Replace(Content, NEW_STRING, CRLF)
            End If
            Return Content
        Catch
            Throw
        End Try
    End Function

    Public Sub LoadText(ByVal Content As String, ByVal TextView As ILV.enTextView, ByVal TextType As IText.enTextType)
        Try
            ' Nothing or empty Content leaves both text objects unchanged. Factory must be set
            ' before the first non-empty call.
            If Not String.IsNullOrEmpty(Content) Then
                ' For each of the three handled text types, the chosen side's IText is resolved
                ' afresh from the factory with the content and type, replacing the previous
                ' object. Other types and views are ignored.
                Select Case TextType
                    Case IText.enTextType.Normal
                        Select Case TextView
                            Case ILV.enTextView.Left
                                Me.TextLeft = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, Content, TextType)
                            Case ILV.enTextView.Right
                                Me.TextRight = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, Content, TextType)
                            Case Else
                        End Select
                    Case IText.enTextType.Paragraph
                        Select Case TextView
                            Case ILV.enTextView.Left
                                Me.TextLeft = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, Content, TextType)
                            Case ILV.enTextView.Right
                                Me.TextRight = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, Content, TextType)
                            Case Else
                        End Select
                    Case IText.enTextType.Petitions
                        Select Case TextView
                            Case ILV.enTextView.Left
                                Me.TextLeft = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, Content, TextType)
                            Case ILV.enTextView.Right
                                Me.TextRight = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, Content, TextType)
                            Case Else
                        End Select
                    Case Else
                End Select
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Texte anzeigen
    ''' </summary>
    ''' <param name="Content"></param>
    ''' <param name="TextView"></param>
    ''' <remarks></remarks>
    Public Sub ShowText(ByVal Content As String, ByVal TextView As ILV.enTextView, ByVal textType As IText.enTextType)

        Try
            If Me.LeftTextBox Is Nothing AndAlso Me.RightTextBox Is Nothing Then
                Exit Sub
            End If

            ' Empty Content leaves the box, its IText and its diff list as they were.
            If Not String.IsNullOrEmpty(Content) Then
                Select Case TextView

                    Case ILV.enTextView.Left

                        ' Loading a new text on one side invalidates that side's diff ranges. The
                        ' list object the caller passed to ShowResult is emptied, not replaced, so
                        ' that side's navigation buttons then do nothing because Count is 0. The
                        ' other side keeps its list and highlights.
                        clearTextLeft()
                        If Not _resultLeft Is Nothing Then
                            If _resultLeft.Count > 0 Then
                                _resultLeft.Clear()
                            End If
                        End If
                        If Not _Settings Is Nothing Then
                            LeftTextBox.Font = _Settings.Font
                        End If

                        If Not Me.TextLeft Is Nothing Then
                            Me.TextLeft.Content = Content
                        End If


                        ' Setting Text loads Content as plain text, so highlighting from an
                        ' earlier ShowResult on this side is gone.
                        LeftTextBox.Text = Content
                        LeftTextBox.Visible = True

                    Case ILV.enTextView.Right

                        clearTextRight()
                        If Not _resultRight Is Nothing Then
                            If _resultRight.Count > 0 Then
                                _resultRight.Clear()
                            End If
                        End If
                        If Not _Settings Is Nothing Then
                            RightTextBox.Font = _Settings.Font
                        End If
                        If Not Me.TextRight Is Nothing Then
                            Me.TextRight.Content = Content
                        End If

                        RightTextBox.Text = Content
                        RightTextBox.Visible = True
                    Case Else

                End Select

            End If
        Catch
            Throw
        End Try

    End Sub

    Public Sub ShowResult(ByVal textLeft As String, ByVal textRight As String, ByVal resultLeft As INavigationList(Of IDiffItem), ByVal resultRight As INavigationList(Of IDiffItem))
        Try

            ShowResult_(textLeft, textRight, resultLeft, resultRight)
        Catch
            Throw
        End Try

    End Sub

    Private Sub ShowResult_(ByVal textLeft As String, ByVal textRight As String, ByVal resultLeft As INavigationList(Of IDiffItem), ByVal resultRight As INavigationList(Of IDiffItem))
        Try
            ' A missing box, list or settings object makes the call a no-op, as does a Nothing
            ' text on either side, so no box is half-updated.
            If RTBLeft Is Nothing OrElse RTBRight Is Nothing Then
                Exit Sub
            End If
            If resultLeft Is Nothing OrElse resultRight Is Nothing Then
                Exit Sub
            End If

            If _Settings Is Nothing Then
                Exit Sub

            End If

            If Not textLeft Is Nothing AndAlso Not textRight Is Nothing Then

                ' _TextLeft and _TextRight are the backing fields of the TextLeft and TextRight
                ' auto-properties.
                If Not _TextLeft Is Nothing Then
                    _TextLeft.Content = textLeft
                End If

                If Not _TextRight Is Nothing Then
                    _TextRight.Content = textRight
                End If

                ' The caller's lists are kept so the navigation buttons can walk them later.
                _resultLeft = resultLeft
                _resultRight = resultRight
                ' Boxes are cleared and made visible before the new texts are set, so the
                ' highlight loops below start from unformatted text.
                clearText()
                ShowText(True)
                resultLeft.MoveFirst()
                resultRight.MoveFirst()

                Me.LeftTextBox.Font = _Settings.Font
                Me.LeftTextBox.Text = textLeft

                Me.RightTextBox.Font = _Settings.Font
                Me.RightTextBox.Text = textRight

                If resultLeft.Count + resultRight.Count >= 0 Then
                    ' Each diff item's Pos and Length are character offsets into the box's Text.
                    ' Selecting that range and setting SelectionBackColor paints it. Example: an
                    ' item with Pos 10 and Length 5 colours characters 10 to 14.
                    For i As Integer = 0 To resultLeft.Count - 1
                        LeftTextBox.SelectionStart = resultLeft(i).Pos
                        LeftTextBox.SelectionLength = resultLeft(i).Length

                        LeftTextBox.SelectionBackColor = _Settings.BackGroundColor

                    Next i

                    LeftTextBox.Update()
                    For i As Integer = 0 To resultRight.Count - 1
                        RightTextBox.SelectionStart = resultRight(i).Pos
                        RightTextBox.SelectionLength = resultRight(i).Length

                        RightTextBox.SelectionBackColor = _Settings.BackGroundColor

                    Next i

                    RightTextBox.Update()
                    ' DeselectAll removes the selection left by the last painted range, so that
                    ' range shows its colour and not the selection highlight.
                    RightTextBox.DeselectAll()


                    ' The list cursors are reset after painting, so navigation starts from the
                    ' beginning of both lists.
                    resultLeft.MoveFirst()
                    resultRight.MoveFirst()

                End If
            End If
        Catch
            Throw
        End Try
    End Sub

#Region "LVControl-Ereignisse"
    ''' <summary>
    ''' Komponente initialisieren
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EnhancedRichTextBoxControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If RTBLeft Is Nothing OrElse RTBRight Is Nothing Then
                Exit Sub
            End If

            RTBLeft.Clear()
            RTBRight.Clear()

            If Not SplitContainer Is Nothing Then

                ' Each panel keeps at least 25 pixels and the splitter cannot be dragged, so only
                ' the Resize handler sets its position.
                SplitContainer.Panel1MinSize = 25
                SplitContainer.Panel2MinSize = 25
                SplitContainer.IsSplitterFixed = True
            End If

            ' The option bar starts collapsed with its check boxes hidden.
            Me.ShowClearButtons(False)




            ' Settings are copied only if already assigned at load; later changes arrive through
            ' _Settings_PropertyChanged. BackGroundColor is not applied here; ShowResult_ reads it
            ' when painting.
            If Not _Settings Is Nothing Then
                RTBLeft.WordWrap = _Settings.WordWrap
                RTBRight.WordWrap = _Settings.WordWrap

                LeftTextBox.Font = _Settings.Font
                RightTextBox.Font = _Settings.Font


                RTBLeft.ForeColor = _Settings.FontColor
                RTBRight.ForeColor = _Settings.FontColor


            End If
            ' The vertical scroll handlers are attached here, while the horizontal ones are wired
            ' with Handles.
            AddHandler RTBLeft.VScroll, AddressOf rtbLeft_VScroll
            AddHandler RTBRight.VScroll, AddressOf rtbRight_VScroll

            ' Without a factory, TextLeft and TextRight stay Nothing, and the Content updates in
            ' ShowText and ShowResult_ are skipped.
            If Not _ObjectFactory Is Nothing Then

                Me.TextLeft = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, String.Empty, IText.enTextType.Normal)
                Me.TextRight = _ObjectFactory.Resolve(Of IText)(OF_CLASS_TEXT, String.Empty, IText.enTextType.Normal)


            End If

            ' Diff-Liste erstellen
            _resultLeft = New NavigationList.NavigationList(Of IDiffItem)()
            ' Fresh empty lists give the navigation buttons a non-null list before the first
            ' ShowResult; with Count 0 they do nothing.
            _resultRight = New NavigationList.NavigationList(Of IDiffItem)()

        Catch
            Throw
        End Try
    End Sub

    Private Sub EnhancedRichTextBoxControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            Dim intWidth As Integer = Me.Width
            ' The splitter is centred for widths of 100 pixels or more. Width / 2 is a Double
            ' converted to Integer with banker's rounding: 301 gives 150.5 and then 150, while 303
            ' gives 151.5 and then 152.
            If intWidth >= 100 Then
                SplitContainer.SplitterDistance = Me.Width / 2
                Exit Sub
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Zeichen unterstützen: Teil des Normalbetriebsmodi
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PlainTextCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles PlainTextCheckBox.CheckedChanged
        Try
            ' Checking sets plainText to True; unchecking leaves it as it was.
            If Me.PlainTextCheckBox.Checked Then
                plainText = True
                Exit Sub
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub SyncScrollCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles SyncScrollCheckBox.CheckedChanged
        Try
            ' Checking sets SyncScroll to True; unchecking leaves it as it was.
            If Me.SyncScrollCheckBox.Checked Then
                SyncScroll = True

                Exit Sub
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ShowClearButtons(ByVal a_bln_Clear As Boolean)
        Try
            ' True opens the top bar to 40 pixels and shows the three option check boxes; False
            ' collapses it to 0 and hides them.
            If a_bln_Clear Then
                ' Buttons anzeigen
                Me.TopPanel.Height = 40
            Else
                Me.TopPanel.Height = 0
            End If

            Me.WordWrapCheckBox.Visible = a_bln_Clear
            Me.PlainTextCheckBox.Visible = a_bln_Clear
            Me.SyncScrollCheckBox.Visible = a_bln_Clear
        Catch
            Throw
        End Try
    End Sub

    Private Sub JumpTo(ByVal a_RTB As RichTextBox, ByVal a_SL As INavigationList(Of IDiffItem))
        Try
            ' Hervorheben...
            a_RTB.Select()
            ' aktuelles Segment
            a_RTB.SelectionStart = a_SL(a_SL.Pos).Pos
            a_RTB.SelectionLength = a_SL(a_SL.Pos).Length
        Catch
            Throw
        End Try
    End Sub

    Private Sub NavigateListNext(ByVal a_RTB As RichTextBox, ByVal a_SL As INavigationList(Of IDiffItem))
        Try

            If a_SL Is Nothing Then
                Exit Sub
            End If
            If a_SL.Count > 0 Then
                ' Next never moves past the last item: with Count 3 and Pos 2 the cursor stays put
                ' and item 2 is selected again.
                If a_SL.Pos < a_SL.Count - 1 Then
                    a_SL.MoveNext()
                End If
                JumpTo(a_RTB, a_SL)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub NavigateListPrev(ByVal a_RTB As RichTextBox, ByVal a_SL As INavigationList(Of IDiffItem))
        Try
            If a_SL Is Nothing Then
                Exit Sub
            End If
            If a_SL.Count > 0 Then
                ' Prev stops at 0 the same way; pressing it on the first item selects that item
                ' again.
                If a_SL.Pos > 0 Then
                    a_SL.MovePrev()
                End If
                JumpTo(a_RTB, a_SL)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub NavigateListFirst(ByVal a_RTB As RichTextBox, ByVal a_SL As INavigationList(Of IDiffItem))
        Try
            If a_SL Is Nothing Then
                Exit Sub
            End If
            If a_SL.Count > 0 Then
                ' The list is known to be non-empty here, so the cursor can go to the first item
                ' without further checks.
                a_SL.MoveFirst()
                JumpTo(a_RTB, a_SL)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub NavigateListLast(ByVal a_RTB As RichTextBox, _
                                ByVal a_SL As INavigationList(Of IDiffItem))
        Try
            If a_SL Is Nothing Then
                Exit Sub
            End If
            If a_SL.Count > 0 Then
                ' MoveLast is skipped when already on the last item; either way the last item is
                ' then selected.
                If a_SL.Pos < a_SL.Count - 1 Then
                    a_SL.MoveLast()
                End If
                JumpTo(a_RTB, a_SL)
            End If

        Catch
            Throw
        End Try
    End Sub

    Private Sub NextLeftButton_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NextLeftButton.Click
        Try

            ' Each button pairs one box with its own side's list, so left and right diffs are
            ' navigated independently.
            NavigateListNext(Me.RTBLeft, _resultLeft)
        Catch
            Throw
        End Try
    End Sub

    Private Sub PrevLeftButton_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles PrevLeftButton.Click
        Try

            NavigateListPrev(Me.RTBLeft, _resultLeft)
        Catch
            Throw
        End Try
    End Sub

    Private Sub NextRightButton_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NextRightButton.Click
        Try


            NavigateListNext(Me.RTBRight, _resultRight)
        Catch
            Throw
        End Try
    End Sub

    Private Sub PrevRightButton_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles PrevRightButton.Click
        Try


            NavigateListPrev(Me.RTBRight, _resultRight)
        Catch
            Throw
        End Try
    End Sub


    Private Sub FirstLeftButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FirstLeftButton.Click
        Try
            If Me._resultLeft Is Nothing Then
                Exit Sub

            End If

            NavigateListFirst(Me.RTBLeft, _resultLeft)
        Catch
            Throw
        End Try


    End Sub

    Private Sub LastLeftButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LastLeftButton.Click
        Try
            If Me._resultLeft Is Nothing Then
                Exit Sub

            End If

            NavigateListLast(Me.RTBLeft, _resultLeft)
        Catch
            Throw
        End Try


    End Sub

    Private Sub FirstRightButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FirstRightButton.Click
        Try
            If Me._resultRight Is Nothing Then
                Exit Sub

            End If

            NavigateListFirst(Me.RTBRight, _resultRight)
        Catch
            Throw
        End Try
    End Sub

    Private Sub LastRightButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LastRightButton.Click
        Try
            If Me._resultRight Is Nothing Then
                Exit Sub

            End If

            NavigateListLast(Me.RTBRight, _resultRight)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overload used by ShowResult_ to show or hide both boxes together.
    ''' </summary>
    Private Sub ShowText(ByVal powEin As Boolean)
        Try
            Me.LeftTextBox.Visible = powEin
            Me.RightTextBox.Visible = powEin

        Catch
            Throw
        End Try
    End Sub

#End Region

    Private Sub rtbLeftStichwort_KeyDown(ByVal sender As Object, _
                                         ByVal e As System.Windows.Forms.KeyEventArgs) Handles LeftTextBox.KeyDown
        Try
        Catch
            Throw
        End Try
    End Sub

    Private Sub rtbLeftStichwort_KeyPress(ByVal sender As Object, _
                                          ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LeftTextBox.KeyPress
        Try
        Catch
            Throw
        End Try
    End Sub


    Private Sub rtbLeftStichwort_KeyUp(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.KeyEventArgs) Handles LeftTextBox.KeyUp
        Try
        Catch
            Throw
        End Try
    End Sub

    Private Sub setSearcehChar(ByVal enKey As System.Windows.Forms.Keys)
        Try
            If enKey = Keys.H Then
                enKey = Keys.Clear
            End If
            If enKey = Keys.Up Then
                Exit Sub
            End If
            If enKey = Keys.Down Then
                Exit Sub
            End If
            If enKey = Keys.Left Then
                Exit Sub
            End If
            If enKey = Keys.Right Then
                Exit Sub
            End If

        Catch
            Throw
        End Try

    End Sub

#Region "Scroll-Events"

    ' Scroll-Events
    Private _fReentrant_1 As Boolean
    ''' <summary>
    ''' _fReentrant_1 is set while a left-box handler moves the right box, and _fReentrant_2 while a
    ''' right-box handler moves the left box. A scroll event the moved box raises in return
    ''' therefore exits at once instead of moving the first box back.
    ''' </summary>
    Private _fReentrant_2 As Boolean
    ''' <summary>
    ''' Last scroll position recorded by each side's own handlers; the next event's delta is
    ''' measured from it. Both start at (0, 0).
    ''' </summary>
    Private _CurrentPosL_2 As Point
    Private _CurrentPosR_2 As Point

    ''' <summary>
    ''' Rich edit messages that read and set a box's scroll position as a Point.
    ''' </summary>
    Private Const EM_GETSCROLLPOS As Int32 = 1245
    Private Const EM_SETSCROLLPOS As Int32 = 1246

    ''' <summary>
    '''  RTB for left page
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rtbLeft_HScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftTextBox.HScroll
        Try


            ' Horizontal scrolling of the left box runs the same delta logic as its vertical
            ' handler and shares _CurrentPosL_2 with it. The vertical change since the last
            ' recorded position is added to the right box's current Y, and the left box's X is
            ' copied across.
            If _fReentrant_2 = True Then
                Exit Sub
            Else

                _fReentrant_1 = True
                Dim CurrentPosL_1 As Point
                'Spalten L und R synchron scrollen
                SendMessage(Me.RTBLeft.Handle, EM_GETSCROLLPOS, 0, CurrentPosL_1)
                Dim LineJmp As Integer = 0
                LineJmp = CurrentPosL_1.Y - _CurrentPosL_2.Y
                _CurrentPosL_2 = CurrentPosL_1

                If Not _Settings Is Nothing Then

                    If _Settings.TextSyncScroll Then
                        Dim CurrentPosR_1 As Point
                        SendMessage(Me.RTBRight.Handle, EM_GETSCROLLPOS, 0, CurrentPosR_1)

                        ' füge die Differenz hinzu....
                        SendMessage(Me.RTBRight.Handle, EM_SETSCROLLPOS, 0, New Point(CurrentPosL_1.X, LineJmp + CurrentPosR_1.Y))
                    End If


                End If

                _fReentrant_1 = False

            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' RTB for right page
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rtbRight_HScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RightTextBox.HScroll
        Try

            ' Horizontal scrolling of the right box runs the same logic as rtbRight_VScroll and
            ' shares _CurrentPosR_2 with it.
            If _fReentrant_1 = True Then
                Exit Sub
            Else
                Dim LineJmp As Integer
                Dim CurrentPos As Point
                _fReentrant_2 = True

                SendMessage(Me.RTBRight.Handle, EM_GETSCROLLPOS, 0, CurrentPos) 'GetWord Current position in TextBox

                LineJmp = 0
                LineJmp = CurrentPos.Y - _CurrentPosR_2.Y

                _CurrentPosR_2 = CurrentPos


                If Not _Settings Is Nothing Then

                    If _Settings.TextSyncScroll Then
                        Dim ScrollRect As Point
                        SendMessage(Me.RTBLeft.Handle, EM_GETSCROLLPOS, 0, ScrollRect)


                        SendMessage(Me.RTBLeft.Handle, EM_SETSCROLLPOS, 0, New Point(CurrentPos.X, LineJmp + ScrollRect.Y))
                    End If


                End If
                _fReentrant_2 = False
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub rtbLeft_VScroll(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            If _fReentrant_2 = True Then
                Exit Sub
            Else

                ' Set before the right box is touched, so a VScroll the right box raises in
                ' response returns immediately instead of scrolling this box back.
                _fReentrant_1 = True
                Dim CurrentPosL_1 As Point
                Dim LineJmp As Integer = 0
                'Spalten L und R synchron scrollen
                SendMessage(Me.LeftTextBox.Handle, EM_GETSCROLLPOS, 0, CurrentPosL_1)
                ' Example: the left box was last recorded at Y 100 and is now at 160, so LineJmp
                ' is 60; if the right box sits at Y 40, it is moved to Y 100. Moving by the delta,
                ' not to the same Y, keeps any existing offset between the two boxes.
                LineJmp = CurrentPosL_1.Y - _CurrentPosL_2.Y
                ' Recorded whether or not syncing is on, so turning TextSyncScroll on later does
                ' not cause a single jump from an old position.
                _CurrentPosL_2 = CurrentPosL_1

                If Not _Settings Is Nothing Then

                    ' Syncing follows _Settings.TextSyncScroll at the moment of the scroll; with
                    ' no settings the position is still recorded, but the other box stays put.
                    If _Settings.TextSyncScroll Then
                        Dim CurrentPosR_1 As Point
                        SendMessage(Me.RightTextBox.Handle, EM_GETSCROLLPOS, 0, CurrentPosR_1)

                        ' füge die Differenz hinzu....
                        SendMessage(Me.RightTextBox.Handle, EM_SETSCROLLPOS, 0, New Point(CurrentPosL_1.X, LineJmp + CurrentPosR_1.Y))
                    End If


                End If

                _fReentrant_1 = False

            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub rtbRight_VScroll(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If _fReentrant_1 = True Then
                Exit Sub
            Else
                Dim LineJmp As Integer
                Dim CurrentPos As Point
                ' This mirrors rtbLeft_VScroll: the right box's vertical delta since
                ' _CurrentPosR_2 is added to the left box's Y, its X is copied across, and
                ' _fReentrant_2 stops the left box's echo.
                _fReentrant_2 = True

                LineJmp = 0
                SendMessage(Me.RightTextBox.Handle, EM_GETSCROLLPOS, 0, CurrentPos) 'GetWord Current position in TextBox

                LineJmp = CurrentPos.Y - _CurrentPosR_2.Y
                _CurrentPosR_2 = CurrentPos

                If Not _Settings Is Nothing Then

                    If _Settings.TextSyncScroll Then
                        Dim ScrollRect As Point
                        SendMessage(Me.LeftTextBox.Handle, EM_GETSCROLLPOS, 0, ScrollRect)


                        SendMessage(Me.LeftTextBox.Handle, EM_SETSCROLLPOS, 0, New Point(CurrentPos.X, LineJmp + ScrollRect.Y))
                    End If


                End If
                _fReentrant_2 = False
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
