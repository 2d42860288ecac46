' Reads the .XIP layout from a seekable stream. The layout is a 3-byte header (2-byte
' little-endian file count, 1-byte method), then for each entry a 30-byte header (size, compressed
' size, 16-byte MD5, DOS time, name length), the name bytes and the compressed data.
' XIP_GetAllEntries parses the header on first use and walks the records, skipping data, to build
' the entry list. Extract and ExtractAll later seek back into the same stream and pass each record
' to ExtractEntry, which checks the hash, inflates the data with Deflate or GZip and writes the
' file. ExtractAll uses entry 0 only to fix the root directory prefix.
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports ArchiveUi

Namespace CompressionP
Public Class ZipReader
    Private archiveStream As Stream
    Private iNumberOfFiles As Short
    Private bMethon As Byte
    Private Decompression As Stream

    ''' <summary>
    ''' Hashes each entry's compressed bytes for comparison with the 16 bytes stored in its header.
    ''' </summary>
    Private md5Provider As MD5CryptoServiceProvider

    Public Sub New(ByVal fileStream As Stream)
        archiveStream = fileStream
        ' -1 and 255 mark the header as unread; XIP_GetAllEntries reads it when either value
        ' remains.
        iNumberOfFiles = -1
        bMethon = 255
        md5Provider = New MD5CryptoServiceProvider
    End Sub

    ''' <summary>
    ''' Expects the stream at offset 0. Only methods 4 (Deflate) and 6 (GZip) are accepted, matching
    ''' the branches in ExtractEntry; anything else throws ArgumentOutOfRangeException, which
    ''' ZipFile reports as a corrupted archive.
    ''' </summary>
    Private Sub ReadUniqueSignature()
        iNumberOfFiles = ReadShort()
        bMethon = ReadByte()

        If Method <> 4 AndAlso Method <> 6 Then
            Throw New ArgumentOutOfRangeException
        End If
    End Sub

    Private Function Read(ByVal b() As Byte, ByVal size As Integer) As Integer
        Read = archiveStream.Read(b, 0, size)
    End Function
    Private Function ReadByte() As Byte
        ' Masking with 255 turns the -1 end-of-stream result into 255 instead of an overflow in
        ' CByte.
        Return CByte(archiveStream.ReadByte And 255)
    End Function
    ''' <summary>
    ''' Little-endian: the first byte is the low half, so bytes 0x34 then 0x12 give 0x1234.
    ''' </summary>
    Private Function ReadShort() As Short
        Dim str As Short
        Dim stl As Byte
        stl = ReadByte()
        str = ReadByte()
        Return CShort(stl Or (str << 8))
    End Function
    Private Function ReadInteger() As Integer
        Dim str As Integer
        Dim stl As Integer
        stl = ReadShort()
        str = ReadShort()
        ' The low half arrives as a signed Short. Adding 65536 to a negative value stops its sign
        ' bits from spilling into the high half when ORed, e.g. low bytes FF FF read as -1 and
        ' become 65535.
        If stl < 0 Then stl = CInt(2 ^ 16 + stl)
        Return stl Or (str << 16)
    End Function
    Private Function BytesToString(ByVal b() As Byte) As String
        Return System.Text.Encoding.ASCII.GetString(b, 0, b.Length)
    End Function

    ''' <summary>
    ''' Reads one entry header from the current position and leaves the stream at the start of its
    ''' compressed data. A size of -1 yields an entry with an empty name and reads nothing more.
    ''' ArgumentException or ObjectDisposedException shows an error and returns Nothing.
    ''' </summary>
    Private Function ReadZipEntry() As ZipEntry
        ReadZipEntry = Nothing

        Try
            Dim iSize As Integer
            Dim iCompressedSize As Integer
            iSize = ReadInteger()
            If iSize = -1 Then Return New ZipEntry(String.Empty)
            iCompressedSize = ReadInteger()

            ' Stored hash of the compressed data, 16 bytes as MD5 produces; IsHashValid checks it
            ' before decompression.
            Dim btCrc(15) As Byte
            Read(btCrc, btCrc.Length)

            Dim iDateTime As Integer
            iDateTime = ReadInteger()

            Dim iNameLength As Short
            iNameLength = ReadShort()

            Dim Name() As Byte
            Name = New Byte(iNameLength - 1) {}

            Read(Name, iNameLength)

            Dim FileName As String
            FileName = BytesToString(Name)
            Dim Entry As ZipEntry
            Entry = New ZipEntry(FileName)
            Entry.Size = iSize
            Entry.CompressedSize = iCompressedSize
            Entry.SetCrc(btCrc)
            Entry.DosTime = iDateTime

            Return Entry
        Catch theException As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.ArgumentErrorText)
        Catch theException As ObjectDisposedException
            ArchiveMessages.ShowError(ArchiveMessages.ObjectDisposedErrorText)
        End Try
    End Function

    ''' <summary>
    ''' Expects the stream at the entry's compressed data and reads CompressedSize bytes before any
    ''' other decision, so the stream moves past the data even when the hash fails or the file is
    ''' skipped. startPath must end with a separator. cancelPressed is set only by Cancel at the
    ''' replace prompt, and a skipped file still returns True.
    ''' </summary>
    Private Function ExtractEntry(ByVal entry As ZipEntry, ByVal startPath As String, ByRef cancelPressed As Boolean) As Boolean
        ExtractEntry = True

        Dim ms As MemoryStream
        ms = New MemoryStream

        Try
            Dim b() As Byte
            b = New Byte(entry.CompressedSize - 1) {}
            archiveStream.Read(b, 0, entry.CompressedSize)

            If IsHashValid(entry.GetCrc, b) Then
                ms.Write(b, 0, b.Length)
            Else
                ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
                Return False
            End If

            ms.Seek(0, SeekOrigin.Begin)

            If Method = 4 Then
                Decompression = New DeflateStream(ms, CompressionMode.Decompress, False)
            ElseIf Method = 6 Then
                Decompression = New GZipStream(ms, CompressionMode.Decompress, False)
            End If

            ' Only the part after the last backslash is used as the file name, because the caller
            ' supplies the directory. E.g. C:\src\sub\a.txt with startPath out\sub\ gives
            ' out\sub\a.txt.
            Dim idx As Integer = entry.Name.LastIndexOf("\")
            Dim strDir As String = startPath & entry.Name.Substring(idx + 1)
            Dim extdot As Boolean = True
            If System.IO.File.Exists(strDir) Then
                Dim result As System.Windows.Forms.DialogResult = ArchiveMessages.ConfirmReplace(strDir)
                If result <> Windows.Forms.DialogResult.Cancel Then
                    If result = Windows.Forms.DialogResult.No Then
                        extdot = False
                    End If
                Else
                    extdot = False
                    cancelPressed = True
                End If
            End If
            If extdot Then
                Using outputStream As New FileStream(strDir, FileMode.Create)
                    ' The output buffer is sized from the stored uncompressed size. The loop stops
                    ' when the stream ends or the buffer is full, and only the bytes actually read
                    ' are written.
                    b = New Byte(entry.Size - 1) {}
                    Dim iRead As Integer = 0
                    Dim iCount As Integer
                    Do
                        iCount = Decompression.Read(b, iRead, entry.Size - iRead)
                        iRead += iCount
                    Loop While iCount > 0 AndAlso iRead < entry.Size
                    outputStream.Write(b, 0, iRead)
                End Using
            End If


        Catch theException As IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
            Return False
        Catch theException As ArgumentException
            ArchiveMessages.ShowError(ArchiveMessages.ArgumentErrorText)
            Return False
        Finally
            ' The decompressor was built with leaveOpen False, so closing it also closes ms.
            If Not (Decompression Is Nothing) Then
                Decompression.Close()
            End If
            If Not (ms Is Nothing) Then
                ms.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Extracts every entry after the first into startPath, recreating each one's directory
    ''' relative to entry 0. An empty list returns True. A failed entry, an IOException or an
    ''' OutOfMemoryException returns False, while Cancel at a replace prompt stops the loop without
    ''' changing the result.
    ''' </summary>
    Public Function ExtractAll(ByVal zipEntries As List(Of ZipEntry), ByVal startPath As String) As Boolean
        If zipEntries.Count = 0 Then Return True
        Dim bCancelPressed As Boolean = False
        Dim bContinue As Boolean = True

        Try
            Dim di As DirectoryInfo
            di = New DirectoryInfo(startPath)

            Dim iJump As Integer = 3

            Dim uni As Integer
            Dim entry As ZipEntry

            ' Records start right after the 3-byte archive header.
            archiveStream.Seek(iJump, SeekOrigin.Begin)
            For i As Integer = 0 To zipEntries.Count - 1
                entry = zipEntries(i)

                Dim FileName As String = ""

                ' uni is the length of entry 0's directory part. E.g. entry 0 named C:\src\x gives
                ' uni = 6, so entry C:\src\sub\a.txt yields FileName = Substring(7, 3) = sub.
                If i = 0 Then
                    Dim a As Integer = 0
                    Dim idx As Integer = entry.Name.LastIndexOf("\")
                    uni = Len(entry.Name.Substring(a, idx - a))
                Else
                    Dim idx As Integer = entry.Name.LastIndexOf("\")
                    FileName = entry.Name.Substring(uni + 1, idx - uni - 1)
                    ' A relative directory containing a .. segment ends the whole extraction
                    ' through the IOException handler, which returns False.
                    If Array.IndexOf(FileName.Split("\"c, "/"c), "..") >= 0 Then
                        Throw New IOException()
                    End If
                    If FileName.Length <> 0 Then
                        If Not Directory.Exists(startPath & "\" & FileName) Then
                            di.CreateSubdirectory(FileName)
                        End If
                    End If
                End If

                ' Each pass starts at a record header and skips its 30 fixed bytes plus the name.
                ' For later entries, ExtractEntry then reads the data, which leaves the stream at
                ' the next header.
                iJump = 30 + entry.NameLength
                archiveStream.Seek(iJump, SeekOrigin.Current)
                If i > 0 Then
                    ' Remaining count for the UI; with 5 entries, i = 1 leaves 3 to come.
                    ConfigurationOptions.Options.FilesToCome = zipEntries.Count - 1 - i


                    If Not ExtractEntry(entry, startPath & "\" & FileName & "\", bCancelPressed) Then
                        bContinue = False
                    End If

                    If bCancelPressed Then
                        Exit For
                    End If


                End If
            Next
        Catch theException As IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)

            bContinue = False
        Catch theException As OutOfMemoryException
            ArchiveMessages.ShowError(ArchiveMessages.MemoryErrorText)

            bContinue = False
        End Try

        Return bContinue
    End Function

    ''' <summary>
    ''' Extracts a single entry whose header starts at absolute offset jump, as computed by
    ''' ZipFile.GetEntryOffset. Entry 0 of the list is used only to find the root prefix, and
    ''' directory handling and error results follow ExtractAll.
    ''' </summary>
    Public Function Extract(ByVal zipEntries As List(Of ZipEntry),
                            ByVal entry As ZipEntry,
                            ByVal jump As Long,
                            ByVal startPath As String) As Boolean

        Dim bCancelPressed As Boolean = False
        Dim bContinue As Boolean = True

        Try
            Dim di As DirectoryInfo
            di = New DirectoryInfo(startPath)

            Dim a As Integer = 0
            Dim idx As Integer = zipEntries(0).Name.LastIndexOf("\")
            Dim uni As Integer = Len(zipEntries(0).Name.Substring(a, idx - a))

            Dim FileName As String = ""
            idx = entry.Name.LastIndexOf("\")
            FileName = entry.Name.Substring(uni + 1, idx - uni - 1)
            If Array.IndexOf(FileName.Split("\"c, "/"c), "..") >= 0 Then
                Throw New IOException()
            End If

            If FileName.Length <> 0 Then
                If Not Directory.Exists(startPath & "\" & FileName) Then
                    di.CreateSubdirectory(FileName)
                End If
            End If

            archiveStream.Seek(jump, SeekOrigin.Begin)
            jump = 30 + entry.NameLength
            archiveStream.Seek(jump, SeekOrigin.Current)
            ConfigurationOptions.Options.FilesToCome = 0
            If Not ExtractEntry(entry, startPath & "\" & FileName & "\", bCancelPressed) Then
                bContinue = False
            End If

        Catch theException As IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)

            bContinue = False
        Catch theException As OutOfMemoryException
            ArchiveMessages.ShowError(ArchiveMessages.MemoryErrorText)

            bContinue = False
        End Try

        Return bContinue
    End Function

    ''' <summary>
    ''' Reads the header if it is still unread, then walks every record from offset 3, parsing each
    ''' header and seeking past its data. An IOException shows an error and returns Nothing. A bad
    ''' method or an unreadable entry throws ArgumentOutOfRangeException to the caller.
    ''' </summary>
    Public Function XIP_GetAllEntries() As List(Of ZipEntry)
        XIP_GetAllEntries = Nothing


        Try
            If bMethon = 255 OrElse iNumberOfFiles = -1 Then
                archiveStream.Seek(0, SeekOrigin.Begin)
                ReadUniqueSignature()
            End If


            XIP_GetAllEntries = New List(Of ZipEntry)(iNumberOfFiles)

            archiveStream.Seek(3, SeekOrigin.Begin)
            Dim entry As ZipEntry
            Dim i As Integer = 0
            While i < iNumberOfFiles
                entry = ReadZipEntry()
                ' A malformed entry header (already reported) makes the archive a corrupted one.
                If entry Is Nothing Then Throw New ArgumentOutOfRangeException()
                XIP_GetAllEntries.Add(entry)
                archiveStream.Seek(entry.CompressedSize, SeekOrigin.Current)
                i += 1
            End While
        Catch theException As IOException
            ArchiveMessages.ShowError(ArchiveMessages.IoErrorText)
        End Try
    End Function

    ''' <summary>
    ''' Returns 255 until the header has been read.
    ''' </summary>
    Public ReadOnly Property Method() As Byte
        Get
            Method = bMethon
        End Get
    End Property
    ''' <summary>
    ''' Compares here.Length bytes of the stored hash with the MD5 of test, stopping at the first
    ''' byte that differs.
    ''' </summary>
    Private Function IsHashValid(here() As Byte, ByVal test() As Byte) As Boolean
        IsHashValid = False
        Dim toTest() As Byte
        toTest = md5Provider.ComputeHash(test)
        Dim sc As Integer = 0
        While sc < here.Length
            If here(sc) <> toTest(sc) Then
                Return False
            End If
            sc += 1
        End While

        Return True
    End Function

End Class

End Namespace
