Imports Security.Contracts
Imports Xunit

Public Class SecurityTests

    Private ReadOnly sec As ISecurity = New Global.Security.Security()

    <Fact>
    Public Sub EncryptsAndDecryptsDataAsCallersUseThem()
        ' 007 SecureFileReader: DecryptData(bytes, "") then GetString.
        Dim enc = sec.EncryptData(sec.GetBytes("Berlin" & vbTab & "10115"), "")
        Assert.NotEqual(sec.GetBytes("Berlin" & vbTab & "10115"), enc)
        Assert.Equal("Berlin" & vbTab & "10115", sec.GetString(sec.DecryptData(enc, "")))
        ' 023: Level1 text, refused under another key.
        Dim level1 = sec.EncryptLevel1("card data", "pass")
        Assert.Equal("card data", sec.DecryptLevel1(level1, "pass"))
        Assert.Null(sec.DecryptLevel1(level1, "other"))
        ' 019 and 026: a setting stored as Base64 or hex of EncryptString.
        Dim stored = sec.EncryptString("secret")
        Assert.NotEqual("secret", stored)
        Assert.Equal("secret", sec.DecryptString(sec.GetString(sec.FromBase64(sec.ToBase64(stored)))))
        Assert.Equal("secret", sec.DecryptString(sec.GetString(sec.Hex2Bytes(sec.Bytes2Hex(sec.GetBytes(stored))))))
    End Sub

    <Fact>
    Public Sub QuestionAndAnswerTokensTravelBetweenClientAndWorker()
        Dim session = Guid.NewGuid, salt As Guid, workerSalt As Guid
        Dim question As String = Nothing, answer As String = Nothing
        ' Client (039, 036, 041) asks; the worker (023) reads the id, the question and answers.
        Dim token = sec.WriteQuestion(session, "key", salt, "GAEB90", "info.txt")
        Dim id = sec.GetQuestionID(token)
        Assert.Equal(session, id)
        Assert.Equal("info.txt", sec.ReadQuestion(id, "key", workerSalt, question, token))
        Assert.Equal("GAEB90", question)
        Assert.Equal(salt, workerSalt)
        Dim reply = sec.WriteAnswer(id, "key", workerSalt, "True", "result")
        Assert.Equal("result", sec.ReadAnswer(session, "key", salt, answer, reply))
        Assert.Equal("True", answer)
        ' An answer to another question is refused with the "#ERR" marker the client tests.
        Assert.Null(sec.ReadAnswer(session, "key", Guid.NewGuid, answer, reply))
        Assert.Equal("#ERR", answer.Substring(0, 4))
    End Sub

    <Fact>
    Public Sub ComputesHashesAsCallersUseThem()
        ' 007 keys its "do not show again" dialogs with GetIntHash.
        Assert.Equal(1367, sec.GetIntHash("ab"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD",
                     sec.Bytes2Hex(sec.GetHash(Text.Encoding.ASCII.GetBytes("abc"))))
    End Sub

End Class
