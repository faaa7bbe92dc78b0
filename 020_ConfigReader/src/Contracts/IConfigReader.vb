Imports System.IO
Imports System.Xml

Namespace Contracts

    ''' <summary>
    ''' Reads an XML settings file as sections of key/value entries.
    ''' </summary>
    Public Interface IConfigReader
        Inherits IDisposable

        ''' <summary>
        ''' Receives an error before it is thrown, or instead of it where a default is returned.
        ''' </summary>
        Delegate Sub ExceptionHandler(ex As Exception)

        ReadOnly Property ConfigFile As FileInfo
        Sub Reload()
        Function GetSection(section As String) As XmlNode
        Function GetValues(section As String) As Dictionary(Of String, String)
        Function GetValue(section As String, key As String, [default] As String) As String

    End Interface

    ''' <summary>
    ''' Reads an XML settings file as sections of typed entries.
    ''' </summary>
    Public Interface IConfigReaderGeneric

        ReadOnly Property ConfigFile As FileInfo
        Sub Reload()
        Function GetSection(section As String) As XmlNode
        Function GetValuesString(section As String) As Dictionary(Of String, String)
        Function GetValues(section As String) As Dictionary(Of String, Tuple(Of Object, Type))
        Function GetValue(Of T)(section As String, key As String, [default] As T) As T

    End Interface

    ''' <summary>
    ''' Section and entry names of the program's settings, and the placeholders in its values.
    ''' </summary>
    Public NotInheritable Class Constants

        Private Sub New()
        End Sub

        Public Const UicSectionGeneral As String = "General"
        Public Const UicItemUriToLoad As String = "UriToLoad"
        Public Const UicItemEditorWidth As String = "EditorWidth"
        Public Const UicItemEditorHeight As String = "EditorHeight"
        Public Const UicItemDurationVisibleInfo As String = "DurationVisibleInfo"
        Public Const UicValuePath As String = "{Path}"
        Public Const UicValueVersion As String = "{Version}"

    End Class

End Namespace
