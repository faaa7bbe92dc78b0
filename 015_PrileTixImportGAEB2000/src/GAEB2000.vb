Imports PrileTix.Import.Contracts
Imports log4net

''' <summary>
''' Import plug-in for GAEB 2000 data; its conversion steps only accept or decline the data and
''' never convert it.
''' </summary>
Public Class GAEB2000
    Inherits ImportBase
        Private mobjGaebImport As Contracts.IImport = Nothing
        Private mobjPlugIn As PrileTix.Contracts.IPlugin = Nothing
        Private Core As PrileTix.Contracts.ICore
        Private DocumentStructure As IDocumentStructure
        Private mstrFileName As String
        Private mobjTag As Object
        Private mblnIsTested As Boolean
        Private mblnIsValid As Boolean
        Private mstrMessage As String
''' <summary>
''' Constructor
''' </summary>
Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal settings As Contracts.ISettings, ByVal plugIn As PrileTix.Contracts.IPlugin)
        MyBase.New(factory:=factory, settings:=settings)
        ' Any failure to resolve the engine or the core is rethrown unchanged, so the constructor
        ' fails instead of returning a half-built instance.
        Try
            _Log = LogManager.GetLogger(GetType(GAEB2000))

            ' The import engine is resolved by the name the import plug-in registers itself under
            ' and is handed the same factory.
            Me.mobjGaebImport = _factory.Resolve(Of Contracts.IImport)("PrileTix.Import.Contracts.IImport", factory)
                Me.mobjPlugIn = plugIn

                Me.Core = _factory.Resolve(Of PrileTix.Contracts.ICore)("Core")


                _Settings = settings

        Catch
                Throw
            End Try


    End Sub
Public Overrides Function CreateViewer(ByRef SecurityToken As String) As String
        Try
            Return String.Empty
        Catch
            Throw
        End Try
    End Function
''' <summary>
''' Test ob das Datenformat auf die Import-DLL passt
''' </summary>
Public Overrides Function DoTest(ByRef SecurityToken As String) As Boolean

    Try
            ' Any data passes this test.
            Return True

        Catch
            Throw
        End Try

    End Function
''' <summary>
''' Aus einer proprietären GAEB Struktur wird eine Gaeb (xml) Outline aufgebaut.
''' </summary>
Public Overrides Function MakeGeneric(ByRef SecurityToken As String) As Contracts.IImportObject.MakeGenericResults
        Try
            ' MakeGeneric, MakeStructure and MakeTML always decline the data.
            Return IImportObject.MakeGenericResults.eAbgelehnt
        Catch
            Throw
        End Try
    End Function
''' <summary>
''' Generiert aus dem GAEB Format die Ordnerstruktur (Document Structure)
''' </summary>
Public Overrides Function MakeStructure(ByRef SecurityToken As String) As PrileTix.Import.Contracts.IImportObject.MakeStructureResults
        Try
            Return IImportObject.MakeStructureResults.eAbgelehnt
        Catch
            Throw
        Finally

        End Try

    End Function
Public Overrides Function MakeTML(ByRef SecurityToken As String) As Contracts.IImportObject.MakeTMLResults

        Try

            Return Contracts.IImportObject.MakeTMLResults.eAbgelehnt

        Catch
            ' Unlike the other steps, MakeTML reports an error as eSystemfehler instead of
            ' throwing it.
            Return Contracts.IImportObject.MakeTMLResults.eSystemfehler
        End Try

    End Function


End Class
