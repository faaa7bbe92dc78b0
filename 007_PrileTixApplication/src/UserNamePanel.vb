' A user control that, when loaded, shows the Windows user name in PasswordBox as read-only and
' disabled. It also presets UserNameBox to GlobalItems.C_EmptyPwd and gives it focus with the text
' selected. The text in UserNameBox is recorded only when Enter is pressed. GetEnteredName returns
' that recorded value, and SetEnteredName overwrites it.
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

Public NotInheritable Class UserNamePanel
  Inherits System.Windows.Forms.UserControl
  Private m_curUserId As String = String.Empty
  ''' <summary>
  ''' Empty until the user presses Enter in UserNameBox or SetEnteredName is called.
  ''' </summary>
  Private m_NewUserId As String = String.Empty
  
  Public Sub New()
    MyBase.New
    InitializeComponent
  End Sub
  
  Private Sub EditOk_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      m_curUserId = System.Environment.UserName
      PasswordBox.Text = m_curUserId
      PasswordBox.ReadOnly = true
      PasswordBox.Enabled = false
      UserNameBox.Text = GlobalItems.C_EmptyPwd
      UserNameBox.Focus
      ' Selecting the preset text lets the first keystroke replace it.
      UserNameBox.SelectAll
    Catch
      Throw 
    End Try
  End Sub
  
  Private Sub GotFocusHandle(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserNameBox.Enter
    Try
      If (Not String.IsNullOrEmpty(UserNameBox.Text)) Then
         Dim tmpStr As String = UserNameBox.Text   
      End If
    Catch
      Throw 
    End Try
  End Sub
  
  Private Sub KeyDownHAndle(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UserNameBox.KeyDown
    Try
      If (e.KeyCode = System.Windows.Forms.Keys.Enter) Then
        ' Suppressing the key stops Enter from reaching the text box itself.
        e.SuppressKeyPress = true
        m_NewUserId = UserNameBox.Text
      End If
    Catch
      Throw 
    End Try
  End Sub
  
  Private Sub TextChanged_Handle(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserNameBox.TextChanged
    Try
    Catch
      Throw 
    End Try
  End Sub
  
  ''' <summary>
  ''' Reflects the text as of the last Enter, not later edits.
  ''' </summary>
  Public Function GetEnteredName() As String
    Return m_NewUserId
  End Function
  
  Public Sub SetEnteredName(ByVal userId As String)
    m_NewUserId = userId
  End Sub
  
End Class
