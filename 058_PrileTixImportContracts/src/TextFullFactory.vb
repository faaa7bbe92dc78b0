''' <summary>
''' Picks the ITextFull class from the form of the text: TextType reports RTF for text beginning
''' with {\rtf and ANSI otherwise, and any other type throws NotImplementedException. TextFullObject
''' creates a new object on each call. TextFullObjectSingleton keeps one ANSI object and one RTF
''' object per factory instance and refills them through Reset, so a caller that still holds an
''' earlier result sees its text replaced. A Text of Nothing throws in GetTypeOfText.
''' </summary>
Public Class TextFullFactory
    ''' <summary>
    ''' Singleton für TextFullRTF
    ''' </summary>
    Private _fullRTFtext As PrileTix.Import.Contracts.ITextFull = Nothing
    ''' <summary>
    ''' Singleton für TextFullANSI
    ''' </summary>
    Private _fullTextAnsi As PrileTix.Import.Contracts.ITextFull = Nothing
    ''' <summary>
    ''' Fabrikmethode für TextFullRTF oder TextFullAnsi
    ''' </summary>
    ''' <param name="Text">textinhalt</param>
    ''' <returns></returns>
    Public Shared Function TextFullObject(ByVal Text As String) As ITextFull
        Select Case TextType.GetTypeOfText(Text)
            Case TextType.TextTypes.ANSI
                Return New TextFullANSI(Text)
            Case TextType.TextTypes.RTF
                Return New TextFullRTF(Text)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function
    ''' <summary>
    ''' Fabrikmethode für TextFullRTF oder TextFullAnsi
    ''' Gibt jeweils Singleton zurück
    ''' </summary>
    ''' <param name="Text">textinhalt</param>
    ''' <returns></returns>
    Public Function TextFullObjectSingleton(ByVal Text As String) As ITextFull
        Select Case TextType.GetTypeOfText(Text)
            Case TextType.TextTypes.ANSI
                If _fullTextAnsi Is Nothing Then
                    _fullTextAnsi = New TextFullANSI(Text)
                Else
                    _fullTextAnsi.Reset(Text)
                End If
                Return _fullTextAnsi
            Case TextType.TextTypes.RTF
                If _fullRTFtext Is Nothing Then
                    _fullRTFtext = New TextFullRTF(Text)
                Else
                    _fullRTFtext.Reset(Text)
                End If
                Return _fullRTFtext

            Case Else
                Throw New NotImplementedException
        End Select
    End Function
End Class
