' Stand-in for the TX Text Control editor (TXTextControl.TextControl): a RichTextBox that loads and
' saves its text as RTF (handed on to the RichTextBox), loads HTML/XHTML (paragraphs, line breaks,
' bold, italic and underline, handed on as RTF) and saves XHTML (one paragraph a line). Called members only.
Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Xml

Namespace TXTextControl

    Public Class TextControl
        Inherits RichTextBox

        Private Shared ReadOnly BlockElements As String() = {"p", "div", "li", "tr", "h1", "h2", "h3", "h4", "h5", "h6", "table", "ul", "ol"}

        Public Property ViewMode As ViewMode = ViewMode.PageView

        ''' <summary>Replaces the content with text in the given format.</summary>
        Public Overloads Sub Load(text As String, format As StringStreamType)
            If format = StringStreamType.RichTextFormat Then
                Rtf = text
                Return
            End If
            Dim runs As New List(Of KeyValuePair(Of String, FontStyle))
            Try
                ReadMarkup(If(text, String.Empty), runs)
            Catch ex As XmlException
                ' Not well-formed (HTML entities, unclosed tags): the text without its tags.
                runs.Clear()
                runs.Add(New KeyValuePair(Of String, FontStyle)(WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", String.Empty)), FontStyle.Regular))
            End Try
            ' The runs are handed on to the RichTextBox as RTF, which it reads with their styles.
            Dim sb As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 " & Font.Name & ";}}\f0")
            For Each run In runs
                sb.Append(If(run.Value.HasFlag(FontStyle.Bold), "\b", "\b0")).Append(If(run.Value.HasFlag(FontStyle.Italic), "\i", "\i0")).Append(If(run.Value.HasFlag(FontStyle.Underline), "\ul ", "\ul0 "))
                For Each c In run.Key
                    Select Case c
                        Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(c)
                        Case ChrW(10) : sb.Append("\par ")
                        Case ChrW(32) To ChrW(126) : sb.Append(c)
                        Case Else : sb.Append("\u").Append(CShort(AscW(c))).Append("?")
                    End Select
                Next
            Next
            Rtf = sb.Append("}").ToString()
        End Sub

        ''' <summary>Gives the content in the given format.</summary>
        Public Sub Save(ByRef text As String, format As StringStreamType)
            If format = StringStreamType.RichTextFormat Then
                text = Rtf
                Return
            End If
            Dim sb As New StringBuilder("<html xmlns=""http://www.w3.org/1999/xhtml""><body>")
            For Each line In Lines
                sb.Append("<p>").Append(WebUtility.HtmlEncode(line)).Append("</p>")
            Next
            text = sb.Append("</body></html>").ToString()
        End Sub

        ''' <summary>Reads an XHTML fragment into runs of text and style, whitespace collapsed as a browser does.</summary>
        Private Shared Sub ReadMarkup(text As String, runs As List(Of KeyValuePair(Of String, FontStyle)))
            Dim settings As New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment, .DtdProcessing = DtdProcessing.Ignore}
            Dim styles As New Stack(Of FontStyle)
            styles.Push(FontStyle.Regular)
            Dim pendingBreak As Boolean = False
            Using reader = XmlReader.Create(New IO.StringReader(text), settings)
                While reader.Read()
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            Dim name = reader.LocalName.ToLowerInvariant()
                            If name = "br" Then
                                AddText(runs, vbLf, styles.Peek(), False)
                                pendingBreak = False
                            ElseIf Array.IndexOf(BlockElements, name) >= 0 Then
                                pendingBreak = True
                            End If
                            If Not reader.IsEmptyElement Then styles.Push(styles.Peek() Or StyleOf(name, reader.GetAttribute("style")))
                        Case XmlNodeType.EndElement
                            styles.Pop()
                            If Array.IndexOf(BlockElements, reader.LocalName.ToLowerInvariant()) >= 0 Then pendingBreak = True
                        Case XmlNodeType.Text, XmlNodeType.CDATA, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace
                            Dim value = Regex.Replace(reader.Value, "\s+", " ")
                            If value.Trim().Length = 0 AndAlso pendingBreak Then Continue While
                            AddText(runs, value, styles.Peek(), pendingBreak)
                            pendingBreak = False
                    End Select
                End While
            End Using
        End Sub

        Private Shared Sub AddText(runs As List(Of KeyValuePair(Of String, FontStyle)), value As String, style As FontStyle, newLine As Boolean)
            Dim atLineStart = runs.Count = 0 OrElse runs(runs.Count - 1).Key.EndsWith(vbLf)
            If newLine AndAlso Not atLineStart Then
                Dim last = runs(runs.Count - 1)
                runs(runs.Count - 1) = New KeyValuePair(Of String, FontStyle)(last.Key.TrimEnd(" "c), last.Value)
                runs.Add(New KeyValuePair(Of String, FontStyle)(vbLf, last.Value))
                atLineStart = True
            End If
            If atLineStart Then value = value.TrimStart(" "c)
            If value.Length > 0 Then runs.Add(New KeyValuePair(Of String, FontStyle)(value, style))
        End Sub

        Private Shared Function StyleOf(name As String, css As String) As FontStyle
            Dim style As FontStyle = FontStyle.Regular
            css = If(css, String.Empty).Replace(" ", String.Empty).ToLowerInvariant()
            If name = "b" OrElse name = "strong" OrElse css.Contains("font-weight:bold") Then style = style Or FontStyle.Bold
            If name = "i" OrElse name = "em" OrElse css.Contains("font-style:italic") Then style = style Or FontStyle.Italic
            If name = "u" OrElse css.Contains("text-decoration:underline") Then style = style Or FontStyle.Underline
            Return style
        End Function

    End Class

End Namespace
