Option Compare Text

''' <summary>
'''   Handles the be history
''' </summary>
Public NotInheritable Class RecentFileMenu

#Region "Events"

  ''' <summary>
  ''' The value is passed ByRef, so a handler can change strGuid, which OpenRecentBeItemClick does
  ''' not read again after raising the event.
  ''' </summary>
  Public Delegate Sub FileSelectedHandler(ByRef elementGuid As String)

  Public Event FileSelected As FileSelectedHandler

#End Region

#Region "Attributes"

  Private _win As IWin32Window = Nothing
  Private _menu As C1.Win.C1Ribbon.RibbonApplicationMenu = Nothing
  Private _settings As PrileTix.Contracts.ISettings = Nothing
  Private _countHistoryEntries As Integer = 4
  Private _be As IList(Of String) = Nothing
  Private _toolTip As ToolTip = Nothing
  ''' <summary>User-settings key of the recent files, and the separator between them.</summary>
  Private Const SAVE_RECENT_BE_LIST As String = "RecentFiles"
  Private Const LIST_SEPERATOR As String = "|"

#End Region

#Region "ctor"

  Public Sub New(win As IWin32Window, menu As C1.Win.C1Ribbon.RibbonApplicationMenu, settings As PrileTix.Contracts.ISettings, countHistoryEntries As Integer)
    _win = win
    _menu = menu
    _settings = settings
    _countHistoryEntries = countHistoryEntries
    _be = New List(Of String)
  End Sub

#End Region

#Region "UpdateRecentBeList"

  ''' <summary>
  '''   Zeigt eine gekürzte Version des Be-Guids an. es werden folgend die ersten und die letzten beiden Bereichsobjekte angezeigt. Dazwischen sind Punkte
  ''' </summary>
  Private Function GetDisplayGuid(ByVal strText As String) As String
    ' Example: "A.B.C.D.E" shows as "A.B....D.E". Three or fewer parts come back unchanged, and
    ' exactly four parts keep every part.
    Dim st As String() = Split(strText, ".")

    If st.Count > 3 Then
      Dim s As String
      s = st(0) & "." & st(1) & "...." & st(st.Length - 2) & "." & st(st.Length - 1)
      Return s
    End If
    Return strText
  End Function

  ''' <summary>
  '''    Wenn der Cursor auf ein History-Eintrag im Dropdown-menü steht, wird der dazugehörige Tooltip für 1 Sekunde angezeigt
  ''' </summary>
  Private Sub ShowToolToptip(ByVal sender As Object, ByVal e As EventArgs)
    If TypeOf sender Is C1.Win.C1Ribbon.RibbonButton Then
      Dim b As C1.Win.C1Ribbon.RibbonButton = CType(sender, C1.Win.C1Ribbon.RibbonButton)
      Dim tooltiptext As String = b.ToolTip
      If _toolTip Is Nothing Then
        _toolTip = New ToolTip()
      End If
      _toolTip.Show(tooltiptext, _win, 1000)
    End If
  End Sub

  ''' <summary>
  '''    Aktualisiert die anzeige des Anwendungsmenüs mit den letzten geöffneten Be-Dateien
  ''' </summary>
  Public Sub RefreshMenu()
    Dim itm As C1.Win.C1Ribbon.RibbonButton

    Dim ri As C1.Win.C1Ribbon.RibbonItemCollection = _menu.RightPaneItems
    ri.Clear()
    For i As Integer = 0 To _be.Count - 1
      Dim ci2 As New C1.Win.C1Ribbon.RibbonListItem
      ci2.AllowSelection = True
      AddHandler ci2.Click, AddressOf OpenRecentBeItemClick
      Dim b As New C1.Win.C1Ribbon.RibbonButton()
      b.Text = GetDisplayGuid(_be(i))
      ' The full value goes into ToolTip because OpenRecentBeItemClick reads Items(0).ToolTip to
      ' find the entry, so each list item must hold this one button first.
      b.ToolTip = _be(i)
      itm = b
      itm.Font = _menu.Font
      AddHandler itm.MouseEnter, AddressOf ShowToolToptip
      ci2.Items.Add(itm)
      ri.Add(ci2)
    Next
  End Sub

  ''' <summary>
  '''   Die Methode wird aufgerufen, wenn auf ein be-Eintrags geklickt wird
  ''' </summary>
  Private Sub OpenRecentBeItemClick(ByVal sender As Object, ByVal e As EventArgs)
    If TypeOf sender Is C1.Win.C1Ribbon.RibbonListItem Then
      ' Auswahl des anderen Eintrags mit Hilfe des Tooltips
      Dim strGuid As String
      strGuid = CType(sender, C1.Win.C1Ribbon.RibbonListItem).Items(0).ToolTip

      Dim d As List(Of String) = New List(Of String)
      Dim indexParameter As Integer
      indexParameter = GetIndexFromString(strGuid)
      ' If the value is no longer in the list, d stays empty and the history is emptied before
      ' FileSelected is raised.
      If indexParameter >= 0 Then
        d.Add(_be(indexParameter))

        For i As Integer = 0 To indexParameter - 1 Step 1
          d.Add(_be(i))
        Next

        For i As Integer = indexParameter + 1 To GetSmaler(_be.Count - 1, _countHistoryEntries) Step 1
          d.Add(_be(i))
        Next

        ClearFiles()

        For Each b As String In d
          AddFile(b)
        Next
      End If

      ' _be is replaced by d here, so the menu shows the clicked entry first and the others in
      ' their previous order.
      _be = d
      RefreshMenu()

      'Die be-Datei wird geöffnet
      RaiseEvent FileSelected(strGuid)
    End If
  End Sub


  ''' <summary>
  '''   ermittelt den Index eines Wertes in der Liste
  ''' </summary>
  Private Function GetIndexFromString(ByVal value As String) As Integer
    For i As Integer = 0 To _be.Count - 1 Step 1
      ' Matching ignores case, and the first match wins.
      If _be(i).ToLower = value.ToLower Then
        Return i
      End If
    Next
    Return -1
  End Function

  Private Function GetSmaler(ByVal i1 As Integer, ByVal i2 As Integer) As Integer
    If i1 <= i2 Then
      Return i1
    Else
      Return i2
    End If
  End Function

  ''' <summary>
  '''   Fügt eine be-Datei in der Liste der History ein
  ''' </summary>
  Public Sub AddFile(ByVal be As String)
    Try
      Dim be1 As New List(Of String)
      Dim ind As Integer = GetIndexFromString(be)

      ' An existing entry moves to the front instead of being added a second time.
      If ind >= 0 Then
        be1.Add(_be(ind))

        For i As Integer = 0 To ind - 1 Step 1
          be1.Add(_be(i))
        Next

        For i As Integer = ind + 1 To GetSmaler(_be.Count - 1, _countHistoryEntries) Step 1
          be1.Add(_be(i))
        Next

        _be = be1
      Else
        be1.Add(be)

        ' Entries of the old list past index _countHistoryEntries - 2 are dropped.
        For i As Integer = 0 To GetSmaler(_be.Count - 1, _countHistoryEntries - 2) Step 1
          be1.Add(_be(i))
        Next
        _be = be1
      End If
      RefreshMenu()
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  '''   Entfernt ein be aus der liste
  ''' </summary>
  Public Sub RemoveFile(ByVal be As String)
    Try
      Dim be1 As New List(Of String)
      Dim ind As Integer = GetIndexFromString(be)

      ' An unknown value gives ind = -1, so every entry is copied.
      For i As Integer = 0 To _be.Count - 1 Step 1
        If i <> ind Then
          be1.Add(_be(i))
        End If
      Next

      _be = be1
      RefreshMenu()
    Catch
      Throw
    End Try
  End Sub


  ''' <summary>
  '''   Liest die letzten geöffnete Be-Dateien und fügt diese in der Liste ein
  ''' </summary>
  Public Sub LoadFiles()
    Try
      'Lesen der letzten Be-Dateien
      Dim beListRead As String = _settings.User.LoadOrDefault(Of String)(SAVE_RECENT_BE_LIST, String.Empty)
      If Not String.IsNullOrEmpty(beListRead) Then
        ' Repeated tokens end up as one entry because AddFile moves an existing entry to the
        ' front.
        Dim tokens As String() = Split(beListRead, LIST_SEPERATOR)

        For i As Integer = tokens.Length - 1 To 0 Step -1
          AddFile(tokens(i))
        Next
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  '''   Sichert die Be-History
  ''' </summary>
  Public Sub SaveFiles()
    Try
      Dim beListWrite As String = String.Empty

      For Each be As String In _be
        ' Entries must not contain LIST_SEPERATOR, or LoadFiles reads them back as several
        ' entries.
        beListWrite += IIf(String.IsNullOrEmpty(beListWrite), be, LIST_SEPERATOR & be)
      Next

      _settings.User.Store(beListWrite, SAVE_RECENT_BE_LIST)
    Catch
      Throw
    End Try
  End Sub

  Public Sub ClearFiles()
    ' This clears only the menu and the list in memory. The stored settings change only through
    ' SaveFiles.
    _menu.RightPaneItems.Clear()
    _be.Clear()
  End Sub
#End Region

End Class
