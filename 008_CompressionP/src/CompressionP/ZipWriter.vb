Imports System.Security.Cryptography
Imports System.IO
Imports ArchiveUi

Namespace CompressionP
Public Class ZipWriter

    Private strm As Stream
    Private co_strm As Stream
    Private i64Pos As Long
    Private bMethod As Byte
    Private provider As MD5CryptoServiceProvider

    ''' <summary>
    ''' 보관 파일 Writer를 생성하기 위한 코드
    ''' </summary>
    ''' <param name="fileStream">보관 파일 GZip스트림</param>
    Public Sub New(ByVal fileStream As Stream)

        strm = fileStream

        provider = New MD5CryptoServiceProvider()

    End Sub

    ''' <summary>
    ''' 보관 파일의 슈퍼 헤더를 쓰기 위한 코드
    ''' </summary>
    ''' <param name="number">파일의 수</param>
    ''' <param name="mode">압축 방법</param>
    Public Sub WriteSuperHeader(ByVal number As Short, ByVal mode As Byte)

        ' Layout is a 2-byte count followed by a 1-byte mode.
        strm.Seek(0, SeekOrigin.Begin)

        WriteShort(number)
        Me.strm.WriteByte(mode)

    End Sub

    ''' <summary>
    ''' 바이너리 헤더를 다수 작성하기 위한 코드
    ''' </summary>
    ''' <param name="numberOfFiles">보관 파일의 수</param>
    Private Sub CloseHeaders_Binary(ByVal numberOfFiles As Short)

        Try
            Dim currPos As Long = Me.strm.Position
            strm.Seek(0, SeekOrigin.Begin)
            ' Only the 2-byte count is patched. The mode byte and the write position stay
            ' unchanged.
            WriteShort(numberOfFiles)

            Me.strm.Seek(currPos, SeekOrigin.Begin)
        Catch ex As IO.IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
        Catch ex As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.SeekErrorText)
        End Try

    End Sub

    ''' <summary>
    ''' 2진수 데이터를 스트림에 쓰기 위한 코드
    ''' </summary>
    ''' <param name="Bytes">이진수</param>
    Private Sub WriteBytes(ByVal Bytes() As Byte)

        For Each b As Byte In Bytes
            Me.strm.WriteByte(b)
        Next
    End Sub

    ''' <summary>
    ''' 단어 단위로 스트림에 쓰기 위한 코드
    ''' </summary>
    ''' <param name="value">단어</param>
    Private Sub WriteShort(ByVal value As Short)

        Dim innerValue As UShort

        If (value < 0) Then
            ' A negative Short is moved into the unsigned range, low byte first. For example, -2
            ' becomes 65534 and is written as FE FF.
            innerValue = 2 ^ 16 + value
            Me.strm.WriteByte(Convert.ToByte(innerValue And 255))
            Me.strm.WriteByte(Convert.ToByte(innerValue >> 8))
        Else
            Me.strm.WriteByte(Convert.ToByte(value And 255))
            Me.strm.WriteByte(Convert.ToByte(value >> 8))
        End If

    End Sub

    ''' <summary>
    ''' 소단어 단위로 스트림에 쓰기 위한 코드
    ''' </summary>
    ''' <param name="value">소단어</param>
    Private Sub WriteInteger(ByVal value As Integer)

        Dim uvalue As UShort = value And 65535
        Dim newValue1 As Short

        ' The low 16 bits are mapped into Short range so WriteShort accepts them. For example,
        ' 0x00018000 gives a low half of 32768, which becomes -32768 and is written as 00 80.
        If (uvalue > (2 ^ 15 - 1)) Then
            newValue1 = -(2 ^ 16 - uvalue)
        Else : newValue1 = uvalue
        End If

        Me.WriteShort(newValue1)
        ' The arithmetic shift always gives a value in Short range. For the example above it gives
        ' 1, so the full integer is written as 00 80 01 00.
        Me.WriteShort(Convert.ToInt16(value >> 16))

    End Sub

    ''' <summary>
    ''' 보관 파일 엔트리로부터 데이터를 작성하기 위한 코드, 파일의 명칭과 파일의 크기를 포함한다. 또한 해당 파일의 데이터가 실제로 압축 파일 내부에 있는 위치를 확인하기 위한 스트림 포인터의 위치를 기억한다.
    ''' </summary>
    ''' <param name="dataEntry">데이터 엔트리</param>
    Private Sub WriteEntryData(ByVal dataEntry As ZipEntry)

        Try
            WriteInteger(dataEntry.Size)
            ' This remembers where the compressed size field starts. CloseEntryData writes the
            ' real size and checksum back here once the data has been compressed.
            i64Pos = Me.strm.Position
            WriteInteger(dataEntry.CompressedSize)
            WriteBytes(dataEntry.GetCrc)
            WriteInteger(dataEntry.DosTime)
            WriteShort(dataEntry.NameLength)

            Dim s = GetArr(dataEntry.Name)
            Me.strm.Write(s, 0, s.Length)

        Catch ex As IO.IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
        Catch ex As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.SeekErrorText)
        End Try

    End Sub

    ''' <summary>
    ''' 지정된 파일을 보관 파일 엔트리로부터 작성하기 위한 코드
    ''' </summary>
    ''' <param name="fileStream">대상 파일</param>
    ''' <param name="dataEntry">데이터 엔트리</param>
    Private Sub WriteFile(ByVal fileStream As FileStream, ByVal dataEntry As ZipEntry)

        Dim lMemoryStream = New MemoryStream()

        Try

            If (Method = 6) Then
                ' A new compression stream for each file, of the kind the reader opens: GZip for Method 6, Deflate for 4.
                co_strm = New System.IO.Compression.GZipStream(lMemoryStream, IO.Compression.CompressionMode.Compress, True)
            ElseIf (Method = 4) Then
                co_strm = New System.IO.Compression.DeflateStream(lMemoryStream, IO.Compression.CompressionMode.Compress, True)
            End If

            Dim buffer(fileStream.Length - 1) As Byte
            fileStream.Read(buffer, 0, buffer.Length)
            co_strm.Write(buffer, 0, buffer.Length)
            ' leaveOpen is True, so closing the compression stream writes its end into the memory
            ' stream without closing it. Its length is read only after this.
            co_strm.Close()

            Dim comp(lMemoryStream.Length - 1) As Byte
            lMemoryStream.Seek(0, SeekOrigin.Begin)
            lMemoryStream.Read(comp, 0, comp.Length)
            strm.Write(comp, 0, comp.Length)
            ' The checksum is taken over the compressed bytes, not the original file.
            CloseEntryData(CInt(lMemoryStream.Length), ComputeMD5(comp), dataEntry)

        Catch ex As IO.IOException
            ' Add reports it and returns False.
            Throw
        Catch ex As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.SeekErrorText)
        Finally
            lMemoryStream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' 데이터 입력을 종료하기 위한 코드
    ''' </summary>
    ''' <param name="compLen">압축된 데이터의 길이</param>
    ''' <param name="crcB">컴퓨터 검사값</param>
    ''' <param name="dataEntry">데이터 엔트리</param>
    Private Sub CloseEntryData(ByVal compLen As Integer, ByVal crcB() As Byte, ByVal dataEntry As ZipEntry)

        Try
            dataEntry.CompressedSize = compLen
            dataEntry.SetCrc(crcB)
            ' The overwrite has the same length as the placeholder only when GetCrc gave 16 bytes,
            ' the size of the MD5 written here. Otherwise the fields after it are damaged.
            Me.strm.Seek(i64Pos, SeekOrigin.Begin)
            Me.WriteInteger(dataEntry.CompressedSize)
            Me.WriteBytes(crcB)
            i64Pos = -1L
            ' Moves back to the end so the next entry is appended after this data.
            Me.strm.Seek(0, SeekOrigin.End)
        Catch ex As IO.IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
        Catch ex As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.ArgumentErrorText)
        End Try

    End Sub

    ''' <summary>
    ''' 문자열로부터 바이트 배열을 만들기 위한 코드
    ''' </summary>
    ''' <param name="Name">이름</param>
    ''' <returns>해당 문자열을 나타내는 바이트 배열</returns>
    Private Function GetArr(ByVal Name As String) As Byte()

        ' ASCII turns any non-ASCII character into '?'. NameLength must equal this byte count for
        ' Remove to find the entry end.
        Dim _Byte() = System.Text.Encoding.ASCII.GetBytes(Name)

        Return _Byte

    End Function

    ''' <summary>
    ''' 바이너리 데이터의 다수에 대한 헤더를 작성하기 위한 코드
    ''' </summary>
    ''' <param name="numberOfFiles">보관 파일의 수</param>
    Public Sub CloseHeaders(ByVal numberOfFiles As Short)
        CloseHeaders_Binary(numberOfFiles)
    End Sub

    ''' <summary>
    ''' 보관 파일에 데이터 엔트리를 추가하기 위한 코드
    ''' </summary>
    ''' <param name="entry">데이터 엔트리</param>
    ''' <returns>성공여부</returns>
    Public Function Add(entry As ZipEntry) As Boolean

        Dim fs As FileStream = Nothing
        Try
            fs = File.OpenRead(entry.Name)

            entry.Size = CType(fs.Length, Integer)
            entry.ModifiedDateTime = File.GetLastWriteTime(entry.Name)

            WriteEntryData(entry)
            Me.WriteFile(fs, entry)
            fs.Close()

            Return True
        Catch ex As ArgumentOutOfRangeException
            ArchiveMessages.ShowError(ArchiveMessages.ArgumentErrorText)
        Catch ex As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.FileErrorText)
        Catch ex As FileNotFoundException
            ArchiveMessages.ShowError(ArchiveMessages.FileNotFoundText)
        Catch ex As IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
        Catch ex As OutOfMemoryException
            ArchiveMessages.ShowError(ArchiveMessages.MemoryErrorText)
        Catch ex As UnauthorizedAccessException
            ArchiveMessages.ShowError(ArchiveMessages.FileNotFoundText)
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try

        Return False
    End Function

    Public Property Method() As Byte
        Set(ByVal value As Byte)
            bMethod = value
        End Set
        Get
            Return bMethod
        End Get
    End Property


    Public Function ComputeMD5(ByVal input() As Byte) As Byte()

        Return provider.ComputeHash(input)

    End Function

    Public Function Remove(jump As Long, entry As ZipEntry) As Boolean

        Try

            ' The fixed 30 bytes are the entry header: 4 size, 4 compressed size, 16 MD5 checksum,
            ' 4 DOS time and 2 name length. The ASCII name and the compressed data follow, so the
            ' whole entry is cut.
            Dim headerSize As Long = 30 + entry.NameLength + entry.CompressedSize
            strm.Seek(jump + headerSize, SeekOrigin.Begin)

            ' Everything after the entry is read into memory and moved down to jump. When the
            ' entry is last, the length is 0 and an empty array is used.
            Dim nextLen As Long = strm.Length - headerSize - jump
            Dim nextPart(nextLen - 1) As Byte
            strm.Read(nextPart, 0, nextLen)

            strm.Seek(jump, SeekOrigin.Begin)
            strm.Write(nextPart, 0, nextLen)
            ' The file count at offset 0 is not changed here.
            strm.SetLength(strm.Length - headerSize)

            Return True
        Catch ex As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.FileErrorText)
        Catch ex As IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
        End Try

        Return False

    End Function
End Class
End Namespace
