' Holds a product id, version, update address, release flag and an executable path that must
' already exist, and turns the first four into one command-line string. FileName returns the path
' and ToString returns the arguments, so a caller reads both to launch the file.
Imports System.IO
Imports System.Text

''' <summary>
''' Immutable arguments item.
''' </summary>
Public Class CommandBuilder

    Private _Id As Guid = Nothing
    Private _CurrentVersion As Version = Nothing
    Private _Address As Uri = Nothing
    Private _OnlyRelease As Boolean = False
    Private _FileName As String = String.Empty

    ''' <summary>
    ''' Creates instance of immutable arguments item.
    ''' </summary>
    ''' <param name="id">Product id.</param>
    Public Sub New(id As Guid, version As Version, address As Uri, onlyRelease As Boolean, fileName As String)

        Try

            _Id = id
            _CurrentVersion = version
            _Address = address
            _OnlyRelease = onlyRelease

            If Not File.Exists(fileName) Then

                Throw New ArgumentException("File " + fileName + " is not exist!")

            End If

            ' Wraps the path in double quotes, so a path containing spaces stays one token.
            _FileName = Chr(34) + fileName + Chr(34)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Get filename of arguments item.
    ''' </summary>
    Public Function FileName() As String

        Return _FileName

    End Function

    Public Overrides Function ToString() As String

        Try

            Dim sb As New StringBuilder

            ' A Nothing version or address makes ToString throw, and the catch rethrows it.
            sb.Append("-id=" + _Id.ToString)
            sb.Append(" -v=" + _CurrentVersion.ToString)
            sb.Append(" -uri=" + _Address.ToString)
            ' Boolean text gives, for example, " -o=True".
            sb.Append(" -o=" + _OnlyRelease.ToString)

            Return sb.ToString()

        Catch exc As Exception

            Throw

        End Try

    End Function

End Class
