' Stand-in for CefSharp's engine and context-menu types (CefSharp: Cef, IWebBrowser, IBrowser,
' IFrame, IContextMenuParams, IMenuModel, IRunContextMenuCallback, IContextMenuHandler,
' CefMenuCommand, CefEventFlags; CefSharp.Handler.ContextMenuHandler). The Chromium engine itself
' is not rebuilt. Called members only.
Imports System.Collections.Generic

Namespace CefSharp

    Public Enum CefMenuCommand
        NotFound = -1
    End Enum

    <Flags()>
    Public Enum CefEventFlags
        None = 0
    End Enum

    ''' <summary>The engine; the stand-in has nothing to start or stop.</summary>
    Public NotInheritable Class Cef
        Private Sub New()
        End Sub

        Public Shared Sub Shutdown()
        End Sub
    End Class

    Public Interface IWebBrowser
        ReadOnly Property Address As String
        Sub Load(url As String)
    End Interface

    Public Interface IBrowser
    End Interface

    Public Interface IFrame
    End Interface

    Public Interface IContextMenuParams
    End Interface

    Public Interface IRunContextMenuCallback
    End Interface

    ''' <summary>The entries of a context menu, which a handler may change before it is shown.</summary>
    Public Interface IMenuModel
        ReadOnly Property Count As Integer
        Function Clear() As Boolean
        Function AddItem(commandId As CefMenuCommand, label As String) As Boolean
        Function GetCommandIdAt(index As Integer) As CefMenuCommand
        Function GetLabelAt(index As Integer) As String
    End Interface

    Public Interface IContextMenuHandler
        Sub OnBeforeContextMenu(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel)
        Function OnContextMenuCommand(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, commandId As CefMenuCommand, eventFlags As CefEventFlags) As Boolean
        Sub OnContextMenuDismissed(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame)
        Function RunContextMenu(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel, callback As IRunContextMenuCallback) As Boolean
    End Interface

    ''' <summary>A list of (command, label) entries.</summary>
    Friend Class MenuModel
        Implements IMenuModel

        Private ReadOnly m_Items As New List(Of KeyValuePair(Of CefMenuCommand, String))

        Public ReadOnly Property Count As Integer Implements IMenuModel.Count
            Get
                Return m_Items.Count
            End Get
        End Property

        Public Function Clear() As Boolean Implements IMenuModel.Clear
            m_Items.Clear()
            Return True
        End Function

        Public Function AddItem(commandId As CefMenuCommand, label As String) As Boolean Implements IMenuModel.AddItem
            m_Items.Add(New KeyValuePair(Of CefMenuCommand, String)(commandId, label))
            Return True
        End Function

        Public Function GetCommandIdAt(index As Integer) As CefMenuCommand Implements IMenuModel.GetCommandIdAt
            Return m_Items(index).Key
        End Function

        Public Function GetLabelAt(index As Integer) As String Implements IMenuModel.GetLabelAt
            Return m_Items(index).Value
        End Function
    End Class

End Namespace

Namespace CefSharp.Handler

    ''' <summary>The default handler: leaves the menu as it is and handles no command.</summary>
    Public Class ContextMenuHandler
        Implements IContextMenuHandler

        Public Overridable Sub OnBeforeContextMenu(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel) Implements IContextMenuHandler.OnBeforeContextMenu
        End Sub

        Public Overridable Function OnContextMenuCommand(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, commandId As CefMenuCommand, eventFlags As CefEventFlags) As Boolean Implements IContextMenuHandler.OnContextMenuCommand
            Return False
        End Function

        Public Overridable Sub OnContextMenuDismissed(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame) Implements IContextMenuHandler.OnContextMenuDismissed
        End Sub

        Public Overridable Function RunContextMenu(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel, callback As IRunContextMenuCallback) As Boolean Implements IContextMenuHandler.RunContextMenu
            Return False
        End Function
    End Class

End Namespace
