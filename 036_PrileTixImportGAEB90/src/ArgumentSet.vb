' Holds one argument set of key, value and label, and fills it from space-separated tokens in
' which the markers LART=, LREF= and LNRX= each take the token after them. ParseNext stops when a
' marker repeats and returns the unread tail, so a caller can pass that tail to a new instance
' until it comes back empty.
Option Strict On
Imports log4net

''' <summary>
''' Diese Klasse repräsentiert einen Argumentsatz aus Schlüssel, Wert und Bezeichnung
''' </summary>
Friend NotInheritable Class ArgumentSet
    ''' <summary>
    ''' The logger is named after ArgumentParser, so warnings from here are logged under the
    ''' parser's name.
    ''' </summary>
    Private log As ILog = log4net.LogManager.GetLogger(GetType(ArgumentParser))

    Private _key As String
    Private _value As String
    Private _label As String

    ''' <summary>
    ''' Leerer Konstruktor.
    ''' </summary>
    Public Sub New()
        ' Starting with empty strings keeps the getters from returning Nothing when a marker is
        ' absent.
        SetKey(String.Empty)
        SetValue(String.Empty)
        SetLabel(String.Empty)
    End Sub

    Public Function GetKey() As String
        Return _key
    End Function

    Public Sub SetKey(ByVal Value As String)
        _key = Value
    End Sub

    Public Function GetValue() As String
        Return _value
    End Function

    Public Sub SetValue(ByVal Value As String)
        _value = Value
    End Sub

    Public Function GetLabel() As String
        Return _label
    End Function

    Public Sub SetLabel(ByVal Value As String)
        _label = Value
    End Sub

    ''' <summary>
    ''' Liest einen Argumentsatz ein und gibt den nicht verarbeiteten Rest zurück
    ''' </summary>
    ''' <param name="text">Zeichenkette</param>
    Public Function ParseNext(ByVal text As String) As String
        Dim list() As String
        Dim s As String

        Try
            Dim oneField = text
            ' Wörter einzeln behandeln
            list = oneField.Split(" "c)
            Dim isArtConsumed As Boolean = False
            Dim isRefConsumed As Boolean = False
            Dim isNrXConsumed As Boolean = False

            ' Elementzähler
            Dim i As Integer = 0
            ' Markers match exactly and case-sensitively; a marker as the last token makes list(i
            ' + 1) throw, which ends in the Catch with an empty result. Example: "LART= A LREF= B
            ' LART= C" sets key A and value B, then exits at index 4.
            For i = 0 To list.GetUpperBound(0)
                Dim p As String = list(i)
                Select Case p
                    Case "LART="
                        If isArtConsumed Then
                            Exit For
                        End If
                        SetKey(list(i + 1))
                        isArtConsumed = True
                    Case "LREF="
                        If isRefConsumed Then
                            Exit For
                        End If
                        SetValue(list(i + 1))
                        isRefConsumed = True
                    Case "LNRX="
                        If isNrXConsumed Then
                            Exit For
                        End If
                        SetLabel(list(i + 1))
                        isNrXConsumed = True
                End Select
            Next

            ' Restteile aneinanderhängen als Rest
            Dim sb As New System.Text.StringBuilder
            ' After a full loop i is one past the upper bound, so the tail is empty; after Exit
            ' For it starts at the repeated marker, giving "LART= C" in the example above.
            For j As Integer = i To list.GetUpperBound(0)
                sb.Append(list(j) & " ")
            Next
            s = RTrim(sb.ToString())

        Catch ex As Exception
            log.Warn(ex)
            ' An empty result also ends the caller's loop, so failing text is not parsed again.
            Return String.Empty
        End Try
        Return s
    End Function
End Class
