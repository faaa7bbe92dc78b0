' Shared base for the converters: each instance creates its own DocumentForm, which does the real
' loading and saving of documents. It also offers helpers that rewrite XHTML input before it is
' loaded and that test which format a string is in. XHTML preparation applies a fixed set of font
' replacements, then one special-character replacement, and each step returns its text unchanged
' if it throws.
Imports log4net

Public Class ConverterBase

    Private Logger As ILog = LogManager.GetLogger(GetType(ConverterBase))
    Private ConverterForm As DocumentForm

    ''' <summary>
    ''' The form is shown and at once hidden, so it exists but stays out of sight; if this throws,
    ''' the error is shown in a message box and logged, and ConverterForm stays Nothing, so
    ''' GetConverterForm then returns Nothing.
    ''' </summary>
    Public Sub New()
        Try
            ConverterForm = New DocumentForm()
            ConverterForm.Show()
            ConverterForm.Hide()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Logger.Error(ex)
        End Try
    End Sub

    Friend Function GetConverterForm() As DocumentForm
        Return ConverterForm
    End Function

    ''' <summary>
    ''' Fonts are replaced before special characters; each helper catches its own errors and returns
    ''' the text as far as its replacements got, so a failure never discards the input.
    ''' </summary>
    Protected Function FromXHTMLPrepareInputStream(ByVal input As String) As String
        Dim result As String = input
        Try
            result = FromXHTMLPrepareInputStreamFonts(result)
            result = FromXHTMLPrepareInputStreamSpecialChars(result)
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return result
    End Function

    Protected Function FromXHTMLPrepareInputStreamFonts(ByVal input As String) As String
        Try
            input = Replace(input, ResourceStrings.GetString(-199998746), ResourceStrings.GetString(-199998761))
            input = Replace(input, ResourceStrings.GetString(-199998755), ResourceStrings.GetString(-199998769))
            input = Replace(input, ResourceStrings.GetString(-199998667), ResourceStrings.GetString(-199998687))
            input = Replace(input, ResourceStrings.GetString(-199998673), ResourceStrings.GetString(-199998694))
            input = Replace(input, ResourceStrings.GetString(-199998713), ResourceStrings.GetString(-199998608))
            input = Replace(input, ResourceStrings.GetString(-199998595), ResourceStrings.GetString(-199998609))
            input = Replace(input, ResourceStrings.GetString(-199998636), ResourceStrings.GetString(-199998656))
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return input
    End Function

    Protected Function FromXHTMLPrepareInputStreamSpecialChars(ByVal input As String) As String
        Try
            input = Replace(input, ResourceStrings.GetString(-199998643), ResourceStrings.GetString(-199998536))
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return input
    End Function

    ''' <summary>
    ''' Both resource strings must occur in the text before the two counts are compared.
    ''' </summary>
    Public Shared Function IsXHTML(ByVal toTest As String) As Boolean
        Return toTest.Contains(ResourceStrings.GetString(-199998560)) AndAlso toTest.Contains(ResourceStrings.GetString(-199998552)) AndAlso toTest.Count(Function(ch) ch = ResourceStrings.GetString(-199998560)) = toTest.Count(Function(ch) ch = ResourceStrings.GetString(-199998552))
    End Function

    ''' <summary>
    ''' The format is judged by the leading text alone.
    ''' </summary>
    Public Shared Function IsRTF(ByVal toTest As String) As Boolean
        Return toTest.StartsWith(ResourceStrings.GetString(-199998576))
    End Function

End Class
