' Holds a plugin's Guid, name, activation type, public key, bindings, sales data and its list of
' Module objects, all read from an XML element by Load. Load follows the same pattern as
' Module.Load: scalar attributes go through FillAttribute, a fresh Module list goes through
' FillList, and then the Binding and SalesInfo children are loaded. Every problem is gathered into
' one list that is returned to the caller.
Imports ProductBuilder.Contracts
Imports System.Xml.Linq

Public Class Plugin
    Implements ILoadable

    Protected _PublicKey As String = ""
    Friend ReadOnly Property PublicKey As String
        Get
            Return _PublicKey
        End Get
    End Property

    Protected _Guid As Guid = Guid.Empty
    Friend ReadOnly Property Guid As Guid
        Get
            Return _Guid
        End Get
    End Property

    Protected _Name As String = ""
    Friend ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    Protected _ActivationType As IProduct.ActivationTypes = Nothing
    Friend ReadOnly Property ActivationType As IProduct.ActivationTypes
        Get
            Return _ActivationType
        End Get
    End Property

    Protected _Bindings As Binding
    Friend ReadOnly Property Bindings As Binding
        Get
            Return _Bindings
        End Get
    End Property

    Protected _Modules As IList
    Friend ReadOnly Property Modules As IList
        Get
            Return _Modules
        End Get
    End Property

    Protected _SalesInfo As SalesInfo
    Friend ReadOnly Property SalesInfo As SalesInfo
        Get
            Return _SalesInfo
        End Get
    End Property


    Protected Friend Overridable Function Load(ProductFile As XElement) As IList(Of Exception) Implements ILoadable.Load
        Try

            Dim Exceptions As New List(Of Exception)

            ' A Nothing element adds a single "Uncomplete ProductFile" exception and skips every
            ' field.
            If Not ProductFile Is Nothing Then
                FillAttribute(Of Guid)(ProductFile, "Guid", _Guid, Exceptions)
                FillAttribute(Of String)(ProductFile, "Name", _Name, Exceptions)
                FillAttribute(Of IProduct.ActivationTypes)(ProductFile, "ActivationType", _ActivationType, Exceptions)
                FillAttribute(Of String)(ProductFile, "PublicKey", _PublicKey, Exceptions)

                ' The list is replaced on each call, and FillList receives the same Exceptions
                ' list as the attributes do.
                _Modules = New List(Of [Module])
                FillList(Of [Module])(ProductFile, "Module", _Modules, Exceptions)

                _Bindings = New Binding
                ' A missing "Binding" child is passed as Nothing, and whatever Binding.Load
                ' returns is merged here.
                Exceptions.AddRange(_Bindings.Load(ProductFile.Element("Binding")))

                _SalesInfo = New SalesInfo
                Exceptions.AddRange(_SalesInfo.Load(ProductFile.Element("SalesInfo")))
            Else
                Exceptions.Add(New Exception("Uncomplete ProductFile"))
            End If

            Return Exceptions

        Catch ex As Exception
            ' Unexpected exceptions propagate unchanged; only the collected problems are returned.
            Throw
        End Try
    End Function

End Class
