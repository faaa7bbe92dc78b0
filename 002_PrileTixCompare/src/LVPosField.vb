''' <summary>
''' Holds one field value of a position: its content, the Id of the owning position, a 0 to 100
''' threshold, a field type and a combined text. Only Content and Threshold filter what they are
''' given; the other properties store any value as is.
''' </summary>
Public Class LVPosField
    Implements Contracts.ILVPosField


#Region "Memebrvariables"

    Private _strContent As String = String.Empty

    Private _intPosId As Integer = 0
    ''' <summary>
    ''' Starts at 100, the top of the range the Threshold setter accepts.
    ''' </summary>
    Private _dblThresehold As Double = 100.0
    Private _enumFieldType As Contracts.IPosFieldSetting.enFieldType = Contracts.IPosFieldSetting.enFieldType.Normal
    Private _PosCombinedText As String = String.Empty

#End Region

#Region "ctors"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "properties"

    Public Property Content() As String Implements Contracts.ILVPosField.Content
        Get
            Return Me._strContent
        End Get
        Set(ByVal value As String)
            ' Nothing is ignored, so the previous content (initially empty) stays.
            If value Is Nothing Then Exit Property
            ' LineChar occurrences become spaces so the content stays on one line; the Contains
            ' check only skips Replace when there is nothing to replace.
            If value.Contains(My.Resources.ctlPosSyncFieldList.LineChar) Then
                _strContent = Replace(value, My.Resources.ctlPosSyncFieldList.LineChar, " ")
            Else
                _strContent = value
            End If
        End Set
    End Property


    Public Property PosId() As Integer Implements Contracts.ILVPosField.PosId
        Get
            Return Me._intPosId
        End Get
        Set(ByVal value As Integer)
            Me._intPosId = value
        End Set
    End Property

    Public Property Threshold() As Double Implements Contracts.ILVPosField.Threshold
        Get
            Return Me._dblThresehold
        End Get
        Set(ByVal value As Double)
            ' Both ends are inclusive and out-of-range values are dropped silently, e.g. 150 or -1
            ' leaves the current threshold, while 0 is accepted.
            If (value >= 0) And (value <= 100) Then Me._dblThresehold = value
        End Set
    End Property

    Public Property FieldType() As Contracts.IPosFieldSetting.enFieldType Implements Contracts.ILVPosField.FieldType
        Get
            Return Me._enumFieldType
        End Get
        Set(ByVal value As Contracts.IPosFieldSetting.enFieldType)
            Me._enumFieldType = value
        End Set
    End Property

    Public Property CombinedText() As String Implements Contracts.ILVPosField.CombinedText
        Get
            Return Me._PosCombinedText
        End Get
        Set(ByVal value As String)
            Me._PosCombinedText = value
        End Set
    End Property

#End Region


End Class
