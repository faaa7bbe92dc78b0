' Stand-in for CefSharp's WinForms browser control (CefSharp.WinForms.ChromiumWebBrowser): a plain
' control that keeps the address it is given and shows it as text; it renders no page. A right
' click builds the context menu through the MenuHandler and shows it. Called members only.
Imports System.Drawing
Imports System.Windows.Forms

Namespace CefSharp.WinForms

    Public Class ChromiumWebBrowser
        Inherits Control
        Implements IWebBrowser

        Private m_Address As String

        Public Sub New(address As String)
            Dock = DockStyle.Fill
            Load(address)
        End Sub

        Public Property MenuHandler As IContextMenuHandler

        Public ReadOnly Property Address As String Implements IWebBrowser.Address
            Get
                Return m_Address
            End Get
        End Property

        ''' <summary>Takes the address to show.</summary>
        Public Sub Load(url As String) Implements IWebBrowser.Load
            m_Address = url
            Text = url
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, m_Address, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Right Then ShowContextMenu(e.Location)
        End Sub

        ''' <summary>The handler fills the model; unless it runs the menu itself, the model is shown.</summary>
        Private Sub ShowContextMenu(location As Point)
            If MenuHandler Is Nothing Then Return
            Dim model As New MenuModel()
            MenuHandler.OnBeforeContextMenu(Me, Nothing, Nothing, Nothing, model)
            If MenuHandler.RunContextMenu(Me, Nothing, Nothing, Nothing, model, Nothing) OrElse model.Count = 0 Then Return
            Dim menu As New ContextMenuStrip()
            For i = 0 To model.Count - 1
                Dim id = model.GetCommandIdAt(i)
                menu.Items.Add(model.GetLabelAt(i), Nothing, Sub() MenuHandler.OnContextMenuCommand(Me, Nothing, Nothing, Nothing, id, CefEventFlags.None))
            Next
            AddHandler menu.Closed, Sub() MenuHandler.OnContextMenuDismissed(Me, Nothing, Nothing)
            menu.Show(Me, location)
        End Sub
    End Class

End Namespace
