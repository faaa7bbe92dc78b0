' Bundles the legacy licence objects: a registration data converter, one registration data
' instance and the licence files, each created with this object and returned by read-only
' properties. Initialize passes the core to the licence files, which then load the product and
' installation files; Core.Init calls it after InitUser, when the core's factory and TCP client
' are set.
Option Compare Text

Imports ILicenseLegacy = PrileTix.Contracts.ICore.ILicenseLegacy
Partial Public Class Core
    Partial Public Class CoreLicenseLegacy
        Implements PrileTix.Contracts.ICore.ILicenseLegacy


        Private _core As PrileTix.Contracts.ICore
        Private _converter As ILicenseLegacy.IRegistrationDataConverter = New RegistrationDataConverter()
        Private _registrationData As ILicenseLegacy.IRegistrationData = New RegistrationData()
        Private _licenceFiles As ILicenseLegacy.ILicenseFiles = New LicenceFiles()

        Public Sub New(ByVal core As PrileTix.Contracts.ICore)
            _core = core
        End Sub

        Public ReadOnly Property Converter As ILicenseLegacy.IRegistrationDataConverter Implements PrileTix.Contracts.ICore.ILicenseLegacy.Converter
            Get
                Return _converter
            End Get
        End Property

        Public ReadOnly Property RegistrationData As ILicenseLegacy.IRegistrationData Implements PrileTix.Contracts.ICore.ILicenseLegacy.RegistrationData
            Get
                Return _registrationData
            End Get
        End Property

        Public ReadOnly Property LicenceFiles As ILicenseLegacy.ILicenseFiles Implements PrileTix.Contracts.ICore.ILicenseLegacy.LicenceFiles
            Get
                Return _licenceFiles
            End Get
        End Property

        Public Sub Initialize() Implements PrileTix.Contracts.ICore.ILicenseLegacy.Initialize
            _licenceFiles.Initialize(_core)
        End Sub


    End Class
End Class
