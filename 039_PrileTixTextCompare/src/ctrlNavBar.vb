''' <summary>
''' The control of the plug-in's panel in the host's navigation bar (TextCompare.vb creates it
''' and hands it to AddNavBarPanel). Nothing fills it.
''' </summary>
Public Class ctrlNavBar
    Inherits UserControl
End Class
