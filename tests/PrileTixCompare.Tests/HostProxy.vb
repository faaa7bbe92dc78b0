Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>
''' Stands in for the host objects these tests need and whose parts are not in the build here
''' (the core with its settings store, the notifier, the text compare settings): each getter
''' named in the dictionary returns its value, any other call returns Nothing. The compare
''' controls tests link this file.
''' </summary>
Friend Class HostProxy
    Inherits RealProxy

    Private ReadOnly _values As IDictionary(Of String, Object)

    Private Sub New(type As Type, values As IDictionary(Of String, Object))
        MyBase.New(type)
        _values = values
    End Sub

    Public Shared Function Create(Of T)(values As IDictionary(Of String, Object)) As T
        Return CType(New HostProxy(GetType(T), values).GetTransparentProxy(), T)
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim methodCall = CType(msg, IMethodCallMessage)
        Dim value As Object = Nothing
        If methodCall.MethodName.StartsWith("get_") Then _values.TryGetValue(methodCall.MethodName.Substring(4), value)
        Return New ReturnMessage(value, Nothing, 0, methodCall.LogicalCallContext, methodCall)
    End Function
End Class
