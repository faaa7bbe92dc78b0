' Stand-in for the serial routine of the maker's native library, which can't be had. It is a
' licence step (activation key from product key), so it computes nothing and always refuses.
Public Module XRWSerial

    Public Function XRWSerialXOR(ByVal Key As String, ByVal KeyValue As String, ByRef Serial As String) As String
        Throw New NotSupportedException("XRWSerialXOR: the serial library is not available; no activation key is computed.")
    End Function

End Module
