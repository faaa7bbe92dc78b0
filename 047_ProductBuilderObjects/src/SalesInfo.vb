' Holds sales details for a product, plugin or module, read from a SalesInfo XML element:
' description, icon index, picture, price, unit, order, article number and tooltip. Load passes
' each field with its target type to FillAttribute and collects any problems in one list. The
' owner's own Load merges that list into its result. The field initializers give the values in
' effect before Load runs.
Imports ProductBuilder.Contracts
Imports System.Xml.Linq

Public Class SalesInfo
    Implements ILoadable

    Protected _Description As String = ""
    Friend ReadOnly Property Description As String
        Get
            Return _Description
        End Get
    End Property

    Protected _IconIndex As Integer = 0
    Friend ReadOnly Property IconIndex As Integer
        Get
            Return _IconIndex
        End Get
    End Property

    Protected _Picture As String = ""
    Friend ReadOnly Property Picture As String
        Get
            Return _Picture
        End Get
    End Property

    ''' <summary>
    ''' Price is a Double, so decimal amounts are subject to binary floating-point rounding.
    ''' </summary>
    Protected _Price As Double = 0.0
    Friend ReadOnly Property Price As Double
        Get
            Return _Price
        End Get
    End Property

    Protected _Unit As String = ""
    Friend ReadOnly Property Unit As String
        Get
            Return _Unit
        End Get
    End Property

    Protected _Order As Integer = 0
    Friend ReadOnly Property Order As Integer
        Get
            Return _Order
        End Get
    End Property

    Protected _ArticleNo As Integer = 0
    Friend ReadOnly Property ArticleNo As Integer
        Get
            Return _ArticleNo
        End Get
    End Property

    Protected _Tooltip As String = ""
    Friend ReadOnly Property Tooltip As String
        Get
            Return _Tooltip
        End Get
    End Property


    ''' <summary>
    ''' The owners pass Nothing when their SalesInfo child is missing, and that adds one "Uncomplete
    ''' ProductFile" exception. For Product, that alone makes Load reject the file.
    ''' </summary>
    Protected Friend Overridable Function Load(ProductFile As XElement) As IList(Of Exception) Implements ILoadable.Load
        Try
            Dim Exceptions As New List(Of Exception)

            If Not ProductFile Is Nothing Then
                FillAttribute(Of String)(ProductFile, "Description", _Description, Exceptions)
                FillAttribute(Of Integer)(ProductFile, "IconIndex", _IconIndex, Exceptions)
                FillAttribute(Of String)(ProductFile, "Picture", _Picture, Exceptions)
                FillAttribute(Of Double)(ProductFile, "Price", _Price, Exceptions)
                FillAttribute(Of String)(ProductFile, "Unit", _Unit, Exceptions)
                FillAttribute(Of Integer)(ProductFile, "Order", _Order, Exceptions)
                FillAttribute(Of Integer)(ProductFile, "ArticleNo", _ArticleNo, Exceptions)
                FillAttribute(Of String)(ProductFile, "Tooltip", _Tooltip, Exceptions)

            Else
                Exceptions.Add(New Exception("Uncomplete ProductFile"))
            End If

            Return Exceptions
        Catch ex As Exception
            ' Unexpected exceptions, such as one thrown out of FillAttribute, propagate unchanged
            ' rather than being added to the list.
            Throw
        End Try
    End Function

End Class
