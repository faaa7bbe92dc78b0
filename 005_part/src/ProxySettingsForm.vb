' A modal dialog that shows proxy settings held in an IProxySettings object and lets the user edit
' them. A caller passes the object to LoadSettings, which fills the controls and enables them only
' when editing is allowed, then blocks in ShowDialog until the form closes. The OK button copies
' the control values back into that same object and sets a flag. When the form closes, that flag
' becomes the object's WillSave value. The credential checkboxes decide whether the user name and
' password boxes are visible, and leaving the host or port box recomputes the proxy URL.
Imports ClientService
Imports ClientService.Contracts
Imports ClientService.Controller

Public NotInheritable Class ProxySettingsForm

#Region "Private Variables"
    Private m_bEditable As Boolean = False
    Private m_oSettings As IProxySettings = Nothing
    ''' <summary>
    ''' Reset by each LoadSettings call and set only by the OK button, so it is True at closing only
    ''' when the user confirmed.
    ''' </summary>
    Private m_bOkPressed As Boolean = False
#End Region

#Region "Constructor"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Form Events"
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close path, so closing by any means other than OK reports WillSave as
        ' False. It needs LoadSettings to have assigned m_oSettings first.
        m_oSettings.WillSave = m_bOkPressed
    End Sub

    Private Sub ProxySettingsDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The URL is refreshed when focus leaves the host or port box, not on each keystroke.
        AddHandler HostTextBox.LostFocus, AddressOf HandleProxySettingsChanged
        AddHandler PortTextBox.LostFocus, AddressOf HandleProxySettingsChanged
    End Sub
#End Region

#Region "Controls Events"
    ''' <summary>
    ''' A disabled box takes the form's background colour and drops out of the tab order, so
    ''' read-only mode looks like plain text.
    ''' </summary>
    Private Sub ToggleValue(ByVal oControl As TextBox, ByVal bEnable As Boolean)
        oControl.Enabled = bEnable
        oControl.TabStop = bEnable
        If bEnable Then
            oControl.BackColor = Color.White
        Else
            oControl.BackColor = Me.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Several members are read late-bound from oConfig. The cast throws unless the object
    ''' implements IProxySettings. The password box is never filled from the settings.
    ''' </summary>
    Public Sub LoadSettings(ByRef oConfig As Object, ByVal bEditable As Boolean)
        Try
            m_bOkPressed = False
            m_bEditable = bEditable

            m_oSettings = CType(oConfig, ClientService.Contracts.IProxySettings)
            Me.Text = My.Application.Info.Description

            HostTextBox.Text = oConfig.HostName
            ' The port is shown only when a host name is set, so an empty host leaves the port box
            ' empty.
            PortTextBox.Text = IIf(m_oSettings.HostName = String.Empty, String.Empty, oConfig.Port.ToString())
            ProxyUrlTextBox.Text = m_oSettings.ProxyUrl
            UseProxyCredentialsCheckBox.Checked = oConfig.UseProxyCredantials
            UseDefaultCredentialsCheckBox.Checked = oConfig.UseDefaultCredentials
            UserNameTextBox.Text = oConfig.UserName
            ServiceNameTextBox.Text = oConfig.ServiceName

            ToggleValue(HostTextBox, bEditable)
            ToggleValue(PortTextBox, bEditable)
            ToggleValue(UserNameTextBox, bEditable)
            ToggleValue(PasswordTextBox, bEditable)
            OkButton.Visible = bEditable
            UseProxyCredentialsCheckBox.Enabled = bEditable

            ' Runs after both checkboxes are loaded, so the credential section matches the stored
            ' values.
            UpdateControls()

            If bEditable Then
                HostTextBox.Focus()
                HostTextBox.Select()
            End If
            ' The call blocks until the dialog closes.
            Me.ShowDialog()
        Catch
            Throw
        End Try
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        m_bOkPressed = True
        m_oSettings.HostName = HostTextBox.Text
        Dim iPort As Integer = 0
        Integer.TryParse(PortTextBox.Text, iPort)
        ' A port that is empty, non-numeric or zero becomes 80. For example, "" fails TryParse,
        ' iPort stays 0, and 80 is stored.
        m_oSettings.Port = IIf(iPort = 0, 80, iPort)
        m_oSettings.ProxyUrl = ProxyUrlTextBox.Text
        m_oSettings.UseProxyCredantials = UseProxyCredentialsCheckBox.Checked
        m_oSettings.UseDefaultCredentials = UseDefaultCredentialsCheckBox.Checked
        m_oSettings.UserName = UserNameTextBox.Text
        ' The box values are copied even while the boxes are hidden.
        m_oSettings.PassWord = PasswordTextBox.Text

        Close()
    End Sub

    Private Sub chkHasCredentials_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseDefaultCredentialsCheckBox.CheckedChanged
        UserNameTextBox.Visible = Not UseDefaultCredentialsCheckBox.Checked
        PasswordTextBox.Visible = Not UseDefaultCredentialsCheckBox.Checked
    End Sub

    ''' <summary>
    ''' With proxy credentials off, default credentials are cleared and disabled, and the user name
    ''' and password boxes are hidden.
    ''' </summary>
    Private Sub UpdateControls()
        If Not UseProxyCredentialsCheckBox.Checked Then
            UseDefaultCredentialsCheckBox.Checked = False
            UseDefaultCredentialsCheckBox.Enabled = False
            UserNameTextBox.Visible = False
            PasswordTextBox.Visible = False
            Exit Sub
        End If

        ' Show the user name and password boxes unless the 
        ' default credentials checkbox is checked
        UseDefaultCredentialsCheckBox.Enabled = m_bEditable
        ' Re-reads the stored value, so toggling proxy credentials back on discards an unsaved
        ' change to this box.
        UseDefaultCredentialsCheckBox.Checked = m_oSettings.UseDefaultCredentials
        UserNameTextBox.Visible = Not UseDefaultCredentialsCheckBox.Checked
        PasswordTextBox.Visible = Not UseDefaultCredentialsCheckBox.Checked
    End Sub

    Private Sub chkUsedefaultCredentials_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseProxyCredentialsCheckBox.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub HandleProxySettingsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sTempUrl As String = Program.GetProxyServiceUrl(HostTextBox.Text, PortTextBox.Text)
        ' An empty result leaves the existing URL in place.
        If Not String.IsNullOrEmpty(sTempUrl) Then
            ProxyUrlTextBox.Text = sTempUrl
        End If
    End Sub

    Private Sub HandleInputPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PortTextBox.KeyPress
        Dim nKeyAscii As Integer = AscW(e.KeyChar)

        ' only allow numbers
        If nKeyAscii <> 8 Then ' back space 
            If nKeyAscii <> 9 Then  'tab
                ' Any key other than a digit, backspace or tab is replaced by the null character,
                ' so it is not inserted.
                If (nKeyAscii < 48 OrElse nKeyAscii > 57) Then
                    e.KeyChar = ChrW(0)
                End If
            End If
        End If
    End Sub
#End Region

End Class
