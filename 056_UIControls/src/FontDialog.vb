Imports UIControls.Contracts

Public Class FontDialog
    Implements IFontDialog

    ''' <summary>
    ''' Source of the name, size and colour-button visibility updates shown in this panel.
    ''' </summary>
    Private WithEvents _Display As New FontColorPicker

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf FontDialog_Load
    End Sub

    Private Sub HandleFontNameChanged(ByVal fontName As String) Handles _Display.FontFamilyChanged
        Me.FontNameBox.Text = fontName
    End Sub
    Private Sub HandleFontSizeChanged(ByVal fontSize As String) Handles _Display.FontSizeChanged
        ' CInt rounds half to even and throws on non-numeric text: "10.5" shows 10, "11.5" shows
        ' 12.
        Me.FontSizeBox.Text = CStr(CInt(fontSize))
    End Sub
    Private Sub HandleEnableEditBackColor(ByVal value As Boolean) Handles _Display.BackColorSet
        Me.BackColorButton.Visible = value
    End Sub
    Private Sub HandleEnableEditForeColor(ByVal value As Boolean) Handles _Display.ForeColorSet
        Me.ForeColorButton.Visible = value
    End Sub

    ''' <summary>
    ''' The BackColorSet handler writes the same Visible flag, so whichever sets it last wins.
    ''' </summary>
    Public Property EnableEditBackColor As Boolean Implements IFontDialog.EnableEditBackColor
        Get
            Return Me.BackColorButton.Visible
        End Get
        Set(value As Boolean)
            Me.BackColorButton.Visible = value
        End Set
    End Property

    Public Property EnableEditForeColor As Boolean Implements IFontDialog.EnableEditForeColor
        Get
            Return Me.ForeColorButton.Visible
        End Get
        Set(value As Boolean)
            Me.ForeColorButton.Visible = value
        End Set
    End Property
End Class
