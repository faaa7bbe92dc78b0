Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports ObjectFactory.Contracts
Imports TextConverter.Contracts
Imports Xunit

''' <summary>
''' The conversions that the GAEB XML importer (041) asks of the text converters: it resolves them from
''' the factory as "TextConverter.ANSI" and "TextConverter.RTF" and converts the GAEB text elements,
''' collected as XHTML fragments each followed by a separator, with FromXHTML.
''' </summary>
Public Class TextConverterTests

    Private Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(TextConverterTests).Assembly.Location)
    ' The importer's separator is a hidden string; its stand-in gives the id's digits.
    Private Const Separator As String = "-1602951574"
    Private Shared ReadOnly Gaeb As XNamespace = "http://www.gaeb.de/GAEB_DA_XML/200407"

    Private Shared Function Resolve(key As String) As ITextConverter
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(OutDir, "ObjectFactory.dll"))
        Dim factory = DirectCast(asm.CreateInstance("ObjectFactory.Factory", True, BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), IObjectFactory)
        factory.LoadMappings(New FileInfo(Path.Combine(OutDir, "TextConverter.Tests.Mappings.xml")))
        Return factory.Resolve(Of ITextConverter)(key, Nothing)
    End Function

    ''' <summary>Two GAEB text elements, their inner XML collected as the importer's TextBuilder does.</summary>
    Private Shared Function Collection(detail As String) As String
        Dim texts = {
            New XElement(Gaeb + "Text",
                New XElement(Gaeb + "p", New XElement(Gaeb + "span", "Mauerwerk aus "), New XElement(Gaeb + "span", New XAttribute("style", "font-weight:bold;"), "Kalksandstein")),
                New XElement(Gaeb + "p", New XElement(Gaeb + "span", detail), New XElement(Gaeb + "br"), New XElement(Gaeb + "span", "liefern und einbauen"))),
            New XElement(Gaeb + "TextOutlTxt", New XElement(Gaeb + "p", New XElement(Gaeb + "span", "Innenwand")))}
        Dim sb As New StringBuilder
        For Each elem In texts
            Using reader = elem.CreateReader
                reader.MoveToContent()
                sb.Append(reader.ReadInnerXml & Separator)
            End Using
        Next
        Return sb.ToString()
    End Function

    Private Shared Function Blocks(text As String) As String()
        Return text.Split({Separator}, StringSplitOptions.None).Select(Function(b) b.Replace(vbCr, "").Trim(vbLf(0), " "c)).ToArray()
    End Function

    <Fact>
    Public Sub AnsiConverterGivesTheGaebTextsAsPlainText()
        Dim output As String = Nothing
        Assert.True(Resolve("TextConverter.ANSI").FromXHTML(Collection("Dicke 24 cm, Mörtel {MG II}"), output))
        Assert.Equal({"Mauerwerk aus Kalksandstein" & vbLf & "Dicke 24 cm, Mörtel {MG II}" & vbLf & "liefern und einbauen", "Innenwand", ""}, Blocks(output))
    End Sub

    ''' <summary>
    ''' ASCII text here: Mono's RichTextBox writes other characters and "}" unescaped into its RTF, and
    ''' the converter passes its RTF through one.
    ''' </summary>
    <Fact>
    Public Sub RtfConverterGivesTheGaebTextsAsRtfWithTheirEmphasis()
        Dim output As String = Nothing
        Assert.True(Resolve("TextConverter.RTF").FromXHTML(Collection("Dicke 24 cm"), output))
        Assert.StartsWith("{\rtf", output)
        Using box As New RichTextBox
            box.Rtf = output
            Assert.Equal({"Mauerwerk aus Kalksandstein" & vbLf & "Dicke 24 cm" & vbLf & "liefern und einbauen", "Innenwand", ""}, Blocks(box.Text))
            box.Select(box.Text.IndexOf("Kalksandstein"), 5)
            Assert.True(box.SelectionFont.Bold)
            box.Select(box.Text.IndexOf("Dicke"), 5)
            Assert.False(box.SelectionFont.Bold)
        End Using
    End Sub

End Class
