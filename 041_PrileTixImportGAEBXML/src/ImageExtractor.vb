' Turns Base64 image data held in XML nodes into files, which are written next to the source file.
' They go to the temp folder instead when the AppDomain's permission set lacks write access to
' that directory. The constructor fixes the target directory and base file name once. ExtractImage
' reads the node's attributes into an Image, asks GetImagePath for a numbered path and writes the
' decoded bytes there. The counter is kept per instance, so one extractor should handle all images
' of one source file.
Imports log4net
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports System.Xml.Linq

Friend NotInheritable Class ImageExtractor

    Private _log As ILog = LogManager.GetLogger(Me.GetType())
    Private _directory As String = String.Empty
    ''' <summary>
    ''' Shared by every ExtractImage call on this instance; it only grows, so numbers are not reused
    ''' within one extractor.
    ''' </summary>
    Private _counter As Integer = 0
    Private _baseName As String = String.Empty

    Public Sub New(sourceFile As FileInfo)
        Try
            _directory = sourceFile.Directory.FullName
            Dim permissions As PermissionSet
            Dim writePermission As New FileIOPermission(FileIOPermissionAccess.Write, _directory)
            permissions = New PermissionSet(PermissionState.None)
            permissions.AddPermission(writePermission)
            ' The write permission is tested as a subset of the AppDomain's grant set; if that
            ' test fails, images go to the temp path instead.
            If Not permissions.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet) Then
                _directory = Path.GetTempPath()
            End If
            _baseName = Path.GetFileNameWithoutExtension(sourceFile.FullName)
            _counter = 0
        Catch ex As Exception
            _log.Debug(ex)
        End Try
    End Sub

    Private Function GetImagePath(image As PrileTix.Import.GAEBXML.Image) As String
        Try
            ' The counter advances only for images without a name, so successive unnamed images
            ' get distinct numbers; named images reuse the current value.
            If image.Name.Length = 0 Then
                _counter += 1
            End If
            Dim fileName As String = _baseName & "" & _counter.ToString("") & image.Extension
            Return Path.Combine(_directory, image.NameAndExtension(fileName))
        Catch ex As Exception
            _log.Warn(ex)
            ' An empty result makes the FileInfo construction in ExtractImage throw, so that call
            ' ends by returning Nothing.
            Return String.Empty
        End Try
    End Function

    Public Function ExtractImage(node As XElement) As FileInfo
        Dim ns As XNamespace = XNamespace.Get(String.Empty)
        Dim encodingName As XName = ns.GetName("")
        Dim typeName As XName = ns.GetName("")
        Dim widthName As XName = ns.GetName("")
        Dim alignName As XName = ns.GetName("")
        Dim borderName As XName = ns.GetName("")
        Dim hspaceName As XName = ns.GetName("")
        Dim vspaceName As XName = ns.GetName("")
        Try
            Dim image As New PrileTix.Import.GAEBXML.Image With {
                .Node = node,
                .Encoding = XElementExtensions.GetAttributeValue(node, encodingName),
                .type = XElementExtensions.GetAttributeValue(node, typeName),
                .width = XElementExtensions.GetAttributeValue(node, widthName),
                .Text = node.Value,
                .align = XElementExtensions.GetAttributeValue(node, alignName),
                .border = ParseInteger(XElementExtensions.GetAttributeValue(node, borderName)),
                .hspace = XElementExtensions.GetAttributeValue(node, hspaceName),
                .vspace = XElementExtensions.GetAttributeValue(node, vspaceName)
            }
            Dim imageFile As FileInfo = Nothing
            ' Only this branch decodes the node text as Base64 and writes a file; the other branch
            ' logs a warning and returns Nothing.
            If image.Encoding = "" Then
                imageFile = New FileInfo(GetImagePath(image))
                Dim data As Byte() = Convert.FromBase64String(image.Text)
                File.WriteAllBytes(imageFile.FullName, data)
            Else
                _log.Warn(String.Format("", image.Encoding))
            End If
            Return imageFile
        Catch ex As Exception
            _log.Warn(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Empty, non-numeric or out-of-range text yields 0.
    ''' </summary>
    Private Function ParseInteger(value As String) As Integer
        Dim result As Integer = 0
        If Integer.TryParse(value, result) Then
            Return result
        End If
        Return 0
    End Function
End Class
