' Declares a language service contract: path and text normalization, message lookup by key, a list
' of available languages, a selectable current language, a change event and disposal.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Collections.Generic


Public Interface ILanguage

    Function NormalizePath(ByVal Path As String) As String
    Function NormalizeText(ByVal Text As String) As String
    Event LanguageChanged(ByVal Language As String)
    Function GetMsgText(ByVal Key As String) As String

    ReadOnly Property Languages As IList(Of String)
    Property SelectedLanguage As String

    Sub Dispose()

End Interface
