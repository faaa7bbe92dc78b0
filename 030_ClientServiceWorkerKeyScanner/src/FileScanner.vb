Imports System.Xml
Imports System.IO


''' <summary>
''' Reports each file in a comma-separated list as a "fileN" property under the class "File".
''' </summary>
Public Class FileScanner
    Implements IDisposable

#Region "Interfaces"
    Public Delegate Sub OnPropertyEventHandler(ByVal Doc As XmlDocument, ByVal ClassName As String, ByVal Name As String, ByVal Value As Object)
    Public Event OnProperty As OnPropertyEventHandler
#End Region

#Region "Fields"
    Private _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(FileScanner))
    Private _security As Security.Contracts.ISecurity = Nothing
    Private _disposed As Boolean
#End Region

#Region "Constructors/Destructors"
    Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory)
        Try
            _security = factory.Resolve(Of Security.Contracts.ISecurity)("Security")
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns the text from the first startWith through the first endWith, inclusive, so
    ''' "[A\B\C]\k.dat" gives "[A\B\C]". Indexes that fall outside the string end in the catch and
    ''' give an empty result.
    ''' </summary>
    Private Function Substring(ByVal source As String, ByVal startWith As Char, ByVal endWith As Char) As String
        Try
            Dim si As Integer
            Dim ei As Integer
            si = source.IndexOf(startWith)
            ei = source.IndexOf(endWith)
            If source.Length > 0 Then
                Return source.Substring(si, (ei - si) + 1)
            End If
            Return String.Empty
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Replaces a bracketed registry reference with the directory of the value it names. For
    ''' "[A\B\C]\k.dat", the key HKLM\SOFTWARE\A\B is opened and value C is read; if C holds
    ''' "D:\P\app.exe", the result is "D:\P\k.dat". A missing key or value gives an empty string.
    ''' </summary>
    Private Function ProcessPath(ByVal path As String) As String
        Try
            Dim sfp As String
            Dim rp As String()
            Dim rv As String
            Dim rk As Microsoft.Win32.RegistryKey
            sfp = Substring(path, "["c, "]"c)
            rp = sfp.Replace("[", String.Empty).Replace("]", String.Empty).Split("\"c)
            If (rp.Count > 0) Then
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE")
                rk = rk.OpenSubKey(rp(0))
                If Not (rk Is Nothing) Then
                    ' The last segment is the value name, so only the segments between the first
                    ' and the last are opened as keys.
                    For i As Integer = 1 To (rp.Count - 2)
                        rk = rk.OpenSubKey(rp(i))
                        If (rk Is Nothing) Then
                            Exit For
                        End If
                    Next
                End If
                If Not (rk Is Nothing) Then
                    rv = CStr(rk.GetValue(rp(rp.Count - 1)))
                    Return path.Replace(sfp, System.IO.Path.GetDirectoryName(rv))
                End If
                Return String.Empty
            End If
            Return String.Empty
        Catch
            Return String.Empty
        End Try
    End Function

    Private Function ProcessEnvironment(ByVal path As String) As String
        Try
            Dim sev As String
            Dim sep As String
            Dim doc As System.Environment.SpecialFolder = System.Environment.SpecialFolder.CommonDocuments
            sev = Substring(path, "{"c, "}"c)
            sep = sev.Replace("{", String.Empty).Replace("}", String.Empty)
            ' Only a SpecialFolder name spelled with matching case is substituted; any other name
            ' is dropped from the path.
            If [Enum].TryParse(sep, doc) Then
                Return path.Replace("{" + sep + "}", System.Environment.GetFolderPath(doc))
            Else
                Return path.Replace("{" + sep + "}", String.Empty)
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function ProcessVariables(ByVal path As String) As String
        Try
            If path.Contains("[") Then
                path = ProcessPath(path)
            ElseIf path.Contains("{") Then
                path = ProcessEnvironment(path)
            End If
            Return path
        Catch
            Return String.Empty
        End Try
    End Function

    Public Sub Scan(ByVal Doc As XmlDocument, ByVal FileList As String)
        Try
            Dim pl As String()
            Dim il As Integer

            Dim fp As String
            Dim ic As String
            Dim pm As String
            Dim fv As String

            pl = FileList.Split(","c)

            For il = 0 To pl.Count - 1
                fp = ProcessVariables(pl(il))
                If Not String.IsNullOrEmpty(fp) Then
                    pl(il) = fp
                    If Not String.IsNullOrEmpty(pl(il)) Then
                        ' Names follow list position, so skipped entries leave gaps and each name
                        ' stays tied to its entry.
                        ic = "file" + il.ToString
                        fv = System.IO.Path.GetFileName(pl(il))
                        If System.IO.File.Exists(pl(il)) Then
                            pm = _security.ToBase64(System.IO.File.ReadAllBytes(pl(il)))
                            RaiseEvent OnProperty(Doc, "File", ic, _security.ToBase64(fv) + "|" + pm)
                        Else
                            ' A missing file is still reported, with its encoded name and an empty
                            ' part after the "|".
                            RaiseEvent OnProperty(Doc, "File", ic, _security.ToBase64(fv) + "|" + String.Empty)
                        End If
                    End If
                Else
                    _logger.Debug(("File " + pl(il) + " does not exists on disk"))
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Exit Sub
        If disposing Then

        End If
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
