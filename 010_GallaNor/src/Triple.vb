Imports System.Security.Cryptography

''' <summary>
''' Implements symmetric encryption and decryption using
''' the TripleDES encryption algorithm.
''' </summary>
''' <remarks>This class implements symmetric encryption and decryption
'''  using the TripleDES encryption algorithm.</remarks>
Public NotInheritable Class Triple
    ' define the triple des provider
    Private m_des As New TripleDESCryptoServiceProvider

    ' Hash the key to the size required by the Triple DES algorithm
    Private Function HashKey(ByVal key As String, ByVal size As Integer) As Byte()
        ' actual valid key lengths: 
        ' 8 bytes = 64 bits
        ' 16 bytes = 128 bits
        ' 24 bytes = 192 bits

        Dim sha As New SHA1CryptoServiceProvider()

        ' Hash the key  
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha.ComputeHash(keyBytes)

        ' Truncate or pad the hash
        ReDim Preserve hash(size - 1)

        Return hash
    End Function

    ' Initialize the crypto service provider.
    Public Sub New(ByVal key As String)
        m_des.Key = HashKey(key, m_des.KeySize \ 8)
        m_des.IV =  HashKey("", m_des.BlockSize \ 8)
    End Sub
    
    Public Function EncryptData(ByVal plaintext As String) As String
        Try
            ' Convert the plaintext string to a byte array. 
            Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)

            ' Create the stream.
            Dim ms1 As New System.IO.MemoryStream
            ' Create the encoder to write to the stream.
            Dim encStream1 As New CryptoStream(ms1, _
                                               m_des.CreateEncryptor(), _
                                               System.Security.Cryptography.CryptoStreamMode.Write)
                                               
            ' Use the crypto stream to write the byte array to the stream.
            encStream1.Write(plaintextBytes, 0, plaintextBytes.Length)

            encStream1.FlushFinalBlock()

            ' Convert the encrypted stream to a printable string. 
            ' Return the encrypted string.
            Return Convert.ToBase64String(ms1.ToArray())
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function EncryptBuffer(ByVal plaintextBytes() As Byte) As Byte()
        Try
            ' Create the stream.
            Dim ms1 As New System.IO.MemoryStream
            ' Create the encoder to write to the stream.
            Dim encStream1 As New CryptoStream(ms1, _
                                                m_des.CreateEncryptor(), _
                                                System.Security.Cryptography.CryptoStreamMode.Write)
                
            ' Use the crypto stream to write the byte array to the stream.
            encStream1.Write(plaintextBytes, 0, plaintextBytes.Length)

            encStream1.FlushFinalBlock()

            ' Return the encrypted bytes.
            Return ms1.ToArray()
        Catch
            Return New Byte(-1) {}
        End Try
    End Function

    ' Decrypts a string using a triple des algorithm
    Public Function DecryptData(ByVal encryptedtext As String) As String
        Try
            ' Convert the encrypted text string to a byte array.
            Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)

            ' Create the stream.
            Dim ms2 As New System.IO.MemoryStream
            ' Create the decoder to write to the stream.
            Dim decStream2 As New CryptoStream(ms2, _
                                               m_des.CreateDecryptor(), _
                                               System.Security.Cryptography.CryptoStreamMode.Write)
            ' Use the crypto stream to write the byte array to the stream.
            decStream2.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream2.FlushFinalBlock()

            ' Convert the plaintext stream to a string. 
            Return System.Text.Encoding.Unicode.GetString(ms2.ToArray())
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function DecryptBuffer(ByVal encryptedBytes() As Byte) As Byte()
        Try
            ' Create the stream.
            Dim ms2 As New System.IO.MemoryStream
            ' Create the decoder to write to the stream.
            Dim decStream2 As New CryptoStream(ms2, _
                                                m_des.CreateDecryptor, _
                                                System.Security.Cryptography.CryptoStreamMode.Write)
                
            ' Use the crypto stream to write the byte array to the stream.
            decStream2.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream2.FlushFinalBlock()

            ' Return the decrypted bytes.
            Return ms2.ToArray()
        Catch ex As Exception
            Return New Byte(-1) {}
        End Try
    End Function
End Class
