' Turns RTF and XHTML text into ANSI text by loading it into the hidden document form held by
' ConverterBase and saving it back as ANSI, while ANSI input is copied through unchanged. Each
' conversion puts its text in the ByRef output and returns True on success; on an exception it
' logs a warning and returns False.
Imports log4net
Imports TextConverter.Contracts

Public NotInheritable Class ANSI
    Inherits ConverterBase

    Implements ITextConverter

    Private Logger As ILog = LogManager.GetLogger(GetType(ANSI))

    Public Function FromANSI(ByVal inputANSI As String, ByRef output As String) As Boolean Implements ITextConverter.FromANSI
        output = inputANSI
        Return True
    End Function

    Public Function FromRTF(ByVal inputRTF As String, ByRef output As String) As Boolean Implements ITextConverter.FromRTF
        Dim result As Boolean
        Dim output1 As String = String.Empty
        Try
            output = String.Empty
            ' Saving runs only after a successful load; if the load fails, output stays empty and
            ' the method falls through to return False.
            If (GetConverterForm().LoadDocument(ConversionKind.DocumentFormat.RTF, inputRTF)) Then
                result = GetConverterForm().SaveDocument(ConversionKind.DocumentFormat.ANSI, output1)
                output = output1
                Return result
            End If
        Catch e As Exception
            Logger.Warn(e)
        End Try

        Return False
    End Function

    Public Function FromXHTML(ByVal inputXHTML As String, ByRef output As String) As Boolean Implements ITextConverter.FromXHTML
        Dim preparedInput As String = String.Empty
        Try
            output = String.Empty
            ' XHTML is first rewritten by the base class replacement steps, so the form loads the
            ' prepared text rather than the raw input.
            preparedInput = Me.FromXHTMLPrepareInputStream(inputXHTML)
            GetConverterForm().Text = String.Empty

            If (GetConverterForm().LoadDocument(ConversionKind.DocumentFormat.XHTML, preparedInput)) Then
                Return GetConverterForm().SaveDocument(ConversionKind.DocumentFormat.ANSI, output)
            End If
        Catch e As Exception
            Logger.Warn(e)
        End Try

        Return False
    End Function


End Class
