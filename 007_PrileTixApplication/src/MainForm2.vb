' A registration dialog that shows a license entry panel and, when no valid registration is
' present, a trial countdown. The constructor resolves the core, wires the panel's selection
' callback and calls enableControls. enableControls asks TrialState how many days remain for a
' date from getCSTime. getCSTime tries a service over the core's IP client, then a file, then a
' fixed date. CountdownTimer_Tick refreshes the status label and counts _dateExpired down. While
' that count is positive and no valid registration is recorded, FormClosing refuses to close.
' LoadLicense must run before a panel selection, because ContentPanel_ItemSelected throws when no
' license files are loaded.
Option Compare Text

Imports System.IO

Public Class MainForm2
  Dim _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MainForm2))
  Dim _licenseFiles As PrileTix.Contracts.ICore.ILicenseLegacy.ILicenseFiles = Nothing
  Dim _objFactory As ObjectFactory.Contracts.IObjectFactory = Nothing
  Dim _core As PrileTix.Contracts.ICore = Nothing
  ''' <summary>
  ''' Remaining trial days shown by the countdown. Zero once the countdown has stopped.
  ''' </summary>
  Dim _dateExpired As Long
  ''' <summary>
  ''' Set from the panel's registration data in LoadLicense and on item selection. When true, the
  ''' form can close even while days remain.
  ''' </summary>
  Dim _registered As Boolean = False

  Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory)

    Try

      InitializeComponent()

      _log.Debug("New")
      _objFactory = factory
      ' Resolved before enableControls runs, since the trial check and the tick handler both go
      ' through _core.
      _core = _objFactory.Resolve(Of PrileTix.Contracts.ICore)(ObjNames.Core)
      Me.ContentPanel.InitializeServices(_objFactory)
      Me.ContentPanel.AddItemSelected(AddressOf ContentPanel_ItemSelected)
      Me.CenterToParent()

      Me.enableControls()
    Catch ex As Exception
      _log.[Error](ex)
    End Try
  End Sub

  Private Function getCSTime() As DateTime
    Dim strFInfo As String
    Dim fileInfoPath As String
    Dim lines() As String
    Dim vals() As String
    Dim cstime As DateTime

    Try
      fileInfoPath = String.Empty
      ' On a 64-bit system the path is built under the Windows folder's SysWOW64 subfolder,
      ' otherwise under the System folder. The same path goes to both lookups below.
      If Environment.Is64BitOperatingSystem Then
        fileInfoPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "SysWOW64", "drivers", "etc")
      Else
        fileInfoPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System), "drivers", "etc")
      End If

      ' Service first, file second. An empty string from either means nothing was found.
      strFInfo = getCSTimeFromService(fileInfoPath)

      If strFInfo.Length = 0 Then
        _log.Debug("try to get time via vnm tcpip connection...")
        strFInfo = getCSTimeFromFile(fileInfoPath)
      End If

      If strFInfo.Length = 0 Then
        _log.Debug("vnm tcpip not running: return standard date")
        ' Fixed fallback date, used when no time text is available, the keyword is absent or
        ' parsing throws.
        Return DateSerial(1978, 2, 21)
      End If

      ' Expects a keyword, one space, then year:month:day. For "cstime A:B:C", vals holds A, B and
      ' C, each converted to an integer for DateSerial. Missing or non-numeric parts throw and
      ' land in the catch.
      lines = strFInfo.Split(" ")
      If lines(0).ToLower = "cstime" Then
        vals = lines(1).Split(":")

        cstime = DateSerial(vals(0), vals(1), vals(2))
      Else
        _log.Debug("no 'cstime' string found in info line - return standard date...")
        cstime = DateSerial(1978, 2, 21)
      End If

    Catch ex As Exception
      _log.Warn(ex)
      _log.Debug("Standard Cstime")
      Return DateSerial(1978, 2, 21)
    End Try

    Return cstime

  End Function

  ''' <summary>
  ''' Returns the whole text at the path. It returns empty if the file is absent or unreadable, or
  ''' if any step throws.
  ''' </summary>
  Private Function getCSTimeFromFile(fileInfoPath As String) As String

    Try
      Dim fInfo As New FileInfo(fileInfoPath)
      If fInfo.Exists Then
        Try
          Dim content As String = IO.File.ReadAllText(fInfo.FullName)
          Return content
        Catch
        End Try
      End If
    Catch ex As Exception
      _log.Debug(ex)
    End Try
    Return String.Empty
  End Function


  ''' <summary>
  ''' The parameter is Base64-encoded and sent with GetInstallationString only after a Status
  ''' request returns non-empty text. A reply starting with the processed acknowledgement yields
  ''' empty; any other reply is decoded and returned. A null reply throws and is swallowed, also
  ''' giving empty.
  ''' </summary>
  Private Function getCSTimeFromService(tcpMessage As String) As String

    Try
      Dim encoded As String = EncodeMsg(tcpMessage)
      Dim response As String = String.Empty

      Dim cstime As String = _core.IPClient.SendRequest(ClientCommands.Status, String.Empty)

      If String.IsNullOrEmpty(cstime) Then
        _log.Debug("no vnm tcpip connection")
      Else
        _log.Debug("vnm tcpip running")
        response = _core.IPClient.SendRequest(ClientCommands.GetInstallationString, encoded)

        If response.StartsWith("Command GetInstallationString has been processed") Then
          Try
          Catch
          End Try
        Else
          Return DecodeMsg(response)
        End If

      End If

    Catch
    End Try

    Return String.Empty
  End Function


  ''' <summary>
  ''' Base64 of the string's bytes in Encoding.Default. DecodeMsg reverses it with the same
  ''' encoding, so both ends must agree on it.
  ''' </summary>
  Private Function EncodeMsg(msg As String) As String
    Try
      Dim x As System.Text.Encoding = System.Text.Encoding.Default
      Return Convert.ToBase64String(x.GetBytes(msg))
    Catch ex As Exception
      _log.Debug(ex)
    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Returns empty for text that is not valid Base64, since the format exception is caught.
  ''' </summary>
  Private Function DecodeMsg(msg As String) As String
    Try
      Dim x As System.Text.Encoding = System.Text.Encoding.Default
      Return x.GetString(Convert.FromBase64String(msg))
    Catch ex As Exception
      _log.Debug(ex)
    End Try
    Return String.Empty
  End Function


  Private Sub enableControls()

    Try

      ' Trial handling runs only when the panel holds no valid registration data. Otherwise the
      ' label and timer keep their designer state.
      If Not Me.ContentPanel.CollectRegistrationData().IsValid() Then
        _log.Debug("no valid licence")

        Dim trialState As New TrialState
        ' A positive days-left result starts the countdown. Zero stops it, and TrialState also
        ' returns zero when it has no first-run or grace record.
        If trialState.CheckDateExpired(getCSTime()) > 0 Then
          Me.StatusLabel.Text = String.Empty
          Me.StatusLabel.Visible = True
          ' DaysLeft returns the value CheckDateExpired just computed.
          _dateExpired = trialState.DaysLeft()

          AddHandler Me.CountdownTimer.Tick, AddressOf CountdownTimer_Tick
          Me.CountdownTimer.Enabled = True
        Else
          _log.Debug("date expired")
          deactivateTimer()
        End If

      End If
    Catch ex As Exception
      _log.Error(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Shows the current count, then decrements it. Starting at 3, the ticks show 3, 2 and 1; the
  ''' third tick reaches 0 and stops the timer, after which the form may close.
  ''' </summary>
  Private Sub CountdownTimer_Tick(sender As Object, e As EventArgs)

    Try
      Me.StatusLabel.Text = _core.Translate.MsgText(ApplicationHost.GetApplicationInfo().Info.AssemblyName & "-ProductInformation", Me.StatusLabel, "Text", String.Empty, New String() {_dateExpired.ToString})
    Catch ex As Exception
      _log.Warn(ex)
    End Try

    Try
      _dateExpired = _dateExpired - 1
      If _dateExpired <= 0 Then

        deactivateTimer()

      End If

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Zeroing _dateExpired is what lets FormClosing proceed. The label is hidden, the panel moves up
  ''' into its place and the tick handler is detached.
  ''' </summary>
  Private Sub deactivateTimer()

    Try
      _dateExpired = 0
      Me.StatusLabel.Visible = False
      Me.ContentPanel.Top = 15
      Me.CountdownTimer.Enabled = False
      RemoveHandler Me.CountdownTimer.Tick, AddressOf CountdownTimer_Tick
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' A Nothing argument falls back to the core's license files. The client installation is then
  ''' converted to registration data; its validity sets _registered and the panel displays it.
  ''' </summary>
  Public Sub LoadLicense(license As PrileTix.Contracts.ICore.ILicenseLegacy.ILicenseFiles)
    Dim regData As PrileTix.Contracts.ICore.ILicenseLegacy.IRegistrationData
    Try
      _licenseFiles = license

      If _licenseFiles Is Nothing Then
        getLicense()
      End If
      Me.ContentPanel.InitializeServices(_objFactory)

      regData = _core.LicenceLegacy.Converter.FromIInstallation(_licenseFiles.Client)

      _registered = regData.IsValid()

      Me.ContentPanel.ApplyRegistrationData(regData)
    Catch ex As Exception
      _log.Error(ex)
    End Try
  End Sub

  Private Sub getLicense()

    _licenseFiles = _core.LicenceLegacy.LicenceFiles
  End Sub

  Private Sub ContentPanel_ItemSelected(sender As Object, e As EventArgs)

    ' Thrown outside the Try, so this exception escapes to whoever invoked the callback.
    If _licenseFiles Is Nothing Then
      Throw New Exception("License files cannot be readed!")
    End If

    Try
      _registered = Me.ContentPanel.CollectRegistrationData().IsValid()
      Me.Close()


    Catch ex As Exception
      _log.Error(ex)
    End Try

  End Sub

  Private Sub MainForm2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    ' Both operands are plain Booleans. The form stays open only while days remain and no valid
    ' registration is recorded.
    e.Cancel = _dateExpired > 0 And Not _registered
    If e.Cancel Then
      Dim expiredText As String = "Testinstanz abgelaufen!"
      MessageBox.Show(Me.StatusLabel.Text & vbCrLf & _core.MsgText(expiredText, expiredText), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If
  End Sub

  Private Sub HelpLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles HelpLink.LinkClicked
    Dim viewer As RtfViewerForm
    Dim rtf As String

    Try
      viewer = New RtfViewerForm
      ' eulaFile may return Nothing or a FileInfo for a missing file. Read failures are only
      ' logged, and empty text shows no viewer.
      rtf = _core.Files.ReadEncodedFile(eulaFile())
      If rtf.Length > 0 Then
        viewer.ShowRtfDialog(Me, String.Empty, rtf)
      End If
    Catch ex As Exception
      _log.Debug(ex)
    End Try

  End Sub

  Private Function eulaFile() As FileInfo
    Dim fInfo As FileInfo

    Try
      fInfo = New FileInfo(IO.Path.Combine(_core.Dirs.Res.FullName, "Classes", "Latin1.rtf"))

      If Not fInfo.Exists Then
        MessageBox.Show(_core.MsgText("Missing EULA-File! -  {0}", String.Empty, String.Empty), _core.MsgText("Endbenutzerlizenzvertrag", "Endbenutzerlizenzvertrag", String.Empty), MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If

      Return fInfo
    Catch ex As Exception
      _log.Debug(ex)
    End Try
    Return Nothing
  End Function

  Partial Private NotInheritable Class TrialState
    ''' <summary>
    ''' The logger is keyed to the outer form's type.
    ''' </summary>
    Dim log2 As log4net.ILog = log4net.LogManager.GetLogger(GetType(MainForm2))
    Dim firstSeen As Long
    Dim lastSeen As Long
    ''' <summary>
    ''' A value of -1 marks the figure as unknown. While firstRunDays or graceDays is negative,
    ''' CheckDateExpired and DaysLeft both return zero.
    ''' </summary>
    Dim firstRunDays As Long = -1
    Dim graceDays As Long = -1
    Dim lastCheckDays As Long = -1

    ''' <summary>
    ''' Days of the trial left on the given date: the grace days after the first run, less the
    ''' days since. With no first run or grace period on record, none are left.
    ''' </summary>
    Public Function CheckDateExpired(now As DateTime) As Long
      lastSeen = now.Ticks
      If firstRunDays < 0 OrElse graceDays < 0 Then Return 0
      ' Day number from Ticks minus the first-run day number. With firstRunDays 100 and the date
      ' on day 130, lastCheckDays is 30, and graceDays of 45 then leaves 15.
      lastCheckDays = lastSeen \ TimeSpan.TicksPerDay - firstRunDays
      Return DaysLeft()
    End Function

    Public Function DaysLeft() As Long
      If firstRunDays < 0 OrElse graceDays < 0 Then Return 0
      ' Clamped, so 50 days used against 45 grace days gives 0 rather than -5.
      Return Math.Max(0, graceDays - lastCheckDays)
    End Function
  End Class

End Class
