' Checks what the chat decryption and the JSON output classes produce. ChatEncryptionTests builds
' ciphertext the way the chat service does, using its own Encrypt helper. It hands that ciphertext
' to versaChatEncryption.DecryptString, which must open it under the matching secret, throw under
' another secret, and give empty text for DBNull. JsonOutputTests serialises the paging and
' column-value objects with Newtonsoft.Json and parses the result back. This lets it check the
' property names the output actually carries.
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json.Linq

' What 009 sends out: the chat visitor details it opens, and the JSON shape of its paging and report answers.
Public Class ChatEncryptionTests

    ' The chat service's side of the scheme versaChatEncryption documents (IV, then AES-CBC under SHA-256 of the secret).
    Private Shared Function Encrypt(ByVal strText As String, ByVal strSecret As String) As String
        Using oAes As Aes = Aes.Create()
            Using oSha As SHA256 = SHA256.Create()
                ' The key is the 32-byte SHA-256 hash of the secret's UTF-8 bytes, so a secret of
                ' any length gives an AES-256 key.
                oAes.Key = oSha.ComputeHash(Encoding.UTF8.GetBytes(strSecret))
            End Using
            ' A fresh random IV is made for each call and written in front of the ciphertext, so
            ' the decrypting side can take the first 16 bytes as the IV.
            oAes.GenerateIV()
            Using oEnc As ICryptoTransform = oAes.CreateEncryptor()
                Dim bytPlain = Encoding.UTF8.GetBytes(strText)
                Dim bytCipher = oEnc.TransformFinalBlock(bytPlain, 0, bytPlain.Length)
                Return Convert.ToBase64String(oAes.IV.Concat(bytCipher).ToArray)
            End Using
        End Using
    End Function

    <Fact>
    Public Sub DecryptString_OpensAValueTheChatServiceEncryptedWithTheSharedSecret()
        Dim oEncrypt As New BelroLor.versaChatEncryption
        Assert.Equal("visitor@example.org", oEncrypt.DecryptString(Encrypt("visitor@example.org", "chat-test-secret")))
    End Sub

    <Fact>
    Public Sub DecryptString_RefusesAValueEncryptedUnderAnotherSecret()
        Dim oEncrypt As New BelroLor.versaChatEncryption
        ' ThrowsAny passes for CryptographicException or any type derived from it, so the exact
        ' failure the wrong key causes does not matter.
        Assert.ThrowsAny(Of CryptographicException)(Function() oEncrypt.DecryptString(Encrypt("visitor@example.org", "another-secret")))
    End Sub

    <Fact>
    Public Sub DecryptString_GivesEmptyTextForAMissingColumn()
        ' A column read as DBNull must give empty text, not an exception.
        Assert.Equal("", New BelroLor.versaChatEncryption().DecryptString(DBNull.Value))
    End Sub

End Class

Public Class JsonOutputTests

    <Fact>
    Public Sub IxvadorPagingData_IsSentUnderTheIxvadorNames()
        Dim oData As New BelroLor.ixvadorPagingData
        Dim oRow As New BelroLor.ixvadorPagingData.CustomColumns
        oRow.DisplayValues.Add("Smith")
        oData.ixvadorData.Add(oRow)

        Dim oJson = JObject.Parse(Newtonsoft.Json.JsonConvert.SerializeObject(oData))
        Assert.NotNull(oJson("ixvadorPagingHeader"))
        ' The row added to ixvadorData must come out under that name, with its DisplayValues as an
        ' array.
        Assert.Equal("Smith", CStr(oJson("ixvadorData")(0)("DisplayValues")(0)))
    End Sub

    <Fact>
    Public Sub VersaColumnValue_WhatTheReportControllerAddsToAwIsSentOnceAsColumnValues()
        Dim oValues As New BelroLor.versaColumnValue
        Dim oValue As New BelroLor.versaColumnValue.ColumnValue
        oValue.ColumnName = "Company"
        oValue.ColumnData = "Acme"
        oValues.aw.Add(oValue)

        Dim oJson = JObject.Parse(Newtonsoft.Json.JsonConvert.SerializeObject(oValues))
        Assert.Equal("Acme", CStr(oJson("ColumnValues")(0)("ColumnData")))
        ' The list filled through aw must appear exactly once, under ColumnValues, with no aw
        ' property in the JSON.
        Assert.Null(oJson("aw"))
    End Sub

End Class
