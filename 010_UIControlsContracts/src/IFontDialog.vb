''' <summary>
''' Contract for a font dialog that Initialize sets up with a font, optional fore and back colors
''' and edit flags; AfterEdit returns the edited values ByRef.
''' </summary>
Public Interface IFontDialog
    Delegate Sub AfterEdit(owner As UserControl, ByRef font As Font, ByRef foreColor As Nullable(Of Color), ByRef backColor As Nullable(Of Color))
    Property EnableEditForeColor As Boolean
    Property EnableEditBackColor As Boolean
    Sub Initialize(ByRef font As Font, OnAfterEdit As AfterEdit, Optional foreColor As Nullable(Of Color) = Nothing, Optional backColor As Nullable(Of Color) = Nothing, Optional enableEditForeColor As Boolean = False, Optional enableEditBackColor As Boolean = False)
End Interface
