' Produces RTF text from ANSI or XHTML input by loading it into the base class's hidden document
' form and saving it as RTF, while RTF input is copied through unchanged. Each converting method
' clears output first, returns True only when both load and save succeed, and logs any exception
' as a warning before returning False.
Imports log4net
Imports TextConverter.Contracts

Public Class RTF
    Inherits ConverterBase

    Implements ITextConverter

    Private Logger As ILog = LogManager.GetLogger(GetType(RTF))

    Public Function FromANSI(ByVal inputANSI As String, ByRef output As String) As Boolean Implements ITextConverter.FromANSI
        output = String.Empty
        Try
            If GetConverterForm().LoadDocument(ConversionKind.DocumentFormat.ANSI, inputANSI) Then
                Return GetConverterForm().SaveDocument(ConversionKind.DocumentFormat.RTF, output)
            End If
            Return False
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return False
    End Function

    Public Function FromRTF(ByVal inputRTF As String, ByRef output As String) As Boolean Implements ITextConverter.FromRTF
        output = inputRTF
        Return True
    End Function

    Public Function FromXHTML(ByVal inputXHTML As String, ByRef output As String) As Boolean Implements ITextConverter.FromXHTML
        Dim preparedInput As String = String.Empty
        ' Output is cleared before the Try block, so it is already empty if preparing the input
        ' throws.
        output = String.Empty
        Try
            preparedInput = FromXHTMLPrepareInputStream(inputXHTML)
            If GetConverterForm().LoadDocument(ConversionKind.DocumentFormat.XHTML, preparedInput) Then
                Return GetConverterForm().SaveDocument(ConversionKind.DocumentFormat.RTF, output)
            End If
            Return False
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return False
    End Function

End Class
