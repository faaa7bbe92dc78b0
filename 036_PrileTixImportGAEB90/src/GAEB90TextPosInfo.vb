''' <summary>
''' Stores numeric position markers for one parsed GAEB90 text entry: a line start, an overall
''' begin, begin/end pairs for the KNr, prefix, TE text and postfix parts, and a flag for the end of
''' a TE text. It holds only state and has no logic. GAEB90Text creates one instance per object
''' through its PosInfo property, so the code that parses a text fills these values and later
''' readers take them from there.
''' </summary>
Public Class GAEB90TextPosInfo

    ''' <summary>
    ''' Every position starts at 0, so a marker that was never set reads the same as a real position
    ''' 0, and callers cannot tell the two apart from the value alone.
    ''' </summary>
    Private _LineBegin As Long = 0
    Public Property LineBegin As Long
        Get
            Return _LineBegin
        End Get
        Set(value As Long)
            _LineBegin = value
        End Set
    End Property

    Private _Begin As Long = 0
    Public Property Begin As Long
        Get
            Return _Begin
        End Get
        Set(value As Long)
            _Begin = value
        End Set
    End Property

    ''' <summary>
    ''' Positions are kept as begin/end pairs per part, and nothing here checks that a begin is at
    ''' most its end.
    ''' </summary>
    Private _BeginKNr As Long = 0
    Public Property BeginKNr As Long
        Get
            Return _BeginKNr
        End Get
        Set(value As Long)
            _BeginKNr = value
        End Set
    End Property

    Private _EndKNr As Long = 0
    Public Property EndKNr As Long
        Get
            Return _EndKNr
        End Get
        Set(value As Long)
            _EndKNr = value
        End Set
    End Property

    Private _BeginPrefix As Long = 0
    Public Property BeginPrefix As Long
        Get
            Return _BeginPrefix
        End Get
        Set(value As Long)
            _BeginPrefix = value
        End Set
    End Property

    Private _EndPrefix As Long = 0
    Public Property EndPrefix As Long
        Get
            Return _EndPrefix
        End Get
        Set(value As Long)
            _EndPrefix = value
        End Set
    End Property

    Private _BeginTEText As Long = 0
    Public Property BeginTEText As Long
        Get
            Return _BeginTEText
        End Get
        Set(value As Long)
            _BeginTEText = value
        End Set
    End Property

    Private _EndTEText As Long = 0
    Public Property EndTEText As Long
        Get
            Return _EndTEText
        End Get
        Set(value As Long)
            _EndTEText = value
        End Set
    End Property

    Private _BeginPostfix As Long = 0
    Public Property BeginPostfix As Long
        Get
            Return _BeginPostfix
        End Get
        Set(value As Long)
            _BeginPostfix = value
        End Set
    End Property

    Private _EndPostfix As Long = 0
    Public Property EndPostfix As Long
        Get
            Return _EndPostfix
        End Get
        Set(value As Long)
            _EndPostfix = value
        End Set
    End Property

    Private _IsEndOfTE As Boolean = False
    Public Property IsEndOfTE As Boolean
        Get
            Return _IsEndOfTE
        End Get
        Set(value As Boolean)
            _IsEndOfTE = value
        End Set
    End Property

End Class
