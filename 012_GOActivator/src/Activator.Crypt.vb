Imports ttActivator.Contracts

Partial Public Class Activator

    ''' <summary>
    ''' Created by the factory; CryptKey is set afterwards.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal Key As String)
        CreateCoDec(Key)
    End Sub

    Public ReadOnly Property Crypt() As ICrypt Implements IActivator.Crypt
        Get
            Return _Crypt
        End Get
    End Property

    Public Function String2Hex(ByVal Value As String) As String Implements IActivator.String2Hex
        Return _Crypt.String2Hex(Value)
    End Function

End Class
