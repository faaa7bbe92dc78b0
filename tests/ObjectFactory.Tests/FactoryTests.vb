Imports System.IO
Imports System.Reflection
Imports EntityStore.Contracts
Imports ObjectFactory.Contracts
Imports Xunit

Public Class FactoryTests
    Implements IDisposable

    Private Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(FactoryTests).Assembly.Location)
    Private ReadOnly _mapFile As New FileInfo(Path.Combine(OutDir, "ObjectFactory.Tests.Mappings.xml"))
    Private ReadOnly _storeDir As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "oft-" & Guid.NewGuid().ToString("N")))

    ' Made as the program makes it: ObjectFactory.dll from the output folder, created by reflection.
    Private Function NewFactory() As IObjectFactory
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(OutDir, "ObjectFactory.dll"))
        Dim factory = DirectCast(asm.CreateInstance(GetType(ObjectFactory.Factory).FullName, True, BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), IObjectFactory)
        factory.LoadMappings(_mapFile)
        Return factory
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(_storeDir.FullName) Then _storeDir.Delete(True)
    End Sub

    <Fact>
    Public Sub ResolvesMappedClassFromDll_SingletonAndNot_WithConstructorArguments()
        Dim factory = NewFactory()
        Dim loader As New IObjectFactory.AssemblyLoader(AddressOf Assembly.LoadFrom)

        ' As the program resolves its store: the loader first, then the constructor argument.
        Dim store = factory.Resolve(Of IEntityStore)("EntityStore", loader, _storeDir)
        Assert.IsType(Of EntityStore.FileRepository.Entities)(store)
        store.Store("value", "ident")
        Assert.Equal("value", factory.Resolve(Of IEntityStore)("EntityStore", _storeDir).Load("ident"))
        Assert.NotSame(store, factory.Resolve(Of IEntityStore)("entitystore", _storeDir))

        Dim shared1 = factory.Resolve(Of IEntityStore)("SharedStore", loader, _storeDir, "Workflow")
        Assert.Equal("Workflow", shared1.RootPartition)
        Assert.Same(shared1, factory.Resolve(Of IEntityStore)("SharedStore"))
        factory.Release("SharedStore")
        Assert.NotSame(shared1, factory.Resolve(Of IEntityStore)("SharedStore", _storeDir, "Other"))
    End Sub

    <Fact>
    Public Sub UnknownKeyOrOtherTypeIsRefused()
        Dim factory = NewFactory()
        Assert.Throws(Of ArgumentException)(Function() factory.Resolve(Of IEntityStore)("NoSuchKey", _storeDir))
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() factory.Resolve(Of IDisposable)("EntityStore", _storeDir))
        Assert.Contains("does not implement type", ex.Message)
    End Sub

    <Fact>
    Public Sub LoadingTheSameKeysTwiceThrows()
        Dim factory = NewFactory()
        Assert.Throws(Of ArgumentException)(Sub() factory.LoadMappings(_mapFile))
        Assert.Throws(Of ArgumentException)(Sub() factory.LoadMappings(New FileInfo(Path.Combine(OutDir, "missing.map.xml"))))
    End Sub

End Class
