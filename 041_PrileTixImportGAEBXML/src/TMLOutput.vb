' Two ITMLOutput buffers keep TML XML in memory: TMLOutputSB in a StringBuilder and
' TMLOutputStream in a MemoryStream. A caller gets a writer from CreateXMLWriter, writes, and then
' calls WriteToFile with that writer so it is flushed first, or calls ToXDocument.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' Dispose all ITMLOutput-Objects after usage
''' </summary>
''' <remarks></remarks>
Public Class TMLOutputSB
    Implements ITMLOutput

    Dim MemoryStream As New StringBuilder

    Public Sub New(ByVal settings As XmlWriterSettings)
        ' The writer created here is discarded; output reaches the buffer only through writers
        ' that callers get from CreateXMLWriter.
        CreateXMLWriter(settings)

    End Sub
    Public Function CreateXMLWriter(ByVal settings As XmlWriterSettings) As XmlWriter Implements ITMLOutput.CreateXMLWriter
        Return XmlWriter.Create(MemoryStream, settings)
    End Function

    Public Sub WriteToFile(ByVal path As String, ByVal writer As XmlWriter) Implements ITMLOutput.WriteToFile
        If writer IsNot Nothing Then
            writer.Flush()
        End If
        File.WriteAllText(path, MemoryStream.ToString)

    End Sub

    Public Function ToXDocument() As XDocument Implements ITMLOutput.ToXDocument
        ' Content that is incomplete or not flushed makes Parse throw, and the exception goes to
        ' the caller.
        Return XDocument.Parse(MemoryStream.ToString)

    End Function
End Class

Public Class TMLOutputStream
    Implements ITMLOutput

    Dim MemoryStream As System.IO.Stream = New System.IO.MemoryStream()

    Public Sub New()

    End Sub
    Public Function CreateXMLWriter(ByVal settings As XmlWriterSettings) As XmlWriter Implements ITMLOutput.CreateXMLWriter
        Return XmlWriter.Create(MemoryStream, settings)
    End Function

    Public Sub WriteToFile(ByVal path As String, ByVal writer As XmlWriter) Implements ITMLOutput.WriteToFile
        Try

            If writer IsNot Nothing Then
                writer.Flush()
            End If

            Using fs As IO.FileStream = IO.File.Create(path)
                ' The writer leaves the position at the end, so the stream is rewound before the
                ' copy.
                MemoryStream.Seek(0, SeekOrigin.Begin)
                MemoryStream.CopyTo(fs)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function ToXDocument() As XDocument Implements ITMLOutput.ToXDocument
        Try
            MemoryStream.Seek(0, SeekOrigin.Begin)
            ' Any load failure is swallowed, and an empty XDocument is returned.
            Return XDocument.Load(MemoryStream)
        Catch ex As Exception

        End Try
        Return New XDocument

    End Function
End Class
