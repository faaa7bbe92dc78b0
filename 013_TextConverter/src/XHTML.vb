' Produces XHTML text from ANSI or RTF input by loading it into the base class's hidden document
' form and saving it as XHTML, while XHTML input is copied through unchanged. A failed load, or an
' exception that is logged as a warning, makes the method return False.
Imports log4net
Imports TextConverter.Contracts

Public Class XHTML
    Inherits ConverterBase

    Implements ITextConverter

    Private Logger As ILog = LogManager.GetLogger(GetType(XHTML))

    Public Function FromANSI(ByVal inputANSI As String, ByRef output As String) As Boolean Implements ITextConverter.FromANSI
        Try
            output = String.Empty
            ' Unlike the conversions from XHTML, this input is loaded as it is, without any
            ' preparation step.
            If GetConverterForm().LoadDocument(ConversionKind.DocumentFormat.ANSI, inputANSI) Then
                Return GetConverterForm().SaveDocument(ConversionKind.DocumentFormat.XHTML, output)
            End If
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return False
    End Function

    Public Function FromRTF(ByVal inputRTF As String, ByRef output As String) As Boolean Implements ITextConverter.FromRTF
        Try
            output = String.Empty
            If GetConverterForm().LoadDocument(ConversionKind.DocumentFormat.RTF, inputRTF) Then
                Return GetConverterForm().SaveDocument(ConversionKind.DocumentFormat.XHTML, output)
            End If
        Catch ex As Exception
            Logger.Warn(ex)
        End Try
        Return False
    End Function

    Public Function FromXHTML(ByVal inputXHTML As String, ByRef output As String) As Boolean Implements ITextConverter.FromXHTML
        ' Input and output share one format, so no load and save is needed.
        output = inputXHTML
        Return True
    End Function

End Class
