' Parses text as a Long; if Long.Parse throws, the fallback string is converted with CLng, whose
' own failure propagates.
Option Compare Text

Public Module LongConverter

#Region "Methods"
    Public Function ParseLongOrDefault(pintValue As Long, pstrValue As String, pstrDefault As String) As Long
        Dim lngReturn As Long = 0

        Try
            lngReturn = Long.Parse(pstrValue)

            Return lngReturn
        Catch
            Return CLng(pstrDefault)
        End Try
    End Function
#End Region

End Module
