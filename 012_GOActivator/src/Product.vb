Imports System.Xml
Imports ttActivator.Contracts

#Region "-- GO.Activator.Product ------------------------------------------- "

Partial Public Class Product
    Implements IProduct

    Private m_productElement As XmlElement = Nothing
    Private m_ValidationKeys As IList(Of IValidationKey) = Nothing


    ''' <summary>
    ''' Loads the validation keys once, when the product is built: the XPath
    ''' "Product/ValidationKeys" is relative to the element passed in, so that element must contain
    ''' a child Product holding a ValidationKeys node. Any failure is passed to the caller
    ''' unchanged.
    ''' </summary>
    Public Sub New(Product As XmlElement)
        Try
            m_productElement = Product
            m_ValidationKeys = New List(Of IValidationKey)
            Activator.LoadItems(Of ValidationKey, IValidationKey)(m_productElement.SelectSingleNode("Product/ValidationKeys"), m_ValidationKeys)
        Catch
            Throw
        End Try
    End Sub

    Public ReadOnly Property data As String Implements IProduct.data
        Get
            Return M_get_data()
        End Get
    End Property

    Private Function M_get_data() As String
        ' OuterXml gives the whole product element as markup, its own tag and every child node
        ' included.
        Return m_productElement.OuterXml
    End Function

    ''' <summary>
    ''' Ident, Name and Version read their attribute from the element on every call, so they always
    ''' show the element's current state.
    ''' </summary>
    Public ReadOnly Property Ident As String Implements IProduct.Ident
        Get
            Try
                Return Activator.FindAttribute(m_productElement, "Ident").Value
            Catch
                Throw
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Takes the text before the first dot of Version, so "3.2.1" gives 3 and "7" gives 7. A first
    ''' part that is not numeric makes CInt throw.
    ''' </summary>
    Public Function MainVersion() As Integer Implements IProduct.MainVersion
        Dim Ergebnis As Integer

        Try
            Dim tmp() As String = Split(Version, ".")
            Ergebnis = CInt(tmp(0))
        Catch
            Throw
        End Try

        Return Ergebnis
    End Function

    Public ReadOnly Property Name As String Implements IProduct.Name
        Get
            Try
                Return Activator.FindAttribute(m_productElement, "Name").Value
            Catch
                Throw
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the same list that the constructor filled, not a copy, so a caller who changes it
    ''' changes this product's keys.
    ''' </summary>
    Public ReadOnly Property ValidationKeys As System.Collections.Generic.IList(Of IValidationKey) Implements IProduct.ValidationKeys
        Get
            Return m_ValidationKeys
        End Get
    End Property

    Public ReadOnly Property Version As String Implements IProduct.Version
        Get
            Try
                Return Activator.FindAttribute(m_productElement, "Version").Value
            Catch
                Throw
            End Try
        End Get
    End Property

    Friend Function GetElement() As XmlElement
        Return m_productElement
    End Function

End Class '-Product

#End Region

#Region "-- GO.Activator.ValidationKey -------------------------------------- "

''' <summary>
''' Wraps one key element. No attribute is cached: each property reads the element again every time
''' it is used.
''' </summary>
Public Class ValidationKey
    Implements IValidationKey

    Private m_Element As XmlElement = Nothing

    Public Sub New(ByVal Element As XmlElement)
        m_Element = Element
    End Sub

    Public ReadOnly Property ForHash As Boolean Implements IValidationKey.ForHash
        Get
            ' ForHash is stored as integer text, so "0" gives False and any other number, such as
            ' "1", gives True. Text that is not a number throws.
            Return CBool(CInt(Activator.FindAttribute(m_Element, "ForHash").Value))
        End Get
    End Property

    Public ReadOnly Property KeySource As Integer Implements IValidationKey.KeySource
        Get
            Return CInt(Activator.FindAttribute(m_Element, "KeySource").Value)
        End Get
    End Property

    Public ReadOnly Property KeyType As IValidationKey.EKeyType Implements IValidationKey.KeyType
        Get
            ' The Type attribute holds the enum's numeric value. It is cast without checking that
            ' the value is a defined member.
            Return CType(CInt(Activator.FindAttribute(m_Element, "Type").Value), IValidationKey.EKeyType)
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IValidationKey.Name
        Get
            Return Activator.FindAttribute(m_Element, "Name").Value
        End Get
    End Property

    Public ReadOnly Property Source As Integer Implements IValidationKey.Source
        Get
            Return CInt(Activator.FindAttribute(m_Element, "Source").Value)
        End Get
    End Property


    Public Property Value As Object Implements IValidationKey.Value
        Get
            Return Activator.FindAttribute(m_Element, "Value").Value
        End Get
        Set(value As Object)
            ' The setter writes into the wrapped XML element itself, so the new value is kept in
            ' the document.
            Activator.FindAttribute(m_Element, "Value").Value = value
        End Set
    End Property

End Class '--ValidationKey

#End Region
