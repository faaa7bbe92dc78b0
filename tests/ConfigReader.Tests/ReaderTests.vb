Imports System.IO
Imports ConfigReader.Contracts
Imports Xunit

Public Class ReaderTests

    Private Shared ReadOnly SettingsFile As New FileInfo(Path.Combine(Path.GetDirectoryName(GetType(ReaderTests).Assembly.Location), "ConfigReader.Tests.settings.xml"))

    <Fact>
    Public Sub ReadsValueOfSection_AndGivesDefaultForMissingOne()
        Using reader As IConfigReader = New ConfigReader.Reader(SettingsFile)
            Assert.Equal("50123", reader.GetValue("System", "ServicePort", "50000"))
            Assert.Equal("ClientService", reader.GetValue("system", "servicename", String.Empty))
            Assert.Equal("50000", reader.GetValue("System", "NoSuchKey", "50000"))
            Assert.Equal("dflt", reader.GetValue("NoSuchSection", "ServicePort", "dflt"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingSectionOrKeyIsReportedToTheHandler()
        Dim reported As New List(Of Exception)
        Using reader As IConfigReader = New ConfigReader.Reader(SettingsFile, Sub(ex) reported.Add(ex))
            Assert.Null(reader.GetSection("NoSuchSection"))
            Dim thrown = Assert.Throws(Of ArgumentException)(Function() reader.GetValues("NoSuchSection"))
            Assert.Contains("NoSuchSection", thrown.Message)
            Assert.Same(thrown, reported.Single())

            Assert.Equal("x", reader.GetValue("System", "NoSuchKey", "x"))
            Assert.Contains("NoSuchKey", reported.Last().Message)
        End Using
        Assert.Throws(Of FileNotFoundException)(Function() New ConfigReader.Reader(New FileInfo(SettingsFile.FullName & ".missing")))
    End Sub

    <Fact>
    Public Sub ReloadReadsTheChangedFile()
        Dim changed As New FileInfo(Path.GetTempFileName())
        Try
            File.Copy(SettingsFile.FullName, changed.FullName, True)
            Using reader As IConfigReader = New ConfigReader.Reader(changed)
                Assert.Equal("50123", reader.GetValue("System", "ServicePort", "50000"))
                File.WriteAllText(changed.FullName, File.ReadAllText(SettingsFile.FullName).Replace("50123", "50124"))
                reader.Reload()
                Assert.Equal("50124", reader.GetValue("System", "ServicePort", "50000"))
            End Using
        Finally
            changed.Delete()
        End Try
    End Sub

End Class
