Imports System.Xml

Public Class EnvScanner
    Implements IDisposable

#Region "Interfaces"
    Public Delegate Sub OnPropertyEventHandler(ByVal Doc As XmlDocument, ByVal ClassName As String, ByVal Name As String, ByVal Value As Object)
    Public Event OnProperty As OnPropertyEventHandler
#End Region

#Region "Fields"
    Private _disposed As Boolean
#End Region

#Region "Constructor/Destructors"
#End Region

#Region "Methods"

    ''' <summary>
    ''' A variable that is not set yields an empty string, so every requested name is still
    ''' reported.
    ''' </summary>
    Private Function ScanProperty(ByVal name As String) As String
        'return string for each property
        Dim o As Object
        o = System.Environment.GetEnvironmentVariable(name)
        If Not o Is Nothing Then
            Return o.ToString
        Else
            Return String.Empty
        End If
    End Function

    Public Sub Scan(ByVal Doc As XmlDocument, ByVal PropertyList As String)
        Try
            Dim pl As String()

            pl = PropertyList.Split(","c)
            For Each p As String In pl
                ' Entries are passed untrimmed and in list order, and a repeated name is reported
                ' once per occurrence.
                RaiseEvent OnProperty(Doc, "Systerm", p, ScanProperty(p))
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
