Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Xunit

<Assembly: AssemblyVersion("1.2.3.4")>

Public Class PreInstallerTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "preinst-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>Starts the pre-installer as its program start does, in this process.</summary>
    Private Shared Function Run(ParamArray args As String()) As Integer
        Dim program = Assembly.Load("PrileTixPreInstaller")
        Return CInt(program.EntryPoint.Invoke(Nothing, New Object() {args}))
    End Function

    Private Function PathOf(name As String) As String
        Return Path.Combine(_dir, name)
    End Function

    <Fact>
    Public Sub VersionSwitchWritesTheDefinesOfADll()
        Dim nsh = PathOf("version.nsh")
        Assert.Equal(0, Run("/V", GetType(PreInstallerTests).Assembly.Location, nsh))
        Assert.Equal({"!define VERSION ""1.2.3.4""", "!define MAJOR ""1""", "!define MINOR ""2""", "!define BUILD ""3""", "!define RELEASE ""4"""}, File.ReadAllLines(nsh))
    End Sub

    <Fact>
    Public Sub ConfigSwitchAdjustsSettingsAndWritesSysPath()
        Dim settings = PathOf("settings.xml")
        File.WriteAllText(settings, "<config><settings><param name=""MultiUser"" value=""false""/><param name=""SysPath"" value=""""/><param name=""LocalizationFileName"" value=""de.xml""/></settings></config>")
        Assert.Equal(0, Run("/C", "/srv/PrileTix", settings, PathOf("out.xml"), PathOf("syspath.nsh")))

        Dim doc As New XmlDocument()
        doc.Load(PathOf("out.xml"))
        Assert.Equal("true", doc.SelectSingleNode("//param[@name='MultiUser']/@value").Value)
        Assert.Equal("/srv/PrileTix", doc.SelectSingleNode("//param[@name='SysPath']/@value").Value)
        Assert.Equal("", doc.SelectSingleNode("//param[@name='LocalizationFileName']/@value").Value)
        Assert.Equal({"!define SYSPATH ""/srv/PrileTix"""}, File.ReadAllLines(PathOf("syspath.nsh")))
    End Sub

    <Fact>
    Public Sub InstallSwitchCopiesAFolderTree()
        Directory.CreateDirectory(PathOf("setup/res/img"))
        File.WriteAllText(PathOf("setup/a.txt"), "a")
        File.WriteAllText(PathOf("setup/res/img/b.txt"), "b")
        ' The source folder as typed with a closing separator.
        Assert.Equal(0, Run("/I", PathOf("setup") & Path.DirectorySeparatorChar, PathOf("target")))
        Assert.Equal("a", File.ReadAllText(PathOf("target/a.txt")))
        Assert.Equal("b", File.ReadAllText(PathOf("target/res/img/b.txt")))
    End Sub

    <Fact>
    Public Sub MarkerSwitchCreatesTheMarkerFile()
        Assert.Equal(0, Run("/M", _dir, "installed.mark"))
        Assert.StartsWith("install ", File.ReadAllText(PathOf("installed.mark")))
    End Sub

    <Fact>
    Public Sub ReplaceSwitchReplacesTextAndKeepsTheBackup()
        Dim file = PathOf("setup.ini")
        IO.File.WriteAllText(file, "Path=@APPDIR@")
        Assert.Equal(0, Run("/R", "@APPDIR@", "/opt/PrileTix", file))
        Assert.Equal("Path=/opt/PrileTix", IO.File.ReadAllText(file))
        Assert.Equal("Path=@APPDIR@", IO.File.ReadAllText(file & ".bak"))
    End Sub

    <Fact>
    Public Sub ChecksReportWhatThisMachineLacks()
        ' This machine has neither the .NET Framework 4 setup key in its registry nor a LocalDB instance.
        Assert.Equal(-1, Run("/F", "4.8"))
        Assert.Equal(-1, Run("/L", "13.0"))
    End Sub

End Class
