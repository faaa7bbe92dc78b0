Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports EntityStore.Contracts
Imports ObjectFactory.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports Xunit

''' <summary>
''' Runs in an application domain of the output folder, as the program does: the factory with the
''' program's mappings, Core, then the import plug-in resolved as the text compare resolves it.
''' </summary>
Public Class ImportHost
    Inherits MarshalByRefObject

    Private ReadOnly _appDir As String = Path.GetDirectoryName(GetType(ImportHost).Assembly.Location)
    Private ReadOnly _log As New log4net.Appender.MemoryAppender()
    Private _importer As IImport

    Private Class Tracer
        Implements IInitTracer
        Public Sub SetProgress(value As String) Implements IInitTracer.SetProgress
        End Sub
        Public Sub SetProgress(value As Integer) Implements IInitTracer.SetProgress
        End Sub
        Public Sub Finished() Implements IInitTracer.Finished
        End Sub
        Public Sub Aborted() Implements IInitTracer.Aborted
        End Sub
    End Class

    ''' <summary>The host's notifier: answers every call with Nothing and hands ByRef arguments back.</summary>
    Private Class SilentNotifier
        Inherits RealProxy
        Public Sub New()
            MyBase.New(GetType(INotifier))
        End Sub
        Public Overrides Function Invoke(msg As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
            Dim methodCall = DirectCast(msg, IMethodCallMessage)
            Return New ReturnMessage(Nothing, methodCall.Args, methodCall.ArgCount, methodCall.LogicalCallContext, methodCall)
        End Function
    End Class

    Public Sub Start(storeDir As String)
        log4net.Config.BasicConfigurator.Configure(_log)
        Dim notifier = DirectCast(New SilentNotifier().GetTransparentProxy(), INotifier)
        Dim config As New FileInfo(Path.Combine(_appDir, "PrileTixImport.Tests.config.xml"))
        Dim factory = DirectCast(Assembly.LoadFrom(Path.Combine(_appDir, "ObjectFactory.dll")).CreateInstance("ObjectFactory.Factory"), IObjectFactory)
        factory.LoadMappings(config)
        Dim baseSettings = factory.Resolve(Of IEntityStore)("EntityStore", New DirectoryInfo(storeDir))
        factory.Resolve(Of ICore)("Core", config, factory, notifier, New Tracer(), baseSettings)
        ' As the text compare resolves it (039 TextCompare.vb:145, ServiceLocator.ResolveWithLog).
        _importer = factory.Resolve(Of IImport)("PrileTix.Import.Import", New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly), factory, notifier)
        ' As the program initialises each plug-in (007 PrileTix.Main.vb:486).
        DirectCast(_importer, IPlugin).Initialize(False)
    End Sub

    Private Shared Function LoadVerifiedAssembly(name As String) As Assembly
        Dim wasVerified As Boolean
        If New ClrStrongName().StrongNameSignatureVerificationEx(name, True, wasVerified) <> 0 Then Return Nothing
        Return Assembly.LoadFrom(name)
    End Function

    ''' <summary>The steps of 039 ImportFile: Create, load the buffer, structure, TML (no licence key).</summary>
    Public Function Import(fileName As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        _log.Clear()
        result("create") = CInt(_importer.Create(fileName)).ToString()
        result("type") = CInt(_importer.ImportType).ToString()
        Dim importObject As IImportObject = _importer.ImportObject
        If importObject IsNot Nothing Then
            result("object") = importObject.GetType().FullName
            If importObject.Buffer IsNot Nothing Then
                result("encoding") = importObject.Buffer.Encoding.CodePage.ToString()
                result("load") = CInt(importObject.Buffer.LoadFromFile(fileName)).ToString()
                result("rows") = importObject.Buffer.Count.ToString()
                result("row1") = importObject.Buffer.Row(1)
            End If
            result("structure") = CInt(importObject.MakeStructure("token")).ToString()
            result("tml") = CInt(importObject.MakeTML(String.Empty)).ToString()
            result("tmlDoc") = If(importObject.TMLStructure Is Nothing, "", importObject.TMLStructure.ToString())
        End If
        result("log") = String.Join(vbLf, _log.GetEvents().Select(Function(e) e.Level.ToString() & " " & e.RenderedMessage & " " & e.GetExceptionString()))
        Return result
    End Function
End Class

Public Class ImportTests
    Implements IDisposable

    Private ReadOnly _appDir As String = Path.GetDirectoryName(GetType(ImportTests).Assembly.Location)
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "ptximport-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _domain As AppDomain
    Private ReadOnly _host As ImportHost

    Public Sub New()
        Directory.CreateDirectory(_dir)
        _domain = AppDomain.CreateDomain("PrileTix", Nothing, New AppDomainSetup With {.ApplicationBase = _appDir})
        _host = DirectCast(_domain.CreateInstanceAndUnwrap(GetType(ImportHost).Assembly.FullName, GetType(ImportHost).FullName), ImportHost)
        _host.Start(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppDomain.Unload(_domain)
        Directory.Delete(_dir, True)
    End Sub

    Private Function WriteFile(name As String, text As String, encoding As Text.Encoding) As String
        Dim fileName = Path.Combine(_dir, name)
        File.WriteAllText(fileName, text, encoding)
        Return fileName
    End Function

    Private Shared Function Code(value As [Enum]) As String
        Return Convert.ToInt32(value).ToString()
    End Function

    <Fact>
    Public Sub Gaeb90File_IsReadIntoTheBuffer_StructureAndTmlStopAtTheCatalog()
        Dim r = _host.Import(WriteFile("LV.d61", "#01 0001 Erdarbeiten" & vbCrLf & "#02 0001.0010 Oberboden abtragen" & vbCrLf &
                                       "#02 Oberboden 20 cm abtragen und seitlich lagern." & vbCrLf, Text.Encoding.GetEncoding(850)))
        Assert.Equal(Code(CreateImportResult.Successful), r("create"))
        Assert.Equal(Code(IDocumentStructure.StructureType.Positions), r("type"))
        Assert.Equal("PrileTix.Import.GAEB90.GAEB90", r("object"))
        Assert.Equal("850", r("encoding"))
        Assert.Equal(Code(IBuffer.LoadFromFileResults.Successful), r("load"))
        Assert.Equal("3", r("rows"))
        Assert.Equal("#02 0001.0010 Oberboden abtragen", r("row1"))
        ' The document structure asks the factory for the catalogues under a hidden key, so it has
        ' no catalogue and the rows cannot be laid out.
        Assert.Equal(Code(IImportObject.MakeStructureResults.DoneWithError), r("structure"))
        Assert.Contains("Key: ""1275467486"" Is not defined.", r("log"))
        ' The TML needs the catalogue file, read decrypted with the placeholder key of 058 Common.vb,
        ' and a structure built without error.
        Assert.Equal(Code(IImportObject.MakeTMLResults.StructureError), r("tml"))
        Assert.Contains("not a valid Base-64 string", r("log"))
    End Sub

    <Fact>
    Public Sub GaebXmlFile_IsReadIntoTheBuffer_StructureStopsAtTheHiddenRootName_TmlRefusedWithoutStructure()
        Dim r = _host.Import(WriteFile("LV.x83", "<GAEB xmlns=""http://www.gaeb.de/GAEB_DA_XML/200407"">" & vbCrLf &
                                       "<Award><BoQ><BoQBody><Itemlist><Item RNoPart=""0010""><Description><CompleteText>" &
                                       "<OutlineText><OutlTxt><TextOutlTxt><p>Oberboden abtragen</p></TextOutlTxt></OutlTxt></OutlineText>" &
                                       "</CompleteText></Description></Item></Itemlist></BoQBody></BoQ></Award></GAEB>", Text.Encoding.UTF8))
        Assert.Equal(Code(CreateImportResult.Successful), r("create"))
        Assert.Equal(Code(IDocumentStructure.StructureType.isGaebOrXML), r("type"))
        Assert.Equal("PrileTix.Import.GAEBXML.GAEBXML", r("object"))
        Assert.Equal(Code(IBuffer.LoadFromFileResults.Successful), r("load"))
        Assert.Equal("2", r("rows"))
        ' The element that wraps the parsed file is named by a hidden string (its digits are no XML name).
        Assert.Equal(Code(IImportObject.MakeStructureResults.UnknownError), r("structure"))
        Assert.Contains("Name cannot begin with the '-' character", r("log"))
        Assert.Equal(Code(IImportObject.MakeTMLResults.MakeStructureIncomplete), r("tml"))
    End Sub

    <Fact>
    Public Sub Gaeb2000File_IsDeclinedByItsImporter()
        Dim r = _host.Import(WriteFile("LV.x51", "#submt#LV#list#" & vbCrLf & "#pos#0010#", Text.Encoding.UTF8))
        Assert.Equal(Code(CreateImportResult.isGaebOrXML), r("create"))
        Assert.Equal(Code(IDocumentStructure.StructureType.LV), r("type"))
        Assert.Equal("PrileTix.Import.GAEB2000.GAEB2000", r("object"))
        Assert.False(r.ContainsKey("load"))
        Assert.Equal(Code(IImportObject.MakeStructureResults.eAbgelehnt), r("structure"))
        Assert.Equal(Code(IImportObject.MakeTMLResults.eAbgelehnt), r("tml"))
    End Sub

    <Fact>
    Public Sub FileOfNoKnownType_IsRefusedWithoutImportObject()
        Dim r = _host.Import(WriteFile("notes.txt", "nothing to import", Text.Encoding.UTF8))
        Assert.Equal(Code(CreateImportResult.Unknown), r("create"))
        Assert.Equal(Code(IDocumentStructure.StructureType.None), r("type"))
        Assert.False(r.ContainsKey("object"))
        Assert.Contains("unbekanntes File '.txt'", r("log"))
    End Sub
End Class
