Imports PrileTix.Import.Contracts
Imports TextConverter.Contracts

''' <summary>
''' TextBuilder unterstützt zur zeit nur Text Surrogate!
''' Um textelemente zu bekommen, wird von Anfang an ein Collector verwendet
''' Die Texte werden als Blöcke encodiert.
''' Ist ein Block beendet, wird er committet.
''' <para></para>Um einen sauberen Encoder aufzubauen, sollten Properties gesetzt,
''' rückgelesen und dann erst commitet werden. Der Encoder setzt Status Flags, auf die der Aufrufer reagieren kann.
''' <para></para>Hat der Aufrufer festgestellt dass nocht niemals commit() aufgerufen wurde, kann er danach auf Status
''' commitOK oder commitERROR reagieren und das ergebnis aus dem entsprechenden Collector holen.
''' Falls die Property SeparateText auf "True" gesetzt wurde, kann der Aufrufer er in einer Schleife den ElText abrufen,
''' bis ein Leerstring zurückkommt um die Textelement in Zeichenlänge an die Sätze zu verteilen.
''' <para></para>Alles in allem ist es ein textsurrogat um aus einem übergabewert von GAEB-XML z.B. zwei Element für
''' Kurztext mit identischem  Langtext zu bekommen, oder mehrere White-Papers oder eine Beschreibung mit
''' Absätzen ohne Überschriften zu erzeugen.
''' </summary>
Public Class TextBuilderRTF
  Inherits TextBuilderBase

  Private hl As log4net.ILog = log4net.LogManager.GetLogger(Me.GetType())

  Sub New(ByVal txtConverter As ITextConverter)
    MyBase.New(txtConverter)
  End Sub

  Sub New(ByVal txtConverter As ITextConverter, ByVal separator As String)
    MyBase.new(txtConverter, separator)
  End Sub

  ''' <summary>
  ''' Commits lazily on the first call, then hands out one block per call: RTF after a successful
  ''' conversion, plain text after a failed one, otherwise an empty string.
  ''' </summary>
  Public Overrides Function GetElemFromCollection() As String
    Try
      If ProcessState = State.commitNotCalled Then
        Commit()
      End If
      Dim hasBlock As Boolean = SelectNextBlock()
      Select Case ProcessState
        Case State.commitOK
          If Not hasBlock Then Return String.Empty
          Return RemoveCrLf(RTB.SelectedRtf)
        Case State.commitError
          Return SelectedText
      End Select
    Catch ex As Exception
      ' Logged only at Debug level, then rethrown to the caller.
      hl.Debug(ex)
      Throw
    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Example: a block ending in "\par", CR, "}" loses its last two characters, CR and "}", and ends
  ''' in "\par".
  ''' </summary>
  Private Function RemoveCrLf(ByVal s As String) As String
    Try
      If s.EndsWith("\par" + Chr(13) + "}") Then
        Return s.Remove(s.Length - 2)
      Else
        Return s
      End If
    Catch ex As Exception
      hl.Debug(ex)
    End Try
    Return s
  End Function

  ''' <summary>
  ''' An exception is logged and yields False without changing ProcessState, so a builder that never
  ''' committed stays in commitNotCalled.
  ''' </summary>
  Public Overrides Function Commit() As Boolean
    Dim ret As String
    Try
      ret = String.Empty
      If FromXHTML(Collection.ToString, ret) Then
        RTB.Rtf = ret
        ProcessState = State.commitOK
        Return True
      Else
        RTB.Text = String.Empty
        ProcessState = State.commitError
      End If
    Catch ex As Exception
      hl.Debug(ex)
    End Try
    Return False
  End Function

End Class
