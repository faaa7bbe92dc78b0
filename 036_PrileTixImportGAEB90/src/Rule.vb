''' <summary>
''' Regel, z.B. Stpo/Art
''' </summary>
Public Class Rule

    Public Enum RuleParameterActions
        'Ersetze , Standard
        replace = 1
        'hängt an
        append = 2
        'Ersetzt nicht, Vorhandener wert wird behalten
        ignoreIfPresent = 3
    End Enum

    'Rohinhalt des Strings
    Private _Term As String
    'Einzelterms des Strings
    Private _terms() As String = New String(0) {}
    Private _value As String
    Private _isObject As Boolean
    Private _relativ As Boolean
    Private _suffix As String
    ''' <summary>
    ''' Stays 0, which is no named action, until Init runs.
    ''' </summary>
    Private _RuleParameter As RuleParameterActions


    ''' <summary>
    ''' Zerlegen der Regel
    ''' </summary>
    ''' <param name="sTerm">Term der Regel</param>
    Public Sub Init(ByVal sTerm As String)
        Try

            Clear()

            _Term = sTerm

            Dim i As Integer
            ' Text after the first "=" must convert to a number, e.g. "Stpo/Art=2" gives append on
            ' path "Stpo/Art"; non-numeric text throws.
            i = InStr(sTerm, "=")
            Dim s As String

            '081=&=20xxx xxx xxx
            If i > 0 Then
                _RuleParameter = CType(sTerm.Substring(i), RuleParameterActions)
                s = Left(sTerm, i - 1)

            Else
                _RuleParameter = RuleParameterActions.replace

                'leerer String, einfach eine ableitung
                If sTerm = String.Empty Then
                    _isObject = False
                    _relativ = False
                    Exit Sub
                End If

                s = sTerm
            End If

            'Array bauen
            _terms = Split(Left(s + "¶", InStr(s + "¶", "¶") - 1), "/")

            ' The path is s up to the first "¶", split on "/". A trailing "&" marks the rule as
            ' object and stays among the parts.
            _isObject = _terms(_terms.GetUpperBound(0)) = "&"

            ' A leading "&" makes the rule relative and is removed: "&/Stpo/Art" leaves Stpo and
            ' Art, and a lone "&" leaves no parts.
            _relativ = _terms(0) = "&"
            If _relativ Then
                For i = 0 To _terms.GetUpperBound(0) - 1
                    _terms(i) = _terms(i + 1)
                Next
                ReDim Preserve _terms(_terms.GetUpperBound(0) - 1)
            End If

            '20xxx xxx xxx
            i = InStr(s, "¶")
            ' The suffix comes from s, so it never includes the action after "=".
            If i > 0 Then
                _suffix = Mid(s, i + 1)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Public ReadOnly Property IsObject() As Boolean
        Get
            Return _isObject
        End Get
    End Property

    ''' <summary>
    ''' Soll die Regel Relativ zum Bearbeiteten Element laufen oder von OBene starten
    ''' </summary>
    Public ReadOnly Property IsRelativ() As Boolean
        Get
            Return _relativ
        End Get
    End Property


    ''' <summary>
    '''  z.B. Stpo/Art
    ''' </summary>
    Public Function Term(Optional ByVal nStart As Integer = 1, Optional ByVal nCount As Integer = -1) As String
        Dim c As Integer
        Term = String.Empty

        Try
            ' nStart counts from 1 and the end is capped at deep: parts Stpo/Art/X with Term(2, 1)
            ' give "Art". Any exception returns the text built so far.
            If nCount = -1 Then
                nCount = _terms.GetUpperBound(0) + 1
            Else
                nCount = Math.Min(nCount + nStart - 1, _terms.GetUpperBound(0) + 1)
            End If

            For c = nStart To nCount
                'Bauen und Rückgabe
                If Term.Length = 0 Then
                    Term = _terms(c - 1)
                Else
                    Term = Term + "/" + _terms(c - 1)
                End If
            Next c

        Catch
        End Try
    End Function


    ''' <summary>
    ''' Löschen aller Rule Operanten
    ''' </summary>
    Public Sub Clear()
        ' Only term, parts and suffix are reset; IsObject, IsRelativ, ParameterAction and Value
        ' keep their earlier values.
        _Term = String.Empty
        _terms = New String(0) {}
        _suffix = String.Empty
    End Sub


    ''' <summary>
    ''' Tiefe des Operanten
    ''' </summary>
    Public ReadOnly Property deep() As Integer
        Get
            Return _terms.GetUpperBound(0) + 1
        End Get
    End Property


    Public ReadOnly Property Suffix() As String
        Get
            Return _suffix
        End Get
    End Property

    ''' <summary>
    ''' Gets Param
    ''' </summary>
    Public ReadOnly Property ParameterAction() As RuleParameterActions
        Get
            Return _RuleParameter
        End Get
    End Property


    ''' <summary>
    ''' Setzt den Wert des Operanten
    ''' </summary>
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property

End Class
