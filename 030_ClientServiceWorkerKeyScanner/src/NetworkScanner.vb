Imports System.Net.NetworkInformation

Public Class NetworkScanner
    Implements IDisposable

#Region "Interfaces"
    Public Delegate Sub OnPropertyEventHandler(ByVal Doc As Xml.XmlDocument, ByVal ClassName As String, ByVal Name As String, ByVal Value As Object)
    Public Event OnProperty As OnPropertyEventHandler
#End Region

#Region "Fields"
    Private _disposed As Boolean
#End Region

#Region "Constructor/Destructors"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Formats the address as uppercase hex pairs joined by colons, so bytes 00, 1A, 2B give
    ''' "00:1A:2B". An empty address gives an empty string.
    ''' </summary>
    Private Function GetMacAddress(ByVal nic As NetworkInterface) As String
        Try
            Dim al As Byte()
            Dim sb As Text.StringBuilder
            Dim il As Integer
            al = nic.GetPhysicalAddress().GetAddressBytes()
            sb = New Text.StringBuilder()
            For il = 0 To al.Length - 1
                sb.Append(al(il).ToString("X2"))
                If (il <> (al.Length - 1)) Then
                    sb.Append(":"c)
                End If
            Next
            Return sb.ToString()
        Catch
            Throw
        End Try
    End Function

    Public Sub Scan(ByVal doc As Xml.XmlDocument, ByVal types As String)
        Try
            Dim gpp As IPGlobalProperties
            Dim ani As NetworkInterface()
            Dim exp As String()
            Dim hsp As Hashtable

            gpp = IPGlobalProperties.GetIPGlobalProperties()
            ani = NetworkInterface.GetAllNetworkInterfaces()

            If (ani Is Nothing) Then Exit Sub
            hsp = New Hashtable

            ' Entries are matched against lowercased NetworkInterfaceType names such as
            ' "ethernet". They are not trimmed, and a repeated entry makes Hashtable.Add throw.
            exp = types.Split(","c)
            For Each ex As String In exp
                hsp.Add(ex.ToLower, Nothing)
            Next

            For Each ni As NetworkInterface In ani
                If hsp.ContainsKey(ni.NetworkInterfaceType.ToString.ToLower) Then
                    ' Only the first matching adapter in enumeration order is reported; with no
                    ' match, no event is raised.
                    RaiseEvent OnProperty(doc, "Network", "Mac", GetMacAddress(ni))
                    Exit For
                End If
            Next

        Catch
            Throw
        End Try
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Exit Sub
        If disposing Then

        End If
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
