Imports CommandLine
Imports CommandLine.Text

''' <summary>help text for command line parsing errors</summary>
Public NotInheritable Class ParseErrorHelp

#Region "private properties"

    ''' <summary>heading text: the file argument, which selects batch mode</summary>
    <ValueOption(0)> Public Property heading As String
    ''' <summary>command line parser state</summary>
    <ParserState> Public Property parser_state As IParserState

#End Region

#Region "public properties"

    ''' <summary>heading text</summary>
    Public Function GetHeading() As String
        Return heading
    End Function

    ''' <summary>heading text</summary>
    Public Sub SetHeading(value As String)
        heading = value
    End Sub

    ''' <summary>commandline parser state holds the errors during commandline parsing</summary>
    Public Function GetParserState() As IParserState
        Return parser_state
    End Function

    ''' <summary>commandline parser state holds the errors during commandline parsing</summary>
    Public Sub SetParserState(value As IParserState)
        parser_state = value
    End Sub

    ''' <summary>help text for commandline</summary>
    <HelpOption()> Public Function RenderHelpText() As String
        Dim help = New HelpText()

        ' A help request comes before any parse, so there is no state then.
        If Me.GetParserState() IsNot Nothing AndAlso Me.GetParserState().Errors.Any() = True Then
            ' The indent of 2 is applied to each error line that the library renders for this
            ' instance.
            Dim errors As String = help.RenderParsingErrorsText(Me, 2)
            If String.IsNullOrEmpty(errors) = False Then
                ' A heading of product name and version is added only when the error text is not
                ' empty.
                help.AddPreOptionsLine(ApplicationHost.GetApplicationInfo().Info.ProductName + "Version" + ApplicationHost.GetApplicationInfo().Info.Version.ToString)
                help.AddPreOptionsLine("ERROR(S):")
                help.AddPreOptionsLine(errors)
            End If
        End If

        ' With no parsing errors, no pre-option lines are added to the text.
        Return CStr(help)
    End Function

#End Region

End Class
