Imports System.Security.Cryptography

''' <summary>
''' Protected files: the header "ENCRYPTED by ELVENOLibCrypt.dll" followed by the IV and the AES
''' cipher text of the content. The key is this installation's own, kept in the data folder given to
''' the constructor (made on the first protected write).
''' </summary>
Public Class ELVENOLibCrypt3264Helper
    Public Const Header As String = "ENCRYPTED by ELVENOLibCrypt.dll"
    Private ReadOnly keyFile As String

    Public Sub New(ByVal dataDirectory As String)
        keyFile = Path.Combine(dataDirectory, "ELVENOLibCrypt.key")
    End Sub

    Private Function GetKey(ByVal create As Boolean) As Byte()
        If File.Exists(keyFile) Then Return File.ReadAllBytes(keyFile)
        If Not create Then Throw New CryptographicException("No key for protected files in " & Path.GetDirectoryName(keyFile))
        Dim key(31) As Byte
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(key)
        End Using
        Directory.CreateDirectory(Path.GetDirectoryName(keyFile))
        File.WriteAllBytes(keyFile, key)
        Return key
    End Function

    ''' <summary>Reads a file; a protected file is decrypted, any other file comes back as it is.</summary>
    Public Sub ProtectedFile_readAllBytes(ByVal fileName As String, ByRef buffer As Byte())
        Dim content As Byte() = File.ReadAllBytes(fileName)
        Dim h As Integer = Header.Length
        If content.Length < h + 16 OrElse Encoding.ASCII.GetString(content, 0, h) <> Header Then
            buffer = content
            Return
        End If
        Using aes As Aes = Aes.Create()
            aes.Key = GetKey(False)
            aes.IV = content.Skip(h).Take(16).ToArray()
            Using dec As ICryptoTransform = aes.CreateDecryptor()
                buffer = dec.TransformFinalBlock(content, h + 16, content.Length - h - 16)
            End Using
        End Using
    End Sub

    ''' <summary>Writes buffer to fileName as a protected file.</summary>
    Public Sub ProtectedFile_writeAllBytes(ByVal fileName As String, ByVal buffer As Byte())
        Using aes As Aes = Aes.Create()
            aes.Key = GetKey(True)
            aes.GenerateIV()
            Using enc As ICryptoTransform = aes.CreateEncryptor()
                Dim cipher As Byte() = enc.TransformFinalBlock(buffer, 0, buffer.Length)
                File.WriteAllBytes(fileName, Encoding.ASCII.GetBytes(Header).Concat(aes.IV).Concat(cipher).ToArray())
            End Using
        End Using
    End Sub
End Class
