' Resolves the application, common documents and resource folders lazily: each property builds its
' DirectoryInfo on first access and returns the cached object afterwards, without creating the
' folder on disk.
Option Compare Text
Option Explicit On
Imports System
Imports IDirs = PrileTix.Contracts.ICore.IDirs
Partial Public Class Core
    Partial Public Class CoreDirs
        Implements IDirs

        Private appDir As IO.DirectoryInfo = Nothing
        Private commonDocs As IO.DirectoryInfo = Nothing
        Private resDir As IO.DirectoryInfo = Nothing

        ''' <summary>
        ''' Anwendungsverzeichnis
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Application As IO.DirectoryInfo Implements IDirs.Application
            Get
                If appDir Is Nothing Then
                    appDir = New IO.DirectoryInfo(My.Application.Info.DirectoryPath)
                End If
                Return appDir
            End Get
        End Property

        ''' <summary>
        ''' Dokumente-Verzeichnis des Users
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property CommonDocuments As IO.DirectoryInfo Implements IDirs.CommonDocuments

            Get
                If commonDocs Is Nothing Then
                    ' The path is common documents, company, product, with dots in the company
                    ' name replaced by underscores, e.g. company A.B and product P give ...\A_B\P.
                    Dim DocumentDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
                    Dim CompanyName As String = My.Application.Info.CompanyName.Replace(".", "_")
                    Dim AppName As String = My.Application.Info.ProductName
                    commonDocs = New IO.DirectoryInfo(IO.Path.Combine(DocumentDir, CompanyName, AppName))
                End If
                Return commonDocs
            End Get
        End Property

        ''' <summary>
        ''' Ressourcen-Verzeichnis der Anwendung
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Res As IO.DirectoryInfo Implements IDirs.Res
            Get
                If resDir Is Nothing Then
                    ' Res lies directly under the application directory, built from the
                    ' Application property.
                    resDir = New IO.DirectoryInfo(IO.Path.Combine(Application.FullName, "Res"))
                End If
                Return resDir
            End Get
        End Property

    End Class
End Class
