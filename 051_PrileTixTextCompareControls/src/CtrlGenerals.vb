Imports System.ComponentModel
Imports System.Reflection
Imports log4net
Imports PrileTix.Contracts
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts
Imports UIControls.Contracts.Extensions
Imports WinForms.Binding
Imports PrileTix.TextCompare.Contracts
''' <summary>
''' Summary description for ctrlGenerals.
''' </summary>
Partial Public Class ctrlGenerals
	Inherits System.Windows.Forms.UserControl
	Implements IActionHandler
#Region "class variables"
	Private m_Log As ILog = LogManager.GetLogger(GetType(ctrlGenerals))
	Private m_Settings As PrileTix.Compare.Contracts.ISettings = Nothing
	Private m_Bindings As Bindings = New Bindings()
	Private m_Plugin As IPlugin = Nothing
	Private m_RibbonGroups As IRgTextCompare = Nothing
	Private m_Core As ICore = Nothing
	Private m_AssemblyName As String = String.Empty
#End Region

#Region "Constructor"
	''' <summary>
	''' Initializing Constructor
	''' </summary>
	''' <param name="settings">The settings</param>
	''' <param name="plugin">The plugin</param>
	''' <param name="ribbonGroups">The rgCompare</param>
	Public Sub New(ByVal settings As PrileTix.Compare.Contracts.ISettings, ByVal plugin As IPlugin, ByVal ribbonGroups As IRgTextCompare)
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		Try

			' keep settings global
			m_Settings = settings

			' And Initiate a event which can happen when user is switching between more than one Tab's
			AddHandler m_Settings.PropertyChanged, AddressOf Settings_PropertyChanged

			' Keep plugin global
			m_Plugin = plugin
			' The plugin must not be Nothing, because its Core is read here.
			m_Core = plugin.Core

			m_RibbonGroups = ribbonGroups

			m_AssemblyName = Assembly.GetExecutingAssembly().GetName().Name

		Catch
			Throw
		End Try
	End Sub
#End Region

#Region "event Handler"

	Private Sub UpdateStyle()
		Try

		Catch
			Throw
		End Try
	End Sub

	Private Sub ctrlGenerals_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' Check if settings still exists?
			If (Me.m_Settings Is Nothing) Then Exit Sub

			' Now bind all elements
			Me.m_Bindings.DataSource = Me.m_Settings

			' Begin edit so that all following changes can be accepted or rolled back
			DirectCast(Me.m_Settings, ChangeTracker.Contracts.IChangeTracker).BeginEdit()
			' BeginEdit must run before this point. The slider and checkbox assignments below
			' raise their change handlers, which write back into the settings, so those writes
			' are tracked and can still be rolled back. Speed must lie in the slider's 0..3000
			' range, or the TrackBar throws when Value is set.
			Me.tSchieberSpeed.Value = Me.m_Settings.Speed
			' A stored speed of 0 is treated as unset and replaced by 10 on the slider and in
			' the settings. Setting Value to 10 also raises ValueChanged.
			If (Me.tSchieberSpeed.Value = 0 OrElse Me.m_Settings.Speed = 0) Then
				Me.tSchieberSpeed.Value = 10
				Me.m_Settings.Speed = 10
			End If
			' Setting Checked raises CheckedChanged, which writes the same value back into the
			' settings.
			Me.tCbSaveCurrentSettings.Checked = Me.m_Settings.SaveCurrentSettings
			' This checkbox is hidden in the designer but is still loaded from the settings.
			Me.tCbDisplayDiffColumns.Checked = Me.m_Settings.StartDiaShow

			' init language dependent strings
			Me.ApplyLanguage(Me)

		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Event which happen if any value out of the settings wich also has impact on appearance has changed.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub Settings_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
		Try

		Catch
			Throw
		End Try
	End Sub


	Private Sub ctrlGenerals_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
		Try
			' The plugin must implement ITextCompare, or this cast throws. Metro and Normal
			' both use light gray caption bands, and every other style uses the default
			' control color.
			Select Case CType(Me.m_Plugin, ITextCompare).Style
				Case UIStyle.Metro
					Me.tLblCaptionAutoCompareOptions.BackColor = Color.LightGray
					Me.tLblCaptionAutoDiaShow.BackColor = Color.LightGray
				Case UIStyle.Normal
					Me.tLblCaptionAutoCompareOptions.BackColor = Color.LightGray
					Me.tLblCaptionAutoDiaShow.BackColor = Color.LightGray
				Case Else
					Me.tLblCaptionAutoCompareOptions.BackColor = System.Windows.Forms.Control.DefaultBackColor
					Me.tLblCaptionAutoDiaShow.BackColor = System.Windows.Forms.Control.DefaultBackColor
			End Select

			' The designer gives both of these controls their own back color, so they do not
			' inherit the parent's. They are synced here explicitly.
			Me.tSchieberSpeed.BackColor = Me.BackColor
			Me.tTxtCaptionSchieberValue.BackColor = Me.BackColor

		Catch
			Throw
		End Try
	End Sub

#End Region

#Region "IAction functions and properties"

	Public Sub ApplyLanguage(ByVal ctrl As Control)
		Try

			' Which type of control we have ?
			' Is it one of the containers ?
			If ctrl.Controls.Count > 0 Then
				' Call ist self for containers
				Dim cnt As Control
				For Each cnt In ctrl.Controls
					ApplyLanguage(cnt)
				Next
			Else
				' Set language for none container controls
				' - but not comboboxes - they can not change any text - and an exception can be thrown
				If Not (ctrl.GetType() Is GetType(ComboBox)) Then
					' The control's Name is the lookup key and its current Text is the
					' fallback. Controls that have children are recursed into and keep their
					' own text.
					ctrl.Text = Me.GetMsgText(ctrl.Name, ctrl.Text, New Object() {})
				End If
			End If

		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Returns an empty string when there is no plugin or the lookup throws.
	''' </summary>
	Private Function GetMsgText(ByVal ctrl As Control, ByVal params() As Object) As String
		Dim result As String = String.Empty
		Try
			' Search language dependent string
			If Not Me.m_Plugin Is Nothing Then
				result = Me.m_Plugin.MsgText(Me.Name, ctrl, String.Empty, String.Empty, params)
			End If

		Catch ex As Exception
			m_Log.[Error](ex.Message, ex)

		End Try

		Return result
	End Function

	Private Function GetMsgText(ByVal ctrl As Control, ByVal text As String, ByVal params() As Object) As String
		Try
			' Search language dependent string
			If Not Me.m_Plugin Is Nothing Then
				Me.Text = Me.m_Plugin.MsgText(Me.Name, ctrl, text, String.Empty, params)
			End If

		Catch ex As Exception
			m_Log.[Error](ex.Message, ex)

		End Try

		Return Me.Text
	End Function

	Private Function GetMsgText(ByVal ctrl As Control, ByVal text As String, ByVal ocText As String, ByVal params() As Object) As String
		Try
			' Search language dependent string
			If Not Me.m_Plugin Is Nothing Then
				Me.Text = Me.m_Plugin.MsgText(Me.Name, ctrl, text, ocText, params)
			End If

		Catch ex As Exception
			m_Log.[Error](ex.Message, ex)

		End Try

		Return Me.Text
	End Function

	''' <summary>
	''' On failure the exception is logged and the passed text is returned unchanged.
	''' </summary>
	Private Function GetMsgText(ByVal ctrl As String, ByVal text As String, ByVal params() As Object) As String
		Try
			' Search language dependent string
			If Not Me.m_Plugin Is Nothing Then
				text = Me.m_Plugin.MsgText(Me.Name, ctrl, text, params)
			End If

		Catch ex As Exception
			m_Log.[Error](ex.Message, ex)

		End Try

		Return text
	End Function

	Private Sub tCbSaveCurrentSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tCbSaveCurrentSettings.CheckedChanged
		Try
			Me.m_Settings.SaveCurrentSettings = Me.tCbSaveCurrentSettings.Checked

		Catch
			Throw
		End Try
	End Sub

	Private Sub ApplyTemplate(ByVal ribbonGroups As IRgTextCompare, ByVal template As ITemplate)
		Try
			Dim sw As New Stopwatch
			sw.Start()
			' init dropDownList with user templates
			ribbonGroups.FillCmbTemplate(Me.m_Settings, ribbonGroups.CmbTemplate)
			' Apply current templates parameter for RibbonGroup CmbTemplate
			ribbonGroups.ApplyCurrentTemplate(template)

			' Update enable status depending on rights
			ribbonGroups.MakeRGControlsEnabled(template)
			sw.[Stop]()
			' The elapsed time is zero-padded to three digits, so 7 ms is logged as "007".
			Me.m_Log.Debug("Init ModalDialog with Templates needs " + sw.ElapsedMilliseconds.ToString("000") + " ms")

		Catch
			Throw
		End Try
	End Sub

	Private Sub RollbackSettings()
		Try
			If (Me.m_Settings Is Nothing) Then Exit Sub
			' Forget all changes
			DirectCast(Me.m_Settings, ChangeTracker.Contracts.IChangeTracker).RollbackChanges()

		Catch
			Throw
		End Try
	End Sub

	Private Sub ResetSettings(ByVal dirtyOnly As Boolean)
		Try
			' Both texts come from the string-keyed lookup. If the plugin is missing or the
			' lookup fails, the English fallback given here is shown.
			Dim result As DialogResult = MessageBox.Show(Me.GetMsgText("QuestionReset", "Do you really want to reset to defaults?", New Object() {}), Me.GetMsgText("CaptionReset", "You are going to reset to defaults", New Object() {}), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
			If (result = System.Windows.Forms.DialogResult.Yes) Then
				' Reseting
				Me.m_Settings.ResetToDefaults()
				' Remove changes
				DirectCast(Me.m_Settings, ChangeTracker.Contracts.IChangeTracker).AcceptChanges()
				' if cmbTemplate available change select appropriate template
				If (Me.m_RibbonGroups IsNot Nothing) Then
					' The ribbon groups are optional. Without them, only the settings object
					' is reset.
					Me.m_RibbonGroups.ApplyCurrentSettings(Me.m_Settings)
					' Apply current templates parameter for RibbonGroup CmbTemplate
					If (Me.m_Settings.Templates.CurrentTemplate() IsNot Nothing) Then Me.ApplyTemplate(Me.m_RibbonGroups, Me.m_Settings.Templates.CurrentTemplate())
				End If
			Else
				Exit Sub
			End If

		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Make action depending on implementing 
	''' </summary>
	''' <param name="action"></param>
	''' <param name="params"></param>
	''' <returns>Return can be NULL if no parameter should be returned. Else return type depends on action</returns>
	''' <remarks></remarks>
	Public Function DoAction(ByVal action As IActionHandler.ActionFlags, ByVal ParamArray params() As Object) As Object Implements IActionHandler.DoAction
		Try
			Return ExecuteAction(action, params)

		Catch
			Throw
		End Try
	End Function

	''' <summary>
	''' Make action depending on implementing 
	''' </summary>
	''' <param name="action"></param>
	''' <param name="params"></param>
	''' <returns>Return can be NULL if no parameter should be returned. Else return type depends on action</returns>
	''' <remarks></remarks>
	Private Function ExecuteAction(ByVal action As IActionHandler.ActionFlags, ByVal params() As Object) As Object
		Try
			Select Case action
				Case IActionHandler.ActionFlags.accept
					' save current change to settings
					m_Settings.Save()
					' save current changes
					CType(m_Settings, ChangeTracker.Contracts.IChangeTracker).AcceptChanges()

				Case IActionHandler.ActionFlags.rollback
					' forget all changes
					RollbackSettings()

				Case IActionHandler.ActionFlags.reset
					' reset all settings to defaults ^, not only dirty ones
					ResetSettings(True)

				Case Else
					m_Log.Warn("DoAction: an unexpected flag was passed!")
					' Nothing to do...
			End Select

			' Clean up all before leave
			CType(m_Settings, ChangeTracker.Contracts.IChangeTracker).[EndEdit]()
			Return Nothing

		Catch
			Throw
		End Try
	End Function


	Public Function DoCommand(ByVal command As String, ByVal ParamArray params() As Object) As Object Implements IActionHandler.DoCommand
		' Handlers run synchronously before this returns, and the result is always Nothing.
		RaiseEvent OnCommand(command, params)
		Return Nothing
	End Function

	Private Sub SendResetCommands()
		Dim bReset As Boolean = False
		Dim flags As Array = System.Enum.GetValues(GetType(IActionHandler.ActionFlags))
		Dim command As String = "rollback"
		Try
			For Each flag As String In flags
				Me.DoCommand(command, flag, bReset)
			Next
			Me.DoCommand("rollback", IActionHandler.ActionFlags.accept, True)
			Me.DoCommand("rollback", IActionHandler.ActionFlags.rollback, True)
			Me.DoCommand("rollback", IActionHandler.ActionFlags.reset, True)

		Catch
			Throw
		End Try
	End Sub

	Public Function GetButtonState() As IActionHandler.ActionFlags Implements IActionHandler.GetButtonState
		Try
			' All three buttons are offered regardless of whether anything was modified.
			Return IActionHandler.ActionFlags.reset Or IActionHandler.ActionFlags.accept Or IActionHandler.ActionFlags.rollback

		Catch
			Throw
		End Try
	End Function

	Public Sub Initialize() Implements IActionHandler.Initialize
	End Sub

	Public Function IsModified() As Boolean Implements IActionHandler.IsModified
		Try
			Return Me.m_Settings.IsModified

		Catch
			Throw
		End Try
	End Function

	Public Event OnCommand As IActionHandler.OnCommandEventHandler Implements IActionHandler.OnCommand

	Public Sub Selected() Implements IActionHandler.Selected
	End Sub

	Public Sub UnSelected() Implements IActionHandler.UnSelected
	End Sub

#End Region

	Private Sub ctrlGenerals_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		Try
			' This keeps the caption bands spanning the full width of the control.
			Me.tLblCaptionAutoCompareOptions.Width = Me.Width
			Me.tLblCaptionAutoDiaShow.Width = Me.Width

		Catch
			Throw
		End Try

	End Sub

	Private Sub tCbDisplayDiffColumns_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tCbDisplayDiffColumns.CheckedChanged
		Try

		Catch
			Throw
		End Try

	End Sub

	Private Sub tSchieberSpeed_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tSchieberSpeed.ValueChanged
		Try
			If (Me.m_Settings Is Nothing) Then Exit Sub
			' Setting Value to 10 here raises ValueChanged again. On that nested call the
			' value is no longer 0, so the condition is not met again and Speed is written as
			' 10.
			If (Me.tSchieberSpeed.Value = 0 OrElse Me.m_Settings.Speed = 0) Then Me.tSchieberSpeed.Value = 10
			Me.m_Settings.Speed = Me.tSchieberSpeed.Value
			' The slider holds milliseconds and the field shows seconds with two decimals. For
			' example, 2500 shows as 2.5 and 1234 shows as 1.23. The "/" operator yields a
			' Double, so the division does not truncate.
			Me.tTxtCaptionSchieberValue.Text = Math.Round(Me.tSchieberSpeed.Value / 1000, 2)

		Catch
			Throw
		End Try
	End Sub

	Private Sub tTxtCaptionSchieberValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tTxtCaptionSchieberValue.TextChanged
		Try
			' The field is read-only and is pushed back to the value derived from the slider
			' whenever its text changes.
			Me.tTxtCaptionSchieberValue.Text = Math.Round(Me.tSchieberSpeed.Value / 1000, 2)

		Catch
			Throw
		End Try
	End Sub

End Class
