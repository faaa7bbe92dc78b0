''' <summary>
''' Interface de conversor de formato de texto
''' </summary>
Public Interface ITextConverter
    ''' <summary>
    ''' Convierte texto de formato ANSI a XHTML
    ''' </summary>
    ''' <param name="inputANSI">Texto ANSI a convertir</param>
    ''' <param name="output">Texto resultante de ser convertido</param>
    ''' <returns>Verdadero/falso en caso de error</returns>
    Function FromANSI(ByVal inputANSI As String, ByRef output As String) As Boolean

    ''' <summary>
    ''' Convierte texto de XHTML a otro formato de texto
    ''' </summary>
    ''' <param name="inputXHTML">Texto XHTML a convertir</param>
    ''' <param name="output">Texto resultante de ser convertido</param>
    ''' <returns>Verdadero/falso en caso de error</returns>
    Function FromXHTML(ByVal inputXHTML As String, ByRef output As String) As Boolean

    ''' <summary>
    ''' Convierte texto de formato RTF a XHTML
    ''' </summary>
    ''' <param name="inputRTF">Texto RTF a convertir</param>
    ''' <param name="output">Texto resultante de ser convertido</param>
    ''' <returns>Verdadero/falso en caso de error</returns>
    Function FromRTF(ByVal inputRTF As String, ByRef output As String) As Boolean
End Interface
