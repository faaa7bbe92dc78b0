' Stand-in for the ComponentOne input button (C1.Win.C1Input.C1Button): a WinForms Button with
' the visual style properties that the designers set. Called members only.
Imports System.Windows.Forms

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        Custom = 0
        System = 1
        Office2007Blue = 2
        Office2007Black = 3
        Office2007Silver = 4
        Office2010Blue = 5
        Office2010Black = 6
        Office2010Silver = 7
        Windows7 = 8
    End Enum

    Public Class C1Button
        Inherits Button

        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class

End Namespace
