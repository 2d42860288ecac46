Partial Public Module ELVENODbModule

    ''' <summary>
    ''' True when the text table database fileName is protected by a password: flag 3 of its header
    ''' (the flag ELVENODtbLoad decrypts by) is 1. formato is the header's format flag (flag 0). A file
    ''' without a header (ten digits giving its length) is not protected.
    ''' </summary>
    Public Function IsEdbPP(ByVal fileName As String, ByRef formato As Integer) As Boolean
        formato = 0
        If Not IO.File.Exists(fileName) Then Return False
        Dim bytes() As Byte = IO.File.ReadAllBytes(fileName)
        If bytes.Length < 14 OrElse Not IsNumeric(Text.Encoding.ASCII.GetString(bytes, 0, 10)) Then Return False
        If Val(Text.Encoding.ASCII.GetString(bytes, 0, 10)) < 4 Then Return False
        formato = CInt(Val(Chr(bytes(10))))
        Return Chr(bytes(13)) = "1"
    End Function

End Module
