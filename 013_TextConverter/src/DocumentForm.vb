' Hosts a borderless, off-taskbar form that converts documents between HTML, XML/XHTML and RTF
' through a TX Text Control editor. LoadDocument fills the editor from a string in the given
' format, and SaveDocument reads the editor back out in the requested format. The editor lives in
' the shared field _TxTextControl and is created lazily, on the first visibility change or the
' first load. SaveDocument uses that field without creating it, so a load or a show must come
' first. The temp-file helpers keep one temporary file per form, which is deleted when the form
' closes.
Imports TextConverter.Contracts
Imports log4net
Imports TXTextControl

Friend Class DocumentForm
    Implements ConversionKind


    Public Sub New()
        MyBase.New
        Initialize
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
    End Sub


    Private Sub Initialize(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' A zero size keeps the form out of sight until LoadDocument enlarges it.
            Size = New System.Drawing.Size(0,0)
            Text = Text & Now.ToString
        Catch ex As Exception
            _Log.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stays Nothing until CreateTXTextControl runs, and is reused after that.
    ''' </summary>
    Private _TxTextControl As TXTextControl.TextControl

    'only create TXTextControl when we really need it, otherwise, target window will fail (at least on x64 platform)
    Private Sub CreateTXTextControl()
        Try
            ' The guard makes repeated calls harmless, which matters because VisibleChanged fires
            ' on both show and hide and every LoadDocument calls this method.
            If Not _TxTextControl Is Nothing Then Exit Sub
            MainTabs.SelectedTab = SecondTab
            _TxTextControl = New TXTextControl.TextControl
            _TxTextControl.Dock = DockStyle.Fill
            _TxTextControl.Visible = True
            SecondTab.Controls.Add(_TxTextControl)
            _TxTextControl.Parent = SecondTab
            _TxTextControl.ViewMode = ViewMode.WebLayout
            ' Forces the control to get its handle, so Load works even if the form was never
            ' shown.
            If Not _TxTextControl.Created Then _TxTextControl.CreateControl
            Me.Refresh
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "TextControl Error")
            _Log.Error(ex)
        End Try
    End Sub

    Private Sub DocumentForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        DeleteTempfile
    End Sub

    Private Sub DocumentForm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        Try
            CreateTXTextControl()
        Catch ex As Exception
            _Log.Warn(ex)
        End Try
    End Sub


#Region " ConversionKind Members "

    Private _Log As ILog = LogManager.GetLogger(GetType(DocumentForm))

    ''' <summary>
    ''' Load text into editor
    ''' </summary>
    ''' <param name="sourceType">Source type</param>
    ''' <param name="text">Text to load</param>
    ''' <returns>TRUE, if success</returns>
    Friend Function LoadDocument( sourceType As ConversionKind.DocumentFormat, text As String) As Boolean implements ConversionKind.LoadDocument
        Try
            CreateTXTextControl()
            ' If either side is under 1000, both sides are set to 1000. For example, 0x0 from
            ' Initialize becomes 1000x1000, and 1200x800 also becomes 1000x1000.
            If (Width < 1000) OrElse (Height < 1000) Then
                Width = 1000
                Height = 1000
            End If
            Dim ret As Boolean = True
            Select Case sourceType
                Case ConversionKind.DocumentFormat.Html
                    _TxTextControl.Load(text, StringStreamType.HTMLFormat)
                Case ConversionKind.DocumentFormat.XmlXhtml
                    _TxTextControl.Load(text,StringStreamType.XMLFormat)
                    ret = True
                Case ConversionKind.DocumentFormat.Rtf
                    _TxTextControl.Load(text, StringStreamType.RichTextFormat)
                Case Else
                    ret = False
            End Select
            ' Only an unsupported format reaches this point with False, and the whole input text
            ' is logged.
            If (Not ret) Then _Log.Warn(String.Format("Can't load text '{0}' into the editor!", text))
            Return ret
        Catch ex As Exception
            _Log.Warn(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Load content of editor into variable text
    ''' </summary>
    ''' <param name="targetType">Source type</param>
    ''' <param name="text">Text to save</param>
    ''' <returns>TRUE, if success</returns>
    Friend Function SaveDocument( targetType As ConversionKind.DocumentFormat,  ByRef text As String) As Boolean implements ConversionKind.SaveDocument
        Try
            Select Case targetType
                Case ConversionKind.DocumentFormat.Html
                    ' Returns the control's Text property rather than saving in HTML format.
                    text = _TxTextControl.Text
                Case ConversionKind.DocumentFormat.XmlXhtml
                    _TxTextControl.Save(text, StringStreamType.XMLFormat)
                Case ConversionKind.DocumentFormat.Rtf
                    Dim buffer As String = String.Empty
                    _TxTextControl.Save(buffer, StringStreamType.RichTextFormat)
                    ' RTF is passed through NotesBox, so the caller gets the RTF as that box
                    ' re-emits it. Text is cleared first so earlier content does not carry over.
                    NotesBox.Text = String.Empty
                    NotesBox.Rtf = buffer
                    text = NotesBox.Rtf
                Case Else
                    Return False
            End Select
            Return True
        Catch ex As Exception
            _Log.Debug(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Temporary file"

    Private _Path As String = String.Empty
    Private _Uri As Uri


    Private Function GetTempUri(  ) As Uri
        ' _Uri is built only while _Path is empty, since GetTempPath sets _Path. Later calls
        ' return the cached Uri.
        If _Path.Length = 0 Then
            _Uri = New Uri(GetTempPath)
        End If
        Return _Uri
    End Function

    Private Function GetTempPath(  ) As String
        ' Removes the previous temp file before a new one is created, so only one file is kept per
        ' form.
        DeleteTempfile
        _Path = System.IO.Path.GetTempFileName
        Return _Path
    End Function

    Private Sub DeleteTempfile(  )
        Try
            ' Errors are swallowed, so closing the form never fails here.
            If System.IO.File.Exists(_Path) Then System.IO.File.Delete(_Path)
        Catch
        End Try
    End Sub

    Private Function CreateStream( s As String) As System.IO.Stream
        Try
            Dim ms As System.IO.Stream = New System.IO.MemoryStream
            Dim w As New System.IO.StreamWriter(ms)
            w.Write(s)
            w.Flush
            ' Rewinds the stream so readers start at the first byte. The writer is not disposed,
            ' because that would close the MemoryStream.
            ms.Position = 0
            Return ms
        Catch ex As Exception
            _Log.Warn(ex)
            Return Nothing
        End Try
    End Function

#End Region

End Class
