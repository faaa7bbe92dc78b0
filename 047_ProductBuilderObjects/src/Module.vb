' Holds one module's Guid, name, activation type, bindings, functionality and dependency lists and
' sales data, all read from an XML element by Load. Load fills the scalar fields through
' FillAttribute and rebuilds the Functionality and Dependencie lists through FillList. It then
' hands the "Binding" and "SalesInfo" child elements to new Binding and SalesInfo objects. Every
' step shares one Exceptions list, which is returned to the caller rather than thrown.
Imports ProductBuilder.Contracts
Imports System.Xml.Linq

Public Class [Module]
    Implements ILoadable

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

    Protected _Functionalities As IList
    Friend ReadOnly Property Functionalities As IList
        Get
            Return _Functionalities
        End Get
    End Property

    Protected _Dependencies As IList
    Friend ReadOnly Property Dependencies As IList
        Get
            Return _Dependencies
        End Get
    End Property

    Protected _SalesInfo As SalesInfo
    Friend ReadOnly Property SalesInfo As SalesInfo
        Get
            Return _SalesInfo
        End Get
    End Property


    ''' <summary>
    ''' An empty returned list means no step reported a problem. A Nothing element yields one
    ''' "Uncomplete ProductFile" exception and leaves the fields at their defaults.
    ''' </summary>
    Protected Friend Overridable Function Load(ProductFile As XElement) As IList(Of Exception) Implements ILoadable.Load
        Try
            Dim Exceptions As New List(Of Exception)

            If Not ProductFile Is Nothing Then
                FillAttribute(Of Guid)(ProductFile, "Guid", _Guid, Exceptions)
                FillAttribute(Of String)(ProductFile, "Name", _Name, Exceptions)
                FillAttribute(Of IProduct.ActivationTypes)(ProductFile, "ActivationType", _ActivationType, Exceptions)

                ' The lists are recreated on every call, so loading again replaces earlier
                ' children instead of appending to them.
                _Functionalities = New List(Of Functionality)
                FillList(Of Functionality)(ProductFile, "Functionality", _Functionalities, Exceptions)

                _Dependencies = New List(Of Dependencie)
                FillList(Of Dependencie)(ProductFile, "Dependencie", _Dependencies, Exceptions)

                _Bindings = New Binding
                ' A missing child element is passed on as Nothing, and whatever Binding.Load
                ' returns joins the same list.
                Exceptions.AddRange(_Bindings.Load(ProductFile.Element("Binding")))

                _SalesInfo = New SalesInfo
                Exceptions.AddRange(_SalesInfo.Load(ProductFile.Element("SalesInfo")))
            Else
                Exceptions.Add(New Exception("Uncomplete ProductFile"))
            End If

            Return Exceptions
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
