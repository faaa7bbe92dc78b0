' Exposes a database responder through a WCF service by implementing the IDBResponder contract and
' forwarding every call to another IDBResponder supplied at construction. The wrapped responder is
' the only state. Each method and property passes its arguments straight through and returns the
' wrapped object's result unchanged.
Option Strict On

Imports System.ServiceModel

''' <summary>
''' With a single instance, one object serves all clients. Multiple concurrency lets calls run on it
''' in parallel without WCF serializing them. This class adds no locking, so the wrapped responder
''' must cope with concurrent calls itself.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Friend Class DBResponderService
    Implements DBResponder.Contracts.IDBResponder

#Region " Variables"

    ''' <summary>
    ''' Assigned once in the constructor and only read afterwards, so every member shares this one
    ''' responder.
    ''' </summary>
    Private _DBResponder As DBResponder.Contracts.IDBResponder = Nothing

#End Region

#Region " Constructor"

    Public Sub New(ByVal dbResponder As DBResponder.Contracts.IDBResponder)

        Try
            ' Rejecting Nothing here lets every member dereference the field without its own
            ' check.
            If dbResponder Is Nothing Then Throw New NullReferenceException("DBResponder=Nothing")

            _DBResponder = dbResponder

        Catch
            ' Rethrows the original exception unchanged, so the caller sees the failure from the
            ' check above.
            Throw
        End Try

    End Sub

#End Region

#Region " Public functions"

    Public Function GetLicenceNumber() As String Implements DBResponder.Contracts.IDBResponder.GetLicenceNumber

        Return _DBResponder.GetLicenceNumber

    End Function

    Public Function Request(ByVal vl As Integer, ByVal par1 As String, ByVal par2 As String) As String Implements DBResponder.Contracts.IDBResponder.Request

        Return _DBResponder.Request(vl, par1, par2)

    End Function

    Public Function Request2(ByVal vl As Integer, ByVal par1 As String, ByVal par2 As String, ByVal par3 As String) As String Implements DBResponder.Contracts.IDBResponder.Request2

        Return _DBResponder.Request2(vl, par1, par2, par3)

    End Function

    Public Function Response(ByVal par1 As String) As String Implements DBResponder.Contracts.IDBResponder.Response

        Return _DBResponder.Response(par1)

    End Function

    Public Function Response2(ByVal par1 As Long) As String Implements DBResponder.Contracts.IDBResponder.Response2

        Return _DBResponder.Response2(par1)

    End Function

    Public Function SendMessage(ByVal par1 As Integer, ByVal par2 As String) As String Implements DBResponder.Contracts.IDBResponder.SendMessage

        Return _DBResponder.SendMessage(par1, par2)

    End Function

    Public Function SendRequest(ByVal par1 As Integer, ByVal par2 As String) As String Implements DBResponder.Contracts.IDBResponder.SendRequest

        Return _DBResponder.SendRequest(par1, par2)

    End Function

    Public Sub SetRequestTimeOut(ByVal timeOutMS As Integer) Implements DBResponder.Contracts.IDBResponder.SetRequestTimeOut

        _DBResponder.SetRequestTimeOut(timeOutMS)

    End Sub

    ''' <summary>
    ''' Read from the wrapped responder on each access rather than cached, so the service reports
    ''' whatever values that object currently holds.
    ''' </summary>
    Public ReadOnly Property Binding As Channels.Binding Implements DBResponder.Contracts.IDBResponder.Binding
        Get
            Return _DBResponder.Binding
        End Get
    End Property

    Public ReadOnly Property MaxBufferSize As Integer Implements DBResponder.Contracts.IDBResponder.MaxBufferSize
        Get
            Return _DBResponder.MaxBufferSize
        End Get
    End Property

    Public ReadOnly Property MaxReceivedMessageSize As Integer Implements DBResponder.Contracts.IDBResponder.MaxReceivedMessageSize
        Get
            Return _DBResponder.MaxReceivedMessageSize
        End Get
    End Property

#End Region

End Class
