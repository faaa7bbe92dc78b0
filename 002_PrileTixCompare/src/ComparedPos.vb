''' <summary>
''' ComparedItem has nothing but a parameterless constructor; ComparedPos records a left id, a right
''' id and their Conformity.
''' </summary>
Public Class ComparedItem

#Region "Constructors"

    Public Sub New()
    End Sub

#End Region

#Region "Properties"

#End Region


End Class

Public Class ComparedPos : Implements Contracts.IComparedPos

#Region "Properties"

    Public Property Conformity As Double Implements Contracts.IComparedPos.Conformity
    Public Property IdLeft As Integer Implements Contracts.IComparedPos.IdLeft
    Public Property IdRight As Integer Implements Contracts.IComparedPos.IdRight

#End Region


End Class
