Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml
Imports EntityStore.Contracts
Imports ObjectFactory.Contracts
Imports PrileTix.Compare
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports UIControls.Contracts
Imports Xunit
Imports ISettings = PrileTix.Compare.Contracts.ISettings

Public Class CompareTests
    Implements IDisposable

    Private Const Part As String = "PrileTix.TextCompare.Test"

    Private Const TemplatesXml As String =
        "<Config><Templates>" &
        "<Template name=""Standard"" isProtected=""true"" replaceUnits=""true"" compareMethod=""ByWord"" synchronizeMode=""Auto"" weightTextLength=""true"" />" &
        "<Template name=""Frei"" isProtected=""false"" caseSensitive=""true"" compareMethod=""ByLine"" synchronizeMode=""Manual"" />" &
        "</Templates></Config>"

    Private Const GaebXml As String =
        "<GAEB><GAEBInfo><VersDate>2000</VersDate></GAEBInfo><Award><BoQ><BoQBody><BoQCtgy id=""1"">" &
        "<Item id=""2""><CTGY>Suchbegriff</CTGY><OZ>01.0010</OZ><leadText>Mauerwerk</leadText><appText>24 cm</appText><Menge>cbm</Menge></Item>" &
        "<Item id=""3"" trial=""true""><CTGY>Suchbegriff</CTGY><OZ>01.0020</OZ><leadText>Putz</leadText><appText></appText><Menge>qm</Menge></Item>" &
        "</BoQCtgy></BoQBody></BoQ></Award></GAEB>"

    Private Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(CompareTests).Assembly.Location)
    Private ReadOnly _dir As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "ptc-" & Guid.NewGuid().ToString("N")))
    Private ReadOnly _store As IEntityStore
    Private ReadOnly _factory As IObjectFactory
    Private ReadOnly _compare As ICompare
    ' Kept alive while the templates call it through its function pointer.
    Private ReadOnly _writeFields As ITemplates.LoadPosFieldSettings = AddressOf WriteFieldSettings

    ' The factory as the program makes it (ObjectFactory.dll created by reflection), the compare
    ' plugin resolved as the text compare settings resolve it (with the factory alone), and the
    ' host's core with its settings store and the notifier registered under their keys.
    Public Sub New()
        _dir.Create()
        _store = New EntityStore.FileRepository.Entities(_dir.CreateSubdirectory("store"))
        Dim asm = Assembly.LoadFrom(Path.Combine(OutDir, "ObjectFactory.dll"))
        _factory = DirectCast(asm.CreateInstance("ObjectFactory.Factory", True, BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), IObjectFactory)
        _factory.LoadMappings(New FileInfo(Path.Combine(OutDir, "PrileTixCompare.Tests.Mappings.xml")))
        Dim plugin = _factory.Resolve(Of IPlugin)("de.RIB.PrileTix.Plugin", _factory)
        _compare = CType(plugin, ICompare)
        Dim coreSettings = HostProxy.Create(Of PrileTix.Contracts.ISettings)(New Dictionary(Of String, Object) From {{"All", _store}})
        _factory.AddSingletonObject(Of ICore)(HostProxy.Create(Of ICore)(New Dictionary(Of String, Object) From {{"Settings", coreSettings}}), "Core")
        _factory.AddSingletonObject(Of IPlugin)(plugin, "Notifier")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _store.Dispose()
        _dir.Delete(True)
    End Sub

    ' The default field settings that the text compare settings hand to each template.
    Private Sub WriteFieldSettings(template As ITemplate, ByRef posFieldSettings As IList(Of IPosFieldSetting))
        posFieldSettings.Add(New PosFieldSetting With {.FieldName = "Menge", .FieldType = IPosFieldSetting.enFieldType.Str, .WeightFactor = 10, .SelectedField = True})
        posFieldSettings.Add(New PosFieldSetting With {.FieldName = "leadText", .FieldType = IPosFieldSetting.enFieldType.Str, .WeightFactor = 90, .SelectedField = True})
    End Sub

    ' The default templates from the XML file "Templates" in the given folder.
    Private Function NewTemplates() As ITemplates
        File.WriteAllText(Path.Combine(_dir.FullName, "Templates"), TemplatesXml)
        Return _factory.Resolve(Of ITemplates)("Templates", _factory, Part, _dir, Marshal.GetFunctionPointerForDelegate(_writeFields))
    End Function

    <Fact>
    Public Sub Templates_ChooseEditUndoSaveAndLoadAgain()
        Dim fresh = NewTemplates()
        Assert.Equal({"Standard", "Frei"}, fresh.KeyList())

        ' As the text compare settings keep them: serialized, read back and initialized again.
        Dim templates = _compare.GetObject(Of ITemplates)(_compare.Serialize(fresh))
        templates.Initialize(_factory, Part)
        templates.CurrentTemplateName = "Frei"
        Dim template = templates.CurrentTemplate()
        Assert.True(template.CaseSensitive)
        Assert.True(template.ReplaceUnits)
        Assert.Equal(ISettings.enCompareMethods.ByLine, template.CompareMethod)
        Assert.Equal(ISettings.enSynchronize.Manual, template.Sync)
        Assert.Equal(ISettings.enWeightMethod.count, template.WeightMethod)
        Assert.Equal(2, template.PosFieldSettings.Count)

        template.BeginEdit()
        template.ReplaceUnits = False
        template.CompareMethod = ISettings.enCompareMethods.ByWord
        Assert.True(template.IsModified())
        Assert.True(template.Undo())
        Assert.Equal(ISettings.enCompareMethods.ByLine, template.CompareMethod)
        Assert.True(template.Undo())
        Assert.True(template.ReplaceUnits)

        template.ReplaceUnits = False
        template.PosFieldSettings(1).WeightFactor = 60
        template.Save(templates.TemplatesPart)
        Dim again = _compare.GetObject(Of ITemplate)(CStr(_store.Load("Frei", templates.TemplatesPart)))
        Assert.Equal("Frei", again.TemplateName)
        Assert.False(again.ReplaceUnits)
        Assert.Equal(60, again.PosFieldSettings(1).WeightFactor)
    End Sub

    <Fact>
    Public Sub UnitReplacements_SpellingsResolveToTheFirstUnitListingThem_AlsoAfterSavingThem()
        Dim units As IUnitReplacements = New UnitReplacements()
        Assert.Equal("m³", units.Value("cbm"))
        Assert.Equal("HY", units.Value("hunderter"))
        Assert.Equal("xyz", units.Value("xyz"))
        Assert.True(units.ContainsValue("km/h"))
        Assert.False(units.ContainsUnit("Kilo"))

        ' A unit added later is found once the dictionary is filled again.
        units.Add(New UnitReplacement("Stk", ";") With {.Replacements = "stück;st"})
        Assert.Equal("st", units.Value("st"))
        units.FillDictionary(units.Replacements)

        Dim again = _compare.GetObject(Of IUnitReplacements)(_compare.Serialize(units))
        Assert.Equal("Stk", again.Value("st"))
        Assert.Equal({"stück", "st"}, again(again.Count - 1).ToList())
    End Sub

    <Fact>
    Public Sub PositionList_OfGaebXmlDocument()
        Dim templates = NewTemplates()
        templates.CurrentTemplateName = "Standard"
        Dim units = New UnitReplacements()
        Dim settings = HostProxy.Create(Of ISettings)(New Dictionary(Of String, Object) From {
            {"Templates", templates}, {"UnitReplacements", units}, {"TreeNodeSettings", New List(Of ITreeNodeSetting)}})
        Dim doc As New XmlDocument()
        doc.LoadXml(GaebXml)

        Dim lv = _factory.Resolve(Of ILV)("PositionList", New FileListItem With {.name = Path.Combine("dir", "alt.X83"), .doc = doc}, settings, New Dictionary(Of String, String), units.Replacements)
        lv.LoadPosList()

        Assert.Equal("alt.X83", lv.FileName)
        Assert.Equal(IText.enTextType.UNICODE, lv.LVTextType)
        Assert.Equal(1, lv.RootNode().Id)
        Assert.Equal({2, 3}, lv.PosList.Select(Function(n) n.Id))
        Dim first = CType(lv.PosList(0), ILVPos)
        Dim second = CType(lv.PosList(1), ILVPos)
        Assert.Equal("01.0010", first.OZ)
        Assert.Equal(ISettings.enPosCategory.POSITION, first.PosType)
        Assert.False(first.Trial)
        Assert.True(second.Trial)
        Assert.Equal({"m³", "Mauerwerk"}, first.PosFieldList.Select(Function(f) f.Content))
    End Sub

    <Fact>
    Public Sub PositionList_CheckedOZEndsWithoutALineBreak()
        Dim templates = NewTemplates()
        templates.CurrentTemplateName = "Standard"
        templates.CurrentTemplate.CheckOZFormat = True
        Dim units = New UnitReplacements()
        Dim settings = HostProxy.Create(Of ISettings)(New Dictionary(Of String, Object) From {
            {"Templates", templates}, {"UnitReplacements", units}, {"TreeNodeSettings", New List(Of ITreeNodeSetting)}})
        Dim doc As New XmlDocument()
        doc.LoadXml(GaebXml)

        Dim lv = _factory.Resolve(Of ILV)("PositionList", New FileListItem With {.name = "alt.X83", .doc = doc}, settings, New Dictionary(Of String, String), units.Replacements)
        lv.LoadPosList()

        Assert.Equal("01.0010", CType(lv.PosList(0), ILVPos).OZ)
    End Sub

End Class
