Namespace ClientService.Controller

    ''' <summary>
    ''' The client-service controller's shared calls, as its proxy settings dialog uses them.
    ''' </summary>
    Public Module Program

        ''' <summary>
        ''' The proxy address made of a host and a port ("proxy.local", "8080" gives
        ''' "http://proxy.local:8080/"; no port gives port 80). No host, or one that makes no
        ''' address, gives an empty string.
        ''' </summary>
        Public Function GetProxyServiceUrl(host As String, port As String) As String
            Dim portNumber As Integer = 0
            Integer.TryParse(port, portNumber)
            If String.IsNullOrWhiteSpace(host) Then Return String.Empty
            Try
                Return New ClientService.Contracts.exUri(New UriBuilder(Uri.UriSchemeHttp, host.Trim(), If(portNumber = 0, 80, portNumber)).Uri.ToString()).ToString()
            Catch ex As UriFormatException
                Return String.Empty
            Catch ex As ArgumentOutOfRangeException
                Return String.Empty
            End Try
        End Function

    End Module

End Namespace
