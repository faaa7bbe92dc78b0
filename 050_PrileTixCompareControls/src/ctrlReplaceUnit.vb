' Shows the unit replacement pairs from the settings in a two-column grid (old unit, new unit) and
' copies each user edit back into that settings collection. On load the columns are added, the
' grid layout and colors are set, the collection is prepared with FillDictionary, and one row is
' added per entry. Before an edit or a delete, the cell's unit text is saved in unit_old_value;
' the matching After handler then uses it to find the entry to replace or remove. Settings and
' Factory must be assigned before the user edits, because new entries are created through the
' factory.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Reflection
Imports System.Windows.Forms

Imports C1.Win.C1TrueDBGrid

Imports ObjectFactory.Contracts

Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts

Public Class ctrlReplaceUnit

#Region "Fields"

  Private _objFactory As IObjectFactory = Nothing
  Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ctrlReplaceUnit))
  Private _settings As PrileTix.Compare.Contracts.ISettings = Nothing
  Private _plugin As IPlugin = Nothing
  Private _gridBackColor As Color = Color.White
  Private _appName As String = String.Empty

  ''' <summary>
  ''' Filled by BeforeColEdit and BeforeDelete, then read by AfterColEdit and AfterDelete to find
  ''' the entry the user started from.
  ''' </summary>
  Private unit_old_value As String = String.Empty
  ''' <summary>
  ''' Set only when an edit in the second column adds an entry whose unit was not yet reported by
  ''' ContainsValue.
  ''' </summary>
  Private _boolDataChanged As Boolean = False

  Private _UserChangedAnything As Boolean = False

#End Region ' Fields

#Region "Constructor"

  Public Sub New()
    InitializeComponent()
    _appName = [Assembly].GetExecutingAssembly().GetName().Name
  End Sub

#End Region ' Constructor

#Region "Properties"

  ''' <summary>
  ''' Supplies the UnitReplacements collection that the grid is filled from and written back to;
  ''' most handlers do nothing while it is Nothing.
  ''' </summary>
  Public Property Settings() As PrileTix.Compare.Contracts.ISettings
    Get
      Return _settings
    End Get
    Set(value As PrileTix.Compare.Contracts.ISettings)
      _settings = value
    End Set
  End Property

  Public Property Plugin As IPlugin
    Get
      Return _plugin
    End Get
    Set(value As IPlugin)
      _plugin = value
    End Set
  End Property

  ''' <summary>
  ''' Assigning this only stores the color; the grid shows it after InitializeLayout runs or the
  ''' control's BackColor changes.
  ''' </summary>
  Public Property GridBackColor() As Color
    Get
      Return _gridBackColor
    End Get
    Set(value As Color)
      _gridBackColor = value
    End Set
  End Property

  ''' <summary>
  ''' Used to resolve new IUnitReplacement instances under the name "UnitReplacement"; edits that
  ''' add entries need it to be set.
  ''' </summary>
  Public WriteOnly Property Factory As IObjectFactory
    Set(value As IObjectFactory)
      _objFactory = value
    End Set
  End Property

#End Region ' Properties

#Region "Event Handlers"

  ''' <summary>
  ''' Headings and record selectors follow the control's BackColor, while both row styles keep the
  ''' stored grid color.
  ''' </summary>
  Private Sub LookAndFeel_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
    Try
      With Me.GetGrid
        .HeadingStyle.BackColor = Me.BackColor
        .Styles("RecordSelector").BackColor = Me.BackColor
        .Styles("EvenRow").BackColor = _gridBackColor
        .Styles("OddRow").BackColor = _gridBackColor
        .Refresh()
      End With
    Catch
      Throw
    End Try
  End Sub

  Private Sub ForeColor_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ForeColorChanged
    Try
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Columns must be added before the layout and data binding are set, and both must exist before
  ''' AddRow fills the rows.
  ''' </summary>
  Private Sub ctrlReplaceUnit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      If Me.GetGrid IsNot Nothing Then
        ' Tabellen-Spalten hinzufügen
        LoadGridColumns(Me.GetGrid)
        ' Layout initialisieren
        InitializeLayout(Me.GetGrid)
        If Me._settings IsNot Nothing Then
          If Me._settings.UnitReplacements IsNot Nothing Then
            ' FillDictionary is called with the collection's own Replacements before the rows are
            ' built, matching what AfterColUpdate does after each committed cell.
            Me._settings.UnitReplacements.FillDictionary(Me._settings.UnitReplacements.Replacements)
          End If
          ' Das Grid füllen
          FillUnitReplacementGrid(Me.GetGrid, Me._settings.UnitReplacements)
          ' Set focus to first row
          SetFocusToFirstRow(Me.GetGrid)
        End If
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Returns defaultText unchanged and ignores node and args, so the captions are always "Einheit
  ''' alt" and "Einheit neu".
  ''' </summary>
  Private Function GetItemText(ByVal node As String, ByVal defaultText As String, ByVal ParamArray args As Object()) As String
    Return defaultText
  End Function

#End Region ' Event Handlers

#Region "Methods"

  ''' <summary>
  ''' Turns on sorting, filtering, adding, deleting and editing, then paints every style with the
  ''' stored grid color; the heading color set here is replaced by BackColor once
  ''' LookAndFeel_Changed runs.
  ''' </summary>
  Private Sub InitializeLayout(ByVal grid As C1TrueDBGrid)
    Try
      If grid Is Nothing Then
        Exit Sub
      End If
      With grid
        .AlternatingRows = False
        .AllowSort = True
        .AllowFilter = True
        .AllowDelete = True
        .AllowAddNew = True
        .AllowArrows = True
        .AllowColSelect = True
        .AllowUpdate = True
        .AllowRowSelect = True
        .ExtendRightColumn = True

        ' set databinding
        .SetDataBinding()

        .BackColor = Me._gridBackColor
        .UseColumnStyles = True
        .Style.BackColor = Me._gridBackColor
        .Styles("RecordSelector").BackColor = Me._gridBackColor
        .Styles("EvenRow").BackColor = Me._gridBackColor
        .Styles("OddRow").BackColor = Me._gridBackColor
        .Styles("Heading").BackColor = Me._gridBackColor

        .Visible = True
      End With
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Without settings the grid has not been filled, so nothing is moved.
  ''' </summary>
  Private Sub SetFocusToFirstRow(ByVal grid As C1TrueDBGrid)
    Try
      If Me._settings Is Nothing Then
        Exit Sub
      End If
      With grid
        .MoveFirst()
      End With
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Column order matters: index 0 holds the old unit and index 1 its replacement, and every edit
  ''' handler relies on these indexes.
  ''' </summary>
  Private Sub LoadGridColumns(ByVal grid As C1TrueDBGrid)
    Try
      With grid
        ' Grid-Spalten hinzfügen
        .Columns.Add(New C1DataColumn(GetItemText(.Name & "_column_old", "Einheit alt", New Object(-1) {}), GetType(String)))
        .Columns.Add(New C1DataColumn(GetItemText(.Name & "_column_new", "Einheit neu", New Object(-1) {}), GetType(String)))

        ' set databinding
        .SetDataBinding()
      End With
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Returns early when the collection is Nothing, so the grid keeps only its empty columns.
  ''' </summary>
  Private Sub FillUnitReplacementGrid(ByVal grid As C1TrueDBGrid, ByRef UnitReplacements As IUnitReplacements)
    Try
      If UnitReplacements Is Nothing Then
        Exit Sub
      End If
      With grid
        For Each unit_replacement As IUnitReplacement In UnitReplacements
          log.Debug("Adding unit=" & unit_replacement.Unit & ", value=" & unit_replacement.Replacements.ToString())
          ' The row is given as one semicolon-separated string; for example, unit "kg" with
          ' replacement "Kilogramm" becomes "kg;Kilogramm", filling the first and second column.
          .AddRow(unit_replacement.Unit & ";" & unit_replacement.Replacements)
        Next
      End With
    Catch
      Throw
    End Try
  End Sub

  Private Sub UnitReplacements_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles GetGrid.AfterInsert
  End Sub

  ''' <summary>
  ''' Saves the text of the current cell before it changes, so AfterColEdit can still find the entry
  ''' after its unit has been renamed; the editor text is shown in blue.
  ''' </summary>
  Private Sub grdReplaceUnits_BeforeColEdit(sender As Object, e As BeforeColEditEventArgs) Handles GetGrid.BeforeColEdit
    Try
      If Me._settings IsNot Nothing Then
        Dim col As C1.Win.C1TrueDBGrid.C1DataColumn = GetGrid.Columns(e.ColIndex)
        Dim unit As String = GetGrid(GetGrid.Row, GetGrid.Col).ToString
        unit_old_value = unit
        If (Not String.IsNullOrEmpty(unit)) Then
          log.Debug("Originalwert: " & unit & " wird gespeichert")
        End If
        e.Column.EditorStyle.ForeColor = Color.Blue
      End If
    Catch
      Throw
    End Try
  End Sub

  Private Sub grdReplaceUnits_ColEdit(sender As Object, e As ColEventArgs) Handles GetGrid.ColEdit
    Try
      If Me._settings IsNot Nothing Then
        Select Case e.ColIndex
          Case 0
          Case 1
          Case Else
            log.Warn("Wrong column index: ")
        End Select
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Calls FillDictionary again after each committed cell, so the collection is prepared the same
  ''' way as on load.
  ''' </summary>
  Private Sub grdReplaceUnits_AfterColUpdate(sender As Object, e As ColEventArgs) Handles GetGrid.AfterColUpdate
    Try
      If Me._settings IsNot Nothing AndAlso Me._settings.UnitReplacements IsNot Nothing Then
        Me._settings.UnitReplacements.FillDictionary(Me._settings.UnitReplacements.Replacements)
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' The unit is always read from column 0 of the current row, whichever column was edited; edits
  ''' with no data change or an empty unit are ignored.
  ''' </summary>
  Private Sub grdReplaceUnits_AfterColEdit(sender As Object, e As ColEventArgs) Handles GetGrid.AfterColEdit
    Try
      If Not GetGrid.DataChanged Then
        Exit Sub
      End If

      If Me._settings IsNot Nothing Then
        Dim param As Object()
        Dim col_value As String = GetGrid.Columns(0).CellText(GetGrid.Row)
        If String.IsNullOrEmpty(col_value) Then
          Exit Sub
        End If
        ' The entry is looked up first by the unit now in the row; if none is found, it is looked
        ' up by the unit saved before the edit.
        Dim replacement As IUnitReplacement = ( _
          From unit_replacement As IUnitReplacement In Me._settings.UnitReplacements
          Where unit_replacement.Unit = col_value
          Select unit_replacement).FirstOrDefault
        If (replacement Is Nothing) AndAlso Not String.IsNullOrEmpty(Me.unit_old_value) Then
          replacement = ( _
            From unit_replacement As IUnitReplacement In Me._settings.UnitReplacements
            Where unit_replacement.Unit = Me.unit_old_value
            Select unit_replacement).FirstOrDefault
        End If

        ' Example for column 0: renaming "kg" to "KG" finds no "KG" entry, falls back to the saved
        ' "kg" entry, removes it and adds a new "KG" entry that keeps the old replacement text.
        Select Case e.ColIndex
          Case 0    ' Index = 0
            If Me._settings.UnitReplacements.Contains(replacement) Then
              ' davor existierte die Einheit. Es wurde olglich in dieser Spalte editiert
              ' Hier soll der Key bearbeitet werden. D.h. die Einheit soll geändert werden
              ' UnitReplacements aktualisieren
              If Not Me._settings.UnitReplacements.ContainsValue(col_value) Then
                If (replacement IsNot Nothing) Then
                  ' Zuerst den ersten Eintrag entfernen
                  Me._settings.UnitReplacements.Remove(replacement)
                  ' Dann neu eintragen
                  Dim replacement2 As IUnitReplacement = Me._objFactory.Resolve(Of IUnitReplacement)("UnitReplacement", New Object() {col_value, ""})
                  replacement2.Replacements = replacement.Replacements
                  Me._settings.UnitReplacements.Add(replacement2)
                End If
              Else    ' If Not Me._settings.UnitReplacements.ContainsValue(grd_value) Then
                ' The rename is refused while ContainsValue reports the typed unit; clearing
                ' DataChanged stops the rejected text from being committed.
                MessageBox.Show("Einheit ist in der Liste schon vorhanden. Bitte geben Sie einen anderen Namen ein!", "Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GetGrid.DataChanged = False
                Return
              End If
            Else    '' If Me._settings.UnitReplacements.Contains(replacement) Then
              ' davor existierte die Einheit nicht, also wird hier NEU eingegeben. Wert in dieser Spalte.
              ' Jetzt eintragen
              ' UnitReplacements aktualisieren
              If Not Me._settings.UnitReplacements.ContainsValue(col_value) Then
                ' An entry is added here only when one of the two lookups found one to copy the
                ' replacement from.
                If replacement IsNot Nothing Then
                  Dim replacement2 As IUnitReplacement = Me._objFactory.Resolve(Of IUnitReplacement)("UnitReplacement", New Object() {col_value, ""})
                  replacement2.Replacements = replacement.Replacements
                  Me._settings.UnitReplacements.Add(replacement2)
                End If
              End If
            End If    '' If Me._settings.UnitReplacements.Contains(replacement) Then
          ' Column 1 edits store the typed replacement under the row's unit, either as a new entry
          ' or by replacing the first entry with that unit; an empty replacement changes nothing.
          Case 1    ' Index = 1
            Dim col1_val As String = GetGrid.Columns(1).CellText(GetGrid.Row)
            If String.IsNullOrEmpty(col1_val) Then
              Exit Sub
            End If
            If Not String.IsNullOrEmpty(col_value) Then
              If Not Me._settings.UnitReplacements.ContainsValue(col_value) Then
                Dim replacement2 As IUnitReplacement = Me._objFactory.Resolve(Of IUnitReplacement)("UnitReplacement", New Object() {col_value, ""})
                replacement2.Replacements = col1_val
                Me._settings.UnitReplacements.Add(replacement2)
                Me._boolDataChanged = True
              Else
                ' The old entry is removed and a fresh one is added instead of changing the
                ' existing one, so the new entry goes through the factory like every other added
                ' entry.
                Dim replacement_remove As IUnitReplacement = ( _
                  From unit_replacement As IUnitReplacement In Me._settings.UnitReplacements
                  Where unit_replacement.Unit = col_value
                  Select unit_replacement).FirstOrDefault
                Me._settings.UnitReplacements.Remove(replacement_remove)
                Dim replacement2 As IUnitReplacement = Me._objFactory.Resolve(Of IUnitReplacement)("UnitReplacement", New Object() {col_value, ""})
                replacement2.Replacements = col1_val
                Me._settings.UnitReplacements.Add(replacement2)
              End If
            Else
              Exit Sub
            End If   '' If Not String.IsNullOrEmpty(col_value) Then
          Case Else
            log.Warn("Wrong column index: ")
        End Select    ' Select Case e.ColIndex
      End If   '' If Me._settings IsNot Nothing Then
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' KeyData includes modifier keys, so only a plain Enter yields "Return"; Shift+Enter and similar
  ''' keys are not handled here.
  ''' </summary>
  Private Sub grdReplaceUnits_KeyDown(sender As Object, e As KeyEventArgs) Handles GetGrid.KeyDown
    Try
      log.Debug("Key pressed: " & e.KeyData.ToString & "...")
      Dim key As String = e.KeyData.ToString
      Select Case key
        Case "Return"
          With Me.GetGrid
            Select Case .Col
              Case 0
              Case 1
                ' Daten aktualisieren
                .UpdateData()
                ' When Enter is pressed on the last row, the cursor moves one row past it to the
                ' grid's add-new row, so the user can type the next pair directly.
                If .Row = .RowCount - 1 Then
                  ' Wenn akt. Zeile die letzte Zeile ist eine neue Zeile hinzufügen
                  .MoveLast()
                  .Select()
                  .Row = .Row + 1
                End If
            End Select
          End With
      End Select
    Catch
      Throw
    End Try
  End Sub

  Private Sub grdReplaceUnits_DataSourceChanged(sender As Object, e As EventArgs) Handles GetGrid.DataSourceChanged
    Try
      If Me._settings Is Nothing Then
        Exit Sub
      End If
    Catch
      Throw
    End Try
  End Sub

  Private Sub grdReplaceUnits_BeforeDelete(sender As Object, e As CancelEventArgs) Handles GetGrid.BeforeDelete
    Try
      ' Saves the unit of the row about to be deleted, because the row is gone once AfterDelete
      ' runs.
      unit_old_value = GetGrid.Columns(0).CellText(GetGrid.Row)
    Catch
      Throw
    End Try
  End Sub

  Private Sub grdReplaceUnits_AfterDelete(sender As Object, e As EventArgs) Handles GetGrid.AfterDelete
    Try
      ' The settings entry is removed only when a unit was captured.
      If Not String.IsNullOrEmpty(unit_old_value) Then
        ' Only the first entry whose unit matches the saved text is removed; if no entry matches,
        ' the collection stays unchanged.
        Dim replacement As IUnitReplacement = ( _
          From unit_replacement As IUnitReplacement In Me._settings.UnitReplacements
          Where unit_replacement.Unit = Me.unit_old_value
          Select unit_replacement).FirstOrDefault
        If (replacement IsNot Nothing) Then
          Me._settings.UnitReplacements.Remove(replacement)
        End If
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Every cell gets the control's BackColor, so cells painted through this event match the
  ''' headings rather than the stored grid color.
  ''' </summary>
  Private Sub FetchCellStyle(sender As Object, e As FetchCellStyleEventArgs) Handles GetGrid.FetchCellStyle
    Try
      If Me.GetGrid Is Nothing OrElse Me.GetGrid.Columns.Count <= 0 Then
        Exit Sub
      End If
      e.CellStyle.BackColor = Me.BackColor
    Catch
      Throw
    End Try
  End Sub

#End Region ' Methods

End Class
