Option Compare Text

Imports System.ComponentModel

Public Class OptionsControl
  Implements INotifyPropertyChanged

#Region "Properties"

  Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Attributes"
  Private _factory As ObjectFactory.Contracts.IObjectFactory = Nothing
  Private _core As PrileTix.Contracts.ICore = Nothing
#End Region

#Region "ctor"

  Public Sub New()
    InitializeComponent()
  End Sub

#End Region

#Region "Setting message-text"

  ''' <summary>
  ''' Ermittelt das ActionBarControl, zu dem das Steuerelement gehört
  ''' </summary>
  Private Function FindActionBarControl() As ActionBarControl
    Try
      Dim curCtrl As Control = Me

      'Von innen nach Außen hin zu dem ActionBarControl wandern
      While curCtrl IsNot Nothing
        curCtrl = curCtrl.Parent

        ' Only the exact type ActionBarControl matches, not derived types. The control must
        ' already sit under one when Load runs.
        If curCtrl.GetType() Is GetType(ActionBarControl) Then
          Return CType(curCtrl, ActionBarControl)
        End If
      End While
      Return Nothing
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Applys the message-text to the child controls of a Control
  ''' </summary>
  ''' <param name="ctrl">The control whose children get the message-text</param>
  Private Sub ApplyMessageText(ctrl As Control)
    Try
      For Each child As Control In ctrl.Controls
        ' Only leaf controls are translated. A container with children keeps its own text.
        If child.Controls.Count > 0 Then
          ApplyMessageText(child)
        Else
          ' A failing lookup leaves that control's text as it is and does not stop the others.
          Try
            ' The key uses this control's Name, not the direct parent's, e.g.
            ' "LpDialog.chkBe2000". Changing a Name property changes its resource key.
            Dim controlId As String = Me.Name & "." & child.Name
            Dim message As String = child.Text
            If Not String.IsNullOrEmpty(message) Then
              child.Text = GetMessageText(controlId, message)
            End If
          Catch
            'do not process a message problem
          End Try
        End If
      Next
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' reads a localized message from resources (otherwise default message - embedded in the code)
  ''' </summary>
  ''' <param name="controlId">The identifier of the control in the dialog</param>
  ''' <param name="defaultText">The control text</param>
  Private Function GetMessageText(controlId As String, defaultText As String) As String
    'Fall keins Laden moeglich, wird der Standardvorgabetext geliefert
    Return _core.MsgText(controlId, defaultText)
  End Function

  Private Sub OptionsControlLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Dim actionBar As ActionBarControl = FindActionBarControl()
      _factory = actionBar.GetObjectFactory()

      ' _core must be set before ApplyMessageText, which reads every text through it.
      _core = _factory.Resolve(Of PrileTix.Contracts.ICore)(ObjNames.Core)
      ApplyMessageText(Me)

      'Fügt die Event Bindung ein damit der ok-Button aktiviert wird
      AddHandler Me.PrimaryCheckBox.CheckedChanged, AddressOf PropertiesChanged
      AddHandler Me.DebugModeCheckBox.CheckedChanged, AddressOf PropertiesChanged
      AddHandler Me.SecondaryCheckBox.CheckedChanged, AddressOf PropertiesChanged
      AddHandler Me.LogfileCheckBox.CheckedChanged, AddressOf PropertiesChanged
      AddHandler Me.PathComboBox.SelectedIndexChanged, AddressOf PropertiesChanged

      'Versteckt / Zeigt die Endung vom Ausgabe type an
      Me.DebugModeCheckBox.Visible = _core.DebugMode
      ' The handlers are already attached, so setting Checked to True here raises PropertyChanged
      ' during load.
      Me.LogfileCheckBox.Checked = _core.EnableLogfile

    Catch
      Throw
    End Try
  End Sub

  Private Sub PropertiesChanged(sender As Object, e As EventArgs)
    ' The event args are Nothing, so listeners get no property name, only the changed control as
    ' sender.
    RaiseEvent PropertyChanged(sender, Nothing)
  End Sub
#End Region

End Class
