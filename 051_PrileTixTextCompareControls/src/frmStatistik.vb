' Holds a statistics form over a text comparison. The constructor clears the StartDiaShow flag in
' the comparison settings and in the workspace's current settings, then passes the comparison to
' the chart. The OK button sets the flag again. FrmClosed lets callers poll whether the form is
' gone, and both disposal and OK set it.
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.TextCompare.Contracts

Public Class frmStatistik

    Private mTextCompare As ITextCompare = Nothing
    Public Sub New(textCompare As ITextCompare)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Try
            ' A null textCompare fails on the next line, and that exception is rethrown to the
            ' caller.
            mTextCompare = textCompare
            If mTextCompare.Settings IsNot Nothing Then mTextCompare.Settings.StartDiaShow = False
            If mTextCompare.WorkSpace IsNot Nothing Then mTextCompare.WorkSpace.CurrentSettings.StartDiaShow = False
            If plgChart IsNot Nothing Then plgChart.Initialize(mTextCompare)

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
#Region "properties"
    Private mFrmClosed As Boolean
    Public Property FrmClosed As Boolean
        Get
            Return mFrmClosed
        End Get
        Set(value As Boolean)
            mFrmClosed = value
        End Set
    End Property
#End Region

    Private Sub MyBase_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        Try
            FrmClosed = True
        Catch ex As System.Exception
            Throw
        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            If mTextCompare.Settings IsNot Nothing Then mTextCompare.Settings.StartDiaShow = True
            ' The form is disposed and marked closed only when a workspace exists; otherwise it
            ' stays open with the flag set.
            If Not mTextCompare.WorkSpace Is Nothing Then
                mTextCompare.WorkSpace.CurrentSettings.StartDiaShow = True
                Me.Dispose()
                FrmClosed = True
            End If

        Catch ex As System.Exception
            Throw
        End Try

    End Sub
    Private Sub EnableBtnShowGrafic(enabled As Boolean)
        Try
            btnOK.Enabled = enabled
        Catch ex As System.Exception
            Throw
        End Try

    End Sub
End Class
