''' <summary>
''' One text block of an item: the raw text including prefix and postfix, the title text without
''' them, and in PosInfo where each part lies in the file.
''' </summary>
Public Class GAEB90Text

    ''' <summary>
    ''' Langtext ort, z.B:  Langtext_1, 2 , 3 , 4 etc. ....
    ''' </summary>
    Private _KNr As String

    ''' <summary>
    ''' All string properties start as Nothing, not String.Empty, until a reader assigns them.
    ''' </summary>
    Public Property KNr() As String
        Get
            Return _KNr
        End Get
        Set(Value As String)
            _KNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Erster Text Langtext L1 oder LD, wenn erster Text LD wird darin auch der LL enthalten sein und dann gehören alle Texte zu einer Position.
    ''' </summary>
    Private _TextElement As String

    Public Property TextElement() As String
        Get
            Return _TextElement
        End Get
        Set(Value As String)
            _TextElement = Value
        End Set
    End Property

    ''' <summary>
    ''' Text mit Prefix und Postfix, nicht Bereinigt
    ''' </summary>
    Private _Text As String

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(Value As String)
            _Text = Value
        End Set
    End Property

    ''' <summary>
    ''' reinen Titel Text, ohne Prefix und Postfix
    ''' </summary>
    Private _ClearTEText As String

    Public Property ClearTEText() As String
        Get
            Return _ClearTEText
        End Get
        Set(Value As String)
            _ClearTEText = Value
        End Set
    End Property

    ''' <summary>
    ''' Prefix 1 bis 6 Stellig, immer am anfang eines Titels
    ''' </summary>
    Private _Prefix As String

    Public Property Prefix() As String
        Get
            Return _Prefix
        End Get
        Set(Value As String)
            _Prefix = Value
        End Set
    End Property

    ''' <summary>
    ''' Auswahlmöglichkeit
    ''' </summary>
    Private _Postfix As String

    Public Property Postfix() As String
        Get
            Return _Postfix
        End Get
        Set(Value As String)
            _Postfix = Value
        End Set
    End Property

    ''' <summary>
    ''' PosInfo 
    ''' </summary>
    Private _PosInfo As GAEB90TextPosInfo = New GAEB90TextPosInfo

    ''' <summary>
    ''' PosInfo is created with the object, so it is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Public Property [PosInfo]() As GAEB90TextPosInfo
        Get
            Return _PosInfo
        End Get
        Set(Value As GAEB90TextPosInfo)
            _PosInfo = Value
        End Set
    End Property


End Class
