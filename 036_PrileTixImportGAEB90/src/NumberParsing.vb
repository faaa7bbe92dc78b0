''' <summary>
''' Parses text into Long or Double values, returning a default whenever parsing throws; the
''' two-argument forms pass zero as that default.
''' </summary>
Friend Module NumberParsing

    ''' <summary>
    ''' Null, non-numeric or out-of-range text makes Long.Parse throw, which is caught and yields
    ''' defaultValue.
    ''' </summary>
    Public Function ParseLongOrDefault(ByVal target As Long, ByVal value As String, ByVal defaultValue As Long) As Long
        Dim result As Long = Nothing
        Try
            result = Long.Parse(value)
            Return result

        Catch
            Return defaultValue
        End Try
    End Function
    Public Function ParseLong(ByVal target As Long, ByVal value As String) As Long
        ' CType(Nothing, Long) is 0, so "12a" returns 0.
        Return ParseLongOrDefault(target, value, CType(Nothing, Long))
    End Function

    Public Function ParseDoubleOrDefault(ByVal target As Double, ByVal value As String, ByVal defaultValue As Double) As Double
        Dim result As Double = Nothing
        Try
            result = Double.Parse(value)
            Return result
        Catch
            Return defaultValue
        End Try
    End Function
    Public Function ParseDouble(ByVal target As Double, ByVal value As String) As Double
        Return ParseDoubleOrDefault(target, value, CType(Nothing, Double))
    End Function
End Module
