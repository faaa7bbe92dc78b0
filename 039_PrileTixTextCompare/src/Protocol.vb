' Builds a three-part comparison report for two position lists (ILV objects): a header describing
' the template settings and the two files, a body with one row per compared position, and a footer
' holding the overall conformity. WriteResults is the entry point. It clears all regions,
' refreshes the label fields through SetLabels, writes the header, the body rows and the footer,
' and then configures the body columns. AddMsg stores each body row as six items in a fixed order,
' and Item reads them back by the same indexes, so the two must change together. Texts pass
' through MsgText, which asks the plugin for a translation and falls back to the German text.
Imports PrileTix.Contracts
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts
Imports IProtocol = UIControls.Contracts.IProtocol
Imports log4net
Imports IMessage = UIControls.Contracts.IMessage
Imports ISettings = PrileTix.Compare.Contracts.ISettings

<Serializable()> _
Public Class Protocol
  Inherits ProtocolBase
  Implements Contracts.IProtocol

  ''' <summary>
  ''' The plugin supplies translations, the overall conformity, progress reporting and lookups of
  ''' compared positions. Code here casts it to IPlugin, INotifier and TextCompare, so the object
  ''' passed in must support all of these.
  ''' </summary>
  Private _Plugin As ITextCompare = Nothing
  Private _Settings As ISettings = Nothing

  ''' <summary>
  ''' Translated label texts that SetLabels fills from the current template and WriteMessages passes
  ''' into AddHeader. They stay empty until SetLabels has run with a non-null template.
  ''' </summary>
  Private _CompareMethod As String = String.Empty
  Private _FieldWeight As String = String.Empty
  Private _CompareCriteria As String = String.Empty

  ''' <summary>
  ''' Descriptions of the template's normalization switches. SetLabels sets each one to one of two
  ''' texts, depending on a Boolean on the current template.
  ''' </summary>
  Private _OZFormat As String = String.Empty
  Private _Units As String = String.Empty
  Private _Umlauts As String = String.Empty
  Private _DoubleSpaces As String = String.Empty
  Private _CaseSensitive As String = String.Empty
  Private _SpaceLines As String = String.Empty

  Private _Core As ICore = Nothing
  Private _AssemblyName As String = String.Empty

  ''' <summary>
  ''' Used only to log conformity values that fall outside the handled cases while body rows are
  ''' written.
  ''' </summary>
  Private _Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Protocol))

  ''' <summary>
  ''' Excluded from serialization, so a deserialized instance starts with IsClosed False.
  ''' </summary>
  <NonSerialized()> _
  Private _isClosed As Boolean = False

  ''' <summary>
  ''' Gives the base class the name and three callbacks for message text and column names. The
  ''' plugin's Core is read through INotifier here. Labels are computed once now and again on every
  ''' WriteResults.
  ''' </summary>
  Public Sub New(ByVal plugin As ITextCompare, ByVal settings As ISettings, ByVal name As String)
    MyBase.New(name, _
               AddressOf MsgText, _
               AddressOf NameCol1, _
               AddressOf NameCol2
               )

    _Plugin = plugin
    _Core = DirectCast(plugin, INotifier).Core
    _Settings = settings
    _AssemblyName = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

    SetLabels(_Settings.Templates.CurrentTemplate)
  End Sub

  ''' <summary>
  ''' Returns a two-language text. It asks the plugin using an empty id and falls back to the German
  ''' text when there is no plugin or the plugin call throws, so callers always receive a string.
  ''' </summary>
  Private Function MsgText(ByVal enText As String, ByVal deText As String, ByVal ParamArray parms() As Object) As String
    Try

      If _Plugin IsNot Nothing Then
        Return DirectCast(_Plugin, IPlugin).MsgText("", enText, deText, parms)
      Else
        Return deText
      End If

    Catch
      Return deText
    End Try
  End Function

  ''' <summary>
  ''' The template argument only serves as a null guard. All values are read from
  ''' _Settings.Templates.CurrentTemplate, so the labels always describe the current template. Enum
  ''' settings are turned into their names with ToString, and that name is used as both the English
  ''' and the German text.
  ''' </summary>
  Private Sub SetLabels(ByVal template As Compare.Contracts.ITemplate)
    Try
      If template Is Nothing Then Exit Sub

      _CompareMethod = MsgText(_Settings.Templates.CurrentTemplate.CompareMethod.ToString, _Settings.Templates.CurrentTemplate.CompareMethod.ToString)
      _CompareCriteria = MsgText(_Settings.Templates.CurrentTemplate.Sync.ToString, _Settings.Templates.CurrentTemplate.Sync.ToString)
      _FieldWeight = MsgText(_Settings.Templates.CurrentTemplate.WeightMethod.ToString, _Settings.Templates.CurrentTemplate.WeightMethod.ToString)

      If _Settings.Templates.CurrentTemplate.CheckOZFormat Then
        _OZFormat = MsgText("Standard: Format 01.01.01.0001", "Standard: 01.01.01.0001")
      Else
        _OZFormat = MsgText("Relaxed: no specific format", "Relaxed: keine spez. Formatierung")
      End If

      If _Settings.Templates.CurrentTemplate.ReplaceUnits Then
        _Units = MsgText("Standardize", "vereinheitlichen")
      Else
        _Units = MsgText("ignore", "nicht berücksichtigen")
      End If

      If _Settings.Templates.CurrentTemplate.ReplaceUmlauts Then
        _Umlauts = MsgText("Standardize", "vereinheitlichen")
      Else
        _Umlauts = MsgText("ignore", "nicht berücksichtigen")
      End If

      If _Settings.Templates.CurrentTemplate.DSpace Then
        _DoubleSpaces = MsgText("Standardize", "vereinheitlichen")
      Else
        _DoubleSpaces = MsgText("do not standardize", "nicht vereinheitlichen")
      End If

      If Not _Settings.Templates.CurrentTemplate.CaseSensitive Then
        _CaseSensitive = MsgText("check case sensitivity", "Schreibweise beachten")
      Else
        _CaseSensitive = MsgText("ignore case sensitivity", "Schreibweise nicht beachten")
      End If

      If _Settings.Templates.CurrentTemplate.SpaceLines Then
        _SpaceLines = MsgText("Standard: Format 01.01.01.0001", "Standard: 01.01.01.0001")
      Else
        _SpaceLines = MsgText("do not standardize", "nicht vereinheitlichen")
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Column-name callback for the base class. It yields an empty name for the first column whatever
  ''' the protocol contains.
  ''' </summary>
  Private Shared Function NameCol1(ByVal protocol As IProtocol) As String
    Try
      Return String.Empty
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' The second column name is the text of the first item of the first footer message, which is the
  ''' conformity value written by AddFooter. With an empty footer the name is empty.
  ''' </summary>
  Private Shared Function NameCol2(ByVal protocol As IProtocol) As String
    Try
      If protocol.Count(IProtocol.MsgRegion.Bottom) > 0 Then
        Dim value = protocol.Item(IProtocol.MsgRegion.Bottom, 0).Items(0).Msg
        Return value
      Else
        Return String.Empty
      End If
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Shared overload that ignores the numeric id and returns the text unchanged. Calls with two
  ''' strings bind to the instance overload above, because that needs no conversion to Integer.
  ''' </summary>
  Private Shared Function MsgText(ByVal id As Integer, ByVal text As String) As String
    Try
      Return text
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' A plain flag kept for callers. Nothing in this class reads it.
  ''' </summary>
  Public Property IsClosed As Boolean Implements Contracts.IProtocol.IsClosed
    Get
      Return _isClosed
    End Get
    Set(ByVal value As Boolean)
      _isClosed = value
    End Set
  End Property

  ''' <summary>
  ''' Body row layout: item 0 is conformity, 1 the position text, 2 the left OZ, 3 the right OZ, 4
  ''' the left id and 5 the right id. Numbers are written with a bare "{0}" so that Item can parse
  ''' them back with Double.Parse and Integer.Parse. Changing the order or the formats breaks Item.
  ''' </summary>
  Private Function AddMsg(ByVal text0 As String, ByVal text1 As String, ByVal text2 As String, ByVal text3 As Integer, ByVal text4 As Integer, ByVal conf As Double, ByVal lvl As IMessage.MessageLevel, ByVal newkey As String) As IMessage
    Try
      Return MyBase.Add(IProtocol.MsgRegion.Body, _
                        newkey, _
                        lvl, _
                        True, _
                        String.Empty, _
                        New ProtocolItem(Nothing, "{0}", conf), _
                        New ProtocolItem(Nothing, text0), _
                        New ProtocolItem(Nothing, text1), _
                        New ProtocolItem(Nothing, text2), _
                        New ProtocolItem(Nothing, "{0}", text3), _
                        New ProtocolItem(Nothing, "{0}", text4) _
                       )
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Replaces any earlier header. The Top region is cleared first, then thirteen lines are added in
  ''' a fixed order, each a translated label followed by its value.
  ''' </summary>
  Private Sub AddHeader(ByVal conf As Double, _
                        ByVal dt As Date, _
                        ByVal vName As String, _
                        ByVal numName As String, _
                        ByVal cmp As String, _
                        ByVal meth As String, _
                        ByVal og As String, _
                        ByVal ue As String, _
                        ByVal umlaut As String, _
                        ByVal dsp As String, _
                        ByVal sens As String, _
                        ByVal slin As String, _
                        ByVal weight As String _
                       ) Implements Contracts.IProtocol.AddHeader
    Try

      ClearHeader()
      ' The format "00.00" pads to two integer and two decimal digits, so 87.5 shows as "87.50%"
      ' and 5 as "05.00%". The date uses the short date pattern.
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Conformity", "Übereinstimmung") + ": {0:00.00}%", conf))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Date", "Datum") + ": {0:d}", dt))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("List", "LV") + " 1: {0}", vName))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("List", "LV") + " 2: {0}", numName))

      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Match positions from left to right by", "Übereinstimmende Positionen von links nach rechts nach") + ": {0}", cmp))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Matching technique", "Übereinstimmungstechnik") + ": {0}", meth))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Provision of item numbers", "Bereitstellung OZ") + ": {0}", og))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Conversion of units of measure", "Umrechnung Maßeinheiten") + ": {0}", ue))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Conversion of umlauts", "Umrechnung Umlaute") + ": {0}", umlaut))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Conversion of double space", "Umrechnung Doppelte Leerzeichen") + ": {0}", dsp))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Conversion of case", "Umrechnung Schreibweise") + ": {0}", sens))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Conversion of lines", "Umrechnung Zeilen") + ": {0}", slin))
      MyBase.Add(IProtocol.MsgRegion.Top, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, MsgText("Weighting of fields", "Gewichtung der Datenfelder:") + " {0}", weight))

    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Public way to read one body row back as a ResultMessage. The protocol argument is the one
  ''' searched, which need not be this instance.
  ''' </summary>
  Public Function GetMessage(ByVal protocol As IProtocol, ByVal id As Integer) As ResultMessage
    Try
      Return Item(protocol, id)
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Shadows the base Item and returns Nothing when no body message matches the id. Example: items
  ''' "85", "A / B", "01.02", "01.03", "7", "12" become Conformity 85, PosArt "A / B", OZLeft
  ''' "01.02", OZRight "01.03", PosLeftId 7 and PosRightId 12.
  ''' </summary>
  Private Shadows Function Item(ByVal protocol As IProtocol, ByVal id As Integer) As ResultMessage
    Try
      Dim value = protocol.ItemById(IProtocol.MsgRegion.Body, id)
      If value Is Nothing Then Return Nothing

      Dim msg = value.Items
      Dim m As New ResultMessage()
      m.ID = id
      m.Level = value.Level
      ' Removes a translated "Conformity:" prefix if present. AddMsg writes the number alone, so
      ' the text usually reaches Double.Parse unchanged. Text that is not numeric makes the parse
      ' throw, and the exception propagates.
      m.Conformity = Double.Parse(value.Items(0).Msg.Replace(MsgText("Conformity", "Übereinstimmung") + ":"c, String.Empty))
      m.PosArt = value.Items(1).Msg
      m.OZLeft = value.Items(2).Msg
      m.OZRight = value.Items(3).Msg
      ' The ids were written as plain integers by AddMsg. Any other content makes Integer.Parse
      ' throw.
      m.PosLeftId = Integer.Parse(value.Items(4).Msg)
      m.PosRightId = Integer.Parse(value.Items(5).Msg)

      Dim result = m
      Return result
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Replaces any earlier footer with a single message holding the conformity value. NameCol2 reads
  ''' this value back as the second column name.
  ''' </summary>
  Private Sub AddFooter(ByVal dat As Date, _
                        ByVal name1 As String, _
                        ByVal name2 As String, _
                        ByVal conf As Double) Implements Contracts.IProtocol.AddFooter
    Try
      ClearFooter()
      MyBase.Add(IProtocol.MsgRegion.Bottom, String.Empty, IMessage.MessageLevel.Info, True, String.Empty, New ProtocolItem(Nothing, "{0}", conf))
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Each Clear method empties one region. AddHeader and AddFooter call theirs first, so repeated
  ''' writes replace the region instead of appending to it.
  ''' </summary>
  Private Sub ClearHeader() Implements Contracts.IProtocol.ClearHeader
    Try
      MyBase.Clear(IProtocol.MsgRegion.Top)
    Catch
      Throw
    End Try
  End Sub

  Private Sub ClearMessages() Implements Contracts.IProtocol.ClearMessages
    Try
      MyBase.Clear(IProtocol.MsgRegion.Body)
    Catch
      Throw
    End Try
  End Sub

  Private Sub ClearFooter() Implements Contracts.IProtocol.ClearFooter
    Try
      MyBase.Clear(IProtocol.MsgRegion.Bottom)
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Sets captions, keys, alignment and visibility of the body columns, but only when the body
  ''' holds at least one message. Otherwise it only hides the Code column. WriteMessages therefore
  ''' calls it after the rows are written.
  ''' </summary>
  Private Sub InitProtocol()
    Try
      If Count(IProtocol.MsgRegion.Body) > 0 Then
        ColProperties(IProtocol.MsgRegion.Body, "Code").Visible = False
        ColProperties(IProtocol.MsgRegion.Body, "Lvl").Caption = MsgText("Level", "Bedeutung")
        ColProperties(IProtocol.MsgRegion.Body, "Lvl").TextAlign = IProtocol.TextAlign.MiddleCenter
        ColProperties(IProtocol.MsgRegion.Body, "Lvl").Key = "Lvl"
        ColProperties(IProtocol.MsgRegion.Body, "Lvl").TextAlign = IProtocol.TextAlign.MiddleCenter
        ColProperties(IProtocol.MsgRegion.Body, "Lvl").Width = 20

        ColProperties(IProtocol.MsgRegion.Body, "Pos").Caption = MsgText("Pos Comp", "Pos Vgl")
        ColProperties(IProtocol.MsgRegion.Body, "Pos").Key = "PosComp"
        ' Saved visibility is looked up under the protocol name plus a suffix, and the columns
        ' default to hidden. For a protocol named "TextCmp" the key is "TextCmp_PosComp".
        ColProperties(IProtocol.MsgRegion.Body, "Pos").Visible = _Settings.GetColVisible(Me.Name + "_PosComp", False)

        ColProperties(IProtocol.MsgRegion.Body, "Desc").Caption = MsgText("Short Text Comp", "Kurztext Vgl")
        ColProperties(IProtocol.MsgRegion.Body, "Desc").Key = "DescCmp"
        ColProperties(IProtocol.MsgRegion.Body, "Desc").Visible = _Settings.GetColVisible(Me.Name + "_DescCmp", False)


        ColProperties(IProtocol.MsgRegion.Body, "Action").Caption = MsgText("Long Text Comp", "langtext Vgl")
        ColProperties(IProtocol.MsgRegion.Body, "Action").Key = "ActionCmp"
        ColProperties(IProtocol.MsgRegion.Body, "Action").Visible = _Settings.GetColVisible(Me.Name + "_ActionCmp", False)

        ColProperties(IProtocol.MsgRegion.Body, "IDL").Key = "IDL"
        ColProperties(IProtocol.MsgRegion.Body, "IDL").Visible = False

        ColProperties(IProtocol.MsgRegion.Body, "IDR").Visible = False
        ColProperties(IProtocol.MsgRegion.Body, "IDR").Key = "IDR"

        ColProperties(IProtocol.MsgRegion.Body, "New").Caption = MsgText("Level", "Bedeutung")
        ColProperties(IProtocol.MsgRegion.Body, "New").TextAlign = IProtocol.TextAlign.MiddleLeft
        ColProperties(IProtocol.MsgRegion.Body, "New").Width = 25

      Else
        ColProperties(IProtocol.MsgRegion.Body, "Code").Visible = False
      End If

    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Sets the code column and both id columns to bl. The three comparison columns take their saved
  ''' visibility, with bl passed as the default. When the body is empty, only the Code column
  ''' changes.
  ''' </summary>
  Private Sub SetTextCols(ByVal bl As Boolean)
    Try
      If Count(IProtocol.MsgRegion.Body) > 0 Then
        ColProperties(IProtocol.MsgRegion.Body, "Code").Visible = bl
        ColProperties(IProtocol.MsgRegion.Body, "IDL").Visible = bl
        ColProperties(IProtocol.MsgRegion.Body, "IDR").Visible = bl

        ColProperties(IProtocol.MsgRegion.Body, "Pos").Visible = _Settings.GetColVisible(Me.Name + "_PosComp", bl)
        ColProperties(IProtocol.MsgRegion.Body, "Desc").Visible = _Settings.GetColVisible(Me.Name + "_DescCmp", bl)
        ColProperties(IProtocol.MsgRegion.Body, "Action").Visible = _Settings.GetColVisible(Me.Name + "_ActionCmp", bl)
      Else
        ColProperties(IProtocol.MsgRegion.Body, "Code").Visible = bl
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Writes the body rows in one of two modes, chosen by the template's Sync setting. It returns
  ''' without rows if either list is Nothing.
  ''' </summary>
  Private Sub WriteMessages(ByRef comparedList As IList(Of IComparedPos), _
                            ByRef LVLeft As ILV, _
                            ByRef LVRight As ILV, _
                            ByVal settings As ISettings)

    Dim cancel As Boolean = False
    Dim level As IMessage.MessageLevel = IMessage.MessageLevel.None
    Dim id As Integer = 0
    Dim newId As Integer = 0
    Dim conf As Double = 0
    Dim newtxt As String = String.Empty
    Dim leftOZ As String = String.Empty
    Dim newOZ As String = String.Empty

    Try
      If LVLeft Is Nothing OrElse LVRight Is Nothing Then Return

      ' Line mode uses only the first entry of comparedList and adds exactly one row. If the list
      ' is empty or its first entry is Nothing, a row is still added with empty texts, ids 0,
      ' conformity 0 and level None. The id variable is never assigned in this branch, so the left
      ' id item is 0.
      If settings.Templates.CurrentTemplate.Sync = ISettings.enSynchronize.Line Then

        If comparedList IsNot Nothing AndAlso comparedList.Count > 0 Then
          Dim _leftPos As IComparedPos = comparedList(0)

          If _leftPos IsNot Nothing Then
            Dim posL As IListNode
            Dim posR As IListNode

            ' The left position is searched in the full PosList by IdLeft. If there is no match,
            ' leftOZ stays empty.
            posL = LVLeft.PosList.Where(Function(i) i.Id = _leftPos.IdLeft).Select(Function(i) i).FirstOrDefault
            If posL IsNot Nothing Then
              leftOZ = DirectCast(posL, ILVPos).OZ
            End If

            posR = Nothing
            conf = _leftPos.Conformity

            ' Below 100 gives Warning and exactly 100 gives None. Above 100 only logs, and the
            ' level keeps its prior value. Negative values already match the first case, so Case
            ' Else is reached only by values for which every comparison is false, such as NaN.
            Select Case _leftPos.Conformity
              Case Is < 100
                level = IMessage.MessageLevel.Warning
              Case 100
                level = IMessage.MessageLevel.None
              Case Is > 100
                _Log.Debug(String.Format("Error comparing Pos Id ({0}). Conformity > 100", _leftPos.IdLeft.ToString) + "%")
              Case Else
                _Log.Warn(String.Format("Error comparing Pos Id ({0}). Conformity < 0", _leftPos.IdLeft.ToString) + "%")
            End Select

            ' When the right partner exists, the row text joins both Art values with " / " and
            ' takes the partner's id and OZ. Otherwise the row carries only the left text and
            ' right id 0.
            posR = LVRight.PosList.Where(Function(i) i.Id = _leftPos.IdRight).Select(Function(i) i).FirstOrDefault

            If posR IsNot Nothing Then
              newId = posR.Id
              newtxt = DirectCast(posL, ILVPos).Art + " / " + DirectCast(posR, ILVPos).Art
              newOZ = DirectCast(posR, ILVPos).OZ

            Else
              newId = 0
              newtxt = DirectCast(posL, ILVPos).Art
              newOZ = String.Empty
            End If
          End If
        End If

        AddMsg(newtxt, leftOZ, newOZ, id, newId, conf, level, Name)
        Exit Sub
      End If

      ' In full mode each side uses its NotTrialList when that list is non-empty, and falls back
      ' to PosList otherwise.
      Dim comparedListLeft As IList(Of IListNode) = New List(Of IListNode)
      Dim comparedListRight As IList(Of IListNode) = New List(Of IListNode)

      If LVLeft.NotTrialList IsNot Nothing AndAlso LVLeft.NotTrialList.Count > 0 Then
        comparedListLeft = LVLeft.NotTrialList
      Else
        comparedListLeft = LVLeft.PosList
      End If

      If comparedListLeft IsNot Nothing AndAlso comparedListLeft.Count > 0 Then
        ' Progress is started with one step per left position, and only when there is at least
        ' one. SuccProgress advances it inside the loop.
        DirectCast(_Plugin, INotifier).StartProgress(_Plugin, comparedListLeft.Count, 1, INotifier.CancelBy.Command, "Prepare Protocol", True, True, String.Empty)
      End If

      Dim posComp As IListNode
      Dim posNL As IListNode

      ' Adds one row per left position. Example: left Id 7 with OZ "01.02", whose compared entry
      ' has conformity 85 and IdRight 12, pointing to right OZ "01.03". The result is a Warning
      ' row with "ArtL / ArtR", OZs "01.02"/"01.03" and ids 7/12.
      For Each posNL In comparedListLeft
        Dim _comparedPos As IComparedPos

        id = posNL.Id

        leftOZ = DirectCast(posNL, ILVPos).OZ
        posComp = Nothing
        _comparedPos = DirectCast(_Plugin, TextCompare).GetComparedPos(comparedList, posNL.Id, ISettings.enDirection.Left)

        If _comparedPos IsNot Nothing Then
          conf = _comparedPos.Conformity

          Select Case _comparedPos.Conformity
            Case Is < 100
              level = IMessage.MessageLevel.Warning
            Case 100
              level = IMessage.MessageLevel.None
            Case Is > 100
              _Log.Debug(String.Format("Error comparing Pos Id ({0}). Conformity > 100", _comparedPos.IdLeft.ToString) + "%")
            Case Else
              _Log.Warn(String.Format("Error comparing Pos Id ({0}). Conformity < 0", _comparedPos.IdLeft.ToString) + "%")
          End Select

          ' The right list is chosen only when a compared entry exists. If no left position has
          ' one, comparedListRight stays the empty list created above, and that empty list is what
          ' GetPosWithoutPartner receives.
          If LVRight.NotTrialList IsNot Nothing AndAlso LVRight.NotTrialList.Count > 0 Then
            comparedListRight = LVRight.NotTrialList
          Else
            comparedListRight = LVRight.PosList
          End If

          posComp = comparedListRight.Where(Function(i) i.Id = _comparedPos.IdRight).Select(Function(i) i).FirstOrDefault

          If posComp IsNot Nothing Then
            newId = posComp.Id
            newtxt = DirectCast(posNL, ILVPos).Art + " / " + DirectCast(posComp, ILVPos).Art
            newOZ = DirectCast(posComp, ILVPos).OZ
          Else
            newId = 0
            newtxt = DirectCast(posNL, ILVPos).Art
            newOZ = String.Empty
          End If

        Else
          ' A left position without a compared entry gets level Cancel, conformity 0 and an empty
          ' right side.
          newId = 0
          conf = 0
          level = IMessage.MessageLevel.Cancel
          newtxt = DirectCast(posNL, ILVPos).Art
          newOZ = String.Empty
        End If

        ' Progress advances before the row is added. On cancel the method returns at once, so this
        ' position's row and all unpaired right rows are not written. The calling WriteMessages
        ' still writes the footer.
        DirectCast(_Plugin, INotifier).SuccProgress(_Plugin, cancel)
        If cancel Then Return

        AddMsg(newtxt, leftOZ, newOZ, id, newId, conf, level, Name)
      Next

      ' Right positions without a partner are added afterwards with an empty left OZ, left id 0,
      ' conformity 0 and level Cancel.
      Dim newSections = DirectCast(_Plugin, TextCompare).GetPosWithoutPartner(comparedListRight, comparedList, ISettings.enTrigger.Prepare)

      If newSections IsNot Nothing AndAlso newSections.Count > 0 Then
        Dim Sect As IListNode
        For Each Sect In newSections
          newId = Sect.Id
          newtxt = DirectCast(Sect, ILVPos).Art
          newOZ = DirectCast(Sect, ILVPos).OZ

          AddMsg(newtxt, String.Empty, newOZ, 0, newId, 0, IMessage.MessageLevel.Cancel, Name)
        Next
      End If

    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' The Boolean fourth argument makes this call bind to the overload taking overWrite, not to the
  ''' one taking settings.
  ''' </summary>
  Public Sub WriteResults(ByRef comparedList As IList(Of IComparedPos), ByRef LVLeft As ILV, ByRef LVRight As ILV, Optional ByVal overWrite As Boolean = True) Implements Contracts.IProtocol.WriteResults
    Try
      WriteMessages(comparedList, LVLeft, LVRight, overWrite)
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Runs the full report in order: clear, refresh labels, header, body, footer, then column setup.
  ''' Refreshing the labels here makes the header reflect template changes made since construction.
  ''' </summary>
  Private Sub WriteMessages(ByRef comparedList As IList(Of IComparedPos), _
                            ByRef LVLeft As ILV, _
                            ByRef LVRight As ILV, _
                            ByVal overWrite As Boolean)
    Try
      ClearHeader()
      ClearMessages()
      ClearFooter()

      SetLabels(_Settings.Templates.CurrentTemplate)

      ' Protocol
      AddHeader(_Plugin.Conformity, Now, LVLeft.FileName, LVRight.FileName, _CompareCriteria, _CompareMethod, _OZFormat, _Units, _Umlauts, _DoubleSpaces, _CaseSensitive, _SpaceLines, _FieldWeight)

      WriteMessages(comparedList, LVLeft, LVRight, _Settings)

      ' The footer shows the same plugin conformity as the header line.
      AddFooter(Now, LVLeft.FileName, LVRight.FileName, _Plugin.Conformity)

      ' Runs last because the column setup only applies once the body holds rows.
      InitProtocol()

    Catch
      Throw
    End Try
  End Sub

End Class
