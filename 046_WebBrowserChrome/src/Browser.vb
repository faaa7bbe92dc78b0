Imports System.Windows.Forms
Imports CefSharp
Imports CefSharp.WinForms
Imports IWebBrowser = WebBrowser.Contracts.IWebBrowser

''' <summary>
''' Chromium implementation of IWebBrowser. Disposing an instance also calls Cef.Shutdown, which
''' is process-wide, so dispose it only when no other Chromium browser is still needed.
''' </summary>
Public Class Browser : Implements IWebBrowser, IDisposable
    ''' <summary>
    '''     Browser control
    ''' </summary>
    Private Browser As ChromiumWebBrowser = Nothing

    ''' <summary>
    '''     Constructor.
    ''' </summary>
    Public Sub New()
        Try
            Me.Browser = New ChromiumWebBrowser(IWebBrowser.Config.GoogleURL)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    '''     Constructor.
    ''' </summary>
    ''' <param name="contextMenuHandler">Context menu handler.</param>
    Public Sub New(ByVal contextMenuHandler As IContextMenuHandler)
        Try
            Browser = New ChromiumWebBrowser(IWebBrowser.Config.GoogleURL)
            If contextMenuHandler IsNot Nothing Then
                Browser.MenuHandler = contextMenuHandler
            Else
                ' When no handler is passed, a default ContextMenuHandler is used, so this
                ' constructor never leaves MenuHandler unset.
                Browser.MenuHandler = New ContextMenuHandler()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    '''     Get the browser control.
    ''' </summary>
    Public ReadOnly Property Control As Control Implements IWebBrowser.Control
        Get
            Return Browser
        End Get
    End Property


    ''' <summary>
    '''     Get or set the url.
    ''' </summary>
    Public Property Address As String Implements IWebBrowser.Address
        Get
            Return Browser.Address
        End Get
        Set(value As String)
            Try
                Browser.Load(value)
            Catch
            Finally
                ' The cursor is reset whether or not Load throws, and an exception from Load
                ' does not reach the caller.
                Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End Set
    End Property


#Region "IDisposable Support"

    ''' <summary>
    '''     To detect redundant calls.
    ''' </summary>
    Private isDisposed As Boolean = False ' To detect redundant calls

    ''' <summary>
    '''     Dispose
    ''' </summary>
    ''' <param name="disposing">Disposing.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not isDisposed Then
            If disposing Then
                Try
                    ' The control is disposed before Cef.Shutdown so the browser is closed
                    ' before the engine it runs on.
                    If Browser IsNot Nothing Then Browser.Dispose()

                    ' Blocks the current thread until the IO thread has completed closing the CEF.
                    Cef.Shutdown()
                Catch
                End Try
            End If
        End If
        Me.isDisposed = True
    End Sub

    ''' <summary>
    '''     Dispose
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' This shares the IDisposable path, so repeat calls through either interface do nothing
    ''' once isDisposed is set.
    ''' </summary>
    Sub IDispose() Implements IWebBrowser.Dispose
        Dispose()
    End Sub

#End Region
End Class
