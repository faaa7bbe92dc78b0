' Stand-in for the product's updater program (a host program that is not in the repository):
' 007 starts it through 044's UpdateWorker with "-id=<product> -v=<version> -uri=<catalog> -o=<only
' release>". It reads the catalog at the address, checks it with 044's Catalog and exits with the
' code 007 answers: -1 the check failed, 1 no newer version, 2 a newer version is offered (it is
' only reported; the stand-in installs nothing, so it never returns 0, "update started").
Imports System.Net
Imports UpdateManager.Components

Module Updater

    Function Main(args As String()) As Integer
        Try
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each arg In args
                Dim i = arg.IndexOf("="c)
                If i > 0 Then values(arg.Substring(0, i)) = arg.Substring(i + 1)
            Next
            Dim current = Version.Parse(values("-v"))
            Dim onlyRelease = Boolean.Parse(values("-o"))
            Dim data As Byte()
            Using client As New WebClient()
                data = client.DownloadData(New Uri(values("-uri")))
            End Using
            Dim catalog As New Catalog(Guid.Parse(values("-id")), current, Not onlyRelease, String.Empty, data)
            Dim newest = catalog.Updates().FirstOrDefault()
            If newest Is Nothing OrElse newest.Version Is Nothing OrElse newest.Version <= current Then
                Console.WriteLine("No newer version of " & catalog.ProductName)
                Return 1
            End If
            Console.WriteLine(catalog.ProductName & " " & newest.Version.ToString() & ": " & newest.Address)
            Return 2
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return -1
        End Try
    End Function

End Module
