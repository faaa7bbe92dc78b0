' Converts the XHTML fragments gathered by TextBuilderBase into text and hands them out one block
' per call. On the first call Commit converts the whole collection at once; if that fails, each
' stored fragment is later converted on its own.
Imports TextConverter.Contracts

Public Class TextBuilderANSI
    Inherits TextBuilderBase

    Private _Log As log4net.ILog = log4net.LogManager.GetLogger(Me.GetType)
    Sub New(ByVal txtConverter As TextConverter.Contracts.ITextConverter)
        MyBase.New(txtConverter)
    End Sub

    Sub New(ByVal txtConverter As TextConverter.Contracts.ITextConverter, ByVal separator As String)
        MyBase.New(txtConverter, separator)
    End Sub


    ''' <summary>
    ''' Regelt die Zuweisung Textbaustein &lt;-&gt; Knoten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetElemFromCollection() As String
        Try
            ' The first call triggers Commit, so callers only need to add elements and then fetch.
            If ProcessState = State.commitNotCalled Then
                Commit()
            End If

            SelectNextBlock()

            Select Case ProcessState
                Case State.commitOK
                    ' On success, the returned text is the next separator-delimited block selected
                    ' in the RichTextBox.
                    Return RTB.SelectedText

                Case State.commitError
                    Return SelectedText

            End Select

        Catch

        End Try
        ' A missing block, a converter failure or any exception all yield an empty string.
        Return String.Empty
    End Function


#Region "public - Function"

    Public Overrides Function Commit() As Boolean
        Try
            Dim resultText As String = String.Empty
            ' The whole collection, separators included, is converted in one call. On success the
            ' text goes into the RichTextBox for block selection. On failure, setting commitError
            ' makes the base class split the raw collection.
            If FromXHTML(Collection.ToString, resultText) Then
                ProcessState = State.commitOK
                RTB.Text = resultText

                Return True
            End If

            ProcessState = State.commitError
            RTB.Text = String.Empty

        Catch ex As Exception
            _Log.Debug(ex)
        End Try
        Return False
    End Function

#End Region

End Class
