' Stand-in for the ComponentOne super tooltip (C1.Win.C1SuperTooltip.C1SuperTooltip): a WinForms
' ToolTip component. Called members only.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1SuperTooltip

    Public Class C1SuperTooltip
        Inherits ToolTip

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property Font As Font
    End Class

End Namespace
