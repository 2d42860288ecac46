Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Text encrypted with a key (the licence dates kept in the registry): TripleDES with key and IV
''' taken from the SHA-256 hash of the key, UTF-8 text, Base64 cipher text.
''' </summary>
Public Class EncString
    Private ReadOnly tripleDes As New TripleDESCryptoServiceProvider

    Sub New(ByVal key As String)
        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(key))
            tripleDes.Key = hash.Take(24).ToArray()
            tripleDes.IV = hash.Skip(24).Take(8).ToArray()
        End Using
    End Sub

    Public Function EncryptData(ByVal plaintext As String) As String
        Dim data As Byte() = Encoding.UTF8.GetBytes(plaintext)
        Return Convert.ToBase64String(tripleDes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
    End Function

    Public Function DecryptData(ByVal encryptedtext As String) As String
        Dim data As Byte() = Convert.FromBase64String(encryptedtext)
        Return Encoding.UTF8.GetString(tripleDes.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
    End Function
End Class
