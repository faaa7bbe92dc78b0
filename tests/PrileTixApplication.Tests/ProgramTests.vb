Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' The program as it starts: Main reads log4Net.config.xml beside the exe, loads the factory
''' through the strong-name check, and runs the GUI or, with a file argument, the batch mode.
''' Core's init stops at its blank container keys on this machine; what it reports is taken from
''' the message box that the program shows.
''' </summary>
<Collection("Program")>
Public Class ProgramTests

    Private Const CoreReport As String = "Key: """" Is not defined."

    <Fact>
    Public Sub Start_ShowsSplashThenMainWindowAndKeepsItOpenWithCoresReport()
        Dim run As ProgramRun = ProgramRun.Start()

        Assert.Contains("SplashForm2", run.Seen)
        Assert.Contains("MainForm", run.Seen)
        Assert.True(run.MainWindowStayedOpen, String.Join(",", run.Seen) & "|" & String.Join("||", run.Messages))
        Assert.Contains("C1Ribbon", run.MainWindowControls)
        Assert.Contains("C1StatusBar", run.MainWindowControls)
        ' Core was created in the GUI mode and its report reached the user through the logger.
        Assert.Equal("GUINotifier", run.NotifierType)
        Assert.Contains(run.Messages, Function(m) m.Contains(CoreReport))
        ' Logging was configured from the config file: the delegate appender is named like the
        ' program's logger and has the notification handler.
        Assert.Equal("PrileTix.Application.Program", run.AppenderName)
        Assert.True(run.AppenderHasHandler)
        ' The licence check comes after Core's init; the start is not marked initialized past it.
        Assert.False(run.Initialized)
        ' The browsers were given the start page that ships beside the program.
        Assert.True(File.Exists(run.StartPage), run.StartPage)
    End Sub

    <Fact>
    Public Sub Batch_FileArgumentRunsTheCommandModeAndEndsWithItsResult()
        Dim batchFile As String = Path.Combine(Path.GetDirectoryName(GetType(ProgramTests).Assembly.Location), "PrileTixApplication.Tests.Batch.xml")
        Dim run As ProgramRun = ProgramRun.Start(batchFile)

        Assert.DoesNotContain("MainForm", run.Seen)
        Assert.DoesNotContain("SplashForm2", run.Seen)
        Assert.Equal("CmdNotifier", run.NotifierType)
        ' The batch run ends at Core's init on this machine, and Main shows what stopped it.
        Assert.Single(run.Messages)
        Assert.Contains(CoreReport, run.Messages(0))
    End Sub

    <Fact>
    Public Sub Batch_MissingFileEndsBeforeAnythingIsSetUp()
        Dim run As ProgramRun = ProgramRun.Start(Path.Combine(Path.GetDirectoryName(GetType(ProgramTests).Assembly.Location), "no-such-batch.xml"))

        Assert.DoesNotContain("MainForm", run.Seen)
        Assert.Single(run.Messages)
        Assert.Contains("no-such-batch.xml", run.Messages(0))
        Assert.StartsWith("File not found", run.Messages(0))
    End Sub

    <Fact>
    Public Sub CommandLine_FileSelectsBatchNoneSelectsGuiHelpDoesNotThrow()
        Dim withFile As New PrileTix.Application.ParseErrorHelp()
        Assert.True(CommandLine.Parser.Default.ParseArguments({"job.xml"}, withFile))
        Assert.Equal("job.xml", withFile.GetHeading())

        Dim none As New PrileTix.Application.ParseErrorHelp()
        Assert.True(CommandLine.Parser.Default.ParseArguments(New String() {}, none))
        Assert.Null(none.GetHeading())

        Dim help As New PrileTix.Application.ParseErrorHelp()
        Assert.False(CommandLine.Parser.Default.ParseArguments({"--help"}, help))
        Assert.Equal(String.Empty, help.RenderHelpText())
    End Sub

    <Fact>
    Public Sub StrongNameCheck_LoadsASignedAssemblyAndRefusesAnAlteredOne()
        Dim locator As Type = GetType(PrileTix.Application.ParseErrorHelp).Assembly.GetType("PrileTix.Application.ServiceLocator")
        Dim load As MethodInfo = locator.GetMethod("LoadVerifiedAssembly", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim signed As String = Path.Combine(Path.GetDirectoryName(GetType(ProgramTests).Assembly.Location), "Security.dll")
        Assert.NotNull(load.Invoke(Nothing, {signed}))

        Dim altered As String = Path.Combine(Path.GetTempPath(), "PrileTixApplication.Tests.Altered.dll")
        Dim bytes As Byte() = File.ReadAllBytes(signed)
        bytes(bytes.Length \ 2) = CByte(bytes(bytes.Length \ 2) Xor &HFF)
        File.WriteAllBytes(altered, bytes)
        Try
            Assert.Null(load.Invoke(Nothing, {altered}))
        Finally
            File.Delete(altered)
        End Try
    End Sub

End Class
