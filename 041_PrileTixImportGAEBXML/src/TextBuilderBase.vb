Imports System.Text
Imports TextConverter.Contracts
Imports System.Windows.Forms

''' <summary>
''' Collects XHTML fragments, each followed by a separator, converts them, and returns them in
''' insertion order. Add all elements before the first GetElemFromCollection; later additions are
''' not reflected.
''' </summary>
Public MustInherit Class TextBuilderBase

    Private myCollection As New StringBuilder
    Private _Log As log4net.ILog = log4net.LogManager.GetLogger((Me.GetType))
    Private txtConverter As TextConverter.Contracts.ITextConverter = Nothing
#Region "New-Block"

    Private myRTB As RichTextBox
    Private addedElemCount As Integer = 0

    Private myProcessState As State = State.commitNotCalled
    'Suchen und markieren -> Textstring in Array
    Private separatedStrings As String()
    'der TrennString
    Private separator As String
    'Die letzte Suchposition zur Steuerung von SelectText
    Private aPosContainer As Integer = 0
    Private aFindPos As Integer = 0
    ''' <summary>
    ''' Starts at -1, so the first SelectNextStringarrayBlock moves to index 0.
    ''' </summary>
    Private elemCounter As Integer = -1
#End Region

    Public MustOverride Function Commit() As Boolean

    Public MustOverride Function GetElemFromCollection() As String

    Sub New(ByVal txtConverter As TextConverter.Contracts.ITextConverter)
        Me.New(txtConverter, StringTable.GetString(-1602951574))
    End Sub

    Sub New(ByVal txtConverter As TextConverter.Contracts.ITextConverter, ByVal separator As String)
        MyBase.New()
        Me.txtConverter = txtConverter
        InitializeRichTextBox()
        InitializeSeparator(separator)

    End Sub

#Region "Status Textverkörper"

    ''' <summary>
    '''Zuweisung des Status vom Ablauf: Hole alle Knoten,
    '''Zuweisung mappen/Inhaltlich richtig einfügen/Separator einfügen/Text aus der Box abholen, jeden Text einem Knoten zuweisen 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Enum State
        commitNotCalled
        commitOK
        commitError
    End Enum

    ''' <summary>
    ''' Setzen des Status und im Fehlerfall füllen des Arrays
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected Property ProcessState As State
        Get
            Return myProcessState
        End Get
        Set(ByVal value As State)
            myProcessState = value
            ' Entering commitError builds the fragment array from the collection as it is now; it
            ' is built only once.
            If value = State.commitError Then
                DeterminateStringArray()
            End If
        End Set
    End Property

#End Region

#Region "array from commited string"
    Private Sub DeterminateStringArray()
        If separatedStrings Is Nothing Then
            Try
                'trenne die Nodes in separate Zeilen auf
                Dim sep As String() = {StringBuilderSeparator()}
                ' StringSplitOptions.None keeps empty fragments, so indices match insertion order.
                ' The trailing separator adds one empty last element: "a|b|" gives "a", "b", "".
                separatedStrings = Me.myCollection.ToString.Split(sep, StringSplitOptions.None)
            Catch ex As Exception
                _Log.Debug(ex)
            End Try
        End If
    End Sub

    Private Function StringBuilderSeparator() As String
        Return separator
    End Function
    Private Sub InitializeSeparator(ByVal separator As String)
        Me.separator = separator
    End Sub

#End Region


#Region "Textcollection"

    Public ReadOnly Property Count As Integer
        Get
            Return addedElemCount
        End Get
    End Property

    ''' <summary>
    ''' Füllt den Stringbuilder mit Ausgabe der Eigenschaft .text,wenn nicht get->''
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeRichTextBox()
        Try
            myRTB = New RichTextBox()
            'anzeige markierung
            myRTB.HideSelection = True
            'cursor control
            myRTB.Cursor = Cursors.WaitCursor
        Catch ex As Exception
            _Log.Debug(ex)
        End Try

    End Sub

    Public Sub AddElemToTextCollection(ByVal elem As XElement)
        Try
            Dim str As String = String.Empty
            ' ReadInnerXml takes the content without the element's own tag, so child markup stays
            ' in the fragment.
            Using reader = elem.CreateReader
                reader.MoveToContent()
                'TRUE:liest nur den InnerText, FALSE: liest das branch ab der 1.Ebene ein. 
                str = reader.ReadInnerXml

            End Using
            'hänge den Separator nach dem Inhalt an
            myCollection.Append(str & StringBuilderSeparator())
            addedElemCount += 1
        Catch ex As Exception
            _Log.Debug(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stringberechnung Inhalte richtig anordnen - Text-435
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property Collection As StringBuilder
        Get
            Return myCollection

        End Get

    End Property

    ''' <summary>
    '''  einlesen in die RichTextbox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property RTB As RichTextBox
        Get
            Return myRTB

        End Get

    End Property
#End Region

#Region "public - Function"

    ''' <summary>
    ''' schreibe formatierten Text in Collection (in Form von Elemnode)
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="resultText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function FromXHTML(ByRef source As String, ByRef resultText As String) As Boolean
        Try
            resultText = String.Empty

            ' Any converter failure or exception returns False and is logged at Debug level only.
            If txtConverter.FromXHTML(source, resultText) = True Then
                Return True
            End If
            _Log.Debug(StringTable.GetString(-1602951578))
        Catch ex As Exception
            _Log.DebugFormat(StringTable.GetString(-1602951596), ex.Message)

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Sequenziell anspringen aller Elemente
    ''' </summary>
    ''' <remarks></remarks>

    Protected Function SelectNextBlock() As Boolean
        Select Case ProcessState
            Case State.commitOK
                Return SelectNextRtfBlock()

            Case State.commitError
                Return SelectNextStringarrayBlock()
            Case State.commitNotCalled
                _Log.Warn(StringTable.GetString(-1602946581))
        End Select
        Return False

    End Function

    Private Function SelectNextRtfBlock() As Boolean
        Try
            ' Runs while aFindPos is 0, that is before the first search or after a separator found
            ' at position 0.
            If aFindPos = 0 Then
                RTB.HideSelection = True
                RTB.Cursor = Cursors.WaitCursor
            End If

            ' Searches from the end of the previous separator. Example: with "|", the text
            ' "ab|cd|" selects "ab" first, aPosContainer becomes 3, and the next call selects
            ' "cd".
            aFindPos = RTB.Find(StringBuilderSeparator(), aPosContainer, RichTextBoxFinds.NoHighlight)
            ' Without a further separator the selection is cleared. aPosContainer is not reset, so
            ' later calls keep returning False.
            If aFindPos < 0 Then
                RTB.SelectionStart = 0
                RTB.SelectionLength = 0
                Return False
            End If

            RTB.SelectionStart = aPosContainer
            RTB.SelectionLength = aFindPos - aPosContainer

            aPosContainer = aFindPos + StringBuilderSeparator().Length
            Return True
        Catch ex As Exception
            _Log.Debug(ex)
        End Try
        Return False
    End Function

    Private Function SelectNextStringarrayBlock() As Boolean
        ' The index advances on every call, and SelectedText reads separatedStrings at it, so a
        ' call past the last element throws there.
        elemCounter += 1
        Return True
    End Function

#End Region

#Region "private - Function"

    ''' <summary>
    ''' gibt den Text formatiert ggf. in Zeichenlänge des Fensters zurück
    '''siehe ControlBoxController-Text
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property SelectedText As String
        Get
            Dim selText As String = String.Empty

            Try
                ' A fragment the converter rejects raises an exception carrying the fragment text
                ' instead of being returned raw.
                If FromXHTML(separatedStrings(elemCounter), selText) Then
                    Return selText
                End If
                Throw New Exception(String.Format(StringTable.GetString(-1602946716), separatedStrings(elemCounter)))
            Catch
                Throw
            End Try

        End Get
    End Property

#End Region
End Class
