' Stand-in for the licence server's host program, which the repository lacks: it hosts 055's
' DBResponder with the settings file that DBResponder reads as "ttLSConfig" (default ttLSConfig.xml
' beside the program) at the address of its LSHost/ServiceAddress entry, over WSHttpBinding without
' security, the binding of 055's WcfClient. Runs until stopped.
Imports System.ServiceModel
Imports ConfigReader.Contracts

Public Module Program

    Public Sub Main(args As String())
        Dim settings As New IO.FileInfo(If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ttLSConfig.xml")))
        Dim host As ServiceHost = Open(settings)
        Console.WriteLine("Licence service listening at {0}", host.Description.Endpoints(0).Address)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Function Open(settings As IO.FileInfo) As ServiceHost
        Dim reader As New ConfigReader.Reader(settings)
        Dim factory As New ObjectFactory.Factory()
        factory.AddSingletonObject(Of IConfigReader)(reader, "ttLSConfig")
        Dim address As New Uri(reader.GetValue("LSHost", "ServiceAddress", "http://127.0.0.1:8733/LizenzService"))
        Dim binding As New WSHttpBinding(SecurityMode.None) With {.MaxReceivedMessageSize = 1048576}
        binding.ReaderQuotas.MaxStringContentLength = 262144
        Dim host As New ServiceHost(New LizenzService.Core.DBResponder(factory), address)
        host.AddServiceEndpoint(GetType(LizenzService.Contracts.IDBResponder), binding, address)
        host.Open()
        Return host
    End Function

End Module
