Imports System.Security.Cryptography

''' <summary>
''' Opens the visitor details the chat service sends encrypted (address, country, names, e-mail, room
''' code, session id). The chat service and this page share the secret in appSettings
''' "versaChatEncryptionKey": a value is Base64 of a 16-byte IV followed by the AES (CBC, PKCS7) cipher
''' text of its UTF-8 text, under the SHA-256 hash of that secret. With no secret set the chat service
''' sends plain values, which are taken as they are; Nothing or DBNull gives "".
''' </summary>
Public Class versaChatEncryption

    Public Function DecryptString(ByVal objValue As Object) As String
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
        Dim strValue As String = CStr(objValue)
        Dim strSecret As String = System.Configuration.ConfigurationManager.AppSettings("versaChatEncryptionKey")
        If String.IsNullOrEmpty(strSecret) OrElse strValue = "" Then Return strValue

        Dim bytData() As Byte = Convert.FromBase64String(strValue)
        Using oAes As Aes = Aes.Create()
            Using oSha As SHA256 = SHA256.Create()
                oAes.Key = oSha.ComputeHash(Encoding.UTF8.GetBytes(strSecret))
            End Using
            Dim bytIV(15) As Byte
            Array.Copy(bytData, bytIV, 16)
            oAes.IV = bytIV
            Using oDecryptor As ICryptoTransform = oAes.CreateDecryptor()
                Dim bytPlain() As Byte = oDecryptor.TransformFinalBlock(bytData, 16, bytData.Length - 16)
                Return Encoding.UTF8.GetString(bytPlain)
            End Using
        End Using
    End Function

End Class
