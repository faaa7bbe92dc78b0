Option Compare Text

Imports log4net
Imports System.IO
Imports System.Drawing.Image

''' <summary>
'''   Implements some helper methods for importing images (PrileTix Image module is not used)
''' </summary>
Module ImageListHelper

  Private _log As ILog = log4net.LogManager.GetLogger(GetType(ImageListHelper))

  Public Function TryGetImageIndex(images As ImageList, key As String) As Integer
    Try
      ' IndexOfKey returns -1 for an unknown key. The catch turns any exception into -1 as well.
      Dim i As Integer = images.Images.IndexOfKey(key)
      Return i
    Catch
      _log.Warn("Image key (" & key & ") was not found")
      Return -1
    End Try
  End Function

  ''' <summary>
  '''   Adds the ImageList data to the images list. The data will always be appended in the list. When imagesList is empty images index - beginns with 0.
  '''   When keepIt is set to true and imagesList is not empty - the images start counting from the imagesList.Count.
  ''' </summary>
  ''' <param name="images">The image list to fill</param>
  ''' <param name="imagesList">Path of the xml file describing the images</param>
  ''' <param name="keepIt">True, when the existing images are kept</param>
  ''' <param name="strImageBaseName">Prefix of the image keys</param>
  Public Sub LoadImagesFromXml(images As ImageList, imagesList As String, keepIt As Boolean, strImageBaseName As String)
    Dim fi As FileInfo = New FileInfo(imagesList)
    If Not fi.Exists Then
      _log.Warn("ImportImages: Image xml (" & imagesList & ") NOT exist.")
      Return
    End If
    _log.Debug("ImportImages: Image xml (" & imagesList & ") exists.")
    'Pfad zu den Bildern
    Dim di As DirectoryInfo = New DirectoryInfo(Path.GetDirectoryName(imagesList) & "\images")
    If di.Exists Then
      _log.Debug("ImportImages: Image directory (" & di.FullName & ") exists.")
    Else
      _log.Warn("ImportImages: Image directory (" & di.FullName & ") does not exist.")
    End If
    ' The list is cleared only after the XML file was found, so a missing file leaves the existing
    ' images in place.
    Try
      'Loeschen der ImageList
      If Not keepIt Then
        images.Images.Clear()
      End If
      'Die Datei laden
      Dim xmlfile As XDocument = XDocument.Load(fi.FullName)
      ' Example: base "Tools" with image="save" and name="save.png" gives key "Tools.save" and
      ' file "images\save.png". A missing attribute throws here before any image is added,
      ' possibly after the list was cleared.
      Dim instances As List(Of Pair(Of Object, String)) = xmlfile.Descendants("image").[Select](Function(x) New Pair(Of Object, String)(IIf(strImageBaseName = String.Empty, String.Empty, strImageBaseName & ".") + x.Attribute("image").Value, x.Attribute("name").Value)).ToList()

      Dim f As FileInfo = Nothing
      For Each instance As Pair(Of Object, String) In instances
        f = New FileInfo(String.Concat(di.FullName, "\", instance.GetSecond()))
        If f.Exists Then
          Try
            ' Image.FromFile keeps the file locked until the image is disposed, so a copy is added.
            Using loaded As System.Drawing.Image = FromFile(f.FullName)
              images.Images.Add(instance.GetFirst(), New System.Drawing.Bitmap(loaded))
            End Using
            _log.Debug("Image: " + instance.GetFirst() + " was added to the images list.")
          Catch ex As Exception
            _log.Warn("File by path (" & f.FullName & ") could not be added to the images list.", ex)
          End Try
        Else
          _log.Warn("File by path (" & f.FullName & ") NOT exist.")
        End If
      Next
      _log.Debug(images.Images.Count.ToString() & " Images imported.")
    Catch ex As Exception
      _log.Error(ex.Message, ex)
    End Try
  End Sub
End Module
