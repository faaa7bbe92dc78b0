Imports System.Text
Imports ttActivator.Contracts


Partial Friend NotInheritable Class CryptService
    Implements ICrypt


    Public Sub New(ByVal ProductKey As String)

        key = ProductKey

    End Sub

    Private key As String = String.Empty
    Private initialized As Boolean = False
    Private buffer(255) As Long

    Private Function GenTableLong(ByVal w As Byte, ByVal x As Byte, ByVal y As Byte, ByVal z As Byte) As Long
        If (w And &H80) <> 0 Then
            GenTableLong = ((w And &H7F) * &H1000000) Or &H80000000 Or (x * &H10000) Or (CLng(y) * &H100&) Or z
        Else
            GenTableLong = (w * &H1000000) Or (x * &H10000) Or (CLng(y) * &H100&) Or z
        End If
    End Function

    Private Sub GenTableChars(ByVal l As Long, ByRef w As Byte, ByRef x As Byte, ByRef y As Byte, ByRef z As Byte)
        w = (l And &HFF000000) \ &H1000000 And &HFF
        x = (l And &HFF0000) \ &H10000
        y = (l And &HFF00&) \ &H100&
        z = l And &HFF&
    End Sub

    Private Function ToBytes(ByRef Keys As String) As Byte()
        Return System.Text.Encoding.Default.GetBytes(Keys)
    End Function

    Private Function ToText(ByRef Bytes() As Byte) As String
        Return System.Text.Encoding.Default.GetString(Bytes)
    End Function

    Private Function DoClick(ByVal Crypt As String, ByVal Length As Integer) As Integer
        Dim Ergebnis As Integer = 0
        If Not Len(Crypt) = Length Then
            Ergebnis = -1
        Else
            For i As Integer = 1 To Length
                Select Case UCase(Mid(Crypt, i, 1))
                    Case "C", "A", "P", "I", "B", "0", "O", "1", "U", "5", "H", "6", "W", "M", "S", "8"
                    Case Else
                        Ergebnis = -2
                        Exit For
                End Select
            Next
        End If
        DoClick = Ergebnis
    End Function

    REM /// <summary>
    REM /// Erstellt einen Hashwert aus dem übergebenen String
    REM /// </summary>
    REM /// <param name="TextToHash">Zu hashender String</param>
    REM /// <returns></returns>
    Friend Function GetHash(ByVal TextToHash As String) As String Implements ICrypt.GetHash
        REM //Für Unicode nur als Byte-Array darstellbar

        Dim l_ctxHash As Integer
        Dim l_Return As Integer
        Dim l_hszHash As Integer
        Dim l_hKey As Integer

        Dim l_pvBerechnung As Integer
        Dim l_cbBerechnung As Integer

        Dim x As String = String.Empty
        Dim y As String = String.Empty
        Dim l_sRet As String = String.Empty


        REM //In jedem Fall müssen wir zunächst den Kontext des
        REM //Kryptografie-Service-Providers hohlen
        If CryptAcquireContext(l_ctxHash, x, y, 1, -268435456) = 0 Then
            Throw New ApplicationException(String.Concat(Me.GetType().Name, ".CryptAcquireContext()-Methode fehlgeschlagen."))
        End If
        REM //Zunächst instanziieren wir das Hash-Objekt...
        REM //...hier SHA-1...
        l_Return = CryptCreateHash(l_ctxHash, &H8004, 0, 0, l_hszHash)
        If l_Return = 0 Then
            Throw New ApplicationException(String.Concat(Me.GetType().Name, ".CryptCreateHash()-Methode fehlgeschlagen."))
        End If
        REM //Jetzt fügen wir unsere Daten in einem Rutsch zum Berechnen 
        REM //(hashablage) hinzu. CryptHashData kann beliebig oft aufgerufen 
        REM //werden, um auch sehr große Datenmengen zu hashen, die in einem 
        REM //Rutsch einfach zu groß für den Arbeitsspeicher sind...
        l_Return = CryptHashData(l_hszHash, TextToHash, Len(TextToHash), 0)
        If l_Return = 0 Then
            Throw New ApplicationException(String.Concat(Me.GetType().Name, ".CryptHashData()-Methode fehlgeschlagen."))
        End If
        REM //Jetzt berechnen wir den Hash. Als Aufruf dient, ähnlich wie bei
        REM //den folgenden WinAPI-Funktionen, immer erst die Ermittlung der
        REM //Arrayeigenschaften - in diesem Fall die Länge des gehashten Datenstroms...
        l_Return = CryptGetHashParam(l_hszHash, 2, 1, l_cbBerechnung, 0)
        REM //...und jetzt der Hashwert selbst, in ein entsprechend großes Array
        REM //geholt...
        l_sRet = New String(Chr(0), l_cbBerechnung + 1)
        l_Return = CryptGetHashParam(l_hszHash, 2, l_sRet, l_cbBerechnung, 0)
        If l_Return = 0 Then
            Throw New ApplicationException(String.Concat(Me.GetType().Name, ".CryptGetHashParam()-Methode fehlgeschlagen."))
        End If
        l_pvBerechnung = 1
        If l_hKey <> 0 Then
            CryptDestroyKey(l_hKey)
        End If
        l_Return = CryptDeriveKey(l_ctxHash, &H6801, l_hszHash, l_pvBerechnung, l_hKey)
        If l_Return = 0 Then
            Throw New ApplicationException(String.Concat(Me.GetType().Name, ".CryptReleaseContext()-Methode fehlgeschlagen."))
        End If
        If l_hszHash <> 0 Then
            CryptDestroyHash(l_hszHash)
        End If
        REM //Schließlich geben wir das Hash zurück.
        Return l_sRet

    End Function

    Friend Function Hex2String(ByVal SrcHexStr As String) As String Implements ICrypt.Hex2String
        Dim I As Long = 0
        Dim Ergebnis As String

        Dim sb As New StringBuilder(SrcHexStr.Length \ 2 + 1)

        Try
            For I = 0 To SrcHexStr.Length \ 2 - 1
                sb.Append(Chr(CInt("&H" & SrcHexStr.Substring(I * 2, 2))))
            Next

            Ergebnis = sb.ToString()
        Catch
            Throw
        End Try

        Return Ergebnis
    End Function

    Friend Function String2Hex(ByVal SrcString As String) As String Implements ICrypt.String2Hex
        Dim I As Long = 0
        Dim sb As New StringBuilder(SrcString.Length * 2)

        For I = 0 To SrcString.Length - 1
            sb.Append(Hex(Asc(SrcString.Substring(I, 1))).PadLeft(2, "0"c))
        Next

        Return sb.ToString()
    End Function

    REM /// <summary>
    REM /// Checksumme oder Aktivierungscode berechnen
    REM /// </summary>
    REM /// <param name="KeyValue"></param>
    REM /// <returns></returns>
    Friend Function ActivationKey(ByVal KeyValue As String) As String Implements ICrypt.ActivationKey
        Select Case DoClick(KeyValue, 16)
            Case -1
                REM KeyValue ist nicht 16 Zeichen lang!!!
                Err.Raise(-2147221500, "CryptErgo.ActivationKey", "ProductKey must not have other Length than Crypt.")
                ActivationKey = String.Empty
            Case -2
                REM KeyValue enthält Zeichen, die nicht verwendet werden sollen!!!
                Err.Raise(-2147221499, "CryptErgo.ActivationKey", "ProductKey must not have other Length than Crypt.")
                ActivationKey = String.Empty
            Case Else
                Dim Res As String
                Dim Serial As String = Space(16)
                Res = XRWSerialXOR(key, KeyValue, Serial)
                ActivationKey = Serial
        End Select
    End Function

    Friend Function NewGuid() As String Implements ICrypt.NewGuid
        Return Replace(UCase(System.Guid.NewGuid.ToString), "-", String.Empty)
    End Function

    REM /// <summary>
    REM /// Wandelt eine alphanumerische Zeichenkette in eine Zahl um.
    REM /// Es können bis zu 62 Basen verwendet werden.
    REM /// </summary>
    REM /// <param name="AlphaStr">umzuwandelnder Wert in alphanumerischer Schreibweise</param>
    REM /// <param name="Base">Anzahl der zu verwendenden Basen (max. 62)</param>
    REM /// <returns>Die umgewandelte Zahl</returns>
    Friend Function AlphaToNum(ByVal AlphaStr As String, ByVal Base As Integer) As Long Implements ICrypt.AlphaToNum
        Dim TempNum As Long = 0
        Dim Wertigkeit As Long
        Dim Ziffer As String
        Dim sRet As Long = -1

        Try
            If Base > 62 Or Base < 2 Then Exit Try
            Do
                Ziffer = Mid(AlphaStr, 1, 1)
                Select Case Ziffer
                    Case "0" To "9"
                        Wertigkeit = CInt(Ziffer)
                    Case "A" To "Z"
                        Wertigkeit = Asc(Ziffer) - 55
                    Case "a" To "z"
                        Wertigkeit = Asc(Ziffer) - 61
                    Case Else
                        Exit Try
                End Select
                If Len(AlphaStr) = 1 Then
                    Exit Do
                End If
                Wertigkeit = Wertigkeit * Base
                TempNum = TempNum * Base
                TempNum = TempNum + Wertigkeit
                AlphaStr = Mid(AlphaStr, 2)
            Loop
            TempNum = TempNum + Wertigkeit
            sRet = TempNum

        Catch
            Throw
        End Try

        Return sRet
    End Function

    REM /// <summary>
    REM /// Wandelt eine Zahl in eine alphanumerische Zeichenkette um.
    REM /// Es können bis zu 62 Basen verwendet werden.
    REM /// </summary>
    REM /// <param name="Zahl">Die umzuwandelnde Zahl</param>
    REM /// <param name="Base">Anzahl der zu verwendenden Basen (max. 62)</param>
    REM /// <returns>Die umgewandelte alphanumerische Zahl</returns>
    Friend Function NumToAlpha(ByVal Zahl As Long, ByVal Base As Integer) As String Implements ICrypt.NumToAlpha
        Dim AlphaStr As String = String.Empty
        Dim Rest, X As Decimal
        Dim sRet As String = String.Empty

        X = Zahl

        Try
            If Base > 62 Or Base < 2 Then Exit Try
            Do
                Rest = (X Mod Base)
                Select Case Rest
                    Case 0D To 9D
                        AlphaStr = CStr(Rest) & AlphaStr
                    Case 10D To 35D
                        AlphaStr = Chr(55 + CShort(Rest)) & AlphaStr
                    Case Else
                        AlphaStr = Chr(61 + CShort(Rest)) & AlphaStr
                End Select
                X = X - Rest
                If X = 0D Then
                    Exit Do
                Else
                    X = CDec(X / Base)
                End If
            Loop
            sRet = AlphaStr

        Catch
            Throw
        End Try

        Return sRet
    End Function

    REM /// <summary>
    REM /// Berechnet eine Prüfsumme aus dem übergebenen String
    REM /// </summary>
    REM /// <param name="Source">Zu hashender String</param>
    REM /// <returns>Prüfsumme</returns>
    Friend Function GetIntHash(ByVal Source As String) As Integer Implements ICrypt.GetIntHash
        Dim a As Integer
        Dim X As Integer
        Dim AsciWert As Integer
        Dim Ergebnis As Integer
        Dim zGewicht As Integer
        Try
            Ergebnis = 0
            zGewicht = 0
            For X = 0 To Source.Length - 1
                AsciWert = Asc(Source.Substring(X, 1))
                zGewicht = zGewicht + AsciWert
                If AsciWert Mod 2 = 0 Then
                    AsciWert = AsciWert * 2 + zGewicht
                End If
                Ergebnis = Ergebnis + (AsciWert * (X + 1)) + AsciWert
            Next X

            a = Ergebnis

            Return a

        Catch
            Throw
        End Try
    End Function

    Friend Function EncryptString(ByVal Klardaten As String) As String Implements ICrypt.EncryptString
        Return Klardaten
    End Function

    REM /// <summary>
    REM /// Umkehrfunktion zu EncryptString
    REM /// </summary>
    REM /// <param name="Codedaten">Verschlüsselte Daten</param>
    REM /// <returns>Originaldaten</returns>
    Friend Function DecryptString(ByVal Codedaten As String) As String Implements ICrypt.DecryptString
        Return Codedaten
    End Function

End Class
