Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports EntityStore.Contracts
Imports ObjectFactory.Contracts
Imports NavigationList.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Compare.Controls
Imports PrileTix.Contracts
Imports PrileTix.TextCompare
Imports Xunit

Public Class ControlsTests
    Implements IDisposable

    Private Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(ControlsTests).Assembly.Location)
    Private ReadOnly _dir As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "ptcc-" & Guid.NewGuid().ToString("N")))
    Private ReadOnly _store As IEntityStore
    Private ReadOnly _factory As IObjectFactory
    Private ReadOnly _textCompare As TextCompare
    Private ReadOnly _settings As PrileTix.Compare.Contracts.ISettings

    ' The factory as the program makes it, the host's notifier with its core and settings store
    ' as the program hands them in, the plug-in as the plug-in controller creates it and its
    ' settings as the plug-in loads them.
    Public Sub New()
        _dir.Create()
        _store = New EntityStore.FileRepository.Entities(_dir.CreateSubdirectory("store"))
        Dim asm = Assembly.LoadFrom(Path.Combine(OutDir, "ObjectFactory.dll"))
        _factory = DirectCast(asm.CreateInstance("ObjectFactory.Factory", True, BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), IObjectFactory)
        Dim coreSettings = HostProxy.Create(Of PrileTix.Contracts.ISettings)(New Dictionary(Of String, Object) From {{"All", _store}, {"PublicDocumentPath", _dir.FullName}})
        Dim core = HostProxy.Create(Of ICore)(New Dictionary(Of String, Object) From {{"Settings", coreSettings}})
        _factory.AddSingletonObject(Of ICore)(core, "Core")
        Dim notifier = HostProxy.Create(Of INotifier)(New Dictionary(Of String, Object) From {{"Core", core}})
        _textCompare = New TextCompare(_factory, notifier)
        ' The plug-in's own settings (039 Settings) cannot be built here: they build their first
        ' templates and unit replacements through the compare service's GetObject, which picks them
        ' by hidden type-name tokens and returns nothing. These stand in for them with the values
        ' the controls read.
        _settings = HostProxy.Create(Of PrileTix.Compare.Contracts.ISettings)(New Dictionary(Of String, Object) From {
            {"Font", New Font(FontFamily.GenericSansSerif, 9)}, {"FontColor", Color.Black}, {"BackGroundColor", Color.Yellow},
            {"WordWrap", True}, {"TextSyncScroll", True}})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _store.Dispose()
        _dir.Delete(True)
    End Sub

    ' The differences come from the plug-in's diff (TextCompare.CompareMethodByWord through 057),
    ' whose items the compare service's GetObject cannot create here (hidden type-name tokens): the
    ' two differences of the left text are handed in as the plug-in hands them, in a navigation list.
    <Fact>
    Public Sub TextDiff_ShowsTwoTexts_AndNavigatesTheirDifferences()
        Const left As String = "Mauerwerk 24 cm aus Kalksandstein"
        Const right As String = "Mauerwerk 30 cm aus Ziegel"
        Dim diffsLeft As New NavigationList.NavigationList(Of IDiffItem) From {New PrileTix.Compare.DiffItem(10, 2), New PrileTix.Compare.DiffItem(20, 13)}
        Dim diffsRight As New NavigationList.NavigationList(Of IDiffItem) From {New PrileTix.Compare.DiffItem(10, 2), New PrileTix.Compare.DiffItem(20, 6)}
        Using form As New Form(), diff As New TextDiffControl With {.Factory = _factory, .Settings = _settings}
            form.Controls.Add(diff)
            form.Show()
            diff.ShowResult(left, right, diffsLeft, diffsRight)
            Assert.Equal(left, diff.RTBLeft.Text)
            Assert.Equal(right, diff.RTBRight.Text)
            ' The next button of each pane selects that pane's next difference.
            DirectCast(diff.Controls.Find("btLast", True).Single(), Button).PerformClick()
            Assert.Equal("Kalksandstein", diff.RTBLeft.SelectedText)
            DirectCast(diff.Controls.Find("btShowPrev", True).Single(), Button).PerformClick()
            Assert.Equal("Ziegel", diff.RTBRight.SelectedText)
            ' First and last of the left pane (its buttons "«" and "»").
            DirectCast(diff.Controls.Find("btDown", True).Single(), Button).PerformClick()
            Assert.Equal("24", diff.RTBLeft.SelectedText)
            DirectCast(diff.Controls.Find("btUp", True).Single(), Button).PerformClick()
            Assert.Equal("Kalksandstein", diff.RTBLeft.SelectedText)
        End Using
    End Sub

End Class
