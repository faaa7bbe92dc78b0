' Wraps an installation XML element, exposing its outer XML as Data and a list of validation keys
' built once, at construction, from the child node that the path from
' StringDecoder.GetString(-1768980889) selects. Version is a plain auto-property that callers
' assign after construction, as Activator does.
Imports System.Collections.Generic
Imports System.Xml
Imports ttActivator.Contracts
Imports log4net

Partial Public Class Installation
    Implements IInstallation

    '-------------------------------------------------------------------------------
    Private log As ILog = LogManager.GetLogger(GetType(Installation))
    Private _XmlElement As XmlElement = Nothing
    ''' <summary>
    ''' The same list instance is returned by ValidationKeys, so changes made by callers show in
    ''' this installation.
    ''' </summary>
    Private _OutParams As System.Collections.Generic.IList(Of IValidationKey) = Nothing
    '-------------------------------------------------------------------------------
    Public Sub New(ByVal Version As IActivator.EVersion, ByVal Element As XmlElement)
        Try
            _XmlElement = Element
            _OutParams = New System.Collections.Generic.List(Of IValidationKey)

            ' When the path selects nothing, Nothing reaches LoadItems and construction fails with
            ' NullReferenceException; a Nothing Element fails the same way.
            Activator.LoadItems(Of ValidationKey, IValidationKey)(_XmlElement.SelectSingleNode(StringDecoder.GetString(-1768980889)), _OutParams)
        Catch
            Throw
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    Private Function Data2() As String
        ' Read on each call, so the text shows the element's state at that moment.
        Return _XmlElement.OuterXml()
    End Function

    '-------------------------------------------------------------------------------
    Public ReadOnly Property Data() As String Implements ttActivator.Contracts.IInstallation.Data
        Get
            Return Data2()
        End Get
    End Property


    ''' <summary>
    ''' The constructor's Version argument is not assigned here; callers set it separately.
    ''' </summary>
    Public Property Version() As ttActivator.Contracts.IActivator.EVersion Implements ttActivator.Contracts.IInstallation.Version

    '-----------------------------------------------------------------------------------
    Public ReadOnly Property ValidationKeys() As System.Collections.Generic.IList(Of ttActivator.Contracts.IValidationKey) Implements ttActivator.Contracts.IInstallation.ValidationKeys
        Get
            Return _OutParams
        End Get
    End Property

    '-------------------------------------------------------------------------------
    Friend Function GetElement() As XmlElement
        ' Friend keeps the raw element inside the assembly; Activator casts to Installation to
        ' reach it.
        Return _XmlElement
    End Function

End Class
