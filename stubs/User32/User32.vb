' Stand-in for user32.dll SendMessageW with the rich-edit scroll messages EM_GETSCROLLPOS and
' EM_SETSCROLLPOS, which Mono on Linux cannot call (there is no user32). Called members only.
' On Windows it hands on to user32; elsewhere it reads and moves the text box's own scroll bars.
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace User32

    Public Module NativeMethods

        Private Const EM_GETSCROLLPOS As Integer = 1245
        Private Const EM_SETSCROLLPOS As Integer = 1246

        Private Declare Function SendMessageW Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As Point) As Int32

        ''' <summary>GET writes the pixel offset of the visible top-left corner into lParam; SET scrolls there.</summary>
        Public Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As Point) As Int32
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return SendMessageW(hWnd, msg, wParam, lParam)
            Dim box = TryCast(Control.FromHandle(hWnd), TextBoxBase)
            If box Is Nothing Then Return 0
            Dim hBar = ScrollBarOf(box, "hscroll"), vBar = ScrollBarOf(box, "vscroll")
            Select Case msg
                Case EM_GETSCROLLPOS
                    lParam = New Point(If(hBar Is Nothing, 0, hBar.Value), If(vBar Is Nothing, 0, vBar.Value))
                    Return 1
                Case EM_SETSCROLLPOS
                    MoveTo(hBar, lParam.X)
                    MoveTo(vBar, lParam.Y)
                    Return 1
            End Select
            Return 0
        End Function

        ' Mono's TextBoxBase keeps its scroll bars in the fields hscroll and vscroll; moving them scrolls the text.
        Private Function ScrollBarOf(box As TextBoxBase, name As String) As ScrollBar
            Dim field = GetType(TextBoxBase).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
            Return If(field Is Nothing, Nothing, TryCast(field.GetValue(box), ScrollBar))
        End Function

        Private Sub MoveTo(bar As ScrollBar, value As Integer)
            If bar Is Nothing Then Return
            bar.Value = Math.Max(bar.Minimum, Math.Min(value, Math.Max(bar.Minimum, bar.Maximum - bar.LargeChange + 1)))
        End Sub

    End Module

End Namespace
