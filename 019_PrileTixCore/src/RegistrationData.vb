' Holds a user's registration fields as string properties, filled by RegistrationDataConverter
' from an installation's validation keys. IsValid checks by reflection that every property except
' Industry and Titel is non-empty.
Option Compare Text
Option Explicit On

Imports ILicenseLegacy = PrileTix.Contracts.ICore.ILicenseLegacy
Imports System.Reflection
Imports log4net

Partial Public Class Core
    ''' <summary>
    '''  Klasse, in der alle Eigenschaften der Benutzer-Registrierung gespeichert werden
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class RegistrationData
        Implements ILicenseLegacy.IRegistrationData

        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = LogManager.GetLogger("icr")

        ''' <summary>
        ''' The constructor only logs, and a logging failure is ignored so creating the object does
        ''' not fail.
        ''' </summary>
        Public Sub New()
            Try
                _log.Debug("**Starting new RegistrationData")
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Wenn keine Eigenschaft leer ist, wird TRUE zurückgegeben
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsValid() As Boolean Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.IsValid
            Try
                ' Reflection visits every public property of the runtime type, so a property added
                ' later is checked too unless it gets its own Case; names are compared in lower
                ' case.
                For Each info As PropertyInfo In Me.[GetType]().GetProperties()
                    Select Case info.Name.ToLower()
                        Case "industry"
                            Exit Select
                        Case "titel"
                            Exit Select
                        Case Else
                            ' For a Nothing value CStr returns Nothing and Length throws, which
                            ' the Catch turns into False, so unset and empty properties both fail;
                            ' e.g. all filled except Titel gives True, Email left Nothing gives
                            ' False.
                            If CStr(info.GetValue(Me)).Length = 0 Then
                                Return False
                            End If
                            Exit Select
                    End Select

                Next
            Catch
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Auto-implemented properties start as Nothing, so a new instance is not valid until the
        ''' required fields are set.
        ''' </summary>
        Public Property City As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.City
        Public Property Company As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Company
        Public Property Country As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Country
        Public Property CountryCode As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.CountryCode
        Public Property Email As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Email
        Public Property Familyname As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Familyname
        Public Property Faxareacode As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Faxareacode
        Public Property Faxnumber As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Faxnumber
        Public Property Firstname As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Firstname
        Public Property Housenumber As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Housenumber
        Public Property Industry As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Industry
        Public Property Phoneareacode As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Phoneareacode
        Public Property PhoneNumber As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.PhoneNumber
        Public Property Postcode As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Postcode
        Public Property Salutation As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Salutation
        Public Property Street As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Street
        Public Property Titel As String Implements Contracts.ICore.ILicenseLegacy.IRegistrationData.Titel
    End Class
End Class
