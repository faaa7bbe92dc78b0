' Writes the current UI culture's date pattern, a separator character and its decimal separator as
' attributes on the settings element of the destination structure. SetSettings calls the three
' helper functions in turn and logs any exception as a warning, so a failure never reaches the
' caller.
Imports log4net
Imports System.Xml.Linq
Imports PrileTix.Import.Contracts

Public Class ConvertSettingsGaebXML
    Inherits ConvertSettingsBase

    Public Sub New(destStructure As IDocumentStructure)
        MyBase.New(destStructure)
    End Sub

    Public Overrides Sub SetSettings()
        Try
            Dim xmlSettings As XElement = SettingsElementGetOrCreate()

            '' Datumsformat...
            _Log.Debug(String.Format("date: {0}, time: {1}, decimal: {2}", DateFormatDot, TimeFormatColon, DecimalSeparatorDot))

            ' Only the letters d and y are upper-cased, so a short date pattern of "dd.MM.yyyy" is
            ' written as "DD.MM.YYYY" while M is left unchanged.
            xmlSettings.Add(New XAttribute("DateFormat", DateFormatDot(DateFormatDot())))
            xmlSettings.Add(New XAttribute("TimeFormat", TimeFormatColon()))
            xmlSettings.Add(New XAttribute("DecimalSeparator", DecimalSeparatorDot()))
        Catch ex As Exception
            _Log.Warn(ex)
        End Try
    End Sub

    Private Function DateFormatDot() As String

        Return System.Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern
    End Function
    Private Function DateFormatDot(format As String) As String

        Dim mySearch As String
        Dim myReplace As String

        mySearch = "d"
        myReplace = "D"

        format = format.Replace(mySearch, myReplace)

        mySearch = "y"
        myReplace = "Y"

        format = format.Replace(mySearch, myReplace)

        Return format
    End Function

    Private Function TimeFormatColon() As String

        Dim zp As New DateTime(2000, 1, 1)

        ' Formats 1 Jan 2000 with the short date pattern and returns its first non-digit
        ' character; "dd.MM.yyyy" gives "01.01.2000" and therefore ".". The final return of "."
        ' covers a result made only of digits.
        Dim strTime As String = zp.ToString(DateFormatDot)

        For index As Integer = 0 To strTime.Length - 1
            If Not IsNumeric(strTime.Substring(index, 1)) Then
                Return strTime.Substring(index, 1)
            End If
        Next

        Return "."
    End Function

    Private Function DecimalSeparatorDot() As String

        Return System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator
    End Function
End Class
