' Stores converter settings in a "GAEBKonverterSettings" element that is a direct child of the
' destination document's root element, which is the first item of Descendants(). Subclasses fill
' it in through SetSettings. SettingsElementGetOrCreate adds the element when it is absent, and
' DeleteSettings removes it. Errors are logged as warnings rather than thrown, and lookups return
' Nothing on failure.
Imports System.Xml.Linq
Imports log4net

Public MustInherit Class ConvertSettingsBase
    Implements IConvertSettings

    Protected Const SETTINGS_ELEMENT_NAME As String = "GAEBKonverterSettings"

    Private _DestStructure As IDocumentStructure = Nothing

    Protected _Log As ILog = Nothing

    Public MustOverride Sub SetSettings() Implements IConvertSettings.SetSettings

    ''' <summary>
    ''' A null structure throws ArgumentOutOfRangeException, which the catch rethrows, so no
    ''' instance exists without a document structure.
    ''' </summary>
    Public Sub New(destStructure As IDocumentStructure)
        Try
            If (destStructure Is Nothing) Then
                Throw New ArgumentOutOfRangeException("destStructure", "Bitte geben Sie die Dokumentstruktur mit an.")
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Me._DestStructure = destStructure
        Me._Log = log4net.LogManager.GetLogger(GetType(ConvertSettingsBase))
    End Sub

    Public Sub DeleteSettings() Implements IConvertSettings.DeleteSettings
        Try
            Dim el = SettingsElement()
            If (el IsNot Nothing) Then
                el.Remove()
            End If
        Catch ex As Exception
            _Log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the document has no root or the root has no settings child.
    ''' </summary>
    Protected Function SettingsElement() As XElement
        Try
            Dim comment As XElement = _DestStructure.Doc.Descendants().FirstOrDefault()
            If (comment Is Nothing) Then
                Return Nothing
            End If
            Return comment.Element(SETTINGS_ELEMENT_NAME)
        Catch ex As Exception
            _Log.Warn(ex)
            Return Nothing
        End Try
    End Function

    Private Function getMetaInfo() As XElement
        Try
            Return _DestStructure.Doc.Descendants().FirstOrDefault()
        Catch ex As Exception
            _Log.Warn(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' If the document has no root, Add throws and the exception is logged. Nothing is then
    ''' returned instead of a new element.
    ''' </summary>
    Protected Function SettingsElementGetOrCreate() As XElement
        Dim retVal As XElement = Nothing
        Try
            retVal = SettingsElement()
            If (retVal Is Nothing) Then
                getMetaInfo.Add(New XElement(SETTINGS_ELEMENT_NAME))
                retVal = SettingsElement()
            End If
        Catch ex As Exception
            _Log.Warn(ex)
        End Try
        Return retVal
    End Function

End Class
