Option Compare Text

''' <summary>
''' Diese Exception kannst Du jederzeit in einer Schicht ohne Kenntnis des MessageBoxHandlers
''' einfach comme il faut raisen, damit der MainWindow sie entgegen nehmen kann und in einen
''' entsprechend gefüllten MessageBoxHandler füllen kann.
''' </summary>
Public Class StartException
    Inherits Exception

    ''' <summary>
    ''' Standardkonstruktor, der Dir hilft eine Startexception zu raisen, die wiederum der main
    ''' in seinen MessageboxHandler frisst. 
    ''' </summary>
    Public Sub New(ByVal msg As String)
        ' The message reaches Exception unchanged, so it is the text the receiving window can
        ' show.
        MyBase.New(msg)
    End Sub

End Class
