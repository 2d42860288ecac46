' Encrypts and decrypts text with a password. EncryptUTF8 draws a fresh salt and IV on each call,
' so the same text and password give a different result each time. DecryptUTF8 reads the salt and
' IV back from the first 32 decoded bytes.
Imports System.Security.Cryptography

''' <summary>
''' Text encrypted with a password: Base64 of salt (16 bytes), IV (16 bytes) and the AES cipher text
''' of the UTF-8 text, the key derived from the password with PBKDF2.
''' </summary>
Public NotInheritable Class StringCipher
    Private Const Iterations As Integer = 1000

    Public Shared Function EncryptUTF8(ByVal plainText As String, ByVal passPhrase As String) As String
        Dim salt(15) As Byte
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(salt)
        End Using
        ' The AES key is the first 32 bytes that PBKDF2 yields from the password and this salt,
        ' which gives a 256-bit key.
        Using aes As Aes = Aes.Create(), kdf As New Rfc2898DeriveBytes(passPhrase, salt, Iterations)
            aes.Key = kdf.GetBytes(32)
            aes.GenerateIV()
            Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
            Using enc As ICryptoTransform = aes.CreateEncryptor()
                Return Convert.ToBase64String(salt.Concat(aes.IV).Concat(enc.TransformFinalBlock(data, 0, data.Length)).ToArray())
            End Using
        End Using
    End Function

    Public Shared Function DecryptUTF8(ByVal cipherText As String, ByVal passPhrase As String) As String
        Dim all As Byte() = Convert.FromBase64String(cipherText.Trim())
        Using aes As Aes = Aes.Create(), kdf As New Rfc2898DeriveBytes(passPhrase, all.Take(16).ToArray(), Iterations)
            aes.Key = kdf.GetBytes(32)
            aes.IV = all.Skip(16).Take(16).ToArray()
            Using dec As ICryptoTransform = aes.CreateDecryptor()
                ' The cipher text starts at offset 32, after the salt and the IV. A wrong password
                ' or damaged text makes the padding check throw or gives wrong text.
                Return Encoding.UTF8.GetString(dec.TransformFinalBlock(all, 32, all.Length - 32))
            End Using
        End Using
    End Function
End Class
