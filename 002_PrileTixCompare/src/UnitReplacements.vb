' Keeps a list of unit entries, each pairing a main unit with a separator-delimited string of
' spellings, and flattens them into one dictionary that maps each spelling to its main unit. The
' constructor seeds the list and then builds that dictionary once. ContainsUnit, Value and
' ContainsValue read only the dictionary, not the list, so entries added to the list later are not
' found until FillDictionary runs again.
Imports PrileTix.Compare.Contracts
Imports System.ComponentModel
<Serializable()> _
Public Class UnitReplacements
    Inherits System.Collections.Generic.List(Of Contracts.IUnitReplacement)
    Implements Contracts.IUnitReplacements
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Entries are added in a fixed order, and that order decides which main unit keeps a spelling
    ''' shared by two entries, because the first entry to claim a spelling keeps it.
    ''' </summary>
    Public Sub New()
        Try
            Me.Add(New UnitReplacement("°C", ";") With {.Replacements = "grad celsius;celsius;grad;grads"})
            Me.Add(New UnitReplacement("cm³", ";") With {.Replacements = "cbcm;cm3;kub-cm;kubikcenti;centimeter3"})
            Me.Add(New UnitReplacement("cm²", ";") With {.Replacements = "cm2;quad-cm;qcm;quad.centim.;quad centim;centimeter2"})
            Me.Add(New UnitReplacement("dm³", ";") With {.Replacements = "dm3;kub-dm;kubikdez;dezimeter3"})
            Me.Add(New UnitReplacement("dm²", ";") With {.Replacements = "dm2;quad.dez;quad-dez;qdm;qdm2;quad dez;dezimeter2"})
            Me.Add(New UnitReplacement("Gr. C", ";") With {.Replacements = "gr;gro;gross;groß;gramm;g"})
            ' "hunderter" appears here and in the next entry, so it maps to "HY", not "HUN"; the
            ' repeated "hy" is skipped.
            Me.Add(New UnitReplacement("HY", ";") With {.Replacements = "hunderte;hy;hy;hunderter"})
            Me.Add(New UnitReplacement("HUN", ";") With {.Replacements = "hunderter;einhundert;hundert;short linear foot;linfts"})
            Me.Add(New UnitReplacement("km/h", ";") With {.Replacements = "kmh;kmstd"})
            Me.Add(New UnitReplacement("kg", ";") With {.Replacements = "kilo;kilogramm"})
            Me.Add(New UnitReplacement("kgf", ";") With {.Replacements = "kilopond"})
            Me.Add(New UnitReplacement("kg/m", ";") With {.Replacements = "kg pro m;kgmeter;kg/meter;kgprom;kg/m"})
            Me.Add(New UnitReplacement("KM", ";") With {.Replacements = "kilometer;km"})
            ' "kmh" is already taken by the earlier "km/h" entry, so only "kmstunde" and "km std"
            ' are added.
            Me.Add(New UnitReplacement("km/h", ";") With {.Replacements = "kmh;kmstunde;km std"})
            Me.Add(New UnitReplacement("kN", ";") With {.Replacements = "kilonewton;kn"})
            Me.Add(New UnitReplacement("kN/m²", ";") With {.Replacements = "kn per m2;knpm2;knpqm;kn/m2;kn/qm;kilonewtonpm2;kn/meter2;kilonewton/quadratmeter"})
            Me.Add(New UnitReplacement("kNm", ";") With {.Replacements = "kilonewtonmeter"})
            ' Matches the earlier kN/m² entry exactly, so every spelling is already present and
            ' nothing is added.
            Me.Add(New UnitReplacement("kN/m²", ";") With {.Replacements = "kn per m2;knpm2;knpqm;kn/m2;kn/qm;kilonewtonpm2;kn/meter2;kilonewton/quadratmeter"})
            Me.Add(New UnitReplacement("kV", ";") With {.Replacements = "kilo-volt;kilovolt"})
            Me.Add(New UnitReplacement("kW", ";") With {.Replacements = "killowatt;kwart;kw"})
            Me.Add(New UnitReplacement("Kw/h", ";") With {.Replacements = "killowattstunde;kw/h;kwper stunde;kw-std"})
            Me.Add(New UnitReplacement("L", ";") With {.Replacements = "liter;l"})
            Me.Add(New UnitReplacement("m³", ";") With {.Replacements = "kubikmeter;cbm;kbm;qb-meter;qb.meter;m3;meter3"})
            Me.Add(New UnitReplacement("m²", ";") With {.Replacements = "quadratmeter;quadmeter;m2;m²;meter2"})
            Me.Add(New UnitReplacement("min", ";") With {.Replacements = "minute;minuten"})
            ' The field initializer has already set _Replacements to an empty dictionary, so this
            ' fills that instance from the list just built.
            _Replacements = FillDictionary(_Replacements)
        Catch
            Throw
        End Try
    End Sub
    Public Function FillDictionary(ByVal replacements As IDictionary(Of String, String)) As IDictionary(Of String, String) Implements Contracts.IUnitReplacements.FillDictionary
        Try
            Return FillDictionary_me(replacements)
        Catch
            Throw
        End Try
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Fills the given dictionary in place and returns the same instance; existing keys are kept,
    ''' so running it again over a filled dictionary adds only new spellings.
    ''' </summary>
    Private Function FillDictionary_me(ByVal replacements As IDictionary(Of String, String)) As IDictionary(Of String, String)
        Try
            For Each rep As Contracts.IUnitReplacement In Me
                Dim key As String = rep.Unit
                Dim values() As String
                ' Only the first character of Separator is used; with ";" the string
                ' "kilo;kilogramm" yields the keys "kilo" and "kilogramm", both mapped to "kg".
                values = rep.Replacements.Split(CChar(rep.Separator))
                For i As Integer = 0 To values.Length - 1
                    ' Keys are compared by the dictionary's own comparer; with the default
                    ' Dictionary that is case-sensitive, so "Kilo" would not match "kilo".
                    If Not replacements.ContainsKey(values(i)) Then
                        replacements.Add(values(i), key)
                    End If
                Next
            Next
            Return replacements
        Catch
            Throw
        End Try
    End Function
#Region "Public methods"
    ''' <summary>
    ''' Determines if the list of replacements contains the current specifed unit.
    ''' </summary>
    ''' <param name="unit">The unit to look for.</param>
    ''' <returns>True if the unit exists in the replacements dictionary; otherwise False.</returns>
    Public Function ContainsUnit(ByVal unit As String) As Boolean Implements Contracts.IUnitReplacements.ContainsUnit
        Try

            ' A Nothing dictionary means no unit is known.
            If (Not _Replacements Is Nothing) Then
                Return _Replacements.ContainsKey(unit)
            End If
            Return False
        Catch
            ' Errors such as a Nothing key end here as False instead of being thrown.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the main value if the list of replacement contains the unit defined by the parameter. It gets the unit itself in the other case.
    ''' </summary>
    ''' <param name="unit">The search parameter.</param>
    ''' <returns>The main value if the list of replacement contains the unit defined by the parameter. The unit itself in the other case.</returns>
    Public Function Value(ByVal unit As String) As String Implements Contracts.IUnitReplacements.Value
        Try
            If Not _Replacements Is Nothing Then
                ' Example: Value("cbm") returns "m³", while Value("foo") returns "foo" unchanged.
                If ContainsUnit(unit) Then
                    Return _Replacements.Item(unit)
                Else
                    Return unit
                End If
            End If
            Return unit
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Public properties"
    Public Property Replacements As IDictionary(Of String, String) Implements Contracts.IUnitReplacements.Replacements
        Get
            Return _Replacements
        End Get
        Set(value As IDictionary(Of String, String))
            ' Setting a new dictionary does not re-read the list; later lookups use only what the
            ' new dictionary holds.
            _Replacements = value
        End Set
    End Property
    Private _Replacements As IDictionary(Of String, String) = New Dictionary(Of String, String)
#End Region

    Public Function ContainsValue(ByVal value As String) As Boolean Implements Contracts.IUnitReplacements.ContainsValue
        Try
            If Not _Replacements Is Nothing Then
                ' Searches the main units, not the spellings, by scanning the values: "m³" gives
                ' True, "cbm" gives False.
                If _Replacements.Values.Contains(value) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch
            Throw
        End Try

    End Function
End Class
