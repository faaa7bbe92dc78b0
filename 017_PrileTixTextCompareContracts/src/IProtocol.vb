' Extends the UI protocol contract with a closed flag and with operations that clear and fill the
' header, message and footer sections of a comparison report.
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts

Public Interface IProtocol
    Inherits UIControls.Contracts.IProtocol

#Region "Properties"
    Property IsClosed As Boolean
#End Region

#Region "Methoden"
    Sub ClearHeader()
    Sub ClearMessages()
    Sub ClearFooter()
    Sub AddHeader(conformity As Double,
                  created As Date,
                  fileName1 As String,
                  fileName2 As String,
                  criteria As String,
                  compareMethod As String,
                  ozFormat As String,
                  units As String,
                  umlauts As String,
                  doubleSpaces As String,
                  caseSensitive As String,
                  spaceLines As String,
                  weightMethod As String)

    Sub AddFooter(created As Date, fileName1 As String, fileName2 As String, conformity As Double)

    ''' <summary>
    ''' ByRef lets an implementation replace the caller's list and view references; if overWrite is
    ''' omitted, it is True.
    ''' </summary>
    Sub WriteResults(ByRef comparedList As IList(Of IComparedPos), ByRef LVLeft As ILV, ByRef LVRight As ILV, Optional overWrite As Boolean = True)
#End Region


End Interface
