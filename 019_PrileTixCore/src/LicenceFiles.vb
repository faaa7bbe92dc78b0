' Keeps the product file in the Res folder and the installation file in the common documents
' folder in step with the activator. Initialize sets the activator's crypt key, loads the product,
' generates the installation file with AutoInstall when it is missing or unreadable, then writes
' runtime values into the installation's validation keys and saves it through UpdateClient.
' ClientContent serializes or replaces the in-memory installation, and Save writes it out. The
' activator is resolved lazily from the core's factory, so Initialize must receive a core before
' other members use it.
Option Compare Text
Imports System
Imports System.IO
Imports System.Xml

Imports log4net

Imports ttActivator.Contracts
Imports EVersion = ttActivator.Contracts.IActivator.EVersion
Imports ILicenseLegacy = PrileTix.Contracts.ICore.ILicenseLegacy
Imports IDirs = PrileTix.Contracts.ICore.IDirs

Partial Public Class Core
    ''' <summary>
    '''
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class LicenceFiles
        Implements ILicenseLegacy.ILicenseFiles
        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = LogManager.GetLogger("icr")

        Private _core As PrileTix.Contracts.ICore = Nothing

        Private _productFileInfo As FileInfo = Nothing
        Private _clientFileInfo As FileInfo = Nothing
        Private _product As ttActivator.Contracts.IProduct = Nothing
        Private _install As ttActivator.Contracts.IInstallation
        Private _activator As ttActivator.Contracts.IActivator = Nothing

        ''' <summary>
        ''' A separate CoreDirs instance; it yields the same paths as the core's Dirs because each
        ''' property derives them from the application info alone.
        ''' </summary>
        Private Dirs As IDirs = New Core.CoreDirs

        Public ReadOnly Property ProductFilePath As String Implements PrileTix.Contracts.ICore.ILicenseLegacy.ILicenseFiles.ProductFilePath
            Get
                Return Path.Combine(Dirs.Res.FullName, "licence.xml")
            End Get
        End Property

        Public ReadOnly Property ClientFilePath As String Implements PrileTix.Contracts.ICore.ILicenseLegacy.ILicenseFiles.ClientFilePath
            Get
                Return Path.Combine(Dirs.CommonDocuments.FullName, "installation.xml")
            End Get
        End Property

        Public Sub Initialize(ByVal core As Contracts.ICore) Implements Contracts.ICore.ILicenseLegacy.ILicenseFiles.Initialize
            _core = core
            Initialize(ProductFilePath, ClientFilePath)
        End Sub

        Private Sub Initialize(ByVal productFile As String, ByVal clientFile As String)
            Initialize(New FileInfo(productFile), New FileInfo(clientFile))
        End Sub

        Private Sub Initialize(ByVal productFile As FileInfo, ByVal clientFile As FileInfo)
            Try
                _productFileInfo = productFile
                _clientFileInfo = clientFile

                'Produktdaten laden
                CheckProdKey()
                ' The key set by CheckProdKey is in place when LoadProduct calls the activator;
                ' errors from either step are logged, not rethrown.
                LoadProduct()

            Catch ex As Exception
                _log.Error(ex)
            End Try

        End Sub

        Public ReadOnly Property Client As ttActivator.Contracts.IInstallation Implements ILicenseLegacy.ILicenseFiles.Client
            Get
                Return _install
            End Get
        End Property


        ''' <summary>
        ''' String mit serialisierten Installationsdaten
        ''' </summary>
        ''' <returns>String mit serialisierten Installationsdaten</returns>
        Public Property ClientContent As String Implements Contracts.ICore.ILicenseLegacy.ILicenseFiles.ClientContent
            Get
                Try
                    ' Without a loaded installation the getter returns String.Empty; otherwise the
                    ' installation is serialized in the Activator90 format.
                    If _install Is Nothing Then
                        _log.Debug("***** ClientContent Getter: Activator.Install = nothing")
                        Return [String].Empty
                    End If

                    Return GetActivator().SerializeInstallation(_install, EVersion.Activator90)
                Catch ex As Exception
                    _log.[Error](ex)
                End Try
                Return String.Empty
            End Get
            Set(ByVal value As String)
                Try
                    ' A value the activator cannot load leaves the previous installation in place,
                    ' because the exception is swallowed before _install is assigned.
                    _install = GetActivator().LoadInstallation(value)
                Catch
                    'wird geschluckt
                End Try
            End Set
        End Property

        Private Function ILicenseLegacy_ILicenseFiles_ServerMsg() As String Implements ILicenseLegacy.ILicenseFiles.ServerMsg
            ' The server message is the value of the installation's validation key named
            ' installationID.
            Return ValidationKey("installationID")
        End Function

        Public Function ProductContent() As String Implements ILicenseLegacy.ILicenseFiles.ProductContent
            Try
                Return GetActivator.SerializeInstallation(_product.data, EVersion.Activator90)
            Catch ex As Exception
                _log.[Error](ex)
            End Try
            Return String.Empty
        End Function


        ''' <summary>
        ''' Sichert die Installationsdatei
        ''' </summary>
        Public Function Save() As Boolean Implements ILicenseLegacy.ILicenseFiles.Save
            ' With no loaded installation, reading _install.Data raises a NullReferenceException
            ' out of Save.
            Return UpdateClient()
        End Function

        ''' <summary>
        ''' Ein Eintrag der KeyValue-Liste zurückliefern
        ''' </summary>
        ''' <param name="sKey">Name des KeyValue-Schlüssels</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function ValidationKey(ByVal sKey As String) As String
            ' Returns the value of the first key whose name matches, case-insensitively under
            ' Option Compare Text; a key without value, no match or no installation gives
            ' String.Empty.
            Try
                For Each keyVal As IValidationKey In _install.ValidationKeys
                    If keyVal.Name = sKey Then
                        If keyVal.Value IsNot Nothing Then
                            Return keyVal.Value.ToString
                        Else
                            Return String.Empty
                        End If
                    End If
                Next
                Return String.Empty
            Catch ex As Exception
                If _log IsNot Nothing Then
                    _log.Debug(ex)
                End If
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Internen Key für die Produktdatei ermitteln
        ''' </summary>
        ''' <remarks>Legt den Key für die Produktdatei fest (daher ungleich der aufrufenden Anwendung)</remarks>
        Private Sub CheckProdKey()
            ' The first activator access in Initialize, so this call also triggers the lazy
            ' resolution in GetActivator.
            GetActivator().CryptKey = "<ACTIVATOR_CRYPT_KEY>"
        End Sub

        ''' <summary>
        ''' Klasse Activator zurückliefern
        ''' </summary>
        ''' <returns></returns>
        Private Function GetActivator() As ttActivator.Contracts.IActivator
            ' Resolves the activator once by its registered name and caches it; a failed
            ' resolution is logged and returns Nothing, and the next call tries again. Callers use
            ' the result directly, so a Nothing activator surfaces as an exception in their own
            ' handlers.
            Try
                If _activator Is Nothing Then
                    _activator = _core.Factory.Resolve(Of ttActivator.Contracts.IActivator)("ttActivator.Activator")
                End If
            Catch ex As Exception
                _log.Error(ex)
                Return Nothing
            End Try
            Return _activator
        End Function


        ''' <summary>
        ''' Inhalte der Produktinformation einlesen
        ''' </summary>
        Private Sub LoadProduct()
            Try
                ' A product file that cannot be read or loaded is logged and leaves _product
                ' Nothing, and AutoInstall then fails on its data.
                Dim s As String = File.ReadAllText(_productFileInfo.FullName)
                _product = GetActivator.LoadProduct(s)

            Catch
                _log.[Error]("Produktdatei " + _productFileInfo.FullName + " konnte nicht geladen werden")
            End Try

            Try
                'Sicher stellen, dass ClientFile existiert
                If Not _clientFileInfo.Exists Then
                    ' A missing installation file is generated from the product data before the
                    ' read that follows.
                    AutoInstall()
                End If

                'Lade die Installationsdatei aus dem Benutzerprofil
                Try
                    ' When the file exists but cannot be loaded, AutoInstall regenerates it and
                    ' the read is tried once more; a second failure goes to the outer Catch and
                    ' skips InitInstallationFile.
                    Dim s As String = File.ReadAllText(_clientFileInfo.FullName)
                    _install = GetActivator.LoadInstallation(s)
                Catch
                    AutoInstall()
                    _install = GetActivator.LoadInstallation(File.ReadAllText(_clientFileInfo.FullName))
                End Try

                InitInstallationFile()
            Catch eX As Exception
                _log.Debug(eX.Message)
            End Try
        End Sub

        Private Sub InitInstallationFile()
            Try

                ' Names are lowercased, and Option Compare Text makes the mixed-case Case labels
                ' match too. lastupdate gets the local time in yyyy-MM-dd HH:mm:ss.fff form,
                ' username the Windows user, CompanyName and installationID fixed values, Version
                ' the core's version when a core is set, domain the machine's DNS domain name.
                For Each v As IValidationKey In _install.ValidationKeys
                    Dim s As String = v.Name.ToLower
                    Select Case s
                        Case "lastupdate"
                            v.Value = Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
                        Case "username"
                            v.Value = Environment.UserName
                        Case "CompanyName"
                            v.Value = "ELDEVIA"
                        Case "Version"
                            If Not _core Is Nothing Then
                                v.Value = _core.Version()
                            End If
                        Case "domain"
                            v.Value = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
                        Case "moduleInfo"
                            v.Value = ModulesInfo()
                        Case "installationID"
                            v.Value = "11-11-11-11"
                    End Select
                Next
                ' All changed keys are written back in one UpdateClient call after the loop.
                UpdateClient()

            Catch eX As Exception
                _log.Debug(eX)
            End Try
        End Sub

        Private Sub CreateNewInstallationFile()

            Try
                Dim xDocument As XmlDocument = New XmlDocument()
                Dim locatedAssembly As String() = New String() {_productFileInfo.DirectoryName, "..", "..", "Dev", "bin", "licence.xml"}
                Dim fileName As String = Path.GetFullPath(Path.Combine(locatedAssembly))

                xDocument.Load(fileName)
                Dim product As ttActivator.Contracts.IProduct = GetActivator.LoadProduct(DirectCast(xDocument.SelectSingleNode("ValidationKeys"), XmlElement))

                File.WriteAllText(_productFileInfo.FullName, GetActivator().ProductHexBuffer(product))
            Catch eX As Exception
                _log.Debug(eX)
            End Try
        End Sub

        Private Function ModulesInfo() As String
            Return "Modulstatus"
        End Function

        Private Sub AutoInstall()
            'Kompletter Autoinstall mit neuen GUIDS etc inkl. client.xml

            Try
                ' A new GUID without hyphens in upper case, 32 hex characters, becomes the
                ' installation's Guid attribute.
                Dim date1 As String = Guid.NewGuid().ToString().Replace("-", String.Empty).ToUpper()
                Dim xml As XmlDocument = New XmlDocument()
                xml.LoadXml(_product.data)
                Dim item As XmlElement = DirectCast(xml.SelectNodes("LicInfo").Item(0), XmlElement)
                Dim settings As XmlElement = DirectCast(xml.SelectSingleNode("Settings"), XmlElement)
                ' RemoveAll clears the children and attributes of the Settings element before the
                ' new Installation element is appended to it.
                settings.RemoveAll()
                Dim xe, xp, xs As XmlElement
                xe = xml.CreateElement("Installation")
                xe.Attributes.Append(CreateAttr(xml, "Guid", date1))
                ' validLastDate carries the same value as the product's validUntil attribute.
                xe.Attributes.Append(CreateAttr(xml, "validLastDate", xml.SelectSingleNode("Product").Attributes.GetNamedItem("validUntil").Value))
                xe.Attributes.Append(CreateAttr(xml, "moduleInfo", ModulesInfo()))
                ' The cloned Key node gets its Value attribute replaced with the module info text.
                xe.AppendChild(xml.SelectSingleNode("Key").CloneNode(True))
                xs = DirectCast(xe.SelectSingleNode("Key"), XmlElement)
                xs.Attributes.GetNamedItem("Value").Value = ModulesInfo()


                xp = DirectCast(xe.SelectSingleNode("ProductBindings"), XmlElement)
                xp.Attributes.GetNamedItem("Value").Value = date1


                xp = DirectCast(xe.SelectSingleNode("InstallationBindings"), XmlElement)
                xp.Attributes.GetNamedItem("Value").Value = "11-11-11-11"
                xe.AppendChild(xml.CreateElement("DemoProducts"))

                settings.AppendChild(xe)

                ' Only the Installation element's XML goes to UpdateClient; any error is logged
                ' and leaves the file unwritten, so the read that follows in LoadProduct fails.
                UpdateClient(xe.OuterXml)
            Catch eX As Exception
                _log.Debug(eX)
            End Try
        End Sub

        ''' <summary>
        ''' Schreibt die Client-Datei raus. Die Nutzereinstellungen sind Inhalt der Produktinformation
        ''' </summary>
        ''' <remarks>Stimmt Produkt- und Installation überein? Wie ist das mit verschiedenen Systemen die in einer Lizenz liegen??Teilweise Generalproben..... </remarks>
        Private Function UpdateClient(ByVal installation As String) As Boolean
            ' Serializes the installation in the Activator90 format, sends it and the target path
            ' joined by @@@ when a TCP client exists, and writes the file unless the reply is
            ' NOT_EXISTING; without a client the result stays String.Empty and the file is
            ' written. True in both cases, False only on an exception.
            Try
                Dim tmp As String = GetActivator().SerializeInstallation(installation, EVersion.Activator90)
                Dim result As String = String.Empty

                If _core.IPClient IsNot Nothing Then
                    result = _core.IPClient.SendRequest(2613, tmp + "@@@" + _clientFileInfo.FullName)
                End If
                If result <> "NOT_EXISTING" Then
                    File.WriteAllText(_clientFileInfo.FullName, tmp)
                    _log.Debug(String.Format("..update licence.dat was '{0}'", result))
                    Return True
                End If
                Return True
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Schreibt die Client-Datei raus. Die Nutzereinstellungen sind Inhalt der Produktinformation
        ''' </summary>
        ''' <remarks>Stimmt Produkt- und Installation überein? Wie ist das mit verschiedenen Systemen die in einer Lizenz liegen??Teilweise Generalproben..... </remarks>
        Private Function UpdateClient() As Boolean
            Return UpdateClient(_install.Data)
        End Function

        ''' <summary>
        ''' XmlAttribute für ValidationKeys erzeugen
        ''' </summary>
        ''' <param name="xDoc"></param>
        ''' <param name="attrName"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CreateAttr(ByVal xDoc As XmlDocument, ByVal attrName As String, ByVal value As String) As XmlAttribute
            ' Returns Nothing when CreateAttribute rejects the name; the failure is logged at
            ' debug level.
            Try
                Dim Result As XmlAttribute
                Result = xDoc.CreateAttribute(attrName)
                Result.Value = value
                Return Result
            Catch eX As Exception
                _log.Debug(eX)
            End Try
            Return Nothing
        End Function
    End Class
End Class
