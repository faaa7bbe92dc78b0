' Holds the configuration for the GAEB90 import. It extends SettingsBase with a structure type,
' which defaults to GAEB90, and four boolean switches. The constructor passes the object factory
' to the base class and then sets the switch defaults, so every new instance starts with ZA75 and
' ZA76 import on and ZA86 import and Text2Rtf off.
Imports StructureType = PrileTix.Import.Contracts.IDocumentStructure.StructureType
Imports PrileTix.Import.Contracts
Imports PrileTix.Contracts

''' <summary>
''' Settings
''' </summary>
Public Class Settings
    Inherits SettingsBase

    ''' <summary>
    ''' The defaults are assigned through the properties after MyBase.New returns. ImportZA86 and
    ''' Text2Rtf are set to False explicitly, even though False is already the Boolean field
    ''' default.
    ''' </summary>
    Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory)
        MyBase.New(factory)
        ImportZA75 = True
        ImportZA76 = True
        ImportZA86 = False
        Text2Rtf = False
    End Sub

    Private _Encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(850)
    Private _StructureType As StructureType = StructureType.GAEB90
    ''' <summary>
    ''' This overrides the base property, and a caller has to assign it to report any structure type
    ''' other than GAEB90.
    ''' </summary>
    Public Overrides Property StructureType As StructureType
        Get
            Return _StructureType
        End Get
        Set(value As StructureType)
            _StructureType = value
        End Set
    End Property

#Region "Optionen"

    Private _ZA75 As Boolean
    Public Property ImportZA75 As Boolean
        Get
            Return _ZA75
        End Get
        Set(value As Boolean)
            _ZA75 = value
        End Set
    End Property


    Private _ZA76 As Boolean
    Public Property ImportZA76 As Boolean
        Get
            Return _ZA76
        End Get
        Set(value As Boolean)
            _ZA76 = value
        End Set
    End Property


    Private _ZA86 As Boolean 'False 19.11.2014
    Public Property ImportZA86 As Boolean
        Get
            Return _ZA86
        End Get
        Set(value As Boolean)
            _ZA86 = value
        End Set
    End Property


    Private _Text2Rtf As Boolean
    Public Property Text2Rtf As Boolean
        Get
            Return _Text2Rtf
        End Get
        Set(value As Boolean)
            _Text2Rtf = value
        End Set
    End Property

#End Region

End Class
