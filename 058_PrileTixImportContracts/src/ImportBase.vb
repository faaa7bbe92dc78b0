' Common base for import objects. The constructor resolves a document structure and one
' notification protocol per ProtocolKeys member from the injected object factory, and subclasses
' supply the structure, generic, TML, test and viewer operations. Subclasses record their outcomes
' through SetMakeStructureState and SetMakeTMLState, which the IImportObjectStates getters report;
' both start at NotLoaded. MakeDemoTML walks the Ausgabe elements of a TML document that a
' subclass has placed in _TMLStructure, driving progress callbacks supplied by the caller. It does
' nothing until that document is set, and it needs Buffer set with the name of an existing file.
Imports System.Xml.Linq
Imports UIControls.Contracts
Public MustInherit Class ImportBase
    Implements IImportObject, IImportObjectStates

    ''' <summary>
    ''' Starts as Nothing and is not assigned in this class; MakeDemoTML logs through it both after
    ''' its loop and in its catch, so a subclass has to set it first.
    ''' </summary>
    Protected _Log As log4net.ILog = Nothing
    Protected _factory As ObjectFactory.Contracts.IObjectFactory = Nothing
    Protected _Settings As ISettings = Nothing

    Private _Buffer As IBuffer
    Private _Structure As IDocumentStructure
    Protected _TMLStructure As XDocument

    Private _FileImport As IImport = Nothing

    Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory, _
                   ByVal settings As ISettings)
        Try
            _factory = factory
            _Settings = settings
            ' Resolves the structure by its registration name and passes the factory, the root
            ' element name and the structure type from the settings as further arguments, so
            ' settings must not be Nothing.
            _Structure = _factory.Resolve(Of IDocumentStructure)(
                "IDocumentStructure,com.priviza.PrileTix.Import.Contracts",
                _factory, _Settings.ImportStructureRootName, _Settings.StructureType
                )
            ' Enum.GetValues yields every ProtocolKeys member, and no two members share a value,
            ' so Add never sees a duplicate key. pkCreate and Import are both named Import, but
            ' they remain separate entries.
            For Each protocolKey As IImportObject.ProtocolKeys In [Enum].GetValues(GetType(IImportObject.ProtocolKeys))
                Dim protocolName = ProtokollName(protocolKey)
                ' The protocol name is passed twice, once directly and once through GetName, which
                ' returns the same string, followed by True.
                Dim protocol = _factory.Resolve(Of INotifications)(
                        "INotifications,com.priviza.UIControls.Contracts",
                        protocolName, GetName(protocolKey), True
                        )
                _ImportProtocols.Add(protocolKey, protocol)
            Next
        Catch
            ' Exceptions from the factory reach the caller of the constructor unchanged.
            Throw
        End Try
    End Sub

    Private Function GetName(ByVal e As IImportObject.ProtocolKeys) As String
        Return ProtokollName(e)
    End Function

    ''' <summary>
    ''' A key without a case here is named by its member name.
    ''' </summary>
    Private Function ProtokollName(ByVal e As IImportObject.ProtocolKeys) As String
        Select Case e
            Case IImportObject.ProtocolKeys.pkCreate : Return "Import"
            Case IImportObject.ProtocolKeys.pkMakeBuffer : Return "MakeBuffer"
            Case IImportObject.ProtocolKeys.pkMakeGeneric : Return "MakeGeneric"
            Case IImportObject.ProtocolKeys.pkMakeStructure : Return "MakeStructure"
            Case IImportObject.ProtocolKeys.pkMakeTML : Return "MakeTML"
            Case Else
                ' ToString on an enum value gives its member name; for example, Transformation2TML
                ' is named Transformation2TML.
                Return e.ToString()
        End Select
    End Function
    Protected ReadOnly Property [Structure] As IDocumentStructure
        Get
            Return _Structure
        End Get
    End Property

    ''' <summary>
    ''' Create TML structure for debproses
    ''' </summary>
    Public ReadOnly Property TMLStructure As XDocument Implements IImportObject.TMLStructure
        Get
            Return _TMLStructure
        End Get
    End Property

    ''' <summary>
    ''' RAW text from import file
    ''' </summary>
    Public Property Buffer As IBuffer Implements IImportObject.Buffer
        Get
            Return _Buffer
        End Get
        Set(ByVal value As IBuffer)
            _Buffer = value
        End Set
    End Property

    ''' <summary>
    ''' ProgressBar stepcount setzen
    ''' </summary>
    Private Sub MakeDemoTML_v0(ByVal StartProgress As OnProgressStart,
                               ByVal SuccProgress As OnProgress,
                               ByVal StopProgress As OnTerminate)
        Dim progressStarted As Boolean = False
        Try
            ' Without a TML document there is nothing to count, so the method returns without
            ' calling any progress callback.
            If _TMLStructure Is Nothing Then
                Exit Sub
            End If

            ' Buffer must be set and its FileName must name an existing file, because
            ' FileInfo.Length throws otherwise; such an exception lands in the catch before
            ' StartProgress is called.
            Dim info As New IO.FileInfo(_Buffer.FileName)
            Dim Len = info.Length
            ' Clamps the file size to the Integer range for Demo: a file of 3,000,000,000 bytes
            ' becomes 2,147,483,647, while one of 5,000 bytes stays 5,000.
            Dim currentSize = If(Len > Integer.MaxValue,
                                 Integer.MaxValue,
                                 CInt(Len))
            Dim progress = New Demo(_Log, currentSize)
            Dim Sw = Stopwatch.StartNew
            ' Descendants is evaluated lazily, so Count below walks the tree once and the For Each
            ' walks it a second time.
            Dim gesamtelemente = _TMLStructure.Descendants(XName.Get("Ausgabe"))

            _FileImport = _factory.Resolve(Of IImport)(
              "IImport,com.priviza.PrileTix.Import.Contracts",
              _factory
              )

            ' The step count equals the number of Ausgabe elements, so unless an element fails,
            ' SuccProgress is called exactly that many times.
            StartProgress(gesamtelemente.Count)
            ' Tells the catch whether StartProgress has run and StopProgress is still owed.
            progressStarted = True
            For Each element In gesamtelemente
                progress.NextPosition(element)
                SuccProgress()
            Next
            ' Cleared before StopProgress, so an exception thrown by StopProgress itself does not
            ' lead to a second StopProgress call in the catch.
            progressStarted = False
            StopProgress()
            Sw.Stop()

            ' The elapsed time includes the callback calls made during the loop.
            _Log.DebugFormat("geschaetzte dauer ohne progress: {0} ms", Sw.ElapsedMilliseconds)

        Catch ex As Exception
            ' Errors are logged as a warning and not rethrown. StopProgress is still called
            ' when the failure comes after StartProgress.
            _Log.Warn(ex)
            If progressStarted Then
                StopProgress()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Callback types for MakeDemoTML: a start call with the step count, one call per step, and one
    ''' closing call.
    ''' </summary>
    Public Delegate Sub OnProgressStart(ByVal countOfProgressSteps As Integer)
    Public Delegate Sub OnProgress()
    Public Delegate Sub OnTerminate()
    Public Sub MakeDemoTML(ByVal StartProgress As OnProgressStart,
                           ByVal SuccProgress As OnProgress,
                           ByVal StopProgress As OnTerminate)
        ' Hands the work to MakeDemoTML_v0, which catches exceptions raised in its body and logs
        ' them as warnings.
        MakeDemoTML_v0(StartProgress, SuccProgress, StopProgress)
    End Sub

    Public Function GetProtocol(protocolKey As IImportObject.ProtocolKeys) As INotifications Implements IImportObject.GetProtocol
        ' The dictionary indexer throws KeyNotFoundException for an unknown key; every defined
        ' ProtocolKeys member was added in the constructor, so only a value outside the enum
        ' fails.
        Return _ImportProtocols(protocolKey)
    End Function

    Public ReadOnly Property ImportProtocols As IDictionary(Of IImportObject.ProtocolKeys, UIControls.Contracts.INotifications) Implements IImportObject.ImportProtocols
        Get
            Return _ImportProtocols
        End Get
    End Property
    ''' <summary>
    ''' Filled in the constructor and handed out as this same dictionary through ImportProtocols, so
    ''' callers can add or replace protocols in it.
    ''' </summary>
    Private _ImportProtocols As New Dictionary(Of IImportObject.ProtocolKeys, UIControls.Contracts.INotifications)

    Public ReadOnly Property MakeStructureState As IImportObject.MakeStructureResults Implements IImportObjectStates.MakeStructureState
        Get
            Return _state_MakeStructure
        End Get
    End Property

    ''' <summary>
    ''' Returns the value it stores, so a subclass can record and return a result in one statement.
    ''' </summary>
    Protected Function SetMakeStructureState(ByVal newState As IImportObject.MakeStructureResults) As IImportObject.MakeStructureResults
        _state_MakeStructure = newState
        Return newState
    End Function
    ''' <summary>
    ''' Stays NotLoaded until a subclass records a result.
    ''' </summary>
    Private _state_MakeStructure As IImportObject.MakeStructureResults = IImportObject.MakeStructureResults.NotLoaded

    Public ReadOnly Property MakeTMLState As IImportObject.MakeTMLResults Implements IImportObjectStates.MakeTMLState
        Get
            Return _state_MakeTML
        End Get
    End Property

    ''' <summary>
    ''' Works the same way as SetMakeStructureState, but for the TML step.
    ''' </summary>
    Protected Function SetMakeTMLState(ByVal newState As IImportObject.MakeTMLResults) As IImportObject.MakeTMLResults
        _state_MakeTML = newState
        Return newState
    End Function
    Private _state_MakeTML As IImportObject.MakeTMLResults = IImportObject.MakeTMLResults.NotLoaded

    ''' <summary>
    ''' Subclasses implement the actual import steps; SecurityToken is passed ByRef, so an
    ''' implementation can hand a changed token back to the caller.
    ''' </summary>
    Public MustOverride Function CreateViewer(ByRef SecurityToken As String) As String Implements IImportObject.CreateViewer
    Public MustOverride Function DoTest(ByRef SecurityToken As String) As Boolean Implements IImportObject.DoTest
    Public MustOverride Function MakeGeneric(ByRef SecurityToken As String) As IImportObject.MakeGenericResults Implements IImportObject.MakeGeneric
    Public MustOverride Function MakeStructure(ByRef SecurityToken As String) As IImportObject.MakeStructureResults Implements IImportObject.MakeStructure
    Public MustOverride Function MakeTML(ByRef SecurityToken As String) As IImportObject.MakeTMLResults Implements IImportObject.MakeTML

End Class
