' Searches WinForms control trees: hit-testing the control under the mouse cursor and collecting
' descendants of a given type. Each method logs exceptions and returns Nothing or an empty
' sequence instead of throwing.
Option Compare Text
Option Explicit On

Imports log4net
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class Core
    Partial Public Class CoreForms
        Implements PrileTix.Contracts.ICore.IForms

        Private _log As ILog = LogManager.GetLogger(GetType(CoreForms))

        Public Function FindControlAtCursor(ByVal f As Form) As Control Implements PrileTix.Contracts.ICore.IForms.FindControlAtCursor
            Try
                Dim pointInScreen As Point = Cursor.Position
                ' Cursor.Position is in screen coordinates, so it is converted to the form's
                ' client coordinates before the recursive search.
                Return FindControlAtPoint(f, f.PointToClient(pointInScreen))
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return Nothing
        End Function

        Public Function FindControlAtPoint(ByVal ctrl As Control, ByVal p As Point) As Control Implements PrileTix.Contracts.ICore.IForms.FindControlAtPoint
            Try
                ' p is relative to ctrl; a point outside its size yields Nothing.
                If New Rectangle(Point.Empty, ctrl.Size).Contains(p) = False Then Return Nothing
                For Each childCtrl As Control In ctrl.Controls
                    If childCtrl.Visible = True And childCtrl.Bounds.Contains(p) = True Then
                        ' The point is moved into the child's coordinates, e.g. p (50,40) and a
                        ' child at Left 10, Top 20 give (40,20). The first visible child in
                        ' Controls order, the top of the z-order, wins; when nothing deeper is
                        ' found the child itself is returned.
                        Dim c As Control = FindControlAtPoint(childCtrl, New Point(p.X - childCtrl.Left, p.Y - childCtrl.Top))
                        If c Is Nothing Then 'Dieses Control war der unterste...egal ob Visible................................
                            Return childCtrl
                        Else
                            Return c
                        End If
                    End If
                Next
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return Nothing
        End Function

        Public Function GetAllControls(ByVal parent As Control, ByVal type As Type) As IEnumerable(Of Control) Implements PrileTix.Contracts.ICore.IForms.GetAllControls
            Try
                Dim collection As IEnumerable(Of Control) = parent.Controls.Cast(Of Control)()
                ' For the Control type, direct children come first and each child's descendants
                ' are appended after them.
                If type Is GetType(Control) Then
                    For Each child In collection
                        collection = collection.Concat(GetAllControls(child, type))
                    Next
                    Return collection
                Else
                    ' Otherwise descendants come before direct children, and only controls whose
                    ' runtime type equals type exactly are kept, so subclasses are excluded.
                    Return collection.SelectMany(Function(c As Control) GetAllControls(c, type)).Concat(collection).Where(Function(c As Control) (c.GetType() Is type))
                End If
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return Enumerable.Empty(Of Control)()
        End Function


    End Class
End Class
