' Shows a settings page that reads and writes flags and a grid of stored keys through the object
' resolved as PrileTix.Settings, and takes part in an action bar through IActionHandler. The
' constructor takes its collaborators from the factory. Initialize must run before anything
' touches _st, because _st is only assigned there. The Load handler translates captions,
' broadcasts the action flags and attaches the checkbox handler before setting InitDone. DoAction
' writes the checkbox states back on Saving or Closing and clears stored values on ClearSession.
' Under Option Compare Text, the "System:" prefix test and the checkbox name cases ignore letter
' case.
Option Compare Text

Imports PrileTix.Contracts
Imports PrileTix.Core

Public NotInheritable Class SettingsControl
	Implements IActionHandler

#Region "Felder"

	''' <summary>
	''' das Log4Net Logger-Member
	''' </summary>
	Private _log As log4net.ILog

	Private _ObjectFactory As ObjectFactory.Contracts.IObjectFactory

	''' <summary>
	''' Das Notifier Objekt
	''' </summary>
	''' <remarks></remarks>
	Private _Not As INotifier

	Private _PluginController As IPluginController

	''' <summary>
	''' das Settings Objekt
	''' </summary>
	''' <remarks></remarks>
	Private _st As ISettings

	Private _core As ICore

	''' <summary>
	''' Set last in the Load handler; the splitter and user list handlers ignore events until then,
	''' so layout changes during startup are not stored.
	''' </summary>
	Private InitDone As Boolean

	Private userListVisible As Boolean

#End Region

	''' <summary>
	''' Maps the grid's visual style once from the ribbon style; _st stays Nothing until Initialize
	''' runs.
	''' </summary>
	Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal notifier As INotifier, ByVal pluginController As IPluginController, ByVal style As C1.Win.C1Ribbon.VisualStyle)
		InitializeComponent()
		_log = log4net.LogManager.GetLogger(GetType(SettingsControl))
		_ObjectFactory = factory
		_Not = notifier
		_PluginController = pluginController
		' Resolved under ObjNames.Core and used for caption lookup and the logging toggle.
		_core = factory.Resolve(Of ICore)(ObjNames.Core)
		tdbg_Values.VisualStyle = getStyle(style)
	End Sub

#Region "Eventrahmen (nach Formeingabe)"

	Private Sub LoadSettings()
		Try
			_st = _ObjectFactory.Resolve(Of ISettings)("PrileTix.Settings")

			ctrl_u_EEinstellungen.DebugModeCheckBox.Checked = _st.User.LoadOrDefault("LoadAll", False)
			' Calls the handler directly so that the restored LoadAll state takes effect, for
			' example building and showing the grid when it was stored as True; the handler never
			' reads the event args, so Nothing is passed.
			checkBox_PropertyChanged(ctrl_u_EEinstellungen.DebugModeCheckBox, Nothing)
			' AutoClear defaults to True when nothing is stored, whereas LoadAll defaults to
			' False.
			ctrl_u_EEinstellungen.SecondaryCheckBox.Checked = _st.User.LoadOrDefault("AutoClear", True)
		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Builds the grid only once: a DataSource that is not Nothing means it already exists, so
	''' later ticks only show the panel again. Rows from the All store come before those from the
	''' User store.
	''' </summary>
	Private Sub InitGrid()
		If tdbg_Values.DataSource IsNot Nothing Then Exit Sub
		Dim l As New List(Of Object)
		Dim sK As Object = Nothing
		Try
			Cursor.Current = Cursors.WaitCursor
			' Lets the wait cursor paint before the loops block the UI thread.
			System.Windows.Forms.Application.DoEvents()
			' Key items are late-bound, so sdId and sdName are looked up by name at run time; an
			' item without them raises an exception that leaves the grid unbound.
			For Each id As Object In _st.All.KeyList(True)
				sK = _st.All.Load(id.sdId, id.sdName)
				addValues(l, id, sK)
			Next
			For Each id As Object In _st.User.KeyList(True)
				sK = _st.User.Load(id.sdId, id.sdName)
				addValues(l, id, sK)
			Next
			tdbg_Values.DataSource = l
		Catch ex As Exception
			Throw ex
		Finally
			' Restores the cursor whether or not filling succeeded.
			Cursor.Current = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Gives the same rows as InitGrid with the filter written inline: a value starting with
	''' "System:" is first replaced by a marker string, which the next test then rejects together
	''' with Nothing.
	''' </summary>
	Private Sub InitGridWithDT()
		If tdbg_Values.DataSource IsNot Nothing Then Exit Sub
		Dim val, a, id As Object
		Dim l As New List(Of Object)
		val = Nothing
		Try
			For Each id In _st.All.KeyList(True)
				val = _st.All.Load(id.sdId, id.sdName)
				If val IsNot Nothing AndAlso val.ToString.Length > 6 AndAlso val.ToString.Substring(0, 7) = "System:" Then val = "System.DBNull Typ"
				If val IsNot Nothing AndAlso Not val.ToString = "System.DBNull Typ" Then
					l.Add(New Triple(Of Object, Object, Object)(id.sdName, id.sdId, val))
				End If
			Next
			For Each a In _st.User.KeyList(True)
				val = _st.User.Load(a.sdId, a.sdName)
				If val IsNot Nothing AndAlso val.ToString.Length > 6 AndAlso val.ToString.Substring(0, 7) = "System:" Then val = "System.DBNull Typ"
				If val IsNot Nothing AndAlso Not val.ToString = "System.DBNull Typ" Then
					l.Add(New Triple(Of Object, Object, Object)(a.sdName, a.sdId, val))
				End If
			Next
			tdbg_Values.DataSource = l
		Catch ex As Exception
			Throw ex
		Finally
		End Try
	End Sub

	''' <summary>
	''' Each row holds name, id and value in that order, and is added only if IsValid accepts the
	''' value.
	''' </summary>
	Private Sub addValues(ByRef l As IList(Of Object), ByVal id As Object, ByVal val As Object)
		If IsValid(val) Then l.Add(New Triple(Of Object, Object, Object)(id.sdName, id.sdId, val))
	End Sub

	''' <summary>
	''' Nothing gives False. An exception from ToString is swallowed and also gives False, so a
	''' value that cannot be rendered is left out.
	''' </summary>
	Private Function IsValid(ByVal val As Object) As Boolean
		Try
			If val IsNot Nothing Then
				Return Not IsTypeDbNull(val)
			End If
		Catch
		End Try
		Return False
	End Function

	Private Function IsTypeDbNull(ByVal val) As Boolean
		' The length test guards Substring(0, 7): "Sys" has length 3 and gives False, while
		' "System:xyz" has length 10 and matches, as does "system:xyz" under text comparison.
		If val.ToString.Length > 6 AndAlso val.ToString.Substring(0, 7) = "System:" Then Return True
		Return False
	End Function

	Public Event OnCommand As IActionHandler.OnCommandEventHandler Implements IActionHandler.OnCommand

	Private Function FindParent() As ActionBarControl
		Dim tmpParent As Object = Me
		Try
			Do While Not tmpParent Is Nothing
				tmpParent = CType(tmpParent, Control).Parent
				' Uses an exact type comparison, so a control derived from ActionBarControl does
				' not end the search.
				If tmpParent.GetType Is GetType(ActionBarControl) Then
					Return CType(tmpParent, ActionBarControl)
				End If
			Loop
			Return Nothing
		Catch
			Throw
		End Try
	End Function

	''' <summary>
	''' Übernimmt die Texte (Labels, Buttons...) aus der Globalisierung in die oberfläche
	''' </summary>
	''' <param name="ctrl">das Control in dem die Texte geändert werden sollen</param>
	''' <remarks></remarks>
	Private Sub subInitText(ByVal ctrl As Control)
		Dim c As Control
		Dim Name As String
		Dim text As String
		Try
			' Recurses into containers and translates only leaf controls. The key is the parent
			' name, a dot and the control name, for example "pnl_page.btn_Menu", and the current
			' text is passed with it. Empty texts are skipped, and a failed lookup leaves that
			' control unchanged.
			For Each c In ctrl.Controls
				If c.Controls.Count > 0 Then
					subInitText(c)
				Else
					Try
						Name = ctrl.Name & "." & c.Name
						text = c.Text
						If Not String.IsNullOrEmpty(text) Then
							c.Text = _core.MsgText(Name, text)
						End If
					Catch
					End Try
				End If
			Next
		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Liefert zum Ribbon-Theme das passende Grid-Theme
	''' </summary>
	''' <param name="vs">Ribbon-Theme</param>
	''' <returns>Grid-Theme</returns>
	''' <remarks></remarks>
	Private Function getStyle(ByVal vs As C1.Win.C1Ribbon.VisualStyle) As C1.Win.C1TrueDBGrid.VisualStyle
		' Windows7 maps to the grid's Office2010Silver, the ribbon's Office2010Silver maps to the
		' grid's System style, and any other value is returned as is.
		Select Case vs
			Case C1.Win.C1Ribbon.VisualStyle.Windows7
				Return C1.Win.C1TrueDBGrid.VisualStyle.Office2010Silver
			Case C1.Win.C1Ribbon.VisualStyle.Office2010Blue
				Return C1.Win.C1TrueDBGrid.VisualStyle.Office2010Blue
			Case C1.Win.C1Ribbon.VisualStyle.Office2010Black
				Return C1.Win.C1TrueDBGrid.VisualStyle.Office2010Black
			Case C1.Win.C1Ribbon.VisualStyle.Office2010Silver
				Return C1.Win.C1TrueDBGrid.VisualStyle.System
			Case Else
				Return vs
		End Select
	End Function

	Private Sub checkBox_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
		If TypeOf sender Is CheckBox Then
			With CType(sender, CheckBox)
				' Dispatches on the control name. Only the list and logging cases act; the other
				' names are accepted and ignored.
				Select Case .Name
					Case "chbx_AutoClear"

					Case "chbx_ListLoadAll"
						If .Checked Then
							Call InitGrid()
							ListSplit.Panel2.Show()
							' Uses the same Me.Name plus "SplitDistance" key that
							' EinstellungenSplitterMoved writes, with 250 as the default.
							ListSplit.SplitterDistance = _st.User.LoadOrDefault(Me.Name & "SplitDistance", 250)
						Else
							ListSplit.Panel2.Hide()
						End If

					Case "c1b_loadAll"

					Case "chbx_Logging"
						' Xor True flips the flag, True to False and False to True, and the
						' notifier receives the new value.
						_core.EnableLogfile = _core.EnableLogfile Xor True
						_Not.DoAction(Me, "Logger:{0}", _core.EnableLogfile)
				End Select
			End With
		End If
	End Sub

	''' <summary>
	''' Formload
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub pnl_Einstellungen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Try
			subInitText(Me)
			' Needs Me.Parent to be set when Load fires.
			pnl_page.BackColor = Me.Parent.BackColor

			DoListenSelectedValues()

			' The handler is attached only after captions and the broadcast are done, and InitDone
			' is set only after that.
			AddHandler ctrl_u_EEinstellungen.PropertyChanged, AddressOf checkBox_PropertyChanged
			InitDone = True
		Catch
			Throw
		End Try
	End Sub

#End Region

	Public Sub Initialize() Implements IActionHandler.Initialize
		Try
			LoadSettings()
		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Clears the SessionNo entries and the program cache only when PrimaryCheckBox is ticked.
	''' </summary>
	Private Sub AutoClear()
		If (ctrl_u_EEinstellungen.PrimaryCheckBox.Checked) Then
			_st.User.ClearAll("SessionNo", True)
			Program.ClearCache()
		End If
	End Sub

	Public Function DoAction(ByVal action As IActionHandler.ActionFlags, ByVal ParamArray parameters() As Object) As Object Implements IActionHandler.DoAction
		Try
			Select Case action
				Case IActionHandler.ActionFlags.Activated

				Case IActionHandler.ActionFlags.Saving, IActionHandler.ActionFlags.Closing
					_st.User.Store(ctrl_u_EEinstellungen.DebugModeCheckBox.Checked, "LoadAll")
					_st.User.Store(ctrl_u_EEinstellungen.SecondaryCheckBox.Checked, "AutoClear")
					' AutoClear below repeats this SessionNo clear and then also clears the
					' program cache.
					If ctrl_u_EEinstellungen.PrimaryCheckBox.Checked Then
						_st.User.ClearAll("SessionNo", ctrl_u_EEinstellungen.PrimaryCheckBox.Checked)
					End If

					AutoClear()

				Case IActionHandler.ActionFlags.ClearAll

				Case IActionHandler.ActionFlags.ClearSession
					' Runs AutoClear before wiping every entry in both the User and All stores,
					' then logs the wipe.
					AutoClear()
					_st.User.ClearAll(True)
					_st.All.ClearAll(True)

					_log.Info("Einstellungen gelöscht")

				Case IActionHandler.ActionFlags.DoExport

				Case IActionHandler.ActionFlags.DoImport

				Case IActionHandler.ActionFlags.DoSearch

				Case IActionHandler.ActionFlags.ExpandAll

				Case IActionHandler.ActionFlags.FirstItem

			End Select
		Catch

			Throw

		End Try

		' Every action returns Nothing, so callers get no result.
		Return Nothing

	End Function

	Public Function GetButtonState() As IActionHandler.ActionFlags Implements IActionHandler.GetButtonState

		' Combines the flags with Or, so ActionFlags is read as a bit set of the buttons this page
		' offers.
		Return IActionHandler.ActionFlags.Activated Or IActionHandler.ActionFlags.Saving Or IActionHandler.ActionFlags.ClearSession
	End Function

	Public Function IsModified() As Boolean Implements IActionHandler.IsModified

		' Always False, so this page never reports unsaved changes.
		Return False

	End Function

	Private Sub pnl_EinstellungenMitPanelResize(ByVal sender As Object, ByVal e As EventArgs) Handles pnl_page.Resize

		' Each resize shrinks splc_Main by the current height of ListSplit.
		splc_Main.Height = splc_Main.Height - ListSplit.Height

	End Sub

	Private Sub lv_Usr_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv_Usr.ItemChecked
		Try
			' Acts only after Load has finished and while the user list panel is expanded. The
			' item's Tag must hold an IMappingExtensions.
			If InitDone And userListVisible Then
				Dim mapping As IMappingExtensions
				Dim item As ListViewItem = e.Item
				mapping = item.Tag
				If mapping.IsOptional Then
					_Not.DoAction(item.Name, "UsrList: {0}", item.Checked)
					Program.Logger.Info("Benutzer " & item.Text & " ist " & IIf(item.Checked, "aktiv", "inaktiv") & " " & "geschalten")
				Else
					If Not item.Checked Then
						' Re-checking a mandatory item raises ItemChecked again, this time with
						' Checked True, so that second call does nothing.
						item.Checked = True
						Program.Logger.Info("Benutzer " & item.Text & " bleibt aktiv")
					End If
				End If
			End If
		Catch
			Throw
		End Try
	End Sub

	Private Sub DoListenSelectedValues()
		Dim g_sel As System.Array
		Dim sd_Cas As String
		Dim ck_Kst As Boolean = True

		' Raises OnCommand once for each ActionFlags value, with action "Case", the value
		' converted to String and True as parameters.
		g_sel = System.Enum.GetValues(GetType(IActionHandler.ActionFlags))
		sd_Cas = "Case"

		Try
			If Not g_sel Is Nothing Then

				For Each v As String In g_sel
					DoCommand(sd_Cas, v, ck_Kst)
				Next v
			End If
		Catch
			Throw
		End Try
	End Sub

	Public Function DoCommand(ByVal action As String, ByVal ParamArray parameters() As Object) As Object Implements IActionHandler.DoCommand

		' Forwards to whatever OnCommand subscribers exist and returns Nothing.
		RaiseEvent OnCommand(action, parameters)
		Return Nothing
	End Function

	Private Sub EinstellungenSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles ListSplit.SplitterMoved
		Try
			If InitDone Then
				' Stores the position only after InitDone, so the distance set during startup is
				' not written back.
				_st.User.Store(ListSplit.SplitterDistance, Me.Name & "SplitDistance")
			End If
		Catch
			Throw
		End Try
	End Sub

	Private Sub btn_Menu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Menu.Click
		' Tracks whether the user list panel is visible, which gates lv_Usr_ItemChecked.
		userListVisible = False
		' userListVisible ends up True exactly when Panel1 is expanded.
		splc_Main.Panel1Collapsed = Not splc_Main.Panel1Collapsed
		If splc_Main.Panel1Collapsed Then
			btn_Menu.Text = "Menüs"
			userListVisible = False
		Else
			btn_Menu.Text = "Benutzerliste"
			userListVisible = True

		End If
	End Sub

	Private Sub ctrl_u_EEinstellungen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles ctrl_u_EEinstellungen.Load

	End Sub

	Public Sub Selected() Implements IActionHandler.Selected
		' Repeats the flag broadcast from the Load handler each time the page is selected.
		DoListenSelectedValues()
	End Sub

	Public Sub UnSelected() Implements IActionHandler.UnSelected

	End Sub
End Class
