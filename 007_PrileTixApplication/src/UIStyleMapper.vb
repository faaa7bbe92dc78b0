' Translates between the application's UIStyle values and the visual-style enumerations of the
' C1Command and C1Ribbon libraries. Office2010Black, Blue and Silver map one-to-one in both
' directions. Every other value falls to a default, and the default depends on the direction:
' toward either library it is Windows7, and back from a ribbon style it is Office2013. For
' example, Office2013 becomes ribbon Windows7, and ribbon Windows7 comes back as Office2013.
Imports UIControls.Contracts.Extensions

Friend Module UIStyleMapper

    ''' <summary>
    ''' Converts a UIStyle to a C1Command VisualStyle
    ''' </summary>
    ''' <param name="style">The UIStyle to convert</param>
    ''' <returns>A compatible C1Command VisualStyle</returns>
    Public Function ToCommandStyle(ByVal style As UIStyle) As C1.Win.C1Command.VisualStyle
        Select Case style
            Case UIStyle.Office2010Black
                Return C1.Win.C1Command.VisualStyle.Office2010Black
            Case UIStyle.Office2010Blue
                Return C1.Win.C1Command.VisualStyle.Office2010Blue
            Case UIStyle.Office2010Silver
                Return C1.Win.C1Command.VisualStyle.Office2010Silver
            ' Any UIStyle without its own case lands here, Office2013 included, so several
            ' UIStyles can share the Windows7 command style.
            Case Else
                Return C1.Win.C1Command.VisualStyle.Windows7
        End Select

    End Function

    ''' <summary>
    ''' Converts a UIStyle to a C1Ribbon VisualStyle
    ''' </summary>
    ''' <param name="visstyle">The UIStyle to convert</param>
    ''' <returns>A compatible C1Ribbon VisualStyle</returns>
    Public Function ToRibbonStyle(ByVal visstyle As UIStyle) As C1.Win.C1Ribbon.VisualStyle
        Select Case visstyle
            Case UIStyle.Office2010Black
                Return C1.Win.C1Ribbon.VisualStyle.Office2010Black
            Case UIStyle.Office2010Blue
                Return C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            Case UIStyle.Office2010Silver
                Return C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Case Else
                Return C1.Win.C1Ribbon.VisualStyle.Windows7
        End Select

    End Function

    Public Function FromRibbonStyle(ByVal style As C1.Win.C1Ribbon.VisualStyle) As UIStyle
        Select Case style
            Case C1.Win.C1Ribbon.VisualStyle.Office2010Black
                Return UIStyle.Office2010Black
            Case C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Return UIStyle.Office2010Blue
            Case C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Return UIStyle.Office2010Silver
            ' Every ribbon style outside the three Office2010 ones, Windows7 included, comes back
            ' as Office2013, which is not what ToRibbonStyle produces for a default.
            Case Else
                Return UIStyle.Office2013
        End Select

    End Function
End Module
