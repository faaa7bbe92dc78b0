Imports System.IO
Imports ProductBuilder.Contracts
Imports ProductBuilder.Objects
Imports Xunit

Public Class ActivationCheckTests

    ' The licence worker that the product hands the client's keys to; on this machine it fills
    ' in the value of each key.
    Private Class MachineKeys
        Implements ILicenseWorker
        Public Asked As String
        Public Function FillKeys(Data As String) As String Implements ILicenseWorker.FillKeys
            Asked = Data
            Return Data.Replace("value=""""", "value=""4C4C4544-0042""")
        End Function
    End Class

    Private Const ProductXml As String =
        "<Root><Product guid=""6f1c2b2e-0d7a-4f57-9b53-2b1f7f0c9a11"" name=""PrileTix"" privatekey=""pk"" version=""4.5"" activationtype=""1"" produceruri=""http://localhost/"" producerkey=""prk"">" &
        "<Key group=""1"" type=""1"" source=""1"" hidden=""True"" name=""SerialNumber"" value=""""/>" &
        "<Binding expirationdatetime=""30:12:31:23:59:59"" counter=""1""/>" &
        "<SalesInfo description="""" iconindex=""0"" picture="""" price=""0"" unit="""" order=""0"" articleno=""0"" tooltip=""""/>" &
        "</Product></Root>"

    ' Activated for another machine: the stored hash is not that of this machine's key values.
    Private Const ClientXml As String =
        "<Root guid=""0b3f5a44-8c1e-4d2f-a7e6-5a0e1c2d3b4f"" privatekey="""" produceruri=""http://localhost/"" producerkey="""" datetime=""24:01:02:03:04:05"">" &
        "<Machine hash=""12345""><KeyGroup id=""1"" hash=""0"">" &
        "<Key group=""1"" type=""1"" source=""1"" hidden=""True"" name=""SerialNumber"" value=""OTHER-MACHINE""/>" &
        "</KeyGroup></Machine></Root>"

    Private Shared Function ProductFile() As FileInfo
        Dim f As String = Path.Combine(Path.GetTempPath(), "pbo-" & Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(f, ProductXml)
        Return New FileInfo(f)
    End Function

    <Fact>
    Public Sub ActivationOfAnotherMachineIsRefused()
        Dim worker As New MachineKeys
        Dim pf = ProductFile()
        Try
            Dim p As IProduct = New Product(pf, worker, "HDD-1")
            Assert.Equal("PrileTix", p.Name)
            Assert.Equal(New Version(4, 5), p.Version)

            Assert.False(p.CreateClientObject(ClientXml))
            Assert.NotNull(p.Client)
            ' The client's keys went to the licence worker by group and name, their values hidden.
            Assert.Contains("group=""Win32_Bios""", worker.Asked)
            Assert.Contains("name=""SerialNumber"" value=""""", worker.Asked)
        Finally
            pf.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub ProductLoadErrorsAreLicenseExceptions()
        Dim missing As New FileInfo(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xml"))
        Dim e1 = Assert.Throws(Of LicenseException)(Function() New Product(missing, New MachineKeys, "HDD-1"))
        Assert.Equal(1, e1.Target)
        Assert.Equal("File not Found", e1.Message)

        Dim pf = ProductFile()
        Try
            Dim e2 = Assert.Throws(Of LicenseException)(Function() New Product(pf, New MachineKeys, " "))
            Assert.Equal(2, e2.Target)
            Assert.Equal("Could not initialise ProductObject with given Key.", e2.Message)
        Finally
            pf.Delete()
        End Try
    End Sub

End Class
