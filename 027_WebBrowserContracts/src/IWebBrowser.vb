Imports System.Windows.Forms

''' <summary>
''' Defines an Interface to create new Webbrowser-Implementations.
''' </summary>
Public Interface IWebBrowser
    ''' <summary>
    ''' Disposes the Webbrowser-Implementation.
    ''' </summary>
    Sub Dispose()

    ''' <summary>
    ''' Gets the <see cref="Control"/>-Content of the <see cref="IWebBrowser"/>.
    ''' </summary>
    ReadOnly Property Control As Control

    ''' <summary>
    ''' Gets or sets the given URL/Address the implementation is opening.
    ''' </summary>
    Property Address As String

    ''' <summary>
    ''' Settings shared by the implementations.
    ''' </summary>
    Class Config
        ''' <summary>
        ''' The address a new browser opens first.
        ''' </summary>
        Public Const GoogleURL As String = "https://www.google.com/"
    End Class
End Interface
