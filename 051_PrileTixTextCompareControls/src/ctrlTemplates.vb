' Settings page that edits comparison templates: option controls bound through MyBindings, a
' C1TrueDBGrid of the template's position fields sorted selected-first then by name, and a combo
' of template names. Load starts change tracking, binds the current template, fills the grid and
' clones its position fields into posFieldSnapshot. Grid edits set PosFieldchanged and write
' weights back into the template, while ResetTemplate restores fields from the snapshot when
' changes are discarded or undone. Template switches, Save and Undo settle pending edits, saving
' protected templates only as renamed clones through CloneTemplate, and ComposerGrid then
' resynchronises the ribbon group.
Imports System.ComponentModel
Imports System.IO
Imports log4net
Imports C1.Win.C1TrueDBGrid
Imports ChangeTracker.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Compare.Controls
Imports PrileTix.Contracts
Imports PrileTix.TextCompare.Contracts
Imports ObjectFactory.Contracts
Imports UIControls.Contracts.Extensions
Imports WinForms.Binding

''' <summary>
''' Implements IActionHandler so a host can drive Save and Undo through DoAction, ask IsModified and
''' GetButtonState, and listen to OnCommand. Most handlers wrap their body in a Try whose bare Throw
''' rethrows the original exception with its stack trace, so errors reach the caller unchanged.
''' </summary>
Public Class ctrlTemplates

    Implements IActionHandler

    ' Meldungen loggen
    Private log As ILog = LogManager.GetLogger(GetType(ctrlTemplates))

    'Ribbon-Text-Compare-Gruppen
    Private rgTextCompare As IRgTextCompare = Nothing
    ''' <summary>
    ''' Supplies the Templates collection that everything here reads: the current template, the key
    ''' list shown in templateList and the TemplatesPart value passed to every template save. It is
    ''' also cast to IChangeTracker, so the object passed in must implement that interface.
    ''' </summary>
    Private mSettings As PrileTix.Compare.Contracts.ISettings = Nothing

    'Bindungsmanager des Controls
    Private MyBindings As New WinForms.Binding.Bindings

    'Bearbeitungsstatus des Controls
    Private mInDoAction As Boolean = False

    'Das Plugin (Referenz)
    Private mPlugin As IPlugin = Nothing

    'Zugriff über das Kernobjekt auf Core-Schnittstelle
    Private muCore As ICore = Nothing

    'Mein Assemblyname
    Private myAssemblyName As String = String.Empty

    'Objektfabrik
    Private myFactory As IObjectFactory = Nothing

    'Kopie der Positionsfelder des Templates
    Private posFieldSnapshot As IList(Of IPosFieldSetting) = Nothing

    'temp Pos-values
    Private _oldThreshold As Integer = 0
    ''' <summary>
    ''' Value of a column 5 cell as it was when editing began, set in BeforeColEdit.
    ''' </summary>
    Private _oldWeight As Integer = 0
    ''' <summary>
    ''' Integer mean of the weight factors of selected fields with a positive weight, computed once
    ''' in Load by GetMainThreshold.
    ''' </summary>
    Private _averageWeight As Integer = 0
    ''' <summary>
    ''' Sum of the weight factors of selected fields with a positive weight; set in Load and
    ''' recomputed in AfterColUpdate when column 0 or column 5 is committed.
    ''' </summary>
    Private _weightSum As Integer = 0

    'contextmenu textbox templates
    Private contextMenu1 As BindedComboBox = Nothing

    'Wurden Positionsfelder im Grid geändert?
    Private PosFieldchanged As Boolean = False
    Private TemplatesModified As Boolean = False

    ''' <summary>
    ''' Copied from the plugin's Style in the constructor; the back color handler reads the style
    ''' from the plugin again instead of from this field.
    ''' </summary>
    Private mUserMode As UIStyle = UIStyle.Professional

    'Kopie der Einheitenersetzungen
    Private UnitReplacements As IUnitReplacements = Nothing

    ''' <summary>
    ''' The plugin must implement both INotifier and ITextCompare, because the DirectCast calls
    ''' below throw InvalidCastException otherwise. The factory is kept for resolving
    ''' IUnitReplacements in Load and for cloning templates in CloneTemplate.
    ''' </summary>
    Public Sub New(ByVal settings As PrileTix.Compare.Contracts.ISettings, _
                   ByVal ribbonGroups As IRgTextCompare, _
                   ByVal plugin As IPlugin, _
                   ByVal factory As IObjectFactory)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        Try
            log.Debug("Enter New()")

            Me.mSettings = settings
            Me.rgTextCompare = ribbonGroups
            Me.mPlugin = plugin
            ' Core is reached through the INotifier view of the plugin; it later supplies the
            ' factory handed to the unit replacement control.
            Me.muCore = DirectCast(plugin, INotifier).Core
            Me.myAssemblyName = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
            Me.myFactory = factory

            ' Back color and UI style come from the ITextCompare view of the same plugin object.
            Me.BackColor = DirectCast(mPlugin, ITextCompare).BackColor
            Me.mUserMode = DirectCast(mPlugin, ITextCompare).Style

            ' Init controls
            InitializeBindings()

            'visual style
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit

            Dim ctrl As ctrlReplaceUnit = Me.ctrlReplaceUnit1

            ' The child unit replacement control gets the same settings, plugin and back color;
            ' its factory comes from Core, not from the factory parameter.
            If Me.ctrlReplaceUnit1 IsNot Nothing Then
                ctrl.Settings = settings
                ctrl.Plugin = mPlugin
                ctrl.GridBackColor = Me.BackColor
                ctrl.Factory = Me.muCore.Factory
            End If

            ctrl = Nothing

            'Grid einstellen
            ComposerGrid2(Me.C1TrueDBGrid1)

        Catch

            ' A bare Throw rethrows the caught exception with its original stack trace; this Catch
            ' adds no handling of its own.
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Enables or disables the page by licence: only Full and Student enable it, while Demo and any
    ''' other value leave the controls disabled.
    ''' </summary>
    Private Sub OnSettingsLoaded(ByVal license As PrileTix.Compare.Contracts.ISettings.enLicense)

        Dim showControl As Boolean

        Try

            showControl = False

            Select Case license
                Case PrileTix.Compare.Contracts.ISettings.enLicense.Demo
                    showControl = False

                Case PrileTix.Compare.Contracts.ISettings.enLicense.Full, PrileTix.Compare.Contracts.ISettings.enLicense.Student
                    showControl = True

                Case Else
                    showControl = False

            End Select

            ' Only direct children are visited; WinForms shows a control inside a disabled
            ' container as disabled too, so nested controls follow their parents.
            For Each item As Control In Me.Controls
                item.Enabled = showControl
            Next

            Me.GroupBox8.Enabled = showControl
            Me.GroupBox8.Enabled = showControl
            Me.GroupBox8.Enabled = showControl
            Me.optDiffMethod.Enabled = showControl
            Me.GroupBox7.Enabled = showControl
            Me.optWeighting.Enabled = showControl
            Me.ctrlReplaceUnit1.Enabled = showControl

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Setup that needs settings, run once when the control is first shown. Without settings the
    ''' page stays as designed. The grid must be bound by InputOutputConverter before
    ''' WeightTextlength, which returns early while the grid has no data source.
    ''' </summary>
    Private Sub ctrlTemplates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            If Me.mSettings Is Nothing Then Return

            ' Applies licence gating before any data is loaded into the controls.
            Me.OnSettingsLoaded(Me.mSettings.License)

            ' Starts change tracking on the settings object so that ComposerGrid can later ask
            ' IsChanged.
            DirectCast(mSettings, IChangeTracker).BeginEdit()

            If Me.ctrlReplaceUnit1 IsNot Nothing Then
                Me.ctrlReplaceUnit1.GridBackColor = Me.BackColor
                Me.ctrlReplaceUnit1.Show()
            End If

            'Templateliste füllen
            FillcomboList(Me.templateList)

            Dim tlist As IList(Of IPosFieldSetting)
            ' Everything below assumes the templates collection has a current template; its
            ' properties are read without a Nothing check.
            Dim currentTempl As ITemplate = mSettings.Templates.CurrentTemplate()

            ' Binds the template to the option controls and begins change tracking on it.
            FillcombofromTemplate(currentTempl)

            'Daten in Grid holen
            InputOutputConverter(Me.C1TrueDBGrid1, currentTempl)

            'Fill Text-option weighting
            Me.chkAutoconvertUnits.Checked = currentTempl.WeightTextLength

            ' Locks or unlocks the weight column to match the WeightTextLength value just shown in
            ' the check box.
            WeightTextlength(Me.C1TrueDBGrid1, currentTempl)

            'clone pos templates
            Me.posFieldSnapshot = New List(Of IPosFieldSetting)
            ' ClonePosTemplates returns a fresh list, so the list assigned just above is replaced
            ' by the returned one.
            Me.posFieldSnapshot = ClonePosTemplates(Me.posFieldSnapshot, currentTempl)

            'For translation
            SetLableText()

            ' Only selected fields with a positive weight count. Example: selected weights 3 and 4
            ' plus a selected field weighted 0 give a list of two, an average of CInt(3.5) = 4
            ' through half-to-even rounding, and a sum of 7.
            tlist = (From f As IPosFieldSetting _
                    In currentTempl.PosFieldSettings _
                    Where f.SelectedField AndAlso f.WeightFactor > 0 _
                    Select f).ToList()

            'Average of weight factors
            Me._averageWeight = GetMainThreshold(tlist)

            'Sum of weight factors
            Me._weightSum = FieldsWeight(tlist)

            'clone replacements
            Me.UnitReplacements = Me.myFactory.Resolve(Of IUnitReplacements)("PrileTix.TextCompare.Contracts.IUnitReplacements", New Object() {})

            ' Resolve can return Nothing, in which case no copy of the replacements is made and
            ' the field stays Nothing.
            If Me.UnitReplacements IsNot Nothing Then
                ' CloneReplacements fills the resolved instance in place with clones of the
                ' settings' unit replacements and returns that same instance.
                Me.UnitReplacements = CloneReplacements(Me.UnitReplacements)
            End If

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Carries a back color change to the replacement grid, three labels and the template grid's
    ''' heading and cell styles. Unlike most handlers here, errors are logged and swallowed rather
    ''' than rethrown.
    ''' </summary>
    Private Sub ctrlTemplates_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        Try
            'set background
            Me.ctrlReplaceUnit1.GridBackColor = Me.BackColor

            ' The style is read from the plugin each time, so a style switch made after
            ' construction is honoured; Classic gives the labels a light grey background, any
            ' other style the default control color.
            Dim currentStyle As UIStyle = DirectCast(Me.mPlugin, ITextCompare).Style

            If currentStyle = UIStyle.Classic Then
                Me.lbl_Templates.BackColor = Color.LightGray
                Me.Label2.BackColor = Color.LightGray
                Me.Label3.BackColor = Color.LightGray
            Else
                Me.lbl_Templates.BackColor = Control.DefaultBackColor
                Me.Label2.BackColor = Control.DefaultBackColor
                Me.Label3.BackColor = Control.DefaultBackColor
            End If

            With Me.C1TrueDBGrid1

                'Heading
                .HeadingStyle.BackColor = Me.BackColor

                'Style
                .Styles("Normal").BackColor = Me.BackColor
                .Styles("Caption").BackColor = Me.BackColor
                .Styles("Footer").BackColor = Me.BackColor

                ' Refresh repaints the grid so the new style colors show immediately.
                .Refresh()

            End With

        Catch ex As Exception
            ' Logged with the exception attached; the color change itself is not undone.
            log.Error(ex.Message, ex)
        End Try

    End Sub

    Private Sub ctrlTemplates_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ForeColorChanged

        Try

        Catch ex As Exception
            log.Error(ex.Message, ex)
        End Try

    End Sub

#Region "eval"

    ''' <summary>
    ''' Overload taking a control that returns the default text unchanged; SetLableText passes
    ''' control names, which are strings, so it reaches the key-based overload below instead.
    ''' </summary>
    Private Function MsgText(ByVal sender As Control, ByVal defaultText As String, ByVal params() As Object) As String

        Return defaultText

    End Function

    ''' <summary>
    ''' Looks up a translated text through the plugin, scoped by this control's Name and the given
    ''' key. Without a plugin, or if the lookup throws, defaultText is returned, so lookup failures
    ''' never surface as exceptions to callers.
    ''' </summary>
    Private Function MsgText(ByVal key As String, ByVal defaultText As String, ByVal params() As Object) As String
        Try

            If Me.mPlugin IsNot Nothing Then
                Return mPlugin.MsgText(Me.Name, key, defaultText, params)
            End If

            Return defaultText

        Catch
            Return defaultText
        End Try
    End Function

    ''' <summary>
    ''' Translates captions three levels deep: visible top-level controls except plain ComboBoxes,
    ''' their visible children except templateList, and the visible grandchildren. Each control's
    ''' Name is the key and its current Text the fallback, so untranslated captions stay as
    ''' designed; empty Text is skipped.
    ''' </summary>
    Private Sub SetLableText()

        Try

            For Each ctl As Control In Me.Controls

                ' The type test compares exact types, so controls derived from ComboBox are still
                ' translated; only plain ComboBoxes keep their text.
                If ctl.Visible = True AndAlso ctl.GetType IsNot GetType(System.Windows.Forms.ComboBox) Then

                    If Not String.IsNullOrEmpty(ctl.Text) Then ctl.Text = MsgText(ctl.Name, ctl.Text, New Object() {})

                    For Each sub_ctl As Control In ctl.Controls

                        ' templateList is skipped because its Text holds the current template name
                        ' set by FillcomboList, which a translation would overwrite.
                        If sub_ctl.Visible AndAlso sub_ctl.Name <> "templateList" Then

                            If Not String.IsNullOrEmpty(sub_ctl.Text) Then sub_ctl.Text = MsgText(sub_ctl.Name, sub_ctl.Text, New Object() {})

                            For Each sub_sub_ctl As Control In sub_ctl.Controls
                                If sub_sub_ctl.Visible AndAlso Not String.IsNullOrEmpty(sub_sub_ctl.Text) Then sub_sub_ctl.Text = MsgText(sub_sub_ctl.Name, sub_sub_ctl.Text, New Object() {})
                            Next

                        End If

                    Next

                End If

            Next

        Catch

            Throw

        End Try
    End Sub

#End Region 'eval

#Region "doaction"

    ''' <summary>
    ''' Raises OnCommand with the command tcButtonList once for each ActionFlags value, converted to
    ''' a String and passed with False, then once each for Save and Undo passed with True.
    ''' </summary>
    Private Sub InitControls()

        Dim v As Array
        Dim buttonflag As String
        Dim previewmode As Boolean = False

        ' GetValues returns every defined member of the enum, so adding a flag adds one more
        ' OnCommand call here.
        v = [Enum].GetValues(GetType(IActionHandler.ActionFlags))
        buttonflag = "tcButtonList"

        Try

            If v IsNot Nothing Then

                For Each value As String In v
                    DoCommand(buttonflag, value, previewmode)
                Next

            End If

            'Save button
            DoCommand("tcButtonList", IActionHandler.ActionFlags.Save, True)

            'Undo button
            DoCommand("tcButtonList", IActionHandler.ActionFlags.Undo, True)

        Catch

            Throw

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Grundeinstellungen des Grids
    ''' </summary>
    ''' <param name="grid"></param>
    Private Sub ComposerGrid2(ByVal grid As C1TrueDBGrid)

        ' Fixes the grid's behaviour: cells can be edited and rows filtered, but rows cannot be
        ' added, deleted or sorted, no whole rows or columns can be selected, and the rightmost
        ' column stretches to fill the width.
        Try
            If grid Is Nothing Then Return

            ' Stop watch 
            Dim sw As New System.Diagnostics.Stopwatch
            ' The stopwatch times the method only for the debug log; the same timing pattern
            ' recurs in most methods below.
            sw.Start()

            With grid

                'Grid
                .AlternatingRows = False
                .AllowSort = False
                .AllowFilter = True
                .AllowDelete = False
                .AllowAddNew = False
                .AllowArrows = True
                .AllowColSelect = False
                .AllowUpdate = True
                .AllowRowSelect = False
                .ExtendRightColumn = True
                .MultiSelect = MultiSelectEnum.None

                'BackColor
                .BackColor = Me.BackColor
                .HeadingStyle.BackColor = Me.BackColor

                'Style
                .Styles("Normal").BackColor = Me.BackColor
                .Styles("Caption").BackColor = Me.BackColor
                .Styles("Footer").BackColor = Me.BackColor

            End With

            ' Stop watch End
            sw.Stop()

            ' ToString("0.00") on the Long millisecond count always prints two zero decimals, for
            ' example 12 becomes 12.00.
            log.Debug("ComposerGrid: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Durchschnitt der Feldgewichte
    ''' </summary>
    ''' <param name="fields"></param>
    ''' <returns></returns>
    Private Function GetMainThreshold(ByVal fields As IList(Of IPosFieldSetting)) As Integer

        ' Sums the weight factors first; the mean is taken after the loop.
        Dim FieldSchwell As Integer

        Try

            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            ' The empty case must return early: with no fields the division below would be 0 / 0,
            ' a Double NaN, and CInt of NaN throws OverflowException.
            If fields Is Nothing OrElse fields.Count = 0 Then Return 0

            Dim pos As Integer = 0
            FieldSchwell = 0

            'total weights
            For Each el As IPosFieldSetting In fields
                FieldSchwell += el.WeightFactor
            Next

            ' The / operator yields a Double and CInt rounds half to even: weights 1 and 2 give
            ' 1.5 and return 2, weights 2 and 3 give 2.5 and also return 2.
            pos = CInt(FieldSchwell / fields.Count)

            ' Stop watch End
            sw.Stop()

            log.Debug("GetMainThreshold (Title Fields Total): " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

            Return pos

        Catch

            Throw

        End Try

    End Function

    'Summe der Gewichtsfaktoren
    Private Function FieldsWeight(ByVal fields As IList(Of IPosFieldSetting)) As Integer

        ' Plain sum of the weight factors; Nothing or an empty list gives 0. With VB's default
        ' overflow checking, a sum beyond Integer range throws OverflowException.
        Try

            If fields Is Nothing OrElse fields.Count = 0 Then Return 0

            Dim pos As Integer = 0

            'total weights
            For Each el As IPosFieldSetting In fields
                ' Each field's WeightFactor is added as stored, whatever its sign; callers filter
                ' out non-positive weights before calling.
                pos += el.WeightFactor
            Next

            Return pos

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Rebinds the grid to a new list of the template's position fields, selected first and then by
    ''' FieldName, and applies the column layout. The list holds the template's own field objects,
    ''' so edits in the grid change those objects directly.
    ''' </summary>
    Private Sub InputOutputConverter(ByVal grid As C1TrueDBGrid, ByVal template As ITemplate)

        Try

            Dim sw As New Diagnostics.Stopwatch
            sw.Start()

            With grid

                ' Clearing first raises DataSourceChanged with no source, which that handler
                ' ignores; assigning the new list raises it again and the handler rebuilds the
                ' columns.
                .DataSource = Nothing
                .DataSource = (From p As IPosFieldSetting _
                                In template.PosFieldSettings _
                                Order By p.SelectedField Descending, p.FieldName Ascending _
                                Select p).ToList

                'hide columns
                .Splits(0).DisplayColumns.Item("FieldThreshold").Visible = False
                ' These columns are looked up by name, so the field objects must expose
                ' FieldThreshold and CompareInCell properties for the grid to create them.
                .Splits(0).DisplayColumns.Item("CompareInCell").Visible = False

                'Spaltenüberschriften setzen
                SetCaptionToGrid(grid)

                'Enable FetchStyle for all columns
                For Each col As C1DisplayColumn In .Splits(0).DisplayColumns
                    ' FetchStyle makes the grid raise FetchCellStyle for every cell of the column,
                    ' which is where per-row locking and colors are applied.
                    col.FetchStyle = True
                Next

                'Adjust width of column 0 and 1
                .Splits(0).DisplayColumns(0).AllowSizing = False
                ' Column 0 is fixed at 15 pixels wide and cannot be resized by the user.
                .Splits(0).DisplayColumns(0).Width = 15

                .Splits(0).DisplayColumns(1).AllowSizing = True
                ' Column 1 can be resized but never takes focus, so keyboard navigation skips it.
                .Splits(0).DisplayColumns(1).AllowFocus = False

            End With

            ' Stop watch End
            sw.Stop()

            log.Debug("InputOutputConverter: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' When hasToBeMoved is set, moves the display column named fieldX to the front and then the
    ''' one named fieldY. Removal goes by index, not by the found column: posX for X and index 1 for
    ''' Y, so each named column must already sit at that index for the result to be a pure reorder.
    ''' </summary>
    Private Sub MoveGridColumns(ByRef grid As C1TrueDBGrid, _
                               ByVal hasToBeMoved As Boolean, _
                               ByVal fieldX As String, ByVal posX As Integer, _
                               ByVal fieldY As String, ByVal posY As Integer)

        Try

            If hasToBeMoved Then

                'Column X
                Dim displayColumnX As C1DisplayColumn = grid.Splits(0).DisplayColumns(fieldX)
                If Not displayColumnX Is Nothing Then
                    'Remove...
                    grid.Splits(0).DisplayColumns.RemoveAt(posX)
                    'Move...
                    grid.Splits(0).DisplayColumns.Insert(0, displayColumnX)
                End If

                'Column Y
                Dim displayColumnY As C1DisplayColumn = grid.Splits(0).DisplayColumns(fieldY)
                If Not displayColumnY Is Nothing Then
                    'Remove...
                    grid.Splits(0).DisplayColumns.RemoveAt(1)
                    'Move...
                    grid.Splits(0).DisplayColumns.Insert(0, displayColumnY)
                End If

            End If

        Catch

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new unbound data column at pos, captions it pName so its display column can be
    ''' found by that name, moves the display column to the same index, and makes it a locked,
    ''' left-aligned column 90 pixels wide. Its cell values come from the UnboundColumnFetch
    ''' handler.
    ''' </summary>
    Private Sub EqualFieldNameFields(ByVal grid As C1TrueDBGrid, ByVal pName As String, ByVal pos As Integer)

        Try

            Dim dc As New C1DataColumn()
            Dim dx As C1DisplayColumn = Nothing

            With grid
                .Columns.Insert(pos, dc)
                dc.Caption = pName
                dx = .Splits(0).DisplayColumns(pName)
                ' Moving is done by removing the display column from wherever the grid placed it
                ' and inserting it again at pos.
                .Splits(0).DisplayColumns.RemoveAt(.Splits(0).DisplayColumns.IndexOf(dx))
                .Splits(0).DisplayColumns.Insert(pos, dx)
                .Splits(0).DisplayColumns(pName).Style.HorizontalAlignment = AlignHorzEnum.Near
                .Splits(0).DisplayColumns(pName).HeadingStyle.HorizontalAlignment = AlignHorzEnum.Near
                .Splits(0).DisplayColumns(pName).FetchStyle = True
                dx.Visible = True
                dx.Locked = True
                dx.Width = 90
                ' Rebind with True keeps the column set just built while reloading the data, so
                ' the inserted column survives the rebind.
                .Rebind(True)
            End With

        Catch

            Throw

        End Try

    End Sub

    Private Sub multiListfield(ByVal grid As C1TrueDBGrid)

        Dim datacolumn As C1DisplayColumn

        Try

            With grid

                For Each datacolumn In .Splits(0).DisplayColumns

                    Select Case datacolumn.Name
                        Case MsgText("varNameFirstField", "varNameSecondField", New Object() {})
                    End Select

                Next

            End With

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Unbound Column Content
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GridColumnData_Fetch(ByVal sender As Object, ByVal e As UnboundColumnFetchEventArgs) Handles C1TrueDBGrid1.UnboundColumnFetch

        ' Supplies values for the unbound column that EqualFieldNameFields adds: for each row, the
        ' CompareInCell text of that row is passed through MsgText as both key and fallback.
        Try

            Dim ggt As String
            Dim caption As String = e.Column.Caption

            ' Matches only while the column caption is the literal varNameSecondField, which is
            ' also the fallback SetCaptionToGrid gives column 1 when no translation exists.
            If caption = "varNameSecondField" Then
                ggt = Me.C1TrueDBGrid1.Columns("CompareInCell").CellText(e.Row)
                e.Value = MsgText(ggt, ggt, New Object() {})
            End If

        Catch

            Throw

        End Try

    End Sub

    Private Sub GridColumnData_Update(ByVal sender As Object, ByVal e As UnboundColumnFetchEventArgs) Handles C1TrueDBGrid1.UnboundColumnUpdated
        Try
        Catch

            Throw

        End Try

    End Sub

    Private Sub TranslateColumnText(ByRef grid As C1TrueDBGrid, ByVal column As C1DataColumn, ByVal targetColumn As C1DataColumn)

        Try

            Dim dx As C1DisplayColumn = Nothing
            Dim row As Integer

            With grid

                dx = .Splits(0).DisplayColumns(column.Caption)

                If dx IsNot Nothing Then

                    Dim text As String
                    Dim rowCount As Integer = .RowCount

                    For row = 0 To rowCount - 1
                    Next

                    text = dx.DataColumn.CellText(0)

                    For Each c As Char In text
                    Next

                End If

            End With

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets Translate on the value items of the column with the same caption, which makes the grid
    ''' show each value item's display value instead of the stored value.
    ''' </summary>
    Private Sub TranslateValueItems(ByVal grid As C1TrueDBGrid, ByVal column As C1DataColumn)

        Try

            Dim rowCount As Integer
            Dim row As Integer

            With grid

                Dim items As ValueItemCollection = .Columns(column.Caption).ValueItems.Values

                rowCount = .RowCount

                For row = 0 To rowCount - 1
                Next

                .Columns(column.Caption).ValueItems.Translate = True

            End With

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets captions by column index, so the grid needs at least six data columns. Columns 0 and 2
    ''' get fixed names, and 1, 3 and 5 get translated text looked up under the grid name joined
    ''' with the key by Path.Combine, for example C1TrueDBGrid1\varNameThirdField on Windows, with
    ''' the bare key as fallback. Column 4 keeps its caption.
    ''' </summary>
    Private Sub SetCaptionToGrid(ByRef grid As C1TrueDBGrid)

        Try

            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            With grid
                .Columns(0).Caption = "Position"
                .Columns(1).Caption = MsgText(Path.Combine(grid.Name, "varNameSecondField"), "varNameSecondField", New Object() {})
                .Columns(2).Caption = "CompareInCell"
                .Columns(3).Caption = MsgText(Path.Combine(grid.Name, "varNameThirdField"), "varNameThirdField", New Object() {})
                .Columns(5).Caption = MsgText(Path.Combine(grid.Name, "varTitleFivehField"), "varTitleFivehField", New Object() {})
            End With

            sw.Stop()

            log.Debug("SetCaptionToGrid: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Runs after a cell value has been committed. The row's field name is read from column 1 and
    ''' the committed text from the current cell; both are logged before the column-specific
    ''' handling.
    ''' </summary>
    Private Sub C1TrueDBGrid1_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles C1TrueDBGrid1.AfterColUpdate

        Try

            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            ' Grid.Row is the current row, so this relies on the committed cell being in the
            ' current row, which holds for keyboard and mouse edits.
            Dim selectedFieldName As String = Me.C1TrueDBGrid1.Columns(1).CellText(Me.C1TrueDBGrid1.Row)

            'column value
            Dim cellValue As String = Me.C1TrueDBGrid1(Me.C1TrueDBGrid1.Row, Me.C1TrueDBGrid1.Col).ToString()

            log.Debug("Field: " + selectedFieldName + " selected")
            log.Debug("Entered value Is: " + cellValue)

            Select Case e.ColIndex

                ' A column 0 change alters which fields count, so the weight sum is recomputed
                ' from the current template's selected fields with a positive weight.
                Case 0
                    log.Debug("wih.MyColType: " + selectedFieldName + " selected")

                    Dim listsingle As IList(Of IPosFieldSetting) = (From f As IPosFieldSetting _
                                            In mSettings.Templates.CurrentTemplate().PosFieldSettings _
                                            Where f.SelectedField AndAlso f.WeightFactor > 0 _
                                            Select f).ToList

                    Me._weightSum = FieldsWeight(listsingle)

                ' Thresholds are kept below 100: committing 150 stores 99 in _oldThreshold and
                ' sets the matching field's FieldThreshold to 99.0; committing 80 changes nothing
                ' here. CInt throws on non-numeric text, and the Catch passes that on.
                Case 3

                    Select Case selectedFieldName
                        Case "varOptionText", "varAdopt"
                    End Select

                    ' The field is matched by exact, case-sensitive FieldName; if no field
                    ' matches, only _oldThreshold is changed.
                    Dim scd As IPosFieldSetting = (From c1 As IPosFieldSetting _
                                                   In mSettings.Templates.CurrentTemplate().PosFieldSettings _
                                                   Where c1.FieldName = selectedFieldName _
                                                   Select c1).FirstOrDefault()

                    'nur Werte von 0..99 erlauben
                    If CInt(cellValue) >= 100 Then

                        Me._oldThreshold = 99

                        If Not scd Is Nothing Then
                            scd.FieldThreshold = CDbl(Me._oldThreshold)
                        End If
                    End If

                ' The weight sum is taken before the new weight is written back by name below,
                ' then the handler returns without the timing log.
                Case 5
                    Dim listtotal As IList(Of IPosFieldSetting) = (From f As IPosFieldSetting _
                                                        In mSettings.Templates.CurrentTemplate().PosFieldSettings _
                                                        Where f.SelectedField AndAlso f.WeightFactor > 0 _
                                                        Select f).ToList

                    Me._weightSum = FieldsWeight(listtotal)

                    Dim pft As IPosFieldSetting = (From item As IPosFieldSetting _
                                                    In mSettings.Templates.CurrentTemplate().PosFieldSettings _
                                                    Where item.FieldName = selectedFieldName _
                                                    Select item).FirstOrDefault()

                    ' CInt throws on non-numeric text, so a weight such as 2.5 is rounded to 2 and
                    ' letters raise an exception.
                    If Not pft Is Nothing Then pft.WeightFactor = CInt(cellValue)

                    Return

            End Select

            sw.Stop()

            log.Debug("AfterColEdit: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Builds the visible layout each time the grid gets a data source: it leaves at once for a
    ''' cleared source or one without columns, then hides FieldThreshold and CompareInCell, inserts
    ''' the translated unbound column at index 1, sets captions, enables FetchStyle and sizes the
    ''' first two columns.
    ''' </summary>
    Private Sub C1TrueDBGrid1_DataSourceChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1TrueDBGrid1.DataSourceChanged

        Try

            ' Stop watch 
            Dim sw As New Stopwatch
            sw.Start()

            Dim tblTemplate As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Me.C1TrueDBGrid1

            'is there a Datasource?
            If tblTemplate.DataSource Is Nothing Then Return

            'is there data?
            If tblTemplate.Splits(0).DisplayColumns.Count = 0 Then Return

            'hide column
            If Not tblTemplate.Splits(0).DisplayColumns("FieldThreshold") Is Nothing Then

                ' The hidden columns stay in the data source, so their values are still bound and
                ' saved with the template.
                tblTemplate.Splits(0).DisplayColumns("FieldThreshold").Visible = False

            End If

            'title
            EqualFieldNameFields(Me.C1TrueDBGrid1, "varNameSecondField", 1)

            'Spaltenüberschriften setzen
            SetCaptionToGrid(Me.C1TrueDBGrid1)

            'Hide 
            If Not tblTemplate.Splits(0).DisplayColumns("CompareInCell") Is Nothing Then

                tblTemplate.Splits(0).DisplayColumns("CompareInCell").Visible = False

            End If

            'Enable FetchStyle for all columns
            For Each col As C1DisplayColumn In tblTemplate.Splits(0).DisplayColumns
                col.FetchStyle = True
            Next

            'Adjust width of column 0 and 1
            tblTemplate.Splits(0).DisplayColumns(0).AllowSizing = False
            tblTemplate.Splits(0).DisplayColumns(0).Width = 15

            tblTemplate.Splits(0).DisplayColumns(1).AllowSizing = True
            tblTemplate.Splits(0).DisplayColumns(1).AllowFocus = False
            tblTemplate.Splits(0).DisplayColumns(1).Width = 90
            tblTemplate.Splits(0).DisplayColumns(1).Locked = True
            ' Column 1 can never shrink below half the grid's width at bind time; a 601-pixel grid
            ' gives CInt(300.5), which rounds half to even to 300.
            tblTemplate.Splits(0).DisplayColumns(1).MinWidth = CInt(tblTemplate.Width / 2)

            'Docking
            tblTemplate.Dock = DockStyle.Fill

            ' Stop watch End
            sw.Stop()

            log.Debug("C1TrueDBGrid1_DataSourceChanged: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the grid to the template's fields in selected-first, then name order and repaints;
    ''' Nothing for either argument leaves the grid untouched.
    ''' </summary>
    Private Sub ReinitializeDataSource(ByVal template As ITemplate, ByVal grid As C1TrueDBGrid)

        Try

            If template Is Nothing Then Return
            If grid Is Nothing Then Return

            grid.DataSource = Nothing

            'Wieder zuweisen...
            grid.DataSource = (From f As IPosFieldSetting In template.PosFieldSettings _
                               Order By f.SelectedField Descending, f.FieldName Ascending _
                               Select f).ToList()

            grid.Refresh()

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the editor of a cell closes. Any column other than 1, 2, 3 and 5, such as column
    ''' 0, rebinds the grid so the selected-first order is reapplied at once. Every edit then sets
    ''' PosFieldchanged, which makes template switches ask to save and lets Save and Undo act on the
    ''' position fields, and clears the grid's DataChanged flag.
    ''' </summary>
    Private Sub C1TrueDBGrid1_AfterColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles C1TrueDBGrid1.AfterColEdit

        Try

            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            Dim template As ITemplate = Nothing

            Select Case e.ColIndex
                Case 1
                Case 2
                Case 3
                Case 5
                Case Else
                    ' The bound template is preferred; the settings' current template is used only
                    ' when MyBindings itself is Nothing, so an empty binding manager leaves
                    ' template Nothing and skips the rebind.
                    If Not Me.MyBindings Is Nothing Then
                        If Not Me.MyBindings.DataSource Is Nothing Then
                            template = DirectCast(MyBindings.DataSource, ITemplate)
                        End If
                    ElseIf Not mSettings Is Nothing Then
                        template = mSettings.Templates.CurrentTemplate()
                    End If

                    If Not template Is Nothing Then
                        With Me.C1TrueDBGrid1
                            .DataSource = Nothing
                            ' Rebinding raises DataSourceChanged, so the column layout is rebuilt
                            ' as well.
                            .DataSource = (From f As IPosFieldSetting In template.PosFieldSettings _
                                           Order By f.SelectedField Descending, f.FieldName Ascending _
                                           Select f).ToList()
                        End With
                    End If

            End Select

            'Set
            Me.PosFieldchanged = True

            'Unset
            Me.C1TrueDBGrid1.DataChanged = False

            ' Stop watch End
            sw.Stop()

            log.Debug("C1TrueDBGrid1_ColEdit: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Stores the cell's value before editing: column 3 into _oldThreshold, column
    ''' 5 into _oldWeight. CInt throws on non-numeric text.
    ''' </summary>
    Private Sub C1TrueDBGrid1_BeforeColEdit(ByVal sender As Object, ByVal e As BeforeColEditEventArgs) Handles C1TrueDBGrid1.BeforeColEdit

        Try

            Dim myColumn As C1DataColumn = Me.C1TrueDBGrid1.Columns(e.ColIndex)
            ' The old value is taken from the grid's current row and column, while the Select
            ' below switches on e.ColIndex.
            Dim oldValue As String = Me.C1TrueDBGrid1(Me.C1TrueDBGrid1.Row, Me.C1TrueDBGrid1.Col).ToString()
            log.Debug("Entered old value Is: " + oldValue)

            ' Text being edited shows in blue while the editor is open.
            e.Column.EditorStyle.ForeColor = Color.Blue

            Select Case e.ColIndex
                Case 1

                Case 2

                Case 3
                    'alten Schwellwert merken
                    Me._oldThreshold = CInt(oldValue)

                Case 5
                    'alten Gewichtswert merken
                    Me._oldWeight = CInt(oldValue)
            End Select

        Catch

            Throw

        End Try

    End Sub

    Private Sub C1TrueDBGrid1_ColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles C1TrueDBGrid1.ColEdit

        Try

            Dim fieldName As String = Me.C1TrueDBGrid1.Columns(2).CellText(Me.C1TrueDBGrid1.Row)
            log.Debug("Field: " + fieldName)

            Select Case e.ColIndex

                Case 0

                Case 1

                Case 2

                Case 3

                    If fieldName.Equals("varOptionText") OrElse fieldName.Equals("varAdopt") Then

                        Dim message3 As String = Me.C1TrueDBGrid1(Me.C1TrueDBGrid1.Row, Me.C1TrueDBGrid1.Col).ToString()

                    End If

                Case 5
                    Dim message2 As String = Me.C1TrueDBGrid1(Me.C1TrueDBGrid1.Row, Me.C1TrueDBGrid1.Col).ToString()

                Case 4

            End Select

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Styles each cell as it is painted, using column 2 of that row as the field key. Column 1 is
    ''' always grey and locked; column 3 and column 5 depend on the field and the template; every
    ''' cell gets the control's back color.
    ''' </summary>
    Private Sub C1TrueDBGrid1_FetchCellStyle(ByVal sender As Object, ByVal e As FetchCellStyleEventArgs) Handles C1TrueDBGrid1.FetchCellStyle

        Try

            Dim value As String = Me.C1TrueDBGrid1.Columns(2).CellText(e.Row)
            log.Debug("Field: " + value)

            Select Case e.Col
                Case 1

                    e.CellStyle.ForeColor = Color.Gray
                    e.CellStyle.Locked = True

                Case 3
                    ' varOptionText and varAdopt rows get an editable black threshold cell; for
                    ' every other row the threshold cell is locked once its value reaches 100.
                    If value.Equals("varOptionText") OrElse value.Equals("varAdopt") Then
                        e.CellStyle.ForeColor = Color.Black
                        e.CellStyle.Locked = False
                    Else
                        ' Val parses the leading number and gives 0 for text without one, so this
                        ' test cannot throw the way CInt does in the edit handlers; 120 locks the
                        ' cell, 99 leaves it with the column's style.
                        Dim valTitle As Integer = CInt(Val(Me.C1TrueDBGrid1(e.Row, e.Col)))
                        If valTitle >= 100 Then
                            e.CellStyle.ForeColor = Color.Gray
                            e.CellStyle.Locked = True
                        End If
                    End If

                Case 5
                    'Bei Gewichtung nach Textlänge die Spalte sperren
                    If mSettings.Templates.CurrentTemplate().WeightTextLength Then
                        e.CellStyle.ForeColor = Color.Gray
                        e.CellStyle.Locked = True
                    Else
                        e.CellStyle.ForeColor = Color.Black
                        e.CellStyle.Locked = False
                    End If

            End Select

            ' Applied after the column cases, so every styled cell also matches the page
            ' background.
            e.CellStyle.BackColor = Me.BackColor

        Catch

            Throw

        End Try

    End Sub

    Private Sub C1TrueDBGrid1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1TrueDBGrid1.GotFocus

        Try

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Optionsgruppen und Bindungen einrichten
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeBindings()
        ' Registers each radio button with a number in its option group, then binds the groups and
        ' check boxes to template properties by name, each with a default value. Nothing is bound
        ' until FillcombofromTemplate sets MyBindings.DataSource.
        Try
            log.Debug("Enter InitializeBindings()")

            With Me.optDiffMethod
                .AddRadioButton(Me.optDiffMyers, 0)
                .AddRadioButton(Me.optDiffLcs, 1)
                .AddRadioButton(Me.optDiffCall, 2)
            End With

            With Me.optWeighting
                .AddRadioButton(Me.optWtAverage, 4)
                .AddRadioButton(Me.optWtTextLength, 0)
                .AddRadioButton(Me.optWtFields, 1)
                .AddRadioButton(Me.optWtFieldThreshold, 2)
                .AddRadioButton(Me.optWtNone, 3)
            End With

            'Binding checkbox
            With MyBindings
                ' The group is bound to CompareMethod and the weighting group to WeightMethod; the
                ' numbers given to the radio buttons above are the values these groups work with.
                .AddOptionGroup(Me.optDiffMethod, "CompareMethod", 0)
                .AddOptionGroup(Me.optWeighting, "WeightMethod", 4)
                .AddCheckBox(Me.chkLcsOptimizationTextLength, "LogLevenshtein", False)
                .AddCheckBox(Me.chkOptimizationTextLength, "Levenshtein", False)
                .AddCheckBox(Me.chkOptimizationNone, "MoveObjects", False)
                .AddCheckBox(Me.chkOptimizationVariability, "DistanceObjects", False)
                .AddCheckBox(Me.CheckBox1, "OptimizationVariability", False)
                .AddCheckBox(Me.chkSimilarText, "OptimizationTextLength", False)
                .AddCheckBox(Me.chkLogVariability, "OptimizationNone", False)
            End With

        Catch

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the check box into the current template: checked sets WeightTextLength and
    ''' WeightMethod TextLength, unchecked sets WeightMethod None, whatever method was chosen
    ''' before. Nothing happens until the grid has a data source, so the Checked assignment
    ''' FillcombofromTemplate makes during Load, before the grid is first bound, does not write into
    ''' the template.
    ''' </summary>
    Private Sub TemplateGrid_TextFieldsWeighting(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoconvertUnits.CheckedChanged

        Try
            If Me.mSettings Is Nothing Then Return

            If Me.C1TrueDBGrid1.DataSource Is Nothing Then Return

            Dim currentTempl As ITemplate = Me.mSettings.Templates.CurrentTemplate()

            currentTempl.WeightTextLength = Me.chkAutoconvertUnits.Checked

            If currentTempl.WeightTextLength Then
                currentTempl.WeightMethod = PrileTix.Compare.Contracts.ISettings.enWeightMethod.TextLength
            Else
                currentTempl.WeightMethod = PrileTix.Compare.Contracts.ISettings.enWeightMethod.None
            End If

            'Gewichtsspalte sperren/freigeben
            WeightTextlength(Me.C1TrueDBGrid1, currentTempl)

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Clears and refills the combo from the template key list, then shows the current template's
    ''' name as the combo text. With Sorted on, items are kept in alphabetical order as they are
    ''' added.
    ''' </summary>
    Private Sub FillcomboList(ByVal box As ComboBox)

        Try

            log.Debug("Enter FillcomboList()")

            Dim sw As New Stopwatch
            sw.Start()

            box.Items.Clear()

            box.Sorted = True

            If mSettings IsNot Nothing Then
                If mSettings.Templates IsNot Nothing Then
                    For Each item As String In mSettings.Templates.KeyList()
                        box.Items.Add(item)
                    Next
                End If

                ' The combo text is set even when the template name is not among the listed keys.
                box.Text = mSettings.Templates.CurrentTemplate().TemplateName
            End If

            sw.Stop()

            log.Debug("FillcomboList: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Marks the wheel event handled so scrolling over the combo cannot change the selected
    ''' template and start the save prompt below. The cast holds because WinForms raises MouseWheel
    ''' with a HandledMouseEventArgs.
    ''' </summary>
    Private Sub templateList_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles templateList.MouseWheel

        Try

            'Mausrad in der Templateliste ignorieren
            Dim args As HandledMouseEventArgs = DirectCast(e, HandledMouseEventArgs)
            args.Handled = True

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Switches templates in two steps: first it settles pending edits of the template still bound
    ''' in MyBindings, then, if the combo text is a known key compared case-insensitively, it makes
    ''' that template current and rebinds the option controls, the snapshot and the grid.
    ''' </summary>
    Private Sub templateList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles templateList.SelectedIndexChanged

        Try

            Dim oldTemplate As ITemplate
            Dim ct As ITemplate

            Dim sw As New Stopwatch
            sw.Start()

            If mSettings.Templates.CurrentTemplate() Is Nothing Then Return

            If Not Me.MyBindings.DataSource Is Nothing Then

                oldTemplate = DirectCast(Me.MyBindings.DataSource, ITemplate)

                If Not oldTemplate Is Nothing Then

                    ct = oldTemplate

                    'Bei Änderungen nachfragen
                    If PosFieldchanged OrElse ct.IsModified() Then

                        Dim clonedTemplate As ITemplate

                        Dim ask As DialogResult = MessageBox.Show(MsgText("varSaveChanges", "varSaveChanges", New Object() {}), _
                              "varHead", MessageBoxButtons.OKCancel, _
                              MessageBoxIcon.Question)

                        If ask = System.Windows.Forms.DialogResult.OK Then

                            If ct.IsProtected Then
                                'Geschütztes Template als Kopie sichern
                                clonedTemplate = CloneTemplate(oldTemplate, mSettings.Templates.TemplatesPart)
                                If Not clonedTemplate Is Nothing Then
                                    ' Only the combo needs the new name added; CloneTemplate has
                                    ' already added the clone to the templates collection and made
                                    ' it current.
                                    Me.templateList.Items.Add(clonedTemplate.TemplateName)
                                End If
                            Else
                                SaveCloneTemplate(oldTemplate)
                            End If

                        Else
                            ResetTemplate(oldTemplate)
                            Me.PosFieldchanged = False
                            DirectCast(ct, IChangeTracker).RollbackChanges()
                        End If

                    End If

                    ct = Nothing

                    ' Reached whether or not anything was asked; a combo text that is not a known
                    ' key leaves the old template bound.
                    If mSettings.Templates.KeyList().Contains(Me.templateList.Text, StringComparer.OrdinalIgnoreCase) Then

                        'gewähltes Template übernehmen
                        mSettings.Templates.CurrentTemplateName = Me.templateList.Text
                        ' Both the collection's current name and the settings' TemplateName are
                        ' updated, so the choice is kept when settings are saved.
                        mSettings.TemplateName = Me.templateList.Text

                        FillcombofromTemplate(mSettings.Templates.CurrentTemplate())

                        ' The snapshot is retaken from the newly current template, so later
                        ' discards restore its fields and not the previous template's.
                        posFieldSnapshot = ClonePosTemplates(posFieldSnapshot, mSettings.Templates.CurrentTemplate())

                        'Daten in Grid holen
                        InputOutputConverter(Me.C1TrueDBGrid1, mSettings.Templates.CurrentTemplate())

                        ' Called after the grid is rebound, because WeightTextlength does nothing
                        ' while the grid has no data source.
                        WeightTextlength(Me.C1TrueDBGrid1, mSettings.Templates.CurrentTemplate())

                    End If

                End If

            End If

            sw.Stop()

            log.Debug("SelectedIndexChanged: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    Private Sub PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        Try

            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            sw.Stop()

            log.Debug("PropertyChanged: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Locks display column 4 in grey when the template weights by text length, otherwise unlocks
    ''' it in black, then refreshes. It returns silently while the grid has no data source or no
    ''' display columns.
    ''' </summary>
    Private Sub WeightTextlength(ByVal grid As C1TrueDBGrid, ByVal template As ITemplate)

        Try

            Dim sw As New Stopwatch
            sw.Start()

            If grid Is Nothing Then Return

            Dim dc As C1DataColumn

            With grid

                If .DataSource Is Nothing Then Return

                If .Splits(0).DisplayColumns Is Nothing Then Return

                If .Splits(0).DisplayColumns.Count > 0 Then

                    ' Data column 4 is only tested for existence; the styling is applied to
                    ' display column 4, whose position can differ after columns are inserted or
                    ' moved.
                    dc = .Columns(4)

                    If Not dc Is Nothing Then

                        Dim item As C1DisplayColumn = .Splits(0).DisplayColumns(4)

                        If template.WeightTextLength Then
                            item.Style.ForeColor = Color.Gray
                            item.Locked = True
                        Else
                            item.Style.ForeColor = Color.Black
                            item.Locked = False
                        End If

                        item = Nothing

                    Else
                        log.Warn("MoveColumns: didn't find title" & dc.ToString)
                    End If
                End If

                .Refresh()

            End With

            sw.Stop()

            log.Debug("WeightTextlength: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Locks or unlocks display column 2 based on the current row: it stays editable in black only
    ''' when column 1 of the current row reads varOptionText or varAdopt, and is grey and locked
    ''' otherwise.
    ''' </summary>
    Private Sub WeightAverage(ByVal grid As C1TrueDBGrid, ByVal template As ITemplate)

        Try

            Dim item As C1DisplayColumn

            Dim sw As New Stopwatch
            sw.Start()

            If grid Is Nothing Then Return

            With grid

                If .DataSource Is Nothing Then Return

                If .Splits(0).DisplayColumns Is Nothing Then Return

                If .Splits(0).DisplayColumns.Count > 0 Then

                    Dim dc As C1DataColumn = .Columns(2)

                    If Not dc Is Nothing Then

                        item = .Splits(0).DisplayColumns(2)

                        Dim value As String = grid.Columns(1).CellText(grid.Row)

                        If value.Equals("varOptionText") OrElse value.Equals("varAdopt") Then
                            item.Style.ForeColor = Color.Black
                            item.Locked = False
                        Else
                            item.Style.ForeColor = Color.Gray
                            item.Locked = True
                        End If

                        item = Nothing

                    Else
                        log.Warn("MoveColumns: didn't find title" & dc.ToString)
                    End If
                End If

            End With

            sw.Stop()

            log.Debug("WeightAverage: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' übernimmt das Template in die Steuerelemente
    ''' </summary>
    ''' <param name="template"></param>
    ''' <remarks></remarks>
    Private Sub FillcombofromTemplate(ByVal template As ITemplate)

        ' Makes the template the one being edited: it binds it to the option controls and starts
        ' change tracking on it, so IsModified reports edits from this point. Protected templates
        ' cannot use btnSaveTemplateAs, and a name containing (*) disables the field-threshold
        ' weighting option.
        Try

            Dim sw As New Stopwatch
            sw.Start()

            Me.btnSaveTemplateAs.Enabled = Not template.IsProtected
            Me.MyBindings.DataSource = template

            DirectCast(template, IChangeTracker).BeginEdit()

            Me.chkAutoconvertUnits.Checked = template.WeightTextLength

            If template.TemplateName.Contains("(*)") Then
                Me.optWtFieldThreshold.Enabled = False
            Else
                Me.optWtFieldThreshold.Enabled = True
            End If

            sw.Stop()

            log.Debug("FillcombofromTemplate: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Returns a new list holding a clone of each of the template's position fields. A list passed
    ''' in is cleared first, which empties it for anyone else holding it; the result is always a new
    ''' list, so callers must use the return value.
    ''' </summary>
    Private Function ClonePosTemplates(ByVal posTemplates As IList(Of IPosFieldSetting), _
                                       ByVal template As ITemplate) As IList(Of IPosFieldSetting)

        Try

            Dim sw As New Stopwatch
            sw.Start()

            If Not posTemplates Is Nothing Then posTemplates.Clear()

            'Clone pos fields
            posTemplates = New List(Of IPosFieldSetting)

            For Each el As IPosFieldSetting In template.PosFieldSettings
                ' Clones are stored so edits made later in the grid, which work on the template's
                ' own objects, leave the snapshot unchanged.
                posTemplates.Add(el.Clone)
            Next

            sw.Stop()

            log.Debug("ClonePosTemplates: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

            Return posTemplates

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Pushes the given template to the ribbon group: refills its template combo from settings,
    ''' checks and applies the template, passes its synchronise mode and updates which ribbon
    ''' controls are enabled. Nothing happens without a ribbon group.
    ''' </summary>
    Private Sub ComposerGrid(ByVal ribbonGroup As IRgTextCompare, ByVal template As ITemplate)

        Try

            If ribbonGroup Is Nothing Then Return

            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            'Templateliste im Ribbon füllen und synchronisieren
            ribbonGroup.FillCmbTemplate(Me.mSettings, ribbonGroup.CmbTemplate)
            ribbonGroup.CheckTemplateChanged(template)
            ribbonGroup.ApplyCurrentTemplate(template)

            ribbonGroup.TemplateSyncChanged(template.Sync)
            ribbonGroup.MakeRGControlsEnabled(template)

            ' When the template does not synchronise by differences and the settings have tracked
            ' changes, FilesCompared is cleared, so the settings no longer record the files as
            ' compared.
            If template.Sync <> PrileTix.Compare.Contracts.ISettings.enSynchronize.differences AndAlso _
                Not Me.mSettings Is Nothing AndAlso _
                    DirectCast(Me.mSettings, IChangeTracker).IsChanged Then

                'reset FlagCompared
                Me.mSettings.FilesCompared = False

            End If

            sw.Stop()

            log.Debug("ComposerGrid: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Works on the template bound in MyBindings, which replaces the current template read first.
    ''' For an unprotected template it removes it through DeleteTemplate, refills the combo and
    ''' synchronises the ribbon with whichever template is current afterwards.
    ''' </summary>
    Private Sub btnSaveTemplateAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveTemplateAs.Click

        Try

            Dim template As ITemplate = Me.mSettings.Templates.CurrentTemplate()
            template = DirectCast(MyBindings.DataSource, ITemplate)

            If Not template Is Nothing Then
                If Not template.IsProtected Then

                    DeleteTemplate(template)

                    FillcomboList(Me.templateList)

                    'Synchronisieren.
                    ComposerGrid(rgTextCompare, mSettings.Templates.CurrentTemplate())

                End If
            End If

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Removes an unprotected template by name, makes the template at index KeyList().Count - 1
    ''' current (index 2 when three keys remain) and rebinds MyBindings to the current template. A
    ''' protected template is not removed; a warning box is shown instead.
    ''' </summary>
    Private Sub DeleteTemplate(ByVal mDeleteTemplate As ITemplate)

        Try

            If Not mDeleteTemplate.IsProtected Then

                mSettings.Templates.Remove(mDeleteTemplate.TemplateName)

                'Letztes verfügbares Template auswählen
                If mSettings.Templates.KeyList().Count > 0 Then

                    Dim t As ITemplate = mSettings.Templates.ItemAt(mSettings.Templates.KeyList().Count - 1)
                    log.Debug("Select (" + t.TemplateName + ") Template")

                    mSettings.Templates.CurrentTemplateName = t.TemplateName

                End If

                ' When no keys remain, no new current name is set and MyBindings is rebound to
                ' whatever CurrentTemplate returns.
                Me.MyBindings.DataSource = Nothing
                Me.MyBindings.DataSource = mSettings.Templates.CurrentTemplate()

                Return

            End If

            Dim info As Integer = CInt(MessageBox.Show(DirectCast(mPlugin, INotifier).MsgText("varSystemTemplateWarning", "varSystemTemplateWarning", New Object() {}), _
                                                    "varSystemTemplateWarningHead", _
                                                    MessageBoxButtons.OK))

            If info = 0 Then Return

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' undo changes
    ''' </summary>
    ''' <param name="template"></param>
    ''' <remarks></remarks>
    Private Sub ResetTemplate(ByVal template As ITemplate)

        ' Replaces the template's position fields with fresh clones of posFieldSnapshot, leaving
        ' the snapshot itself intact so it can be applied again. The grid holds its own list built
        ' by ToList, so it keeps showing the previous objects until one of the rebinding methods
        ' runs.
        Try

            log.Debug("Enter ResetTemplate()")

            Dim sw As New Stopwatch
            sw.Start()

            If template Is Nothing Then Return

            ' The collection is emptied in place, so anything bound directly to it sees the
            ' change; fields added since the snapshot was taken are dropped.
            template.PosFieldSettings.Clear()

            For Each el As IPosFieldSetting In posFieldSnapshot
                template.PosFieldSettings.Add(el.Clone)
            Next

            sw.Stop()

            log.Debug("ResetTemplate: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Ends tracking on the bound template, then asks for a new name through CloneTemplate; when a
    ''' clone is made, which CloneTemplate has already made current and saved, tracking starts on it
    ''' and the combo is refilled to list it.
    ''' </summary>
    Private Sub btnSaveTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveTemplate.Click

        Try

            Dim sw As New Stopwatch
            sw.Start()

            If Not Me.MyBindings.DataSource Is Nothing Then

                Dim selectedTemplate As ITemplate
                Dim template As ITemplate = DirectCast(Me.MyBindings.DataSource, ITemplate)

                DirectCast(template, IChangeTracker).EndEdit()

                'Kopie des Templates anlegen
                selectedTemplate = CloneTemplate(template, mSettings.Templates.TemplatesPart)

                If Not selectedTemplate Is Nothing Then
                    DirectCast(selectedTemplate, IChangeTracker).BeginEdit()
                    FillcomboList(Me.templateList)
                End If

            End If

            sw.Stop()

            log.Debug("UndoButton_Click(): " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>Speichert das im Bindungsmanager aktive Template.</summary>
    Private Sub SaveCloneTemplate(ByVal template As ITemplate)

        ' The parameter is replaced by the bound template whenever one is bound. Writing
        ' happens only for an unprotected template whose name is a template key,
        ' case-insensitively; otherwise nothing is saved.
        Try

            Dim sw As New Stopwatch
            sw.Start()

            If Not MyBindings.DataSource Is Nothing Then

                'borrow template
                template = DirectCast(MyBindings.DataSource, ITemplate)

                If Not template.IsProtected AndAlso mSettings.Templates.KeyList().Contains(template.TemplateName, StringComparer.OrdinalIgnoreCase) Then

                    Dim grid As C1TrueDBGrid = Me.C1TrueDBGrid1

                    'Form for PosFields loaded?
                    If Not grid.DataSource Is Nothing Then

                        ' The grid is rebound from the template before writing, so the grid shows
                        ' the field objects that are about to be saved.
                        grid.DataSource = Nothing
                        grid.DataSource = (From f As IPosFieldSetting In template.PosFieldSettings Order By f.SelectedField Descending, f.FieldName Ascending Select f).ToList()

                        'get changes
                        grid.Refresh()

                    End If

                    grid = Nothing

                    ' Writes the template under TemplatesPart and then ends tracking; callers that
                    ' keep the template bound call BeginEdit again, as the Save action does.
                    template.Save(mSettings.Templates.TemplatesPart)
                    DirectCast(template, IChangeTracker).EndEdit()

                End If

            End If

            sw.Stop()

            log.Debug("SaveCloneTemplate: " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Asks for a new name, prefilled with the old name plus the translated newtext, and repeats
    ''' until the name is not a key of the template's collection, compared case-insensitively, or
    ''' the answer is empty. Entering standard while Standard exists asks again. An empty answer,
    ''' which is also what Cancel returns, shows a message, rolls back tracked changes on the
    ''' original and returns Nothing.
    ''' </summary>
    Private Function CloneTemplate(ByVal template As ITemplate, ByVal partialname As String) As ITemplate

        Dim outtemplate As ITemplate
        Dim neu As String

        Try

            Dim temp As String
            Dim templatenamelabel As String
            Dim templateLabelText As String

            Dim sw As New Stopwatch
            sw.Start()

            templatenamelabel = MsgText("templatenamelabel", "templatenamelabel", New Object() {})
            templateLabelText = MsgText("templatesavelabel", "templatesavelabel", New Object() {})

            ' The original name is kept apart so that each retry is prefilled from it, not from
            ' the rejected answer.
            temp = template.TemplateName

            outtemplate = Nothing

            neu = temp

            neu = InputBox(templatenamelabel, _
                           templateLabelText, _
                           temp + MsgText("newtext", "newtext", New Object() {}), _
                           -1, -1)

            Do

                If String.IsNullOrEmpty(neu) Then

                    'Kein Name eingegeben: Hinweis anzeigen und Änderungen verwerfen
                    MessageBox.Show(MsgText("varText10", "varText10", New Object() {}) + " " + MsgText("varText11", "varText11", New Object() {}), _
                                    "varSystemTemplateWarningHead", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    If template.IsModified() Then
                        DirectCast(template, IChangeTracker).RollbackChanges()
                    End If

                    Return Nothing

                End If

                ' check available key
                If Not template.Templates().KeyList().Contains(neu, StringComparer.OrdinalIgnoreCase) Then

                    ' The clone is made before the rollback below, so it is built from the edited
                    ' state while the original loses those edits.
                    outtemplate = template.Clone(Me.myFactory, neu)

                    'Änderungen am Original verwerfen
                    If template.IsModified() Then
                        DirectCast(template, IChangeTracker).RollbackChanges()
                    End If

                    ' Restores the original's position fields from the snapshot in posFieldSnapshot.
                    ' This undoes grid edits correctly only when the snapshot was taken from
                    ' this same template.
                    ResetTemplate(template)

                    ' The original's fields now match the snapshot again, so the grid-change flag
                    ' is cleared.
                    Me.PosFieldchanged = False
                    Exit Do
                End If

                'Name bereits vorhanden: erneut abfragen
                templatenamelabel = MsgText("templatenamelabel", "templatenamelabel", New Object() {})
                neu = InputBox(templatenamelabel, _
                               templateLabelText, _
                               temp + MsgText("newtext", "newtext", New Object() {}), _
                               -1, -1)
            Loop

            If Not outtemplate Is Nothing Then

                ' The clone is added under its own name and made current before it is saved, so
                ' later lookups by name find it.
                mSettings.Templates.Add(outtemplate.TemplateName, outtemplate)
                mSettings.Templates.CurrentTemplateName = outtemplate.TemplateName

                ' Saved twice, first through the collection by name and then through the template
                ' itself, both under TemplatesPart.
                mSettings.Templates.Save(outtemplate.TemplateName, mSettings.Templates.TemplatesPart)

                outtemplate.Save(mSettings.Templates.TemplatesPart)

                ' The Save As button follows the clone's protection, since the clone is now the
                ' current template.
                Me.btnSaveTemplateAs.Enabled = Not outtemplate.IsProtected

                Return outtemplate

            End If

            ' Reached only when the name was accepted but Clone returned Nothing; the warning text
            ' is logged and Nothing is returned.
            log.Warn(MsgText("varText8", "varText8", New Object() {}))
            Return Nothing

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' prüft, ob ein Template mit dem Namen bereits existiert.
    ''' </summary>
    ''' <param name="template"></param>
    ''' <param name="text"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TemplateExistieren(ByVal template As ITemplate, ByVal text As String) As Boolean

        ' Case-insensitive check of text against the key list by lower-casing both with the
        ' current culture. The loop in CloneTemplate uses OrdinalIgnoreCase instead, which can
        ' decide differently for culture-specific casing such as the Turkish dotted I.
        Try

            For Each key As String In template.Templates().KeyList()

                If String.Equals(text.ToLower(), key.ToLower()) Then
                    Return True
                End If

            Next

            Return False

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Fills the given instance in place rather than creating one: it clears it, adds a clone of
    ''' each unit replacement from settings, assigns the settings' Replacements value to it and
    ''' returns the same instance. Nothing in gives Nothing out.
    ''' </summary>
    Private Function CloneReplacements(ByVal replacement As IUnitReplacements) As IUnitReplacements

        Try

            If replacement Is Nothing Then Return Nothing

            replacement.Clear()

            'build objekt-copy
            For Each label As IUnitReplacement In mSettings.UnitReplacements
                replacement.Add(label.Clone())
            Next

            replacement.Replacements = mSettings.UnitReplacements.Replacements
            Return replacement

        Catch

            Throw

        End Try

    End Function

#Region "IActionHander"

    Public Sub Initialize() Implements IActionHandler.Initialize

        Try

        Catch

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Public entry point for the host; all work happens in InternalDoAction, and exceptions are
    ''' rethrown unchanged.
    ''' </summary>
    Public Function DoAction(ByVal action As IActionHandler.ActionFlags, ByVal ParamArray params() As Object) As Object Implements IActionHandler.DoAction

        Try

            Return InternalDoAction(action, params)

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Acts only while MyBindings has a data source; the settings' current template is used only if
    ''' the bound object casts to Nothing. Save and Undo are handled, any other flag is logged as
    ''' unavailable, and Nothing is returned in every case.
    ''' </summary>
    Private Function InternalDoAction(ByVal action As IActionHandler.ActionFlags, ByVal params() As Object) As Object

        Try

            ' Stop watch 
            Dim sw As New System.Diagnostics.Stopwatch
            sw.Start()

            If Not Me.MyBindings.DataSource Is Nothing Then

                Dim template As ITemplate = DirectCast(Me.MyBindings.DataSource, ITemplate)

                If template Is Nothing Then template = mSettings.Templates.CurrentTemplate()
                If template Is Nothing Then Return Nothing

                Select Case action

                    Case IActionHandler.ActionFlags.Save

                        Dim clonedTemplate As ITemplate
                        Dim selectTemplate As ITemplate = template

                        'Aktuelles Template speichern
                        If Me.PosFieldchanged OrElse selectTemplate.IsModified() Then

                            ' Any change to the template clears FilesCompared, so the settings no
                            ' longer count the files as compared.
                            mSettings.FilesCompared = False

                            'Schreibschutz?
                            If selectTemplate.IsProtected Then

                                ' A protected template is never written in place; CloneTemplate
                                ' asks for a new name and saves the edits under it.
                                clonedTemplate = CloneTemplate(template, mSettings.Templates.TemplatesPart)

                                If Not clonedTemplate Is Nothing Then

                                    'Kopie mit neuem Namen in die Liste aufnehmen
                                    Me.templateList.Items.Add(clonedTemplate.TemplateName)
                                    ' The ribbon is synchronised with the clone, which is now
                                    ' current, and its compare button is enabled.
                                    ComposerGrid(rgTextCompare, clonedTemplate)

                                    If Not rgTextCompare Is Nothing Then
                                        rgTextCompare.EnableButtons(rgTextCompare.rBtnCompare, True)
                                    End If

                                Else

                                    ' Naming was cancelled. CloneTemplate has already rolled
                                    ' the protected original back; SaveCloneTemplate writes
                                    ' nothing for a protected template.
                                    SaveCloneTemplate(template)
                                    ComposerGrid(rgTextCompare, template)

                                End If

                            Else

                                ' An unprotected template is written in place and the ribbon is
                                ' synchronised with it.
                                SaveCloneTemplate(template)
                                ComposerGrid(rgTextCompare, template)

                                ' The saved fields become the new snapshot for Undo and
                                ' discarded changes.
                                Me.posFieldSnapshot = ClonePosTemplates(Me.posFieldSnapshot, template)
                                Me.PosFieldchanged = False

                            End If

                        Else

                            'Aktuelles Template auswählen
                            ComposerGrid(rgTextCompare, template)

                        End If

                        'Einheitenersetzungen aktualisieren
                        If Not mSettings.UnitReplacements Is Nothing Then
                            ' The unit replacement lookup is refilled from its Replacements value
                            ' on every Save, whether or not the template changed.
                            mSettings.UnitReplacements.FillDictionary(mSettings.UnitReplacements.Replacements)
                        End If

                        ' The settings are saved in every Save branch, including when nothing was
                        ' modified.
                        mSettings.Save()

                        ' AcceptChanges marks the bound template's current state as the accepted
                        ' baseline before tracking starts again from it.
                        DirectCast(selectTemplate, IChangeTracker).AcceptChanges()
                        ' SaveCloneTemplate ended the tracking edit; the template stays bound, so
                        ' tracking starts again.
                        DirectCast(selectTemplate, IChangeTracker).BeginEdit()


                        ' IsModified reports False while this flag is True; it is cleared before
                        ' returning.
                        mInDoAction = False
                        sw.Stop()

                        log.Debug("Save(): " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

                        Return Nothing

                    ' Undo rolls back tracked property edits and restarts tracking, then restores
                    ' the position fields from the snapshot if the grid changed them. Unlike Save,
                    ' it leaves through the final Return Nothing.
                    Case IActionHandler.ActionFlags.Undo

                        ' Rollback is skipped when tracking reports no edits, so an undo with
                        ' nothing to undo leaves tracking running as it was.
                        If template.IsModified() Then
                            DirectCast(template, IChangeTracker).RollbackChanges()
                            DirectCast(template, IChangeTracker).BeginEdit()
                        End If

                        If Me.PosFieldchanged Then
                            ' The grid keeps its old list after this reset until one of the
                            ' rebinding methods runs.
                            ResetTemplate(template)
                            Me.PosFieldchanged = False
                        End If

                        ' Tracking restarts from the restored state, so later edits are
                        ' reported by IsModified again.
                        mInDoAction = False

                        sw.Stop()

                        log.Debug("Undo(): " + sw.ElapsedMilliseconds.ToString("0.00") + " millisec")

                    Case Else
                        ' Flags other than Save and Undo only produce a warning with this message
                        ' key.
                        log.Warn("varMsgTextNotAvailable")

                End Select

            End If

            Return Nothing

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Reports both Save and Undo as available at all times, combined with Or as flag values,
    ''' whatever the current state.
    ''' </summary>
    Public Function GetButtonState() As IActionHandler.ActionFlags Implements IActionHandler.GetButtonState

        Return IActionHandler.ActionFlags.Save Or IActionHandler.ActionFlags.Undo

    End Function

    Public Event OnCommand As IActionHandler.OnCommandEventHandler Implements IActionHandler.OnCommand

    ''' <summary>
    ''' Forwards the command and its arguments to OnCommand subscribers and always returns Nothing.
    ''' </summary>
    Public Function DoCommand(ByVal command As String, ByVal ParamArray params() As Object) As Object Implements IActionHandler.DoCommand

        RaiseEvent OnCommand(command, params)

        Return Nothing

    End Function

    ''' <summary>
    ''' Echo dirty state.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsModified() As Boolean Implements IActionHandler.IsModified

        ' And does not short-circuit, so the template's IsModified is called even while
        ' mInDoAction is set. The result is True only when the bound template has tracked changes
        ' and no action is running; grid edits recorded only in PosFieldchanged do not count here.
        Try
            If MyBindings.DataSource IsNot Nothing Then
                Return DirectCast(MyBindings.DataSource, ITemplate).IsModified() And Not mInDoAction
            End If

            Return False

        Catch

            Throw

        End Try

    End Function

    Public Sub Selected() Implements IActionHandler.Selected

    End Sub

    Public Sub UnSelected() Implements IActionHandler.UnSelected

    End Sub

#End Region

    Private Sub ctrlTemplates_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try

        Catch

            Throw

        End Try
    End Sub

End Class
