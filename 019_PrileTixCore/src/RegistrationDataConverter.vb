' Copies registration fields between an activator installation and a RegistrationData object.
' FromIInstallation reads the installation's validation keys by name into a new RegistrationData;
' ToIInstallation writes RegistrationData values back into the matching keys of an existing
' installation and returns it. Both log failures and return what they built up to that point
' instead of throwing.
Option Compare Text
Option Explicit On

Imports ILicenseLegacy = PrileTix.Contracts.ICore.ILicenseLegacy
Imports log4net

Partial Public Class Core
    ''' <summary>
    ''' Utility-Klasse zum Anpassen der Registrierungsdaten an die aktuelle Produktdatei
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class RegistrationDataConverter
        Implements ILicenseLegacy.IRegistrationDataConverter

        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = LogManager.GetLogger(Me.GetType())

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Definitives Datenobjekt vom Typ der Registrierturngsdaten zurückliefern
        ''' </summary>
        ''' <param name="install">Datenobjekt der Nutzereinstellungen</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FromIInstallation(ByVal install As ttActivator.Contracts.IInstallation) As ILicenseLegacy.IRegistrationData Implements Contracts.ICore.ILicenseLegacy.IRegistrationDataConverter.FromIInstallation
            ' A Nothing installation returns an empty RegistrationData, whose IsValid is False.
            Return FromIInstallationPriv(install)
        End Function

        Private Function FromIInstallationPriv(ByVal install As ttActivator.Contracts.IInstallation) As ILicenseLegacy.IRegistrationData
            Dim ost As ILicenseLegacy.IRegistrationData = New RegistrationData

            Try
                If install Is Nothing Then
                    Return ost
                End If

                ' Key names are lowercased before matching, so Company and COMPANY both fill
                ' Company; unlisted keys are ignored, and with duplicate names the last one wins.
                For Each keyVal As ttActivator.Contracts.IValidationKey In install.ValidationKeys
                    Dim nam As String = keyVal.Name.ToLower()
                    Select Case nam
                        Case "company"
                            ' ToString throws on a Nothing value; the Catch then ends the loop, so
                            ' fields from later keys stay Nothing in the returned object.
                            ost.Company = keyVal.Value.ToString()
                            Exit Select
                        Case "salutation"
                            ost.Salutation = keyVal.Value.ToString()
                            Exit Select
                        Case "titel"
                            ost.Titel = keyVal.Value.ToString()
                            Exit Select
                        Case "firstname"
                            ost.Firstname = keyVal.Value.ToString()
                            Exit Select
                        Case "familyname"
                            ost.Familyname = keyVal.Value.ToString()
                            Exit Select
                        Case "street"
                            ost.Street = keyVal.Value.ToString()
                            Exit Select
                        Case "housenumber"
                            ost.Housenumber = keyVal.Value.ToString()
                            Exit Select
                        Case "country"
                            ost.Country = keyVal.Value.ToString()
                            Exit Select
                        Case "postcode"
                            ost.Postcode = keyVal.Value.ToString()
                            Exit Select
                        Case "city"
                            ost.City = keyVal.Value.ToString()
                            Exit Select
                        Case "countrycode"
                            ost.CountryCode = keyVal.Value.ToString()
                            Exit Select
                        Case "phoneareacode"
                            ost.Phoneareacode = keyVal.Value.ToString()
                            Exit Select
                        Case "phonenumber"
                            ost.PhoneNumber = keyVal.Value.ToString()
                            Exit Select
                        Case "faxareacode"
                            ost.Faxareacode = keyVal.Value.ToString()
                            Exit Select
                        Case "faxnumber"
                            ost.Faxnumber = keyVal.Value.ToString()
                            Exit Select
                        Case "email"
                            ost.Email = keyVal.Value.ToString()
                            Exit Select
                        Case "industry"
                            ost.Industry = keyVal.Value.ToString()
                            Exit Select
                    End Select
                Next
            Catch ex As Exception
                _log.[Error](ex)
            End Try
            Return ost
        End Function

        ''' <summary>
        ''' Einstellungen zurückliefern
        ''' </summary>
        ''' <param name="regData">Datenobjekt der Registrierungsdaten</param>
        ''' <param name="installation">Datenquelle der Nutzereinstellungen</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToIInstallation(ByVal regData As ILicenseLegacy.IRegistrationData, ByVal installation As ttActivator.Contracts.IInstallation) As ttActivator.Contracts.IInstallation Implements Contracts.ICore.ILicenseLegacy.IRegistrationDataConverter.ToIInstallation
            Return ToIInstallationPriv(regData, installation)
        End Function

        ''' <summary>
        ''' inst is changed in place and also returned; a Nothing regData or inst raises an
        ''' exception that is logged, and inst is returned as it stood.
        ''' </summary>
        Private Function ToIInstallationPriv(ByVal regData As ILicenseLegacy.IRegistrationData, ByVal inst As ttActivator.Contracts.IInstallation) As ttActivator.Contracts.IInstallation
            Try
                For Each keyval As ttActivator.Contracts.IValidationKey In inst.ValidationKeys
                    Dim nam As String = keyval.Name
                    ' The name is not lowercased here, but Option Compare Text makes both this
                    ' Select Case and the comparison in First case-insensitive.
                    Select Case nam
                        Case "company"
                            ' First finds at least the key being visited, so it cannot fail for
                            ' lack of a match; with duplicate names it always targets the first
                            ' one, which receives the value once per duplicate.
                            inst.ValidationKeys.First(Function(v) v.Name = "company").Value = regData.Company
                            Exit Select
                        Case "salutation"
                            inst.ValidationKeys.First(Function(v) v.Name = "salutation").Value = regData.Salutation
                            Exit Select
                        Case "titel"
                            inst.ValidationKeys.First(Function(v) v.Name = "titel").Value = regData.Titel
                            Exit Select
                        Case "firstname"
                            inst.ValidationKeys.First(Function(v) v.Name = "firstname").Value = regData.Firstname
                            Exit Select
                        Case "familyname"
                            inst.ValidationKeys.First(Function(v) v.Name = "familyname").Value = regData.Familyname
                            Exit Select
                        Case "street"
                            inst.ValidationKeys.First(Function(v) v.Name = "street").Value = regData.Street
                            Exit Select
                        Case "housenumber"
                            inst.ValidationKeys.First(Function(v) v.Name = "housenumber").Value = regData.Housenumber
                            Exit Select
                        Case "country"
                            inst.ValidationKeys.First(Function(v) v.Name = "country").Value = regData.Country
                            Exit Select
                        Case "postcode"
                            inst.ValidationKeys.First(Function(v) v.Name = "postcode").Value = regData.Postcode
                            Exit Select
                        Case "city"
                            inst.ValidationKeys.First(Function(v) v.Name = "city").Value = regData.City
                            Exit Select
                        Case "countrycode"
                            inst.ValidationKeys.First(Function(v) v.Name = "countrycode").Value = regData.CountryCode
                            Exit Select
                        Case "phoneareacode"
                            inst.ValidationKeys.First(Function(v) v.Name = "phoneareacode").Value = regData.Phoneareacode
                            Exit Select
                        Case "phonenumber"
                            inst.ValidationKeys.First(Function(v) v.Name = "phonenumber").Value = regData.PhoneNumber
                            Exit Select
                        Case "faxareacode"
                            inst.ValidationKeys.First(Function(v) v.Name = "faxareacode").Value = regData.Faxareacode
                            Exit Select
                        Case "faxnumber"
                            inst.ValidationKeys.First(Function(v) v.Name = "faxnumber").Value = regData.Faxnumber
                            Exit Select
                        Case "email"
                            inst.ValidationKeys.First(Function(v) v.Name = "email").Value = regData.Email
                            Exit Select
                        Case "industry"
                            inst.ValidationKeys.First(Function(v) v.Name = "industry").Value = regData.Industry
                            Exit Select
                    End Select
                Next
            Catch ex As Exception
                _log.[Error](ex)
            End Try
            Return inst
        End Function

    End Class
End Class
