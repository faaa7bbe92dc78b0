' Licensing contract. The caller sets a write-only IPClient and asks for licence, registration or
' activation XML from product file bytes. SendRequest returns a Guid and GetResponse takes a Guid
' and a wait time, while SendMessage returns nothing.
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports ObjectFactory.Contracts
Imports System.Xml
Public Interface ILicensing
    ReadOnly Property Company() As String
    ''' <summary>
    ''' Flag bits 1, 2, 4 and 8, so request types can be combined, e.g. Registration Or Activation =
    ''' 12; Start adds no new bit.
    ''' </summary>
    <System.Flags()> Enum RequestType As Integer
        ProgramStart = 1
        ProgramEnd = 2
        Registration = 4
        Activation = 8
        ' The name Core (019) sends at InitLicensing.
        Start = ProgramStart
    End Enum

    WriteOnly Property IPClient() As TCPIPConnector.Contracts.IClient
    Function GetLicense(ByVal productFile As Byte(), Optional ByVal licenseNumber As String = "") As XmlDocument
    Function GetRegistration(ByVal productFile As Byte()) As XmlDocument
    Function GetActivation(ByVal productFile As Byte()) As XmlDocument

    Function SendRequest(ByVal requestType As RequestType, Optional ByVal data As String = "") As Guid
    Sub SendMessage(ByVal requestType As RequestType, Optional ByVal data As String = "")
    ''' <summary>
    ''' An omitted timeOut is Nothing, which for a TimeSpan is TimeSpan.Zero.
    ''' </summary>
    Function GetResponse(ByVal requestID As Guid, Optional ByVal timeOut As TimeSpan = Nothing) As String

End Interface
