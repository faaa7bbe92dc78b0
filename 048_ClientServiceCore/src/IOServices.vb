Namespace Global.ClientService.CallWrapper.Contracts
    ''' <summary>
    ''' The IO services the core fetches from the container (key "IOServices"); no member is called.
    ''' </summary>
    Public Interface IIOServices
    End Interface
End Namespace

''' <summary>
''' The IO services the container hands the core under the key "IOServices".
''' </summary>
Public Class IOServices
    Implements ClientService.CallWrapper.Contracts.IIOServices
End Class
