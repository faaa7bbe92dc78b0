Imports System.Runtime.CompilerServices

Namespace Extensions

    ''' <summary>
    ''' Visual styles that the views and forms are asked to apply.
    ''' </summary>
    Public Enum UIStyle
        NotUseStyle
        Normal
        Classic
        Professional
        Metro
        Blue
        Silver
        Black
        MSOffice2007Blue
        MSOffice2007Silver
        MSOffice2007Black
        Office2010Blue
        Office2010Silver
        Office2010Black
        Office2013
        Gaeb7
        Gaeb2003
        Gaeb2010
        Gaeb2014
        DockCenter
    End Enum

    Public Module ControlExtension

        ''' <summary>
        ''' The control's name behind the names of its parents, e.g. "MainForm\Panel1\Button1". Any
        ''' exception yields the control's own name alone.
        ''' </summary>
        <Extension>
        Public Function FullName(ByVal this As Control) As String
            Dim Result As String = this.Name
            Try
                If this.Parent IsNot Nothing Then
                    Return IO.Path.Combine(this.Parent.FullName, Result)
                Else
                    Return Result
                End If
            Catch
                Return Result
            End Try
        End Function

    End Module

End Namespace
