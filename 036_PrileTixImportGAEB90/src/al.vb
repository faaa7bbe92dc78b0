' Splits a command string into four leading settings and a list of argument sets. The constructor
' reads key/value pairs while the key is one of four known names. It then passes the remaining
' text to ArgumentSet.ParseNext again and again, using a new instance each time, until no text is
' left.
Option Strict On
Imports log4net

''' <summary>
''' Zerlegt eine Zeichenkette aus Schlüssel-Wert-Paaren in Einstellungen und Argumentsätze
''' </summary>
Friend NotInheritable Class ArgumentParser
    Private log As ILog = log4net.LogManager.GetLogger(GetType(ArgumentParser))
    Private Origin As String = String.Empty

    Private listValue As System.Collections.Generic.IList(Of ArgumentSet) = New System.Collections.Generic.List(Of ArgumentSet)
    Private fileNameValue As String
    Private outputPathValue As String
    Private modeValue As String
    Private languageValue As String

    Public Sub New(ByVal tmp As String)
        SetFileName(String.Empty)
        SetOutputPath(String.Empty)
        SetMode(String.Empty)
        SetLanguage(String.Empty)
        Try
            ' Alle mehrfachen Leerzeichen werden auf eines reduziert
            While tmp.Contains("  ")
                tmp = tmp.Replace("  ", " ")
            End While

            Dim listOfTokens() As String = tmp.Trim.Split(" "c)

            Dim i As Integer = 0
            ' Keys are upper-cased, so "lart=" also counts, and a repeated key overwrites the
            ' earlier value. An odd token count makes listOfTokens(i + 1) throw, leaving the item
            ' list empty. Example: "LART= a.x BRT= DE X LART= k" gives file name a.x and language
            ' DE, then stops at "X".
            For i = 0 To listOfTokens.GetUpperBound(0) Step 2
                ' Schlüssel und zugehöriger Wert
                Dim s As String = listOfTokens(i).ToUpper
                Select Case s
                    Case "LART="
                        SetFileName(listOfTokens(i + 1))
                    Case "LREF="
                        SetOutputPath(listOfTokens(i + 1))
                    Case "LNRX="
                        SetMode(listOfTokens(i + 1))
                    Case "BRT="
                        SetLanguage(listOfTokens(i + 1))
                    Case Else
                        ' Ende der bekannten Schlüssel. Breche ab
                        Exit For
                End Select
            Next

            ' Restliche Elemente aneinanderfügen
            Dim sb As New System.Text.StringBuilder
            ' When the loop runs out, i lies past the upper bound and the tail is empty; otherwise
            ' the tail starts at the unknown key, here "X LART= k".
            For j As Integer = i To listOfTokens.GetUpperBound(0)
                sb.Append(listOfTokens(j) & " ")
            Next
            Dim data As ArgumentSet = Nothing
            Dim s2 As String = RTrim(sb.ToString())
            ' At least one set is always added: an empty tail yields one set with empty fields.
            ' The example yields one set with key k.
            While True
                data = New ArgumentSet()
                s2 = data.ParseNext(s2)
                listValue.Add(data)
                If s2.Length = 0 Then
                    Exit While
                End If
            End While
        Catch ex As Exception
            log.Debug(ex)
        End Try
    End Sub

    Public Function GetFileName() As String
        Return fileNameValue
    End Function

    Public Sub SetFileName(ByVal Value As String)
        fileNameValue = Value
    End Sub

    Public Function GetOutputPath() As String
        Return outputPathValue
    End Function

    Public Sub SetOutputPath(ByVal Value As String)
        outputPathValue = Value
    End Sub

    Public Function GetMode() As String
        Return modeValue
    End Function

    Public Sub SetMode(ByVal Value As String)
        modeValue = Value
    End Sub

    Public Function GetLanguage() As String
        Return languageValue
    End Function

    Public Sub SetLanguage(ByVal Value As String)
        languageValue = Value
    End Sub

    Public Function GetItems() As System.Collections.Generic.IList(Of ArgumentSet)
        Return listValue
    End Function

    Public Shared Function IsSwitch(ByVal s As String) As Boolean
        Try
            ' Matches any of four HTML opening tags regardless of case; a Nothing argument throws
            ' on ToLower and yields False.
            Dim tmp As String = s.ToLower
            If tmp.Contains("<p>") OrElse tmp.Contains("<blockquote>") OrElse tmp.Contains("<ul>") OrElse tmp.Contains("<table>") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class 'ArgumentParser

<HideModuleName()> _
<Global.System.Diagnostics.DebuggerNonUserCode()> _
Friend Module SettingsAccessor

    ''' <summary>
    ''' Returns the application's shared default settings instance.
    ''' </summary>
    Friend ReadOnly Property instance() As My.MySettings
        Get
            Return My.MySettings.Default
        End Get
    End Property

End Module
