' Modal dialog that shows either a plain message control or a data view, depending on whether data
' is passed in. Loading the form wires the cancel button to its handler. ShowMessage stores the
' caller's values, switches which view is visible and opens the dialog over the owner. ApplyStyle
' can be called on its own to push two colors onto the form and its first two levels of child
' controls.
Option Compare Text

Public NotInheritable Class MessageDialog

#Region "Fields"
    ''' <summary>
    ''' Text and icon key start empty, while note, subtitle and footer stay Nothing until their
    ''' setters run.
    ''' </summary>
    Private m_strText As String = String.Empty
    Private m_strIconKey As String = String.Empty
    Private m_objData As Object = Nothing
    Private m_strNote As String
    Private m_strSubtitle As String
    Private m_strFooter As String
#End Region

#Region "Properties"
    Public Function GetNote() As String
        Return Me.m_strNote
    End Function

    Public Sub SetNote(value As String)
        Me.m_strNote = value
    End Sub

    Public Function GetSubtitle() As String
        Return Me.m_strSubtitle
    End Function

    Public Sub SetSubtitle(value As String)
        Me.m_strSubtitle = value
    End Sub

    Public Function GetFooter() As String
        Return Me.m_strFooter
    End Function

    Public Sub SetFooter(value As String)
        Me.m_strFooter = value
    End Sub
#End Region

#Region "Constructor"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

#Region "Methods"
#Region "Public-Methods"
    Private Sub MessageDialog_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

    Private Sub MessageDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    Private Sub MessageDialog_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The cancel click subscription is made at load time, before the user can interact with
        ' the form.
        AddHandler Me.m_btnCancel.Click, AddressOf Me.OnCancelHandler
        Try
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Anzeigen einer MessageBox am angegebenen Fenster mit den definierten Daten
    ''' </summary>
    ''' <param name="owner">Eigentümer der MessageBox</param>
    ''' <param name="controlText">Control-Text</param>
    ''' <param name="nodeText">Node-Text</param>
    ''' <param name="objData">Daten als Grid</param>
    Public Sub ShowMessage(owner As IWin32Window, controlText As String, nodeText As String, objData As Object)
        Try
            Me.m_strText = controlText
            Me.m_strIconKey = nodeText
            Me.m_objData = objData

            ' The dialog is shown only when nodeText is Nothing or empty; any other value still
            ' overwrites the stored fields but opens nothing.
            If String.IsNullOrEmpty(nodeText) Then
                ' Exactly one of the two views is visible: with objData Nothing the message
                ' control shows, otherwise the data view, so passing a grid object hides the
                ' message.
                If Me.m_objData Is Nothing Then
                    Me.m_ctlMessage.Visible = True
                    Me.m_ctlDataView.Visible = False
                Else
                    Me.m_ctlMessage.Visible = False
                    Me.m_ctlDataView.Visible = True
                End If

                ' ShowDialog blocks until the dialog closes, so ShowMessage returns only after the
                ' user dismisses it.
                Me.ShowDialog(owner)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub OnCancelHandler(sender As Object, e As EventArgs)
        Try

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Anwenden des übergebenen Styles
    ''' </summary>
    Public Sub ApplyStyle(ByVal style As UIControls.Contracts.Extensions.UIStyle, ByVal cargs() As Object)
        ' A default Color is Color.Empty and is used wherever cargs holds Nothing. cargs must have
        ' at least two entries, index 0 for back color and 1 for fore color, or an index exception
        ' is rethrown.
        Dim defaultColor As Color = Nothing
        Try
            ' A non-Nothing entry that is not a Color makes CType throw InvalidCastException.
            Me.BackColor = CType(If(cargs(0) Is Nothing, CType(defaultColor, Object), cargs(0)), System.Drawing.Color)
            Me.ForeColor = CType(If(cargs(1) Is Nothing, CType(defaultColor, Object), cargs(1)), System.Drawing.Color)

            For Each oControl As Control In Me.Controls
                oControl.BackColor = CType(If(cargs(0) Is Nothing, CType(defaultColor, Object), cargs(0)), System.Drawing.Color)
                oControl.ForeColor = CType(If(cargs(1) Is Nothing, CType(defaultColor, Object), cargs(1)), System.Drawing.Color)

                ' Only direct children and their children are recolored; controls nested three or
                ' more levels deep keep their colors.
                For Each oContainedControl As Control In oControl.Controls
                    oContainedControl.BackColor = CType(If(cargs(0) Is Nothing, CType(defaultColor, Object), cargs(0)), System.Drawing.Color)
                    oContainedControl.ForeColor = CType(If(cargs(1) Is Nothing, CType(defaultColor, Object), cargs(1)), System.Drawing.Color)
                Next
            Next
        Catch
            Throw
        End Try
    End Sub
#End Region
#End Region

End Class
