' Hosts a FontColorPicker whose events fill the font name and size boxes and show or hide the
' colour buttons. Each colour-edit flag is also kept in its own field. The picker's events and the
' property setters write the field and the button visibility together, and the constructor seeds
' the fields. Initialize passes a font, colours and an after-edit callback to the picker. After
' Load, button clicks are forwarded to the picker.
Imports UIControls.Contracts

Public Class FontDialog2
    Implements IFontDialog

    Private WithEvents _Display As New FontColorPicker
    Private _EnableEditBackColor As Boolean
    Private _EnableEditForeColor As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' This runs after InitializeComponent, so the fields start from the visibility that
        ' InitializeComponent gave the buttons.
        _EnableEditBackColor = Me.BackColorButton.Visible
        _EnableEditForeColor = Me.ForeColorButton.Visible

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.Load, AddressOf FontDialog2_Load
    End Sub

    Private Sub HandleFontNameChanged(ByVal fontName As String) Handles _Display.FontFamilyChanged
        Me.FontNameBox.Text = fontName
    End Sub
    Private Sub HandleFontSizeChanged(ByVal fontSize As String) Handles _Display.FontSizeChanged
        ' CInt rounds ties to even, so "10.5" shows as 10. Non-numeric text throws
        ' InvalidCastException.
        Me.FontSizeBox.Text = CStr(CInt(fontSize))
    End Sub
    Private Sub HandleEnableEditBackColor(ByVal value As Boolean) Handles _Display.BackColorSet
        ' The field is kept in step with the button, so EnableEditBackColor reports the picker's
        ' latest request.
        _EnableEditBackColor = value
        Me.BackColorButton.Visible = value
    End Sub
    Private Sub HandleEnableEditForeColor(ByVal value As Boolean) Handles _Display.ForeColorSet
        _EnableEditForeColor = value
        Me.ForeColorButton.Visible = value
    End Sub

    ''' <summary>
    ''' Returns the stored setting, which stays as set even while the control is not displayed.
    ''' </summary>
    Public Property EnableEditBackColor() As Boolean Implements IFontDialog.EnableEditBackColor
        Get
            Return _EnableEditBackColor
        End Get
        Set(value As Boolean)
            _EnableEditBackColor = value
            Me.BackColorButton.Visible = value
        End Set
    End Property

    Public Property EnableEditForeColor() As Boolean Implements IFontDialog.EnableEditForeColor
        Get
            Return _EnableEditForeColor
        End Get
        Set(value As Boolean)
            _EnableEditForeColor = value
            Me.ForeColorButton.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Wires the font and colour buttons to the picker once the control is loaded.
    ''' </summary>
    Private Sub FontDialog2_Load(sender As Object, e As EventArgs)
        AddHandler FirstButton.Click, AddressOf _Display.OnFontButtonClick
        AddHandler ForeColorButton.Click, AddressOf _Display.OnForeColorButtonClick
        AddHandler BackColorButton.Click, AddressOf _Display.OnBackColorButtonClick
    End Sub

    Public Sub Initialize(ByRef font As Font, OnAfterEdit As IFontDialog.AfterEdit, Optional foreColor As Color? = Nothing, Optional backColor As Color? = Nothing, Optional enableEditForeColor As Boolean = False, Optional enableEditBackColor As Boolean = False) Implements IFontDialog.Initialize
        ' backColor is passed before foreColor, the reverse of this method's parameter order.
        _Display.ApplyFontAndColors(Nothing, Nothing, font, OnAfterEdit, backColor, foreColor)
        ' These flags are applied after the picker call, so they override any visibility the
        ' picker's colour events set during it. The flag fields change along with the buttons.
        Me.EnableEditForeColor = enableEditForeColor
        Me.EnableEditBackColor = enableEditBackColor
    End Sub
End Class
