' Shared helpers for the loadable objects. FillList and FillAttribute turn XML children and
' attributes into objects and typed fields, adding problems to a caller's exception list instead
' of throwing. DateTimeToString writes the compact date text that FillAttribute reads back. The
' token methods pack and unpack pipe-separated strings through Security.Security. WriteAppResponse
' produces the four-field layout that ReadQuestionLow expects, and these methods return Nothing on
' any error.
Imports System.Text
Imports System.Text.RegularExpressions
Imports ProductBuilder.Contracts

Public Class Common

  ''' <summary>
  ''' Child element names are matched exactly as passed, unlike attribute names. Each item is added
  ''' even when its Load reported problems, so callers must inspect ExList rather than the item
  ''' count.
  ''' </summary>
  Protected Friend Shared Sub FillList(Of typ As {Class, Contracts.ILoadable, New})(ProductFile As XElement, AttName As String, ByRef List As List(Of typ), ByRef ExList As List(Of Exception))
    Try
      For Each el In ProductFile.Elements(AttName)
        Dim tmp = New typ()
        ExList.AddRange(tmp.Load(el))
        List.Add(tmp)
      Next
    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Fills an Attribute from the Objectfile.
  ''' </summary>
  ''' <typeparam name="T">Type of the Attribute</typeparam>
  ''' <param name="ProductFile">XElement to read from</param>
  ''' <param name="AttName">Pointer to AttributeName</param>
  ''' <param name="Attribute">Attribute</param>
  Protected Friend Shared Sub FillAttribute(Of T)(ProductFile As XElement, AttName As String, ByRef Attribute As T, ByRef ExList As List(Of Exception))
    Try
      ' Attribute names are lower-cased before lookup, which matches the lower-cased names the
      ' Save methods write.
      Dim tmp = ProductFile.Attribute(AttName.ToLower())
      Dim tmpObj As Object = Nothing
      If tmp IsNot Nothing Then
        Try
          ' The branch is chosen from the runtime type of the field's current value, so a String
          ' field still holding Nothing throws here and is reported as a cast failure.
          Dim attType = Attribute.GetType()
          If attType Is GetType(String) Then
            tmpObj = tmp.Value
          ElseIf attType Is GetType(Integer) Then
            tmpObj = CInt(tmp.Value)
          ElseIf attType Is GetType(Boolean) Then
            tmpObj = CBool(tmp.Value)
          ElseIf attType Is GetType(Double) Then
            tmpObj = CDbl(tmp.Value)
          ElseIf attType Is GetType(Guid) Then
            tmpObj = Guid.Parse(tmp.Value)
          ElseIf attType Is GetType(Version) Then
            tmpObj = System.Version.Parse(tmp.Value)
          ElseIf attType Is GetType(Uri) Then
            tmpObj = New Uri(tmp.Value)
          ElseIf attType Is GetType(DateTime) Then
            ' The timeout is 1,000,000 ticks, which is 0.1 second. The split then reads six fields
            ' as yy:MM:dd:HH:mm:ss and adds 2000 to the year, so "07" becomes 2007.
            If Regex.IsMatch(tmp.Value, "\d{2}:\d{2}:\d{2}:\d{2}:\d{2}", RegexOptions.None, (New TimeSpan(1000000))) Then
              Dim tmp2 = tmp.Value.Split(New Char() {":"c})
              tmpObj = New DateTime(Integer.Parse(tmp2(0)) + 2000, Integer.Parse(tmp2(1)), Integer.Parse(tmp2(2)), Integer.Parse(tmp2(3)), Integer.Parse(tmp2(4)), Integer.Parse(tmp2(5)))
            Else
              Throw New Exception
            End If
          ElseIf Attribute.GetType.IsEnum Then
            tmpObj = Convert.ToInt32(tmp.Value)
          Else
            Throw New Exception("Reading " & Attribute.GetType.ToString & " from MXL is not implemented.")
          End If
          Try
            Attribute = CType(tmpObj, T)
          Catch ex As Exception
            ' Only the first 50 characters of the offending value go into the message, or the
            ' whole value when it is shorter.
            Dim len As Integer = 50
            If (tmp.Value.Length < len) Then len = tmp.Value.Length
            ExList.Add(New Exception(tmp.Value.Substring(0, len) & " has diffrent type then " & AttName))
          End Try
        Catch ex As Exception
          ExList.Add(New Exception("Could not cast " & AttName & " from File."))
        End Try
      Else
        ExList.Add(New Exception(AttName & " has no entry in File."))
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Protected Friend Shared Function DateTimeToString(dt As DateTime) As String
    Dim res As New StringBuilder
    Dim tmp = Right(dt.Year.ToString, 2)
    Dim tmp2 = tmp.PadLeft(2, "0"c)
    ' Right keeps the last two digits of the year and PadLeft fills single digits, so month 4
    ' becomes "04". Only years 2000 to 2099 survive the round trip through FillAttribute.
    res.Append(Right(dt.Year.ToString, 2).PadLeft(2, "0"c) & ":")  '2000 - 2099 should be enaf
    res.Append(Right(dt.Month.ToString, 2).PadLeft(2, "0"c) & ":")
    res.Append(Right(dt.Day.ToString, 2).PadLeft(2, "0"c) & ":")
    res.Append(Right(dt.Hour.ToString, 2).PadLeft(2, "0"c) & ":")
    res.Append(Right(dt.Minute.ToString, 2).PadLeft(2, "0"c) & ":")
    res.Append(Right(dt.Second.ToString, 2).PadLeft(2, "0"c))
    Return res.ToString
  End Function

  Protected Friend Shared Function ReadQuestionLow(ObjID As Guid, Key As String, ByRef Salt As Guid, Token As String) As String
    Try
      Dim sec As New Security.Security
      If Not String.IsNullOrWhiteSpace(Token) Then
        ' A token shorter than four characters makes Substring throw, and the Catch turns that
        ' into Nothing. Tokens that start with "ERR:" are never decrypted.
        If Token.Substring(0, 4) <> "ERR:" Then
          Dim data = sec.GetString(sec.DecryptData(sec.FromBase64(Token), Key))
          ' The token splits into at most four fields: identifier, salt, an unused third field,
          ' and the data, which may itself contain pipes. The data is returned only when both
          ' Guids match and a fourth field exists.
          Dim datas = data.Split(New Char() {"|"c}, 4)
          Dim res As New Guid(datas(0))
          Dim res_sa As New Guid(datas(1))
          If res = ObjID And res_sa = Salt And datas.Length > 3 Then
            Return datas(3)
          End If
        End If
      End If
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Protected Friend Shared Function SplitRequest(Token As String, ByRef ID As Guid) As String
    Try
      Dim sec As New Security.Security
      ' Only Base64 decoding happens here, with no decryption. ID comes from the text before the
      ' first pipe, and the rest is returned unchanged.
      Dim data = sec.GetString(sec.FromBase64(Token))
      Dim datas = data.Split(New Char() {"|"c}, 2)
      ID = New Guid(datas(0))
      Return datas(1)
    Catch ex As Exception
      ID = Nothing
      Return Nothing
    End Try
  End Function

  Protected Friend Shared Function ReadAppRequest(ObjID As Guid, Key As String, ByRef Salt As Guid, Token As String) As String
    Try
      Dim sec As New Security.Security
      If Not String.IsNullOrWhiteSpace(Token) Then
        Dim data = sec.GetString(sec.DecryptData(sec.FromBase64(Token), Key))
        Dim datas = data.Split(New Char() {"|"c}, 3)
        Dim res_ID As New Guid(datas(0))
        Dim res_Salt As New Guid(datas(1))
        ' On a match the token's salt is returned through the ByRef Salt, where it can be passed
        ' to WriteAppResponse. Every failure path sets Salt to Nothing.
        If res_ID = ObjID And datas.Length > 2 Then
          Salt = res_Salt
          Return datas(2)
        Else
          Salt = Nothing
          Return Nothing
        End If
      Else
        Salt = Nothing
        Return Nothing
      End If
    Catch ex As Exception
      Salt = Nothing
      Return Nothing
    End Try
  End Function

  Protected Friend Shared Function WriteAppResponse(ObjID As Guid, Key As String, Salt As Guid, Data As String) As String
    Try
      Dim sec As New Security.Security
      ' A fresh Guid fills the third field, so two responses with the same data still differ in
      ' their plaintext.
      Dim identifyer As System.Guid = System.Guid.NewGuid
      Dim payload = ObjID.ToString & "|" & Salt.ToString & "|" & identifyer.ToString & "|" & Data
      Dim res = sec.ToBase64(sec.EncryptData(sec.GetBytes(payload), Key))
      Return res
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

End Class
