' Hosts a FontColorPicker and reflects its events in the dialog's controls: font name and size
' boxes, and whether the colour buttons are visible. Callers call Initialize to give the picker a
' font, colours and an after-edit callback. After the Load event, the font, fore-colour and
' back-colour buttons forward their clicks to the picker.
Imports UIControls.Contracts

Public Class FontDialog
    Implements IFontDialog

    Private WithEvents _Display As New FontColorPicker

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf FontDialog_Load
    End Sub

    Private Sub HandleFontNameChanged(ByVal fontName As String) Handles _Display.FontFamilyChanged
        Me.FontNameBox.Text = fontName
    End Sub
    Private Sub HandleFontSizeChanged(ByVal fontSize As String) Handles _Display.FontSizeChanged
        ' CInt rounds a tie to the nearest even integer, so "10.5" shows as 10 and "11.5" as 12.
        ' Text that is not numeric throws InvalidCastException.
        Me.FontSizeBox.Text = CStr(CInt(fontSize))
    End Sub
    Private Sub HandleEnableEditBackColor(ByVal value As Boolean) Handles _Display.BackColorSet
        Me.BackColorButton.Visible = value
    End Sub
    Private Sub HandleEnableEditForeColor(ByVal value As Boolean) Handles _Display.ForeColorSet
        Me.ForeColorButton.Visible = value
    End Sub

    Public Property EnableEditBackColor As Boolean Implements IFontDialog.EnableEditBackColor
        Get
            Return Me.BackColorButton.Available
        End Get
        Set(value As Boolean)
            Me.BackColorButton.Visible = value
        End Set
    End Property

    Public Property EnableEditForeColor As Boolean Implements IFontDialog.EnableEditForeColor
        Get
            Return Me.ForeColorButton.Available
        End Get
        Set(value As Boolean)
            Me.ForeColorButton.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Wires the font and colour buttons to the picker once the control is loaded.
    ''' </summary>
    Private Sub FontDialog_Load(sender As Object, e As EventArgs)
        AddHandler FirstButton.Click, AddressOf _Display.OnFontButtonClick
        AddHandler ForeColorButton.Click, AddressOf _Display.OnForeColorButtonClick
        AddHandler BackColorButton.Click, AddressOf _Display.OnBackColorButtonClick
    End Sub

    Public Sub Initialize(ByRef font As Font, OnAfterEdit As IFontDialog.AfterEdit, Optional foreColor As Color? = Nothing, Optional backColor As Color? = Nothing, Optional enableEditForeColor As Boolean = False, Optional enableEditBackColor As Boolean = False) Implements IFontDialog.Initialize
        ' The picker takes backColor before foreColor, the reverse of this method's parameter
        ' order.
        _Display.ApplyFontAndColors(Nothing, Nothing, font, OnAfterEdit, backColor, foreColor)
        ' These flags are set after the picker call, so they decide button visibility even if the
        ' picker raised ForeColorSet or BackColorSet during that call. Both default to False,
        ' which hides the buttons.
        Me.EnableEditForeColor = enableEditForeColor
        Me.EnableEditBackColor = enableEditBackColor
    End Sub
End Class
