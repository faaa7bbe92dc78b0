' Windows Forms user control that gathers licence registration details (company, address, contact
' person, phone, fax, e-mail, industry) and maps them to and from a registration-data object from
' the core service. The factory constructor resolves the core, collects the input controls, loads
' three lookup tables from data files beside the executable and fills the combo boxes. The Load
' handler wires the events afterwards, and does so only when a factory was supplied. Postcode and
' city edits consult the place table chosen by the country code and offer city suggestions in a
' keyboard-driven list view, while text changes in the collected inputs re-validate the data to
' enable the confirm button. Under Option Compare Text, plain string comparisons and Select Case
' in this file ignore case.
Option Compare Text

Imports log4net
Imports ObjectFactory.Contracts
Imports PrileTix.Contracts
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

Public NotInheritable Class LicenceInstallInfo
    Implements IActionHandler

#Region "Private Fields"

    ''' <summary>
    ''' Logger keyed by the control's Name property as read when the field initializer runs.
    ''' </summary>
    Private ReadOnly logger As ILog = LogManager.GetLogger(Name)
    Private factory As IObjectFactory = Nothing
    Private core As ICore = Nothing
    ''' <summary>
    ''' Text boxes and combo boxes found by PrepareControls; AttachHandlers hooks each one's
    ''' TextChanged to re-validate the form.
    ''' </summary>
    Private ReadOnly inputControls As Collection(Of Control) = New Collection(Of Control)
    ''' <summary>
    ''' Multicast delegate built by AddItemSelected/RemoveItemSelected and invoked by RaiseSelected
    ''' when the confirm button is clicked.
    ''' </summary>
    Private selectionHandlers As ItemSelectedHandler

    ''' <summary>
    ''' mainTable supplies the country captions, while GetPlaceTable picks secondaryTable or
    ''' transitTable for postcode and city lookups.
    ''' </summary>
    Private mainTable As LookupTable = New LookupTable
    Private secondaryTable As LookupTable = New LookupTable
    Private transitTable As LookupTable = New LookupTable

#End Region

#Region "Public Constructor"

    ''' <summary>
    ''' Designer setup must come before InitializeServices, because Initialize reads and fills the
    ''' designer's controls; Throw rethrows with the original stack.
    ''' </summary>
    Public Sub New(ByVal Ofs As ObjectFactory.Contracts.IObjectFactory)
        MyBase.New()
        Try
            InitializeComponent()
            InitializeServices(Ofs)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless form for the designer: factory stays Nothing, so Load attaches no handlers and
    ''' throws only while a debugger is attached.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Public Methods"

    Public Delegate Sub ItemSelectedHandler(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Synchronized locks on the instance, so concurrent add and remove calls cannot lose each
    ''' other's Combine result.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub AddItemSelected(ByVal handler As ItemSelectedHandler)
        selectionHandlers = CType([Delegate].Combine(selectionHandlers, handler), ItemSelectedHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub RemoveItemSelected(ByVal handler As ItemSelectedHandler)
        ' Removing a handler that was never added leaves the list unchanged; removing the last one
        ' yields Nothing, which RaiseSelected checks for.
        selectionHandlers = CType([Delegate].Remove(selectionHandlers, handler), ItemSelectedHandler)
    End Sub

    ''' <summary>
    ''' Must run before Load, since Load attaches event handlers only when factory is set.
    ''' </summary>
    Public Sub InitializeServices(ByVal Ofs As IObjectFactory)
        factory = Ofs
        core = factory.Resolve(Of ICore)(NameOf(ICore))
        ' Initialize is a private interface implementation, so it is reachable only through the
        ' interface cast.
        CType(Me, IActionHandler).Initialize()
    End Sub

    ''' <summary>
    ''' Order matters: inputControls is filled here before Load attaches TextChanged to them, and
    ''' the tables are loaded before the combos. The final call sets the initial button state.
    ''' Errors are logged, not thrown, so the control still appears even if partly set up.
    ''' </summary>
    Private Sub Initialize() Implements IActionHandler.Initialize
        Try
            PrepareControls()
            LoadLookupTables()
            FillComboBoxes()
            Input_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            logger.Error(ex)
        End Try
    End Sub

    Private Sub Input_TextChanged(sender As Object, e As EventArgs)
        Try
            ' CollectRegistrationData writes the current field values into the core's registration
            ' object, so each change also refreshes that object.
            Button1.Enabled = CollectRegistrationData().IsValid()
        Catch ex As Exception
            logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Action flags are announced before the factory check, so even a control without services
    ''' sends them.
    ''' </summary>
    Private Sub LicenceInstallInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        NotifyActionFlags()
        If factory Is Nothing Then
            If Debugger.IsAttached Then
                Throw New Exception(NameOf(LicenceInstallInfo_Load))
            End If
            Return
        End If
        Try
            AttachHandlers()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handlers are attached at Load rather than in Initialize, so filling the combos and selecting
    ''' the default country do not fire them. A double-click on the suggestion list is routed to the
    ''' sample-data filler.
    ''' </summary>
    Private Sub AttachHandlers()

        AddHandler CountryCombo.Leave, New EventHandler(AddressOf CountryCombo_Leave)
        AddHandler CountryCombo.TextChanged, AddressOf CountryCombo_TextChanged

        AddHandler PostcodeBox.TextChanged, AddressOf PostcodeBox_TextChanged

        AddHandler CityBox.Enter, AddressOf CityBox_Enter
        AddHandler CityBox.KeyDown, New KeyEventHandler(AddressOf CityBox_KeyDown)
        AddHandler CityBox.Leave, AddressOf CityBox_Leave
        AddHandler CityBox.TextChanged, AddressOf CityBox_TextChanged

        AddHandler lv_UserSug.Click, AddressOf lv_UserSug_Click
        AddHandler lv_UserSug.DoubleClick, AddressOf FillTestData
        AddHandler Button1.Click, AddressOf RaiseSelected

        For Each ctrl As Control In inputControls
            AddHandler ctrl.TextChanged, AddressOf Input_TextChanged
        Next
    End Sub

    ''' <summary>
    ''' A failure while gathering controls is ignored, and inputControls keeps whatever was added
    ''' before it.
    ''' </summary>
    Private Sub PrepareControls()

        Try
            Dim tbc As IEnumerable(Of Control) = core.Forms.GetAllControls(Me, GetType(TextBox))
            For Each tb As Control In tbc
                inputControls.Add(tb)
            Next
            tbc = core.Forms.GetAllControls(Me, GetType(ComboBox))
            For Each cb As Control In tbc
                inputControls.Add(cb)
            Next
        Catch
        End Try

        Try
            With lv_UserSug
                .Clear()
                .Visible = False
                .Columns.Add("??", lv_UserSug.Width)
                ' The single column takes 90% of the list width; for example, a 200-pixel list
                ' gets a 180-pixel column.
                .Columns.Item(0).Width = CInt(lv_UserSug.Width * 0.9)
                .Visible = False
            End With
        Catch ex As Exception
            logger.Error(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The return values of Exists are discarded. Because ReadDataFile catches its own errors, an
    ''' unreadable file reaches its table as an empty text instead of an exception.
    ''' </summary>
    Private Sub LoadLookupTables()
        Try
            mainTable.Exists(ReadDataFile("HAUPTORTE.DAT"))
            secondaryTable.Exists(ReadDataFile("NEBENORTE.DAT"))
            transitTable.Exists(ReadDataFile("OEPNV.DAT"))

        Catch ex As Exception
            logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the named file from the Data folder through SecureFileReader. Errors are logged and
    ''' turned into an empty result rather than propagated.
    ''' </summary>
    Private Function ReadDataFile(ByVal file As String) As String

        Dim content As String
        Try
            Dim reader As IFileReader = New SecureFileReader()
            content = reader.ReadText(GetDataFile(file))
        Catch ex As Exception
            logger.Error(ex)
            Return String.Empty
        End Try

        Return content
    End Function

    ''' <summary>
    ''' Builds &lt;executable folder&gt;\Data\&lt;fnam&gt; from the executing assembly's location.
    ''' FileInfo does not require the file to exist, so a missing file surfaces only when it is
    ''' read.
    ''' </summary>
    Private Function GetDataFile(ByVal fnam As String) As FileInfo

        Dim res As FileInfo = Nothing
        Try
            Dim exedir As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            res = New FileInfo(Path.Combine(exedir, "Data", fnam))
        Catch ex As Exception
            logger.Error(ex)
            Return Nothing
        End Try

        Return res
    End Function


    Private Sub FillComboBoxes()
        Try
            Dim half As String() = {"FL", "AO", "BH", "BI", "BS", "BW", "BY", "DH", "DO", "DW", "EA", "EL", "ES",
                "FF", "FG", "FH", "FO", "FR", "FS", "GI", "GL", "GM", "GP", "GS", "GT", "GZ"}

            CountryCombo.DataSource = half
            ' Index 5 is "BW", so by default GetPlaceTable returns transitTable and postcode
            ' lookups are active at once.
            CountryCombo.SelectedIndex = 5


            Dim ar As String()
            ar = {TranslateText(SalutationCombo, "txt_male"), TranslateText(SalutationCombo, "txt_female")}
            SalutationCombo.DataSource = ar
            SalutationCombo.SelectedIndex = 0


            ar = {String.Empty,
                  TranslateText(TitleCombo, "txt_nil"),
                  TranslateText(TitleCombo, "txt_doctor"), TranslateText(TitleCombo, "txt_professor")}
            TitleCombo.DataSource = ar


            ' TranslateText passes each key as its own default text, so an untranslated entry
            ' shows the key itself; "txt_notrequired" appears twice.
            ar = {TranslateText(cbFunc, "txt_input"), TranslateText(cbFunc, "txt_select_customer"), TranslateText(cbFunc, "txt_contact_person"),
                  TranslateText(cbFunc, "txt_notrequired"),
                  TranslateText(cbFunc, "label_contact_bureau"), TranslateText(cbFunc, "label_contact_firstname"), TranslateText(cbFunc, "txt_notrequired"),
                  TranslateText(cbFunc, "txt_postcode "), TranslateText(cbFunc, "Software"),
                  TranslateText(cbFunc, "x"), TranslateText(cbFunc, "y")}

            cbFunc.DataSource = ar

        Catch ex As Exception
            logger.Error(ex)
        End Try

    End Sub

    Private Function TranslateText(ByVal ctrl As Control, ByVal s As String) As String
        ' Looks up the key in the section "Messages" plus the control's Name, falling back to the
        ' key.
        Return core.Translate.MsgText("Messages" & Name, ctrl, s, s)
    End Function

    Private Sub CountryCombo_Leave(sender As Object, e As EventArgs)
        ' The ordinal check skips the assignment when the text is already upper case; Option
        ' Compare Text does not apply to String.Equals with Ordinal.
        If Not String.Equals(CountryCombo.Text, CountryCombo.Text.ToUpper, StringComparison.Ordinal) Then
            CountryCombo.Text = CountryCombo.Text.ToUpper
        End If
    End Sub

    Private Sub CountryCombo_TextChanged(sender As Object, e As EventArgs)
        UpdateCountryCaption()
    End Sub

    ''' <summary>
    ''' Resets HintLabel to "/" and finds a caption in mainTable. When the typed text is not a list
    ''' item, a caption is taken only if the name search finds exactly one match; otherwise the
    ''' selected index is used directly as a table index. An empty caption shows tbHousenummerZusatz
    ''' for entry. A caption such as "X" hides the box, makes the label "/X" and sets the box text
    ''' to "KreisX".
    ''' </summary>
    Private Sub UpdateCountryCaption()
        Try
            HintLabel.Text = "/"
            If mainTable Is Nothing Then
                Return
            End If
            Dim xx As String = String.Empty

            Dim idx As IList(Of Integer)
            If CountryCombo.SelectedIndex = -1 Then
                idx = mainTable.FindIndicesByName(CountryCombo.Text.ToUpper, True, True)
                If idx.Count = 1 Then
                    xx = mainTable.GetCaption(idx(0))
                Else
                    xx = String.Empty
                End If
            Else
                xx = mainTable.GetCaption(CountryCombo.SelectedIndex)
            End If

            If xx.Trim.Length = 0 Then
                tbHousenummerZusatz.Visible = True
                HintLabel.Location = New Point(135, 253)
                tbHousenummerZusatz.Location = New Point(150, 250)
            Else
                tbHousenummerZusatz.Visible = False
                HintLabel.Location = New Point(150, 253)
                HintLabel.Text &= xx.ToString
                tbHousenummerZusatz.Text = HintLabel.Text.Replace("/", "Kreis")
            End If
        Catch ex As Exception
            logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The city box is cleared first, so a postcode with no match leaves it empty; otherwise it
    ''' takes the first name found. Errors here go to a message box instead of the log.
    ''' </summary>
    Private Sub PostcodeBox_TextChanged(sender As Object, e As EventArgs)
        Try

            Dim table As LookupTable = GetPlaceTable()
            If table Is Nothing Then Return
            Dim idx As IList(Of Integer) = table.FindIndicesByName(PostcodeBox.Text, False, True)
            Dim s As IList(Of String) = table.LookupNamesExact(idx, True)
            CityBox.Text = String.Empty
            If s.Count > 0 Then
                CityBox.Text = s(0)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, NameOf(PostcodeBox_TextChanged), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Only "BW" and "FL" have place tables, matched case-insensitively under Option Compare Text.
    ''' For any other country the postcode, suggestion and area-code features do nothing.
    ''' </summary>
    Private Function GetPlaceTable() As LookupTable
        Try
            Select Case CountryCombo.Text
                Case "BW" : Return transitTable
                Case "FL" : Return secondaryTable
                Case Else : Return Nothing
            End Select

        Catch
            Return Nothing
        End Try
    End Function


    Private Sub CityBox_Enter(sender As Object, e As EventArgs)
        ShowCitySuggestions()
    End Sub

    ''' <summary>
    ''' Runs on entering the city box and on each of its text changes. It lists the places for the
    ''' current postcode, narrowed to those starting with the typed city text. The first item is
    ''' preselected so that arrow keys and Return have a selection to work from.
    ''' </summary>
    Private Sub ShowCitySuggestions()

        Dim table As LookupTable = GetPlaceTable()
        If table Is Nothing Then Return
        Dim idx As IList(Of Integer) = table.FindIndicesByName(PostcodeBox.Text, False, False)
        Dim dat As IList(Of String) = table.LookupNamesExact(idx, True)
        dat = FilterByPrefix(dat, CityBox.Text)
        If dat.Count = 0 Then
            lv_UserSug.Visible = False
            Return
        End If


        lv_UserSug.Items.Clear()
        Dim result As ListViewItem() = New ListViewItem(dat.Count - 1) {}
        For i As Integer = 0 To dat.Count - 1
            Dim s As String = dat(i)
            result(i) = New ListViewItem(s)
        Next
        lv_UserSug.Items.AddRange(result)
        lv_UserSug.Visible = True
        lv_UserSug.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Case-insensitive prefix filter that keeps the input order. Empty typed text keeps every
    ''' name, and names shorter than the typed text are dropped. Example: typed "ber" keeps "Berlin"
    ''' but drops "Be".
    ''' </summary>
    Private Function FilterByPrefix(ByVal dat As IList(Of String), ByVal typed As String) As IList(Of String)
        'korrigieren der Ansteuerung: 
        'wir suchen immer über die PLZ alle Orte und liefern danach in einer Auswahlliste die möglichen Orte 
        'inklusive dem Ort, den man eingegeben hat 
        Dim result As IList(Of String) = New List(Of String)
        Dim typlen As Integer = typed.Length
        For i As Integer = 0 To dat.Count - 1
            Dim s As String = dat(i)
            If s.Length >= typlen AndAlso
               s.Substring(0, typed.Length).ToUpper = typed.ToUpper Then
                result.Add(dat(i))
            End If
        Next
        Return result
    End Function

    Private Sub CityBox_TextChanged(sender As Object, e As EventArgs)
        ShowCitySuggestions()
    End Sub

    Private Sub CityBox_KeyDown(sender As Object, e As KeyEventArgs)
        ' KeyData includes modifier keys, so combinations such as Shift+Tab do not match Keys.Tab
        ' and are not accepted here.
        Select Case e.KeyData
            Case Keys.Down : MoveSelection(lv_UserSug, 1)
            Case Keys.Up : MoveSelection(lv_UserSug, -1)
            Case Keys.Return, Keys.Tab : AcceptSuggestion(lv_UserSug)
        End Select
    End Sub

    ''' <summary>
    ''' A non-empty city triggers the area-code lookup when focus leaves, including when
    ''' AcceptSuggestion moves focus away.
    ''' </summary>
    Private Sub CityBox_Leave(sender As Object, e As EventArgs)
        lv_UserSug.Visible = False
        If CityBox.Text.Length() > 0 Then
            FillAreaCodes()
        End If
    End Sub

    ''' <summary>
    ''' Finds the city by alias in the place table and copies the first alias into the phone and fax
    ''' area boxes. A box the user has already filled is left untouched.
    ''' </summary>
    Private Sub FillAreaCodes()
        Try
            Dim table As LookupTable = GetPlaceTable()
            If table Is Nothing Then Return
            Dim idx As IList(Of Integer) = table.FindIndicesByAlias(CityBox.Text, True, True)
            If idx.Count > 0 Then
                Dim dat As IList(Of String) = table.LookupAliasesExact(idx, True)
                If dat.Count > 0 Then
                    If PhoneAreaBox.Text.Length = 0 Then
                        PhoneAreaBox.Text = dat(0)
                    End If
                    If FaxAreaBox.Text.Length = 0 Then
                        FaxAreaBox.Text = dat(0)
                    End If
                End If
            End If
        Catch ex As Exception
            logger.Error(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Wraps around the list ends. With 4 items, index 0 with offset -1 becomes -1 and then 3, and
    ''' index 3 with offset +1 becomes 4 and then 4 Mod 4 = 0. The visibility check reads
    ''' lv_UserSug, which is the list every caller passes.
    ''' </summary>
    Private Sub MoveSelection(ByVal lv As ListView, ByVal offset As Integer)
        If (Not lv_UserSug.Visible) Then
            Return
        End If

        Dim idx As Integer = lv.SelectedItems(0).Index
        idx += offset
        Dim cnt As Integer = lv.Items.Count

        If (idx < 0) Then
            While (idx < 0)
                idx += cnt
            End While
        ElseIf (idx >= lv_UserSug.Items.Count()) Then
            idx = idx Mod lv.Items.Count
        End If

        lv.Items(idx).Selected = True
        lv.EnsureVisible(idx)
    End Sub

    ''' <summary>
    ''' Setting CityBox.Text re-runs ShowCitySuggestions and may show the list again. Moving focus
    ''' to the salutation combo fires CityBox Leave, so the list is hidden at the end after both.
    ''' </summary>
    Private Sub AcceptSuggestion(ByVal lv As ListView)
        If (lv.SelectedItems.Count() = 1) Then
            CityBox.Text = lv.SelectedItems(0).Text()
            ActiveControl = SalutationCombo
            lv.Visible = False
        End If
    End Sub

    Private Sub lv_UserSug_Click(sender As Object, e As EventArgs)
        AcceptSuggestion(lv_UserSug)
    End Sub

    ''' <summary>
    ''' Fills sample data only when the settings report Ctrl down and the key-state query for code
    ''' 68 returns a negative value. A fresh registration object from the factory is used instead of
    ''' the core's.
    ''' </summary>
    Private Sub FillTestData(sender As Object, e As EventArgs)
        Dim ctrlisdown As Boolean = ApplicationHost.GetSettings().Keyboard.CtrlKeyDown
        Dim shiftisdown As Boolean = KeyboardState.GetAsyncKeyState(68) < 0
        If ctrlisdown Then
            If shiftisdown Then
                Dim r As ICore.ILicenseLegacy.IRegistrationData = factory.Resolve(Of ICore.ILicenseLegacy.IRegistrationData)(NameOf(ICore.ILicenseLegacy.IRegistrationData))
                With r
                    .Company = "Muster Bau AG"
                    .Street = "Musterstrasse"
                    .Housenumber = "7"
                    .Country = "BW"
                    .Postcode = "12345"
                    .City = "Musterstadt"
                    .Titel = String.Empty
                    Dim anr As String = String.Empty, vn As String = String.Empty, fam As String = String.Empty
                    GetTestPerson(anr, vn, fam)
                    .Salutation = anr
                    .Firstname = vn
                    .Familyname = fam
                    .CountryCode = "+49"
                    .Phoneareacode = "0123"
                    .PhoneNumber = "555100"
                    .Faxareacode = "0123"
                    .Faxnumber = "555101"
                    .Email = "tester@musterbau.example"
                    .Industry = "Software"
                End With
                ApplyRegistrationData(r)
                FirstNameBox.SelectAll()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults the salutation key to "txt_male" and picks names by a substring of the lower-cased
    ''' login name, where the first match returns. Without a match, vn and fam keep the values
    ''' passed in. The salutation is set as a resource key, not translated text.
    ''' </summary>
    Private Sub GetTestPerson(ByRef anr As String, ByRef vn As String, ByRef fam As String)
        Try
            anr = "txt_male"
            Dim un As String = System.Environment.UserName.ToLower
            If un.Contains("tester1") Then vn = "Max" : fam = "Mustermann" : Return
            If un.Contains("tester2") Then vn = "Moritz" : fam = "Beispiel" : Return
            If un.Contains("tester3") Then vn = "Felix" : fam = "Probe" : Return
            If un.Contains("tester4") Then anr = "txt_female" : vn = "Erika" : fam = "Mustermann" : Return
            If un.Contains("tester5") Then vn = "Lukas" : fam = "Vorlage" : Return
            If un.Contains("tester6") Then vn = "Jonas" : fam = "Schablone" : Return
            If un.Contains("tester7") Then anr = "txt_female" : vn = "Anna" : fam = "Muster" : Return
            If un.Contains("tester8") Then anr = "txt_female" : vn = "Lena" : fam = "Beispiel" : Return
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The field mapping, including CountryCode from tbHousenummerZusatz and PhoneNumber from
    ''' tbAnrede, must stay in step with ApplyRegistrationData.
    ''' </summary>
    Public Function CollectRegistrationData() As ICore.ILicenseLegacy.IRegistrationData
        Dim r As ICore.ILicenseLegacy.IRegistrationData = core.LicenceLegacy.RegistrationData
        With r
            .Company = CompanyBox.Text
            .Street = StreetBox.Text
            .Housenumber = HouseNumberBox.Text
            .Country = CountryCombo.Text
            .Postcode = PostcodeBox.Text
            .City = CityBox.Text
            .Salutation = SalutationCombo.Text
            .Titel = TitleCombo.Text
            .Firstname = FirstNameBox.Text
            .Familyname = FamilyNameBox.Text
            .CountryCode = tbHousenummerZusatz.Text
            .Phoneareacode = PhoneAreaBox.Text
            .PhoneNumber = tbAnrede.Text
            .Faxareacode = FaxAreaBox.Text
            .Faxnumber = FaxNumberBox.Text
            .Email = EmailBox.Text
            .Industry = cbFunc.Text
        End With
        Return r
    End Function

    ''' <summary>
    ''' Nothing is ignored. Each assignment fires the attached TextChanged handlers, so the
    ''' suggestion list is hidden after the city is set, and the button state and country caption
    ''' are refreshed explicitly afterwards.
    ''' </summary>
    Public Sub ApplyRegistrationData(ByVal r As ICore.ILicenseLegacy.IRegistrationData)
        If r Is Nothing Then
            Return
        End If

        With r
            CompanyBox.Text = .Company
            StreetBox.Text = .Street
            HouseNumberBox.Text = .Housenumber
            CountryCombo.Text = .Country
            PostcodeBox.Text = .Postcode
            CityBox.Text = .City
            lv_UserSug.Visible = False
            SalutationCombo.Text = .Salutation
            TitleCombo.Text = .Titel
            FirstNameBox.Text = .Firstname
            FamilyNameBox.Text = .Familyname
            tbHousenummerZusatz.Text = .CountryCode
            PhoneAreaBox.Text = .Phoneareacode
            tbAnrede.Text = .PhoneNumber
            FaxAreaBox.Text = .Faxareacode
            FaxNumberBox.Text = .Faxnumber
            EmailBox.Text = .Email
            cbFunc.Text = .Industry
        End With
        Input_TextChanged(Nothing, Nothing)
        UpdateCountryCaption()

        Try
            ActiveControl = CompanyBox
            CompanyBox.Focus()
            CompanyBox.SelectAll()

        Catch ex As Exception
            ' Focus failures are only logged at debug level, since the data has already been
            ' applied.
            logger.Debug(ex)
        End Try

    End Sub

    Private Sub RaiseSelected(sender As Object, e As EventArgs)
        ' Copying to a local first means a concurrent RemoveItemSelected cannot set the field to
        ' Nothing between the check and the invoke.
        Dim handler As ItemSelectedHandler = selectionHandlers
        If handler IsNot Nothing Then
            handler.Invoke(Me, New EventArgs())
        End If
        ' Raised after the direct handlers, whether or not any were registered.
        RaiseEvent OnCommand("OnSelect", Nothing)
    End Sub

    Public Function DoAction(ByVal action As IActionHandler.ActionFlags, ByVal ParamArray args() As Object) As Object Implements IActionHandler.DoAction
        Return Nothing
    End Function

    Public Overloads Function DoCommand(ByVal cmd As String, ByVal ParamArray args() As Object) As Object Implements IActionHandler.DoCommand
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes each ActionFlags value to DoCommand with DoAction's name and the hook flag; it is
    ''' called both on Load and on Selected.
    ''' </summary>
    Private Sub NotifyActionFlags()
        Dim speziellerHook As Boolean = True
        Dim flagsValues As Array = System.Enum.GetValues(GetType(IActionHandler.ActionFlags))
        Dim command As String = NameOf(IActionHandler.DoAction)
        Try
            If flagsValues IsNot Nothing Then
                For Each flag As String In flagsValues
                    DoCommand(command, flag, speziellerHook)
                Next
            End If
        Catch
            Throw
        End Try
    End Sub

    Public Function GetButtonState() As IActionHandler.ActionFlags Implements IActionHandler.GetButtonState
        ' The control reports every action flag as enabled.
        Return IActionHandler.ActionFlags.All
    End Function

    Public Function IsModified() As Boolean Implements IActionHandler.IsModified
        Return False
    End Function

    ''' <summary>
    ''' Raised by RaiseSelected with the command "OnSelect" when the confirm button is clicked.
    ''' </summary>
    Public Event OnCommand As IActionHandler.OnCommandEventHandler Implements IActionHandler.OnCommand

    Public Sub Selected() Implements IActionHandler.Selected
        NotifyActionFlags()
    End Sub

    Public Sub UnSelected() Implements IActionHandler.UnSelected
    End Sub

#End Region

End Class
