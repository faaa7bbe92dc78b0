''' <summary>
''' Shows any exception in a message box as its message, a localized separator and its stack trace;
''' a SecurityException gets the same text.
''' </summary>
Public Class ExceptionHandler

    ''' <summary>
    ''' Handles exceptions
    ''' </summary>
    ''' <param name="Ex">An exeption</param>
    ''' <remarks></remarks>
    Public Shared Sub HandleException(ByVal Ex As Exception)
        If TypeOf (Ex) Is System.Security.SecurityException Then
            MsgBox(Ex.Message & LocalizedText.GetString(-1702703690) & Ex.StackTrace.ToString)
        Else
            MsgBox(Ex.Message & LocalizedText.GetString(-1702703690) & Ex.StackTrace.ToString)
        End If

    End Sub

End Class
