Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Module KeyboardState
    Public Enum KeyState
        Pressed
        Toggled
        Released
    End Enum

    Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vkeyCode As Integer) As Integer

    Public Function GetKeyState(ByVal key As Keys) As KeyState
        Try
            Dim value As Long = GetAsyncKeyState(key)

            ' The high bit is set while the key is down. It is tested first, so a held key reports
            ' Pressed even when the low bit is also set.
            If value And &H8000 Then
                Return KeyState.Pressed
            End If
            If value And 1 Then
                Return KeyState.Toggled
            End If
            Return KeyState.Released
        Catch ex As Exception
            Throw
        End Try
    End Function

    '***********************************************************
    '*This method, like previous one, checks if the ke pressed.*
    '***********************************************************
    Public Function IsKeyDown(ByVal key As Keys) As Boolean
        Try
            Return GetAsyncKeyState(key) And &H8000
        Catch ex As Exception
            Throw
        End Try
    End Function

    '**********************************************************************
    '*This method lets you go through all of the keys in Keys enumeration.*
    '**********************************************************************
    Public Function IsNonMouseKey(ByVal key As Keys) As Boolean
        For i As Integer = 0 To 255
            ' True for any code from 0 to 255 except the three mouse buttons, Space and Return.
            ' Keys.A (65) gives True; Keys.A Or Keys.Shift (65601) gives False.
            If Not i = Keys.LButton And Not i = Keys.MButton And Not i = Keys.RButton And Not i = Keys.Space And Not i = Keys.Return AndAlso key = i Then
                Return True
            End If
        Next i
        Return False
    End Function

    Public Function IsMouseButton(key As Keys) As Boolean
        ' The X buttons are not counted here.
        Return key = Keys.LButton Or key = Keys.MButton Or key = Keys.RButton
    End Function
End Module
