' Declares a replacement entry for one unit, and a list of such entries that adds dictionary-based
' lookups by unit or by value.
Imports ChangeTracker.Contracts
Imports System.ComponentModel

Public Interface IUnitReplacement
  Property Unit() As String
  Property Replacements() As String
  Function ToList() As IList(Of String)
  ''' <summary>
  ''' Browsable(False) hides this and UnitReplacement from property-grid style designers, using
  ''' System.ComponentModel.
  ''' </summary>
  <Browsable(False)> _
  Property Separator() As String
  <Browsable(False)> _
  Property UnitReplacement() As IDictionary(Of String, String)
  Function Clone() As IUnitReplacement
End Interface

Public Interface IUnitReplacements
  Inherits IList(Of IUnitReplacement)

  Property Replacements() As IDictionary(Of String, String)
  Function ContainsUnit(ByVal unit As String) As Boolean
  Function ContainsValue(ByVal value As String) As Boolean
  Function Value(ByVal unit As String) As String
  Function FillDictionary(replacements As IDictionary(Of String, String)) As IDictionary(Of String, String)
End Interface
