' Hosts a topic bar of pages and links next to a panel that shows one registered control at a
' time, with a bar of OK, Cancel, Edit, Delete, Apply and Print buttons routed to that control
' through IActionHandler. Initialize must run before pages are added: it resolves the core, hooks
' the parent dialog's closing, localizes the button texts and subscribes to plugin selection. A
' link click swaps the hosted control, makes it the current handler and sets button visibility
' from its button state; button clicks call DoAction on that handler. Text comparison mode makes
' the button name and page tag comparisons below case-insensitive.
Option Compare Text

Imports PrileTix.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports C1.Win.C1Command
Imports UIControls.Contracts
Imports UIStyle = UIControls.Contracts.Extensions.UIStyle

Public NotInheritable Class ActionBarControl


    ''' <summary>
    ''' Receives warnings for elements that are not action handlers and errors from link clicks and
    ''' button actions.
    ''' </summary>
    Private Log As ILog = LogManager.GetLogger(GetType(ActionBarControl))

    Private ObjectFactory As IObjectFactory = Nothing
    Private Core As ICore = Nothing

    Private ParentDialog As MainDialog = Nothing

    ''' <summary>
    ''' Maps each page index returned by Pages.Add to the controls added for that page, in the order
    ''' they were added; a clicked link's Index is used as the position in that list.
    ''' </summary>
    Private ActionHandlerDictionary As Dictionary(Of Integer, IList(Of Control)) = New Dictionary(Of Integer, IList(Of Control))


    ''' <summary>
    ''' Handler of the control currently shown in the panel, set by TopicBar_LinkClick; it stays
    ''' Nothing until a link with a control is selected, and button clicks and form closing act on
    ''' it.
    ''' </summary>
    Private CurrentActionHandler As IActionHandler = Nothing
    Private UIVisualStyle As UIStyle = UIStyle.Gaeb2014


    ''' <summary>
    ''' Colors stored by the public ChangeButtonLayout so that every link click can reapply them to
    ''' the newly hosted control.
    ''' </summary>
    Private CurrentBackColor As Drawing.Color
    Private CurrentForeColor As Drawing.Color


    ''' <summary>
    ''' Link currently marked as selected; its image goes back to index 0 when another link is
    ''' clicked.
    ''' </summary>
    Private FormerLink As C1.Win.C1Command.C1TopicLink = Nothing

#Region "Constructors"
    Public Sub New()

        Try
            InitializeComponent()
            ' Until Initialize supplies flags, only OK and Cancel are visible.
            ElementHostButtonBarVisible(IActionHandler.ActionFlags.OK Or IActionHandler.ActionFlags.Cancel)

            ' All six buttons share one handler that dispatches on the button's Name; the cast
            ' reaches the Control.Click event.
            AddHandler CType(btnDelete, Control).Click, AddressOf HandleButtonClick
            AddHandler CType(btnEdit, Control).Click, AddressOf HandleButtonClick
            AddHandler CType(btnPrintData, Control).Click, AddressOf HandleButtonClick
            AddHandler CType(btnApply, Control).Click, AddressOf HandleButtonClick
            AddHandler CType(btnOK, Control).Click, AddressOf HandleButtonClick
            AddHandler CType(btnCancel, Control).Click, AddressOf HandleButtonClick

        Catch ex As Exception
            Throw

        End Try


    End Sub


#End Region

#Region "Element host container methods"
    ''' <summary>
    ''' Returns the factory passed to Initialize, or Nothing before that call.
    ''' </summary>
    Public Function GetObjectFactory() As IObjectFactory
        Return ObjectFactory
    End Function

    ''' <summary>
    ''' Looks up text for a message id under the control's full name; if the lookup throws for any
    ''' reason, the id itself is returned, so callers passing the current text as the id keep that
    ''' text.
    ''' </summary>
    Private Function GetDesignText(ByVal context As Control, ByVal sMsgID As String, ByVal args() As Object) As String
        Dim sVal As String
        Try
            sVal = Program.Core.MsgText(UIControls.Contracts.Extensions.FullName(context), sMsgID, args)
        Catch
            sVal = sMsgID
        End Try
        Return sVal
    End Function

    ''' <summary>
    ''' Same fallback as the overload above, but the caller supplies the message path directly.
    ''' </summary>
    Private Function GetDesignText(ByVal msgPath As String, ByVal sMsgID As String, ByVal args() As Object) As String
        Dim sVal As String
        Try
            sVal = Program.Core.MsgText(msgPath, sMsgID, args)
        Catch
            sVal = sMsgID
        End Try
        Return sVal
    End Function

    ''' <summary>
    ''' Gaeb2014, the default style, and any unlisted value map to the System style.
    ''' </summary>
    Private Function TranslateVisualStyle(ByVal style As UIStyle) As C1.Win.C1Command.VisualStyle
        Select Case style
            Case UIStyle.Gaeb2003
                Return C1.Win.C1Command.VisualStyle.Office2007Silver

            Case UIStyle.Gaeb7
                Return C1.Win.C1Command.VisualStyle.Office2007Blue

            Case UIStyle.Gaeb2010
                Return C1.Win.C1Command.VisualStyle.Office2007Black

            Case Else
                Return C1.Win.C1Command.VisualStyle.System

        End Select

    End Function

    ''' <summary>
    ''' Runs only after Initialize has resolved Core; the path joins this control's full name and
    ''' the button name, and the button's current text serves as both message id and fallback.
    ''' </summary>
    Private Sub SetButtonText(ByVal btn As C1.Win.C1Input.C1Button)
        If Not Core Is Nothing Then
            btn.Text = GetDesignText(IO.Path.Combine(UIControls.Contracts.Extensions.FullName(Me), btn.Name), btn.Text, New Object() {})
        End If

    End Sub
    ''' <summary>
    ''' Recurses down to leaf controls and colors only those, so containers that have children keep
    ''' their own colors; exceptions at any level are discarded.
    ''' </summary>
    Private Sub ChangeButtonLayout(ByVal context As Control, ByVal backColor As Drawing.Color, ByVal forecolor As Drawing.Color)
        Try

            If context.Controls.Count > 0 Then
                For Each con As Control In context.Controls
                    ChangeButtonLayout(con, backColor, forecolor)
                Next
            Else
                context.BackColor = backColor
                context.ForeColor = forecolor

            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Stores style and colors for TopicBar_LinkClick to reapply, sets the mapped style on the bar
    ''' and the buttons and the back color on the containers, then walks every child so leaf
    ''' controls, including those of the hosted control, receive both colors.
    ''' </summary>
    Public Sub ChangeButtonLayout(ByVal visualStyle As UIStyle, ByVal bkClr As Drawing.Color, ByVal foClr As Drawing.Color)


        Try
            ' Update  UI Style
            UIVisualStyle = visualStyle
            CurrentBackColor = bkClr
            CurrentForeColor = foClr

            C1TopicBar.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            btnOK.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            btnCancel.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            btnEdit.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            btnDelete.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            btnApply.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            btnPrintData.VisualStyle = TranslateVisualStyle(UIVisualStyle)
            flpnButtonBar.BackColor = CurrentBackColor
            ElementHostPanel.BackColor = CurrentBackColor
            flpnButtonBar.BackColor = CurrentBackColor
            Me.BackColor = CurrentBackColor

            Dim childControl As Control
            For Each childControl In Me.Controls
                ChangeButtonLayout(childControl, bkClr, foClr)
            Next childControl

        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Clears all pages and the page-to-control map first, so pages added before this call are
    ''' dropped; the core must be resolved here before SetButtonText can translate anything.
    ''' </summary>
    Public Sub Initialize(ByVal oFactory As IObjectFactory, ByVal form As MainDialog, ByVal iFlags As IActionHandler.ActionFlags, ByVal visualStyle As C1.Win.C1Ribbon.VisualStyle)

        Try

            Me.C1TopicBar.Pages.Clear()
            Me.ActionHandlerDictionary.Clear()
            ElementHostButtonBarVisible(iFlags)
            AddHandler Me.C1TopicBar.LinkClick, AddressOf Me.TopicBar_LinkClick

            ObjectFactory = oFactory
            ' Core is needed by SetButtonText and supplies the plugin controller subscribed below.
            Core = ObjectFactory.Resolve(Of ICore)(StringResources.GetString(1793911246), New Object() {})
            ParentDialog = form
            AddHandler ParentDialog.FormClosing, AddressOf SharedForm_FormClosing

            ' These calls come after Core is assigned; SetButtonText does nothing while Core is
            ' Nothing.
            SetButtonText(btnOK)
            SetButtonText(btnCancel)
            SetButtonText(btnEdit)
            SetButtonText(btnDelete)
            SetButtonText(btnApply)
            SetButtonText(btnPrintData)

            ' A plugin selection change shows the page tagged with that plugin's name.
            AddHandler Core.PluginController.SelectedPluginChanged, AddressOf OnPluginSelected
            AddHandler Me.ElementHostSplitContainer.SplitterMoved, AddressOf HandleSplitterMoved

        Catch ex As Exception
            Throw

        End Try

    End Sub


    ''' <summary>
    ''' Adds the page, localizes its text under FullName(Me)/Pages/label, keeps the label in Tag for
    ''' OnPluginSelected, and creates an empty control list under the returned index, which callers
    ''' pass to AddElementHostElement.
    ''' </summary>
    Public Function AddElementHostGroup(ByVal sLabel As String, ByVal oPage As C1.Win.C1Command.C1TopicPage, ByVal visible As Boolean) As Integer
        Try
            Dim iPageIndex As Integer = Me.C1TopicBar.Pages.Add(oPage)
            oPage.Text = GetDesignText(IO.Path.Combine(UIControls.Contracts.Extensions.FullName(Me), "Pages", sLabel), oPage.Text, New Object() {})
            oPage.Tag = sLabel
            oPage.ImageList = Me.ImageList

            ActionHandlerDictionary.Add(iPageIndex, New List(Of Control))
            oPage.PageVisible = visible
            Return iPageIndex
        Catch ex As Exception
            Throw

        End Try

    End Function


    ''' <summary>
    ''' Appends a link to the page; when a control is given it is appended to that page's list, then
    ''' initialized and subscribed as an IActionHandler.
    ''' </summary>
    Public Sub AddElementHostElement(ByVal iPageIndex As Integer, ByVal sLabel As String, ByVal ahCtrl As Control)

        Try

            ' Füge neues Element am Ende hinzu...
            Dim oLink As New C1.Win.C1Command.C1TopicLink(sLabel)
            ' Image 0 marks an unselected link and image 1 the selected one, as TopicBar_LinkClick
            ' sets them.
            oLink.ImageIndex = 0
            Me.C1TopicBar.Pages(iPageIndex).Links.Add(oLink)

            If Not ahCtrl Is Nothing Then
                ' The control is stored before the cast, so a failed cast or Initialize only logs
                ' a warning and the control remains in the list.
                ActionHandlerDictionary(iPageIndex).Add(ahCtrl)
                Try
                    CType(ahCtrl, IActionHandler).Initialize()
                    AddHandler CType(ahCtrl, IActionHandler).OnCommand, AddressOf OnCommand

                Catch
                    Log.Warn(String.Concat("Element '", ahCtrl.Name, "' is not an IActionHandler. It will therefore not work."))

                End Try
            End If

        Catch ex As Exception
            Throw

        End Try

    End Sub


    ''' <summary>
    ''' Last flags applied to the button bar; the parameterless overload returns them.
    ''' </summary>
    Private CurrentFlags As IActionHandler.ActionFlags
    Public Function ElementHostButtonBarVisible() As IActionHandler.ActionFlags
        Return CurrentFlags
    End Function
    Public Sub ElementHostButtonBarVisible(ByVal flags As IActionHandler.ActionFlags)

        CurrentFlags = flags
        ' Each button is visible exactly when its flag bit is set; for example, OK Or Cancel shows
        ' those two and hides the other four.
        Me.btnOK.Visible = ((flags And IActionHandler.ActionFlags.OK) <> 0)
        Me.btnCancel.Visible = ((flags And IActionHandler.ActionFlags.Cancel) <> 0)
        Me.btnEdit.Visible = ((flags And IActionHandler.ActionFlags.Edit) <> 0)
        Me.btnDelete.Visible = ((flags And IActionHandler.ActionFlags.Delete) <> 0)
        Me.btnApply.Visible = ((flags And IActionHandler.ActionFlags.Apply) <> 0)
        Me.btnPrintData.Visible = ((flags And IActionHandler.ActionFlags.Print) <> 0)

    End Sub

    ''' <summary>
    ''' True runs the OK path and False the Cancel path; both call DoAction on the current handler
    ''' and then close the parent dialog.
    ''' </summary>
    Public Sub NewItemButtonEnabled(ByVal ebEnabled As Boolean)
        If ebEnabled Then
            HandleButtonClick(btnOK, Nothing)
        Else
            HandleButtonClick(btnCancel, Nothing)
        End If

    End Sub
#End Region

#Region "Dialog handling"

    ''' <summary>
    ''' Runs when the parent dialog closes and consults the current handler only if a link with a
    ''' control has been selected; exceptions propagate into the closing event.
    ''' </summary>
    Private Sub SharedForm_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Try
            If Not CurrentActionHandler Is Nothing Then
                CurrentActionHandler.IsModified()
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Topic bar handling"
    Private Sub TopicBar_LinkChanged(ByVal sender As String)
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Both indexes are bounds-checked and out-of-range values do nothing; for example, link 5 on a
    ''' page with 3 links selects nothing.
    ''' </summary>
    Public Sub SelectLink(ByVal iPageIndex As Integer, ByVal iLinkIndex As Integer)


        Try
            If (iPageIndex >= 0) And (iPageIndex < Me.C1TopicBar.Pages.Count) Then
                Dim oPage As C1.Win.C1Command.C1TopicPage = Me.C1TopicBar.Pages(iPageIndex)

                If (iLinkIndex >= 0) And (iLinkIndex < oPage.Links.Count) Then
                    SelectLink(oPage, oPage.Links(iLinkIndex))
                End If
            End If

        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Builds the same event arguments as a user click and runs the click handler directly.
    ''' </summary>
    Public Sub SelectLink(ByVal oPage As C1.Win.C1Command.C1TopicPage, ByVal oLink As C1.Win.C1Command.C1TopicLink)
        TopicBar_LinkClick(C1TopicBar, New C1.Win.C1Command.C1TopicBarClickEventArgs(oPage, oLink))
    End Sub

    ''' <summary>
    ''' The order matters: the old control is told it is unselected and removed, the link images are
    ''' updated, and the new control is looked up by page index and link index, hosted, made
    ''' current, and given its button state and the stored style. Exceptions are logged, not thrown.
    ''' </summary>
    Private Sub TopicBar_LinkClick(ByVal sender As Object, ByVal e As C1.Win.C1Command.C1TopicBarClickEventArgs)

        Try


            If ElementHostPanel.Controls.Count > 0 Then
                ' The first panel control is cast to IActionHandler; if the cast fails, the outer
                ' catch logs the exception and the rest of the method is skipped.
                CType(ElementHostPanel.Controls(0), IActionHandler).UnSelected()
            End If

            ElementHostPanel.Controls.Clear()
            ElementHostPanel.SuspendLayout()

            Dim oPage As C1.Win.C1Command.C1TopicPage = e.Page
            Dim oLink As C1.Win.C1Command.C1TopicLink = e.Link

            If Not FormerLink Is Nothing Then
                FormerLink.ImageIndex = 0
            End If

            ' The new link gets the selected image and becomes the one to reset on the next click.
            oLink.ImageIndex = 1
            FormerLink = oLink

            If (Not oPage Is Nothing) And (Not oLink Is Nothing) Then
                ' A link index at or beyond the list count leaves the panel empty and falls
                ' through to the style reapplication below.
                If oLink.Index < ActionHandlerDictionary(oPage.Index).Count Then
                    Dim oControl As Control = ActionHandlerDictionary(oPage.Index)(oLink.Index)

                    If Not (oControl Is Nothing) Then
                        Try
                            ElementHostPanel.Controls.Add(oControl)
                        Catch ex As Exception
                            Log.Error(ex.Message, ex)
                        End Try

                        oControl.Dock = DockStyle.Fill
                        ' A control that is not an IActionHandler makes this cast throw into the
                        ' outer catch after it was already added to the panel.
                        CurrentActionHandler = CType(oControl, IActionHandler)
                        CurrentActionHandler.Selected()
                        ' The button bar follows the newly selected handler's state.
                        ElementHostButtonBarVisible(CurrentActionHandler.GetButtonState())
                        ' The shown control gets the current style and colors before returning.
                        ChangeButtonLayout(UIVisualStyle, CurrentBackColor, CurrentForeColor)
                        Return
                    End If
                End If
            End If

            ' Reached when the clicked link has no control to show.
            ChangeButtonLayout(UIVisualStyle, CurrentBackColor, CurrentForeColor)

        Catch ex As Exception
            Log.Error(ex.Message, ex)
        Finally
            ' Balances SuspendLayout even when an exception was logged.
            ElementHostPanel.ResumeLayout()
        End Try


    End Sub

    ''' <summary>
    ''' Runs on this control's Resize as well as on SplitterMoved, docking the panel to fill each
    ''' time.
    ''' </summary>
    Private Sub HandleSplitterMoved(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try

            Me.ElementHostPanel.Dock = DockStyle.Fill
        Catch
            Throw

        End Try

    End Sub


#End Region


#Region "Events handling"

    ''' <summary>
    ''' OK and Cancel call DoAction and then close the parent dialog, while the other buttons keep
    ''' it open; with no current handler, DoAction throws, the exception is logged, and the dialog
    ''' stays open.
    ''' </summary>
    Private Sub HandleButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim btn As C1.Win.C1Input.C1Button = CType(sender, C1.Win.C1Input.C1Button)

            Select Case btn.Name
                Case "btnOK"
                    CurrentActionHandler.DoAction(IActionHandler.ActionFlags.OK, New Object() {})
                    ParentDialog.Close()

                Case "btnCancel"
                    CurrentActionHandler.DoAction(IActionHandler.ActionFlags.Cancel, New Object() {})
                    ParentDialog.Close()

                Case "btnEdit"
                    CurrentActionHandler.DoAction(IActionHandler.ActionFlags.Edit, New Object() {})

                Case "btnDelete"
                    CurrentActionHandler.DoAction(IActionHandler.ActionFlags.Delete, New Object() {})

                Case "btnApply"
                    CurrentActionHandler.DoAction(IActionHandler.ActionFlags.Apply, New Object() {})

                Case "btnPrintData"
                    CurrentActionHandler.DoAction(IActionHandler.ActionFlags.Print, New Object() {})


            End Select
        Catch ex As Exception
            Log.Error(ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Receives commands raised by handlers through OnCommand, matched in lower case.
    ''' "buttonenabled" expects args(0) as an ActionFlags integer and args(1) as a Boolean, so
    ''' {Edit, False} disables Edit. Malformed arguments are ignored, and "messagereceived" and
    ''' unknown commands do nothing.
    ''' </summary>
    Private Sub OnCommand(ByVal command As String, ByVal args() As Object)

        Try
            Select Case command.ToLower
                Case "buttonenabled"
                    ' Args sind IActionHandler.ActionFlags als integer (ID des Buttons), gefolgt von einem boolean (enabled)
                    If (Not args Is Nothing) AndAlso (args.Count > 1) Then
                        Try
                            ' Only a single flag value matches a Case below, so a combined value
                            ' such as OK Or Cancel changes no button.
                            Dim dwBtn As IActionHandler.ActionFlags = CType(CInt(args(0)), IActionHandler.ActionFlags)
                            Dim bEnabled As Boolean = CBool(args(1))
                            Select Case dwBtn
                                Case IActionHandler.ActionFlags.OK
                                    btnOK.Enabled = bEnabled

                                Case IActionHandler.ActionFlags.Cancel
                                    btnCancel.Enabled = bEnabled

                                Case IActionHandler.ActionFlags.Edit
                                    btnEdit.Enabled = bEnabled

                                Case IActionHandler.ActionFlags.Delete
                                    btnDelete.Enabled = bEnabled

                                Case IActionHandler.ActionFlags.Apply
                                    btnApply.Enabled = bEnabled

                                Case IActionHandler.ActionFlags.Print
                                    btnPrintData.Enabled = bEnabled

                            End Select
                        Catch

                        End Try

                    End If

                ' Takes the Cancel path: DoAction(Cancel) and then the parent dialog closes.
                Case "buttondefaultacton"
                    HandleButtonClick(btnCancel, Nothing)

                Case "messagereceived"
            End Select
        Catch
            Throw

        End Try


    End Sub


    ''' <summary>Ends the dialog as its Cancel (cancel True) or OK button does.</summary>
    Public Sub Close(ByVal cancel As Boolean)
        ' HandleButtonClick ignores its event arguments and dispatches only on the button's name.
        HandleButtonClick(If(cancel, btnCancel, btnOK), EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shows the page whose Tag equals the plugin name and clicks its first link, collapses the
    ''' page whose Tag matches a resource string, and hides all other pages. Any exception ends the
    ''' loop without logging, and the layout is still resumed.
    ''' </summary>
    Public Sub OnPluginSelected(ByVal plugin As IPlugin)

        Try
            Me.SuspendLayout()
            If Not Me.C1TopicBar Is Nothing Then
                For Each page As C1TopicPage In Me.C1TopicBar.Pages
                    If page.Tag.ToString = plugin.Name Then
                        page.PageVisible = True
                        If page.Links.Count > 0 Then
                            ' If several pages carry the same tag, each one's first link is
                            ' clicked in turn, and the last click decides what the panel shows.
                            TopicBar_LinkClick(Me.C1TopicBar, New C1TopicBarClickEventArgs(page, page.Links(0)))
                        End If
                    ElseIf (page.Tag.ToString <> StringResources.GetString(1793912221)) Then
                        page.PageVisible = False
                    Else
                        page.Collapse()
                    End If
                Next
            End If

        Catch
        Finally
            Me.ResumeLayout()

        End Try

    End Sub

#End Region

End Class
