' Builds an MDF 3.30 measurement file from one logger part: an ID block, an HD header, a file
' comment, one data group with one channel group, a time channel plus one CN block per channel
' row, and for each data channel a CC conversion, two TX name blocks and a CE extension, then the
' raw records and an optional trigger block. Every block is first laid out in a byte array by
' helpers that advance the shared counter TotalBytesWritten. That counter is therefore the
' absolute file offset of the next byte, as long as blocks are built in exactly the order they are
' later written. When a pointer field is laid out, its own offset is kept in a *_ptr field and
' zero is written. Once the target's offset is known, the field is patched in the in-memory buffer
' (field offset minus buffer start) or on disk by seeking. Write is the entry point and turns any
' exception into a False result.
Imports LandaVik.StringModule
Imports System.IO
Imports System.Text
Imports System.Math

Namespace MelriZa
''' <summary>
''' All layout state lives in instance fields that Write_ resets or overwrites, so two writes on the
''' same instance must not run at the same time.
''' </summary>
Public Class MDFWriter
    ''' <summary>
    ''' Opened with FileMode.Create in Write_, so an existing file at this path is replaced.
    ''' </summary>
    Dim OutputFileName As String
    ''' <summary>
    ''' Nothing is stored as an empty string, so Buffer_TX can always call Trim on it.
    ''' </summary>
    Dim HeaderNote As String
    ''' <summary>
    ''' Only its sign is used: above zero the time channel's unit is "s", otherwise "index".
    ''' </summary>
    Dim LoggerDuration As Double
    ''' <summary>
    ''' Supplies the channel rows, the time and data streams, the trigger list, the start time and
    ''' the record count.
    ''' </summary>
    Dim logger_part As LoggerPartClass
    ''' <summary>
    ''' Running layout counter, equal to the absolute file offset of the next byte to be laid out;
    ''' reset to 0 at the start of each Write_.
    ''' </summary>
    Dim TotalBytesWritten As UInteger = 0

    'positions of the pointers that are updated later
    Dim HD_FirstDataGroup_ptr As UInteger
    ''' <summary>
    ''' With the 64-byte ID block in front, HDBuffer sets HD_FirstDataGroup_ptr to 68 and this field
    ''' to 72; Write_ seeks to these offsets in the written file to patch them.
    ''' </summary>
    Dim HD_StartOfTextBlock_ptr As UInteger
    ''' <summary>
    ''' DG field offsets, taken as DG start + 8, + 12 and + 16; the channel group pointer is patched
    ''' on disk, the trigger and data pointers in DGB before it is written.
    ''' </summary>
    Dim DG_FirstChannelGroup_ptr As UInteger
    Dim DG_Trigger_ptr As UInteger
    Dim DG_Data_ptr As UInteger
    ''' <summary>
    ''' CG start + 8, patched on disk once the CG block has been written.
    ''' </summary>
    Dim CG_StartOfChannels_ptr As UInteger
    ''' <summary>
    ''' Overwritten by every CN block, so it always names the next-pointer field of the most
    ''' recently built CN block; the channel loop in Write_ relies on patching it before building
    ''' the next block.
    ''' </summary>
    Dim CN_NextChannel_ptr As UInteger
    ''' <summary>
    ''' The time channel has no row index, so its CC pointer field is kept separately from the
    ''' per-channel array.
    ''' </summary>
    Dim CN_TimeConversion_ptr As UInteger
    ''' <summary>
    ''' Per-row arrays resized to the row count at the start of Write_ and filled by
    ''' CreateChannelBlockBuffer; subtracting StartOfChannels_ptr from an entry gives the index into
    ''' Channelsbuffer.
    ''' </summary>
    Dim CN_Conversion_ptr As UInteger()
    ''' <summary>
    ''' The time channel gets no entries here, so its long name, display name and extension pointers
    ''' stay zero.
    ''' </summary>
    Dim CN_LongName_ptr As UInteger()
    Dim CN_DisplayName_ptr As UInteger()
    Dim CN_Extension_ptr As UInteger()
    ''' <summary>
    ''' TR start + 4, so TR_Comment_ptr - TR_DataAddress is always 4.
    ''' </summary>
    Dim TR_Comment_ptr As UInteger

    ''' <summary>
    ''' Only stores the arguments; nothing is read from the logger part until Write runs.
    ''' </summary>
    Friend Sub New(filename As String, Intestazione As String, Durata As Double, Parteo As LoggerPartClass)
        OutputFileName = filename
        If Intestazione IsNot Nothing Then
            HeaderNote = Intestazione
        Else
            HeaderNote = ""
        End If
        LoggerDuration = Durata
        logger_part = Parteo
    End Sub

    ''' <summary>
    ''' Passes its own return variable ByRef to Write_, which sets it to True only after the output
    ''' file has been closed. Any exception, whether from building blocks or from file IO, therefore
    ''' leaves the result False. ReducedNames receives the full text of every factory name that had
    ''' to be cut to 31 characters for a CN block.
    ''' </summary>
    Public Function Write(ByRef ReducedNames As List(Of String)) As Boolean

        Write = False
        Try
            Write_(ReducedNames, Write)
        Catch ex As Exception
            Write = False
        End Try

    End Function

    ''' <summary>
    ''' Work happens in two phases. First, every block is built in file order, so that each recorded
    ''' offset is final. Pointers into blocks that have not been written yet are patched in memory.
    ''' Then the buffers are written in the same order, and pointers in blocks already on disk are
    ''' patched by seeking back.
    ''' </summary>
    Private Sub Write_(ByRef ReducedNames As List(Of String), ByRef Success As Boolean)

        ' Offsets must start from 0 for the ID block on every call, otherwise every recorded
        ' address would be shifted.
        TotalBytesWritten = 0

        'save pointer positions of the channel blocks
        Array.Resize(CN_Conversion_ptr, logger_part.Channels.Rows.Count)
        ' Each entry is assigned by CreateChannelBlockBuffer before Write_ reads it, so values
        ' kept from an earlier call are never used.
        Array.Resize(CN_LongName_ptr, logger_part.Channels.Rows.Count)
        Array.Resize(CN_DisplayName_ptr, logger_part.Channels.Rows.Count)
        Array.Resize(CN_Extension_ptr, logger_part.Channels.Rows.Count)

        Dim i As Integer, Pbuff As Byte()
        ' Both stay Nothing until opened, which is what the Finally block checks.
        Dim FileBin As BinaryReader
        Dim ParteBin As BinaryWriter

        'ID block (64 bytes)
        Dim HDBuff As Byte() = QsHeader_and_ID()

        'header block
        Dim HDBlockBuff As Byte() = HDBuffer()
        ' After the 64-byte ID and the 208-byte HD block the counter is 272, so the file comment
        ' always starts at 272.
        Dim StartOfTextBlock As UInteger = TotalBytesWritten

        'file comment (TX)
        Dim TxBlockBuff As Byte() = Buffer_TX()
        ' Both hold the DG start offset: the first is the base for indexing into DGB, the second
        ' is the value patched into the HD pointer. For example, a note "Test" gives a 9-byte TX
        ' block, so DG starts at 281.
        Dim StartOfDataGroupPosition As UInteger = TotalBytesWritten
        Dim StartOfDataGroup_ptr As UInteger = TotalBytesWritten

        'data group
        Dim DGB As Byte() = Buffer_DG()
        ' DG is 28 bytes, so in that example the channel group starts at 309.
        Dim StartOfChannelGroup_ptr As UInteger = TotalBytesWritten

        'channel group
        Dim CGB As Byte() = Buffer_CG()
        ' CG is 30 bytes (339 in the example); this is also the base for indexing every CN field
        ' inside Channelsbuffer.
        Dim StartOfChannels_ptr As UInteger = TotalBytesWritten

        'channels
        Dim Channelsbuffer As Byte() = New Byte() {}
        ' Next free index in Channelsbuffer; it equals the CN block's offset minus
        ' StartOfChannels_ptr.
        Dim ContatoreOffset As Integer = 0
        Dim StartOfchannel_ptr As UInteger = TotalBytesWritten

        'time channel first
        Dim ChannelBuff As Byte() = CreateChannelBlockBuffer(-1, 1, ReducedNames)
        ' Index -1 with channel type 1 makes the time channel, always the first CN block and the
        ' one the CG pointer names. ReDim Preserve grows the array by exactly the block's 228
        ' bytes.
        ReDim Preserve Channelsbuffer(Channelsbuffer.Length + ChannelBuff.Length - 1)
        ChannelBuff.CopyTo(Channelsbuffer, ContatoreOffset)
        ContatoreOffset += ChannelBuff.Length

        ' Before channel i is built, TotalBytesWritten is where its block will start, and
        ' CN_NextChannel_ptr still names the previous block's next field, so that field is patched
        ' first. With channels at S: index 4 receives S+228, then index 232 receives S+456. The
        ' last block's next pointer stays zero, which ends the chain.
        For i = 0 To logger_part.Channels.Rows.Count - 1
            'update NextChannel pointers
            StartOfchannel_ptr = TotalBytesWritten
            Pbuff = BitConverter.GetBytes(StartOfchannel_ptr)
            'replace Next ptr
            Array.Copy(Pbuff, 0, Channelsbuffer, CN_NextChannel_ptr - StartOfChannels_ptr, Len(StartOfchannel_ptr))

            ' Building the block overwrites CN_NextChannel_ptr, so the patch above must come
            ' first.
            ChannelBuff = CreateChannelBlockBuffer(i, 0, ReducedNames)
            ReDim Preserve Channelsbuffer(Channelsbuffer.Length + ChannelBuff.Length - 1)
            ChannelBuff.CopyTo(Channelsbuffer, ContatoreOffset)
            ContatoreOffset += ChannelBuff.Length
        Next

        'conversion blocks (CC)
        Dim ConversionBuff As Byte() = New Byte() {}
        Dim ConversionContatoreOffset As Integer = 0
        Dim StartOfConversionBlocks_ptr As UInteger

        'write address in CN block of the time channel
        StartOfConversionBlocks_ptr = TotalBytesWritten
        ' The time channel's CC block comes directly after the last CN block.
        Pbuff = BitConverter.GetBytes(StartOfConversionBlocks_ptr)
        ' Index = field offset minus channel start; for the time block that is 8.
        Array.Copy(Pbuff, 0, Channelsbuffer, CN_TimeConversion_ptr - StartOfChannels_ptr, Len(StartOfConversionBlocks_ptr))

        ' Index -1 selects the time channel's limits, unit and identity formula.
        Dim CC_Buffer As Byte() = CreateConversionBuffer(-1)

        ReDim Preserve ConversionBuff(ConversionBuff.Length + CC_Buffer.Length - 1)
        CC_Buffer.CopyTo(ConversionBuff, ConversionContatoreOffset)
        ConversionContatoreOffset += CC_Buffer.Length

        ' Each CC block is 94 bytes, so channel i's block starts at the first CC offset + 94 * (i
        ' + 1).
        For i = 0 To logger_part.Channels.Rows.Count - 1

            'write address in CN block
            StartOfConversionBlocks_ptr = TotalBytesWritten
            Pbuff = BitConverter.GetBytes(StartOfConversionBlocks_ptr)
            'replace CC ptr
            Array.Copy(Pbuff, 0, Channelsbuffer, CN_Conversion_ptr(i) - StartOfChannels_ptr, Len(StartOfConversionBlocks_ptr))

            ' Must follow the patch, because building the block advances TotalBytesWritten.
            CC_Buffer = CreateConversionBuffer(i)

            ReDim Preserve ConversionBuff(ConversionBuff.Length + CC_Buffer.Length - 1)
            CC_Buffer.CopyTo(ConversionBuff, ConversionContatoreOffset)
            ConversionContatoreOffset += CC_Buffer.Length
        Next

        'factory names channels TX
        Dim NamechBlocksBuff As Byte() = New Byte() {}
        Dim NameContatoreOffset As Integer = 0
        Dim StartOfNameBlocks_ptr As UInteger

        'write address in CN block
        StartOfNameBlocks_ptr = TotalBytesWritten
        Pbuff = BitConverter.GetBytes(StartOfNameBlocks_ptr)

        Dim FN_BufferTX As Byte() = New Byte() {}
        ' Long-name TX blocks follow the CC blocks, one per row, each patched into its CN
        ' long-name field. The full name is written here even when the CN block holds only 31
        ' characters.
        For i = 0 To logger_part.Channels.Rows.Count - 1
            'write address in CN block
            StartOfNameBlocks_ptr = TotalBytesWritten
            Pbuff = BitConverter.GetBytes(StartOfNameBlocks_ptr)
            'replace TX ptr
            Array.Copy(Pbuff, 0, Channelsbuffer, CN_LongName_ptr(i) - StartOfChannels_ptr, Len(StartOfNameBlocks_ptr))

            ' Block size is 4 + UTF-8 byte count + 1; for "Speed" that is 10 bytes.
            FN_BufferTX = Buffer_TX_char(GetFactoryName(i))

            Array.Resize(NamechBlocksBuff, NamechBlocksBuff.Length + FN_BufferTX.Length)
            FN_BufferTX.CopyTo(NamechBlocksBuff, NameContatoreOffset)
            NameContatoreOffset += FN_BufferTX.Length
        Next

        'DisplayNames channels TX
        Dim DisplayNameBuff As Byte() = New Byte() {}
        Dim DisplayNameContatoreOffset As Integer = 0
        Dim StartOfDisplayNameBlocks_ptr As UInteger

        'write address in CN block
        StartOfDisplayNameBlocks_ptr = TotalBytesWritten

        Dim DN_BufferTX As Byte() = New Byte() {}
        ' Display-name TX blocks follow the long names in the same way.
        For i = 0 To logger_part.Channels.Rows.Count - 1
            'write address in CN block
            StartOfDisplayNameBlocks_ptr = TotalBytesWritten
            Pbuff = BitConverter.GetBytes(StartOfDisplayNameBlocks_ptr)
            'replace TX ptr
            Array.Copy(Pbuff, 0, Channelsbuffer, CN_DisplayName_ptr(i) - StartOfChannels_ptr, Len(StartOfDisplayNameBlocks_ptr))

            ' Same sizing as the long names.
            DN_BufferTX = Buffer_TX_char(GetDisplayName(i))

            Array.Resize(DisplayNameBuff, DisplayNameBuff.Length + DN_BufferTX.Length)
            DN_BufferTX.CopyTo(DisplayNameBuff, DisplayNameContatoreOffset)
            DisplayNameContatoreOffset += DN_BufferTX.Length
        Next

        'Channels extensions (CE)
        Dim ExplanationBuff As Byte() = New Byte() {}
        Dim ExplanationContatoreOffset As Integer = 0
        Dim StartOfExplanationBlocks_ptr As UInteger

        'write address in CN block
        StartOfExplanationBlocks_ptr = TotalBytesWritten

        Dim EB_Buffer As Byte() = New Byte() {}
        ' One 128-byte CE block per data row follows the display names; the time channel has none.
        For i = 0 To logger_part.Channels.Rows.Count - 1
            'write address in CN block
            StartOfExplanationBlocks_ptr = TotalBytesWritten
            Pbuff = BitConverter.GetBytes(StartOfExplanationBlocks_ptr)
            'replace CH_CE ptr
            Array.Copy(Pbuff, 0, Channelsbuffer, CN_Extension_ptr(i) - StartOfChannels_ptr, Len(StartOfExplanationBlocks_ptr))

            ' Index for the CE block of row i: CN_Extension_ptr(i) - StartOfChannels_ptr, that is
            ' the block's index plus 12.
            EB_Buffer = CreateExtensionBuffer(i)

            Array.Resize(ExplanationBuff, ExplanationBuff.Length + EB_Buffer.Length)
            EB_Buffer.CopyTo(ExplanationBuff, ExplanationContatoreOffset)
            ExplanationContatoreOffset += EB_Buffer.Length
        Next

        'Data pointer (updating DG block before..)
        Dim StartOfDataSection As UInteger = TotalBytesWritten
        ' After the last CE block the counter is the data section's offset. DGB is still only in
        ' memory, so the pointer is patched there.
        Pbuff = BitConverter.GetBytes(StartOfDataSection)
        ' DG_Data_ptr - StartOfDataGroupPosition is always 16.
        Array.Copy(Pbuff, 0, DGB, DG_Data_ptr - StartOfDataGroupPosition, Len(StartOfDataSection))

        'data block in a temporary file
        Dim TempDataBlock As String = TorriRix.FileSystem.GetBRISATIXTempFileName()
        ' The records go to a temporary file while the blocks before them stay in memory.
        ' CreateDataBlock advances the counter by the data length, so the trigger offset computed
        ' next is correct.
        Dim DataBlockBin As New BinaryWriter(New FileStream(TempDataBlock, FileMode.Create, FileAccess.Write), Encoding.GetEncoding(65001))
        CreateDataBlock(DataBlockBin)
        ' Closed here so the file can be reopened for reading when the output is assembled.
        DataBlockBin.Close()

        Dim TriggerBuff As Byte() = New Byte() {}
        Dim TriggerBlockContatoreOffset As Integer = 0

        'create buffer for trigger block if any saved
        Dim TriggerTextBuff As Byte() = New Byte() {}
        Dim TriggerTextContatoreOffset As Integer = 0
        Dim TR_CommentTextAddress As UInteger

        'trigger block
        Dim TR_DataAddress As UInteger = TotalBytesWritten
        ' With no triggers, the DG trigger pointer stays zero and nothing follows the data in the
        ' file.
        If logger_part.LogTriggerTimeTicks.Length > 0 Then

            'write address in DG block
            Pbuff = BitConverter.GetBytes(TR_DataAddress)
            ' Index 12 inside DGB.
            Array.Copy(Pbuff, 0, DGB, DG_Trigger_ptr - StartOfDataGroupPosition, Len(TR_DataAddress))

            ' 10 bytes plus 24 per trigger.
            Dim TR_Buffer As Byte() = CreateTriggerBuffer()
            ReDim Preserve TriggerBuff(TriggerBuff.Length + TR_Buffer.Length - 1)
            TR_Buffer.CopyTo(TriggerBuff, TriggerBlockContatoreOffset)
            TriggerBlockContatoreOffset += TR_Buffer.Length

            'TR text block 
            TR_CommentTextAddress = TotalBytesWritten
            Dim tx_buffer As Byte() = New Byte() {}
            Pbuff = BitConverter.GetBytes(TR_CommentTextAddress)
            ' Index 4 in TriggerBuff; the comment TX block sits directly after the TR block.
            Array.Copy(Pbuff, 0, TriggerBuff, TR_Comment_ptr - TR_DataAddress, Len(TR_CommentTextAddress))

            ' Every file gets the same fixed condition text.
            tx_buffer = Buffer_TX_char("Start/Stop trigger")
            Array.Resize(TriggerTextBuff, TriggerTextBuff.Length + tx_buffer.Length)
            tx_buffer.CopyTo(TriggerTextBuff, TriggerTextContatoreOffset)
            TriggerTextContatoreOffset += tx_buffer.Length

        End If

        'write on the file
        Try
        ' From here the bytes land at the offsets counted from 0 during layout.
        ParteBin = New BinaryWriter(New FileStream(OutputFileName, FileMode.Create, FileAccess.Write), Encoding.GetEncoding(65001))
        ' Append position to return to after each backward seek.
        Dim FilePos As Integer = 0

        'ID block 64 bytes
        ParteBin.Write(HDBuff)
        FilePos += HDBuff.Length
        'HD block
        ParteBin.Write(HDBlockBuff)
        FilePos += HDBlockBuff.Length
        'update HD text block pointer
        Pbuff = BitConverter.GetBytes(StartOfTextBlock)
        ' HD is already on disk, so its pointers are patched by seeking to 72 and then 68.
        ParteBin.Seek(CInt(HD_StartOfTextBlock_ptr), SeekOrigin.Begin)
        ParteBin.Write(Pbuff)

        ' Go back to the end before the next patch or append.
        ParteBin.Seek(FilePos, SeekOrigin.Begin)
        'update HD data group pointer
        Pbuff = BitConverter.GetBytes(StartOfDataGroup_ptr)
        ParteBin.Seek(CInt(HD_FirstDataGroup_ptr), SeekOrigin.Begin)
        ParteBin.Write(Pbuff)

        ParteBin.Seek(FilePos, SeekOrigin.Begin)
        'TX
        ParteBin.Write(TxBlockBuff)
        FilePos += TxBlockBuff.Length
        'DG
        ParteBin.Write(DGB)
        FilePos += DGB.Length
        'update DG channel group pointer
        Pbuff = BitConverter.GetBytes(StartOfChannelGroup_ptr)
        ' The DG block is on disk, so its channel group pointer (DG start + 8) is patched by
        ' seeking.
        ParteBin.Seek(CInt(DG_FirstChannelGroup_ptr), SeekOrigin.Begin)
        ParteBin.Write(Pbuff)
        ParteBin.Seek(FilePos, SeekOrigin.Begin)

        'CG
        ParteBin.Write(CGB)
        FilePos += CGB.Length
        'update start of channels
        Pbuff = BitConverter.GetBytes(StartOfChannels_ptr)
        ' CG start + 8 receives the offset of the time channel's CN block.
        ParteBin.Seek(CInt(CG_StartOfChannels_ptr), SeekOrigin.Begin)
        ParteBin.Write(Pbuff)
        ParteBin.Seek(FilePos, SeekOrigin.Begin)

        'CN
        ParteBin.Write(Channelsbuffer)
        FilePos += Channelsbuffer.Length
        'CC
        ParteBin.Write(ConversionBuff)
        FilePos += ConversionBuff.Length
        'CN FN
        ParteBin.Write(NamechBlocksBuff)
        FilePos += NamechBlocksBuff.Length
        'CN DN
        ParteBin.Write(DisplayNameBuff)
        FilePos += DisplayNameBuff.Length
        'CE
        ParteBin.Write(ExplanationBuff)
        FilePos += ExplanationBuff.Length

        'data
        FileBin = New BinaryReader(New FileStream(TempDataBlock, FileMode.Open, FileAccess.Read))
        ' Copies the whole temporary file, which was just opened at position 0.
        DataBinCopy(FileBin, ParteBin)
        FilePos += CInt(FileBin.BaseStream.Length)
        FileBin.Close()
        Try
            ' Removed as soon as it is copied; Finally tries again, and File.Delete does not throw
            ' for a path that no longer exists.
            File.Delete(TempDataBlock)
        Catch ex As Exception

        End Try

        'trigger block
        If TriggerBuff.Length > 0 Then
            ' TR block, then its comment TX block, in the order their addresses were computed.
            ParteBin.Write(TriggerBuff)
            FilePos += TriggerBuff.Length
            ParteBin.Write(TriggerTextBuff)
            FilePos += TriggerTextBuff.Length
        End If

        ' Closed before Success is set, so a failure while flushing on close still leaves the
        ' result False.
        ParteBin.Close()
        Success = True
        Finally
            ' Runs on success and on failure; calling Close again on an already closed reader or
            ' writer has no effect.
            If FileBin IsNot Nothing Then FileBin.Close()
            If ParteBin IsNot Nothing Then ParteBin.Close()
            Try
                File.Delete(TempDataBlock)
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Copies in 4 MiB chunks (4194304 bytes) from the source's current position to its end,
    ''' writing only the bytes each Read actually returned.
    ''' </summary>
    Private Sub DataBinCopy(ByVal source As BinaryReader, ByVal destination As BinaryWriter)

        Dim BytesRead As Integer
        Dim Pbuff(-1) As Byte
        Dim Readuc As Integer = 4194304

        Array.Resize(Pbuff, Readuc)
        Do While source.BaseStream.Position < source.BaseStream.Length
            BytesRead = source.Read(Pbuff, 0, Readuc)
            destination.Write(Pbuff, 0, BytesRead)
        Loop

    End Sub

    ''' <summary>
    ''' Fills the 64-byte ID block. The helpers write 32 bytes; the last 32 stay zero from
    ''' allocation and are only added to the counter, so the HD block starts at offset 64.
    ''' </summary>
    Private Function QsHeader_and_ID() As Byte()

        Dim bytesLength As Integer = 64
        QsHeader_and_ID = New Byte(bytesLength - 1) {}
        Dim byteIndex As Integer = 0

        ' 8 byte to write
        ' file identifier: MDF
        Dim fileIdentifier As String = "MDF".PadRight(8, ChrUNICODE(32))
        ' Each identifier is padded to 8 characters, so each takes 8 bytes in ASCII.
        StringInBuffer(fileIdentifier, QsHeader_and_ID, byteIndex, Encoding.ASCII.CodePage)

        'format identifier: version string 3.30
        Dim formatIdentifier As String = "3.30".PadRight(8, ChrUNICODE(32))
        StringInBuffer(formatIdentifier, QsHeader_and_ID, byteIndex, Encoding.ASCII.CodePage)

        'program identifier
        Dim programIdentifier As String = "BRISATIX".PadRight(8, ChrUNICODE(32))
        StringInBuffer(programIdentifier, QsHeader_and_ID, byteIndex, Encoding.ASCII.CodePage)

        'byte order: 0 = little endian
        Dim reserved As UShort = 0 ' Default value
        NumberInBuffer(reserved, QsHeader_and_ID, byteIndex)

        'floating point format: 0 = IEEE 754
        Dim reserved2 As UShort = 0 ' Default value
        NumberInBuffer(reserved2, QsHeader_and_ID, byteIndex)

        ' version number
        Dim versionNumber As UShort = 330
        NumberInBuffer(versionNumber, QsHeader_and_ID, byteIndex)

        ' code page number (used to encode "string" in TEXT)
        ' see code page number: System.Text.Encoding.GetEncoding(nn).EncodingName 
        Dim codepage As UShort = 65001
        ' 65001 is the UTF-8 code page, the encoding used for the TX text blocks.
        NumberInBuffer(codepage, QsHeader_and_ID, byteIndex)

        ' reserved
        TotalBytesWritten += 2
        ' reserved and unfinalized flags (left at 0)
        TotalBytesWritten += 30

        ' The counter is now 64.
        Return QsHeader_and_ID
    End Function

    'This block is described in "little endian format"
    Private Function HDBuffer() As Byte()

        ' The fields add up to 208: 2+2+4+4+4+2, 10 and 8 for date and time, four 32-byte texts,
        ' then 8+2+2+32.
        Dim HDBuffer_Length As Integer = 208
        ' There is no Return statement; the array held in the function-name variable is returned.
        HDBuffer = New Byte(HDBuffer_Length - 1) {}
        Dim byteIndex As Integer = 0

        'datail:
        '2 Byte ("HD")
        Dim IDblock As String = "HD"
        StringInBuffer(IDblock, HDBuffer, byteIndex, 65001)
        '2 Byte (length of block ->208)
        Dim LID As UShort = HDBuffer_Length
        NumberInBuffer(LID, HDBuffer, byteIndex)
        ' 4 byte pointer to 1st block DG
        Dim ID_pointer As UInteger = 0
        ' Captured before the placeholder is written, so it names the field itself: 68.
        HD_FirstDataGroup_ptr = TotalBytesWritten
        NumberInBuffer(ID_pointer, HDBuffer, byteIndex)

        'pointer of TX block
        Dim TX_pointer As UInteger = 0
        ' 72, the field patched with the file comment's offset.
        HD_StartOfTextBlock_ptr = TotalBytesWritten
        NumberInBuffer(TX_pointer, HDBuffer, byteIndex)

        'pointer to program block (not used)
        Dim PRp As UInteger = 0
        NumberInBuffer(PRp, HDBuffer, byteIndex)

        'number of data group blocks: use only one block
        Dim NDG As UShort = 1
        NumberInBuffer(NDG, HDBuffer, byteIndex)

        '10 Byte dd:mm:yyyy
        Dim logstCreationDate As String = logger_part.Parte_DataInizio.ToString("dd:MM:yyyy")
        ' The date and time texts fill exactly 10 and 8 bytes when every character encodes to one
        ' UTF-8 byte.
        StringInBuffer(logstCreationDate, HDBuffer, byteIndex)

        '8 Byte HH:MM:SS
        Dim logstCreationTime As String = logger_part.Parte_DataInizio.ToString("HH:mm:ss")
        StringInBuffer(logstCreationTime, HDBuffer, byteIndex)

        'author name
        Dim authorName As String = "".PadRight(32, ChrUNICODE(0))
        ' The four empty texts take 32 bytes each, 128 in total.
        StringInBuffer(authorName, HDBuffer, byteIndex)
        'department
        Dim organisationName As String = "".PadRight(32, ChrUNICODE(0))
        StringInBuffer(organisationName, HDBuffer, byteIndex)
        'project
        Dim projectName As String = "".PadRight(32, ChrUNICODE(0))
        StringInBuffer(projectName, HDBuffer, byteIndex)
        'objectname
        Dim measureDescription As String = "".PadRight(32, ChrUNICODE(0))
        StringInBuffer(measureDescription, HDBuffer, byteIndex)

        ' time of measure since 01/01/1970 nanoseconds 
        ' The stored time counts local time (UTC plus the offset written below), as the date and
        ' time text of this block, so the epoch is taken as local time and shifted to UTC.
        Dim refDate As New DateTime(621355968000000000) ' 01/01/1970
        refDate = refDate.ToUniversalTime
        Dim fileStartTime As DateTime = logger_part.Parte_DataInizio.ToUniversalTime
        ' A tick is 100 ns, so multiplying by 100 gives nanoseconds: one second after the epoch is
        ' 10,000,000 ticks, or 1,000,000,000 ns.
        Dim startTimeNanoseconds As ULong = (fileStartTime.Ticks - refDate.Ticks) * 100
        NumberInBuffer(startTimeNanoseconds, HDBuffer, byteIndex)

        'hours offset from UTC
        Dim UTCoffsetHours As Int16 = logger_part.Parte_UTCOffsetInMinutes / 60
        ' The / operator divides as floating point, and conversion to Int16 rounds half to even:
        ' 60 minutes gives 1, 90 gives 2, 330 gives 6.
        NumberInBuffer(UTCoffsetHours, HDBuffer, byteIndex)

        'time quality class (not defined)
        Dim notdef As UInt16 = 0 ' not defined
        NumberInBuffer(notdef, HDBuffer, byteIndex)

        'time source
        Dim timesource As String = "Local PC Reference Time".PadRight(32, ChrUNICODE(0))
        ' 23 characters padded to 32 completes the 208 bytes.
        StringInBuffer(timesource, HDBuffer, byteIndex, 65001)

    End Function

    ''' <summary>
    ''' Size is 4 + UTF-8 byte count + 1: a note "Test" gives 9 bytes, an empty note gives 5.
    ''' </summary>
    Private Function Buffer_TX() As Byte()

        'Insert the file comment as a text block
        Dim Text As String = HeaderNote.Trim
        Dim BufferLength As UShort

        ' Assigned to UShort, so a text over 65530 bytes overflows; the exception reaches Write,
        ' which returns False.
        BufferLength = 4 + Encoding.GetEncoding(65001).GetBytes(Text).Length + 1

        Buffer_TX = New Byte(BufferLength - 1) {}
        Dim byteIndex As Integer = 0

        '2 Byte ID "TX"
        Dim IDblock As String = "TX"
        StringInBuffer(IDblock, Buffer_TX, byteIndex, 65001)
        '2 Byte (length of block)
        Dim LID As UShort = BufferLength
        NumberInBuffer(LID, Buffer_TX, byteIndex)

        StringInBuffer(Text, Buffer_TX, byteIndex, 65001)

        'zero terminated - null terminated string
        byteIndex += 1

        ' The terminator is the last byte, left zero from allocation; the counter is advanced by
        ' hand so it still matches the block length.
        TotalBytesWritten += 1

    End Function

    Private Function Buffer_DG() As Byte()

        ' 2+2+4+4+4+4+2+2+4 = 28 bytes.
        Dim BufferLen As UShort = 28
        Buffer_DG = New Byte(BufferLen - 1) {}
        Dim byteIndex As Integer = 0

        '2 Byte ID DG
        Dim IDblock As String = "DG"
        StringInBuffer(IDblock, Buffer_DG, byteIndex, 65001)
        '2 Byte (length of block) BufferLen
        Dim LID As UShort = BufferLen
        NumberInBuffer(LID, Buffer_DG, byteIndex)

        'Pointer to next Datagroup block
        Dim Datap As UInteger = 0
        NumberInBuffer(Datap, Buffer_DG, byteIndex)

        '4 byte pointer first channel group block
        Dim CGp As UInteger
        CGp = 0
        ' DG start + 8, then + 12 and + 16 for the trigger and data pointers below.
        DG_FirstChannelGroup_ptr = TotalBytesWritten
        NumberInBuffer(CGp, Buffer_DG, byteIndex)

        '4 byte pointer to trigger block
        Dim TRp As UInteger = 0
        DG_Trigger_ptr = TotalBytesWritten
        NumberInBuffer(TRp, Buffer_DG, byteIndex)

        '4 byte pointer to data block
        Dim BAP As UInteger = 0
        DG_Data_ptr = TotalBytesWritten
        NumberInBuffer(BAP, Buffer_DG, byteIndex)

        '2 byte number of channel groups
        Dim CGCount As UShort = 1
        ' The file always has exactly one channel group.
        NumberInBuffer(CGCount, Buffer_DG, byteIndex)

        'number of record IDs
        Dim ResByte As UShort = 0
        NumberInBuffer(ResByte, Buffer_DG, byteIndex)

        'reserved
        Dim trigApplied As UInteger = 0
        NumberInBuffer(trigApplied, Buffer_DG, byteIndex)

    End Function

    Private Function Buffer_CG() As Byte()

        ' 2+2+4+4+4+2+2+2+4+4 = 30 bytes.
        Dim BufferLen As UShort = 30
        Buffer_CG = New Byte(BufferLen - 1) {}
        Dim byteIndex As Integer = 0

        '2 Byte ID CG
        Dim IDblock As String = "CG"

        StringInBuffer(IDblock, Buffer_CG, byteIndex, 65001)
        '2 Byte (length of block) BufferLen
        Dim LID As UShort = BufferLen
        NumberInBuffer(LID, Buffer_CG, byteIndex)

        'Pointer to next Channel group block
        Dim Datap As UInteger = 0
        NumberInBuffer(Datap, Buffer_CG, byteIndex)

        '4 byte pointer first channel block
        Dim CNp As UInteger
        CNp = 0
        ' CG start + 8.
        CG_StartOfChannels_ptr = TotalBytesWritten
        NumberInBuffer(CNp, Buffer_CG, byteIndex)

        '4 byte pointer to channel group comment (TX block)
        Dim TXp As UInteger = 0
        NumberInBuffer(TXp, Buffer_CG, byteIndex)

        'record ID
        Dim Acqp As UShort = 0
        NumberInBuffer(Acqp, Buffer_CG, byteIndex)

        'Number of channels for this channel group (time channel included)
        Dim NCh As UShort = logger_part.Channels.Rows.Count + 1
        ' Data rows plus one for the time channel.
        NumberInBuffer(NCh, Buffer_CG, byteIndex)

        'record size in bytes
        Dim RecordLen As UShort = GetSizeOfDataRecord()
        RecordLen += 8 '+8 for time channel not added to GetSizeOfDataRecord
        ' The time value takes the first 8 bytes of each record. For channel sizes 2, 4 and 8 the
        ' record is 14 + 8 = 22 bytes.
        NumberInBuffer(RecordLen, Buffer_CG, byteIndex)

        'Number of records
        Dim Records As UInteger = logger_part.Parte_Records
        NumberInBuffer(Records, Buffer_CG, byteIndex)

        '4 byte pointer to sample reduction block
        Dim REDp As UInteger = 0
        NumberInBuffer(REDp, Buffer_CG, byteIndex)

    End Function

    ''' <summary>
    ''' Lays out a 228-byte CN block; indicec -1 means the time channel. It records its
    ''' pointer-field offsets (next +4, conversion +8, extension +12, long name +218, display name
    ''' +222) in the shared fields. It must therefore be called in file order and patched before the
    ''' next call.
    ''' </summary>
    Public Function CreateChannelBlockBuffer(indicec As Integer, ChannelType As UShort, ByRef ReducedNames As List(Of String)) As Byte()

        Dim bufferLen As UShort = 228
        CreateChannelBlockBuffer = New Byte(bufferLen - 1) {}
        Dim byteIndex As Integer = 0

        ' 2 byte ID (block CN)
        Dim IDblock As String = "CN" 'Channel
        StringInBuffer(IDblock, CreateChannelBlockBuffer, byteIndex, 65001)

        ' 2 Byte block length
        Dim LID As UShort = bufferLen
        NumberInBuffer(LID, CreateChannelBlockBuffer, byteIndex)

        ' 4 byte pointer to next channel block
        Dim NCp As UInteger
        NCp = 0
        ' Block start + 4, used by the Write_ loop to chain the next block.
        CN_NextChannel_ptr = TotalBytesWritten
        NumberInBuffer(NCp, CreateChannelBlockBuffer, byteIndex)

        '4 byte pointer to conversion block (CC)
        Dim CCp As UInteger
        CCp = 0
        If indicec >= 0 Then
            CN_Conversion_ptr(indicec) = TotalBytesWritten
        Else
            CN_TimeConversion_ptr = TotalBytesWritten
        End If
        NumberInBuffer(CCp, CreateChannelBlockBuffer, byteIndex)

        '4 byte pointer to channel extension (CE)
        If indicec >= 0 Then
            ' Only data channels record this, so the time channel's extension pointer stays zero.
            CN_Extension_ptr(indicec) = TotalBytesWritten
        End If
        Dim CEp As UInteger
        CEp = 0
        NumberInBuffer(CEp, CreateChannelBlockBuffer, byteIndex)

        '4 byte pointer to dependency block (not used)
        Dim CQp As UInteger
        CQp = 0
        NumberInBuffer(CQp, CreateChannelBlockBuffer, byteIndex)

        '4 byte pointer to channel comment (not used)
        Dim SINp As UInteger = 0
        NumberInBuffer(SINp, CreateChannelBlockBuffer, byteIndex)

        'channel type
        NumberInBuffer(ChannelType, CreateChannelBlockBuffer, byteIndex)
        'factory name
        Dim FactoryName As String
        If indicec >= 0 Then
            FactoryName = GetFactoryName(indicec)

            ' Over 31 characters, the full name goes to ReducedNames and only the first 31 are
            ' kept. After trimming, the name is padded to 32 characters.
            If FactoryName.Length > 31 Then
                ReducedNames.Add(FactoryName)
                FactoryName = FactoryName.Substring(0, 31)
            End If

            FactoryName = FactoryName.Trim.PadRight(32, ChrUNICODE(0))
        Else
            FactoryName = "t".PadRight(32, ChrUNICODE(0))
        End If
        StringInBuffer(FactoryName, CreateChannelBlockBuffer, byteIndex, 65001)

        'signal description (empty)
        byteIndex += 128
        ' The 128 description bytes are left zero and skipped; the counter is advanced so later
        ' offsets stay correct.
        TotalBytesWritten += 128

        'bit position
        Dim StartBitPosition As UShort
        If indicec >= 0 Then
            ' Data starts after the 8-byte time value. With sizes 2, 4 and 8, channel 2 starts at
            ' byte 6, so at bit 6*8 + 64 = 112.
            StartBitPosition = GetStartOffset(indicec) * 8 + 64
        Else 'time channel
            StartBitPosition = 0
        End If
        NumberInBuffer(StartBitPosition, CreateChannelBlockBuffer, byteIndex)

        'channel bit length
        Dim BitLen As UShort
        If indicec >= 0 Then
            ' A 4-byte channel gives 32 bits.
            BitLen = GetChannelSize(indicec) * 8
        Else 'time channel: 64 bit double
            BitLen = 64
        End If
        NumberInBuffer(BitLen, CreateChannelBlockBuffer, byteIndex)

        'channel data type
        Dim DType As UShort = 0
        If indicec >= 0 Then
            ' Float of size 4 gives 2, size 8 gives 3, and any other float size stays 0; non-float
            ' channels give 1 when signed and 0 when unsigned.
            If GetChannelFloat(indicec) Then
                Select Case GetChannelSize(indicec)
                    Case 4
                        DType = 2 ' single
                    Case 8
                        DType = 3 ' double
                End Select
            Else
                If GetChannelSigned(indicec) Then
                    DType = 1 ' SINT
                End If
            End If
        Else 'time channel
            DType = 3 'double
        End If
        NumberInBuffer(DType, CreateChannelBlockBuffer, byteIndex)

        'value range valid
        Dim CBt As UShort = 1
        NumberInBuffer(CBt, CreateChannelBlockBuffer, byteIndex)

        ' Physical min
        Dim Phymin As Double = 0
        If indicec >= 0 Then
            ' The same limits are repeated in the channel's CC block.
            Phymin = GetMinimum(indicec)
        Else ' time channel
            Phymin = GetFirstTime()
        End If
        NumberInBuffer(Phymin, CreateChannelBlockBuffer, byteIndex)

        ' Physical max
        Dim Phymax As Double = 0
        If indicec >= 0 Then
            Phymax = GetMaximum(indicec)
        Else
            Phymax = GetLastTime()
        End If
        NumberInBuffer(Phymax, CreateChannelBlockBuffer, byteIndex)

        ' Sampling rate (not used)
        Dim Samplingtime As Double = 0
        NumberInBuffer(Samplingtime, CreateChannelBlockBuffer, byteIndex)

        '4 byte pointer to long name (TX)
        If indicec >= 0 Then
            ' Block start + 218; Write_ patches it with the channel's long-name TX block.
            CN_LongName_ptr(indicec) = TotalBytesWritten
        End If
        Dim EUp As UInteger = 0
        NumberInBuffer(EUp, CreateChannelBlockBuffer, byteIndex)

        '4 byte pointer to display name (TX)
        If indicec >= 0 Then
            ' Block start + 222.
            CN_DisplayName_ptr(indicec) = TotalBytesWritten
        End If
        Dim EUD As UInteger = 0
        NumberInBuffer(EUD, CreateChannelBlockBuffer, byteIndex)

        '2 byte additional byte offset
        Dim NuOF As UShort = 0
        NumberInBuffer(NuOF, CreateChannelBlockBuffer, byteIndex)

    End Function

    ''' <summary>
    ''' Lays out a 94-byte CC block with a rational formula; chIndex -1 selects the time channel.
    ''' </summary>
    Private Function CreateConversionBuffer(ByVal chIndex As Integer) As Byte()

        Dim length As UShort = 94
        CreateConversionBuffer = New Byte(length - 1) {}
        Dim byteIndex As Integer = 0

        ' 2 byte ID of the block (CC)
        Dim IDblock As String = "CC" ' conversion
        StringInBuffer(IDblock, CreateConversionBuffer, byteIndex, 65001)

        '2 Byte block length
        Dim LID As UShort = length
        NumberInBuffer(LID, CreateConversionBuffer, byteIndex)

        'value range valid
        Dim Cn As UShort = 1
        NumberInBuffer(Cn, CreateConversionBuffer, byteIndex)
        'physical min
        Dim pmin As Double = 0
        If chIndex >= 0 Then
            pmin = GetMinimum(chIndex)
        Else
            pmin = GetFirstTime()
        End If
        NumberInBuffer(pmin, CreateConversionBuffer, byteIndex)
        'physical max
        Dim pmax As Double = 0
        If chIndex >= 0 Then
            pmax = GetMaximum(chIndex)
        Else
            pmax = GetLastTime()
        End If
        NumberInBuffer(pmax, CreateConversionBuffer, byteIndex)
        'unit
        Dim Unit As String = ""
        Dim PBUnit() As Byte = New Byte() {}
        If chIndex >= 0 Then
            Unit = GetUnit(chIndex)
        Else
            If LoggerDuration > 0 Then
                Unit = "s".PadRight(20, ChrUNICODE(0)) 'time channel
            Else
                Unit = "index".PadRight(20, ChrUNICODE(0))
            End If
        End If
        ' The unit always takes exactly 20 bytes: "V" gives 1 byte plus 19 zeros, and a 25-byte
        ' unit keeps its first 20 bytes.
        PBUnit = Encoding.GetEncoding(65001).GetBytes(Unit)
        Dim LUnit As Integer = PBUnit.Length
        Dim ULength As Integer = Min(LUnit, 20)
        Array.Resize(PBUnit, 20)
        ' Only does work when the encoded unit was shorter than 20 bytes; after truncation ULength
        ' is 20 and the loop does not run.
        For i As Integer = ULength To 19
            PBUnit(i) = 0
        Next
        BufferInBuffer(PBUnit, CreateConversionBuffer, byteIndex)

        '2 byte conversion type: rational formula
        Dim ConversionType As UShort = 9
        NumberInBuffer(ConversionType, CreateConversionBuffer, byteIndex)
        'number of parameters
        Dim ParameterCount As UShort = 6
        NumberInBuffer(ParameterCount, CreateConversionBuffer, byteIndex)
        '6 doubles: (0*x^2 + P1*x + Q1) / (0*x^2 + P2*x + Q2)
        Dim Eng_Val, Eng_Tval As Double
        Dim P1, Q1, P2, Q2 As Double
        If chIndex >= 0 Then
            ' Example: G1=2, O1=1, G2=0, O2=1 turns a raw 10 into (2*10+1)/(0*10+1) = 21.
            P1 = GetG1(chIndex)
            Q1 = GetO1(chIndex)
            P2 = GetG2(chIndex)
            Q2 = GetO2(chIndex)
            'third gain/offset present: identity conversion
            If GetG3(chIndex) <> 1 Or GetO3(chIndex) <> 0 Then
                P1 = 1
                Q1 = 0
                P2 = 0
                Q2 = 1
            End If
        Else
            ' The time channel gets the identity formula in both branches; only its unit depends
            ' on LoggerDuration.
            If LoggerDuration > 0 Then
                P1 = 1
                Q1 = 0
                P2 = 0
                Q2 = 1
            Else
                P1 = 1
                Q1 = 0
                P2 = 0
                Q2 = 1
            End If
        End If
        ' Eng_Val and Eng_Tval are never assigned, so the x² coefficients are 0; the six values
        ' are written in the formula's order.
        NumberInBuffer(Eng_Val, CreateConversionBuffer, byteIndex)
        NumberInBuffer(P1, CreateConversionBuffer, byteIndex)
        NumberInBuffer(Q1, CreateConversionBuffer, byteIndex)
        NumberInBuffer(Eng_Tval, CreateConversionBuffer, byteIndex)
        NumberInBuffer(P2, CreateConversionBuffer, byteIndex)
        NumberInBuffer(Q2, CreateConversionBuffer, byteIndex)

    End Function

    Public Sub CreateDataBlock(ByVal MyDataBinaryWriter As BinaryWriter)
        'copy the logged data
        StreamCopy.AppUtilities.CopyStreamToWriter(logger_part.DataBlockBinaryWriter, MyDataBinaryWriter)

        ' Advanced by the source stream's full length, which becomes the size of the data section
        ' that TR_DataAddress is placed after.
        TotalBytesWritten += CUInt(logger_part.DataBlockBinaryWriter.BaseStream.Length)
    End Sub

    Public Function CreateTriggerBuffer() As Byte()

        ' 10 + 24 per trigger; up to 2730 triggers fit the UShort (65530 bytes).
        Dim length As UShort = 10 + 24 * logger_part.LogTriggerTimeTicks.Length

        CreateTriggerBuffer = New Byte(length - 1) {}
        Dim byteIndex As Integer = 0

        ' 2 byte ID (block TR)
        Dim IDblock As String = "TR" 'Trigger
        StringInBuffer(IDblock, CreateTriggerBuffer, byteIndex, 65001)

        ' 2 Byte block length
        Dim LID As UShort = length
        NumberInBuffer(LID, CreateTriggerBuffer, byteIndex)

        '4 byte pointer to condition text
        TR_Comment_ptr = TotalBytesWritten
        Dim TxP As UInteger = 0
        NumberInBuffer(TxP, CreateTriggerBuffer, byteIndex)

        '2 byte trigger count
        Dim trgCount As UShort
        trgCount = logger_part.LogTriggerTimeTicks.Length

        NumberInBuffer(trgCount, CreateTriggerBuffer, byteIndex)
        Dim sec As Double
        For i As Integer = 0 To logger_part.LogTriggerTimeTicks.Length - 1

            'trigger time [s]
            sec = (logger_part.LogTriggerTimeTicks(i) - DisplayLogging.LogManager.TicksToMilliseconds(logger_part.Parte_DataInizio.Ticks)) / 1000 + GetFirstTime()
            ' Trigger values are compared with the start time converted by TicksToMilliseconds. A
            ' value 2500 above it, with a first time stamp of 0.0, gives 2.5 s.
            NumberInBuffer(sec, CreateTriggerBuffer, byteIndex)

            'pre-trigger time [s]
            Dim PreTriggerTime As Double = 0
            NumberInBuffer(PreTriggerTime, CreateTriggerBuffer, byteIndex)

            'post trigger time [s]
            Dim PostTriggerTime As Double = 0
            NumberInBuffer(PostTriggerTime, CreateTriggerBuffer, byteIndex)

        Next

    End Function

    ''' <summary>
    ''' Trims, then sizes the block as 4 + UTF-8 byte count + 1. The zero terminator is written
    ''' through the Byte overload, so offset and counter advance together.
    ''' </summary>
    Private Function Buffer_TX_char(ByVal Text As String) As Byte()

        'Insert a text block into the file
        Text = Text.Trim
        Dim StringLength As Integer = Encoding.GetEncoding(65001).GetBytes(Text).Length
        Dim BufferLength As UShort

        BufferLength = 4 + StringLength + 1

        Buffer_TX_char = New Byte(BufferLength - 1) {}
        Dim byteIndex As Integer = 0

        '2 Byte ID "TX"
        Dim IDblock As String = "TX"
        StringInBuffer(IDblock, Buffer_TX_char, byteIndex, 65001)
        '2 Byte (length of block)
        Dim LID As UShort = BufferLength
        NumberInBuffer(LID, Buffer_TX_char, byteIndex)

        StringInBuffer(Text, Buffer_TX_char, byteIndex, 65001)

        'zero terminated
        Dim ZT As Byte = 0
        NumberInBuffer(ZT, Buffer_TX_char, byteIndex)

    End Function

    ''' <summary>
    ''' 2+2+2+2+4+80+32+4 = 128 bytes, one per data row.
    ''' </summary>
    Private Function CreateExtensionBuffer(ByVal chIndex As Integer) As Byte() ' CE

        Dim bufferLen As UShort = 128
        CreateExtensionBuffer = New Byte(bufferLen - 1) {}
        Dim byteIndex As Integer = 0

        '2 byte ID block (CE)
        Dim IDblock As String = "CE" 'channel extension
        StringInBuffer(IDblock, CreateExtensionBuffer, byteIndex, 65001)

        '2 Byte block length (128 bytes including the header)
        NumberInBuffer(bufferLen, CreateExtensionBuffer, byteIndex)

        'extension type
        Dim Extv As UShort = 2
        ' Type 2, module number 1 and address 0 are the same for every channel.
        NumberInBuffer(Extv, CreateExtensionBuffer, byteIndex)

        'module number
        Dim DomApp As UShort = 1
        NumberInBuffer(DomApp, CreateExtensionBuffer, byteIndex)

        'address
        Dim Res1 As UInteger
        Res1 = 0
        NumberInBuffer(Res1, CreateExtensionBuffer, byteIndex)

        ' Text ID symbol
        StringInBuffer(GetIDSymbol(chIndex).PadRight(80, ChrUNICODE(0)), CreateExtensionBuffer, byteIndex, 65001)

        'device name
        StringInBuffer(GetDevice(chIndex).PadRight(32, ChrUNICODE(0)), CreateExtensionBuffer, byteIndex, 65001)

        '4 byte reserved
        Dim Val As UInteger
        Val = 0
        ' Completes the 128 bytes.
        NumberInBuffer(Val, CreateExtensionBuffer, byteIndex)

    End Function

    'Utilities
    Public Function GetNumberOfRecords() As UInteger
        Return logger_part.Parte_Records
    End Function

    Public Function GetFactoryName(indicec As Integer) As String
        Dim NomeDevice As String
        ' The name columns are read with CStr, and the long-name TX block uses this value
        ' untruncated.
        NomeDevice = CStr(logger_part.Channels.Rows(indicec)("Name")) 'factory name
        Return NomeDevice
    End Function

    Public Function GetDisplayName(indicec As Integer) As String
        Dim NomeDevice As String
        NomeDevice = CStr(logger_part.Channels.Rows(indicec)("DisplayName")) 'display name
        Return NomeDevice
    End Function

    Public Function GetDevice(indicec As Integer) As String
        Dim NomeDevice As String
        NomeDevice = CStr(logger_part.Channels.Rows(indicec)("DeviceName")) 'device name
        Return NomeDevice
    End Function

    Public Function GetIDSymbol(indicec As Integer) As String
        Dim NomeDevice As String
        NomeDevice = FromBase64(CStr(logger_part.Channels.Rows(indicec)("IDSymbolBase64"))) 'IDSymbol
        Return NomeDevice
    End Function

    Public Function GetG1(chindice As Integer) As Double
        ' The gain and offset columns feed the CC formula and decide whether a channel is treated
        ' as an 8-byte double.
        Return CDbl(logger_part.Channels.Rows(chindice)("G1"))
    End Function

    Public Function GetO1(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("O1"))
    End Function

    Public Function GetG2(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("G2"))
    End Function

    Public Function GetO2(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("O2"))
    End Function

    Public Function GetG3(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("G3"))
    End Function

    Public Function GetO3(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("O3"))
    End Function

    Public Function GetUnit(Indicec As Integer) As String
        Return CStr(logger_part.Channels.Rows(Indicec)("Unit")).Trim
    End Function

    ''' <summary>
    ''' Reads the first 8 bytes of the time stream as a Double. The stream must be readable and
    ''' seekable, and its position is left at 8.
    ''' </summary>
    Public Function GetFirstTime() As Double
        Dim inbuffer(7) As Byte
        logger_part.TimeBinaryWriter.BaseStream.Seek(0, SeekOrigin.Begin)
        logger_part.TimeBinaryWriter.BaseStream.Read(inbuffer, 0, 8)
        Return BitConverter.ToDouble(inbuffer, 0)
    End Function

    Public Function GetLastTime() As Double
        Dim inbuffer(7) As Byte
        ' Reads the last 8 bytes and leaves the position at the end; a stream shorter than 8 bytes
        ' makes the Seek fail.
        logger_part.TimeBinaryWriter.BaseStream.Seek(-8, SeekOrigin.End)
        logger_part.TimeBinaryWriter.BaseStream.Read(inbuffer, 0, 8)
        Return BitConverter.ToDouble(inbuffer, 0)
    End Function

    Public Function GetMinimum(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("Minimum"))
    End Function

    Public Function GetMaximum(chindice As Integer) As Double
        Return CDbl(logger_part.Channels.Rows(chindice)("Maximum"))
    End Function

    Public Function GetChannelSigned(chindice As Integer) As Boolean
        Return CBool(logger_part.Channels.Rows(chindice)("Signed"))
    End Function

    Public Function GetChannelFloat(chindice As Integer) As Boolean
        ' Or and And do not short-circuit, so G3 and O3 are read for every row. A row counts as
        ' float if IsFloat is set, or if it is below conteggioCanaliLoggati - 1 with G3 not 1 or
        ' O3 not 0.
        Return CBool(logger_part.Channels.Rows(chindice)("IsFloat")) Or (chindice < logger_part.conteggioCanaliLoggati - 1 And (GetG3(chindice) <> 1 Or GetO3(chindice) <> 0))
    End Function

    Public Function GetChannelSize(chindice As Integer) As UShort
        ' Same condition as in GetChannelFloat, so those rows take 8 bytes whatever their Size
        ' column says.
        If (chindice < logger_part.conteggioCanaliLoggati - 1 And (GetG3(chindice) <> 1 Or GetO3(chindice) <> 0)) Then
            Return 8 'stored as an 8 byte double
        Else
            Return CUShort(logger_part.Channels.Rows(chindice)("Size"))
        End If
    End Function

    ''' <summary>
    ''' Sums the sizes of the rows before chIndice: sizes 2, 4 and 8 give offsets 0, 2 and 6. An
    ''' index that is never reached returns 0.
    ''' </summary>
    Public Function GetStartOffset(chIndice As Integer) As UShort
        'data channels only
        Dim startoffsetvalue As UShort
        Dim offsetvalue As UShort = 0
        For ci As Integer = 0 To logger_part.Channels.Rows.Count - 1
            If ci = chIndice Then
                startoffsetvalue = offsetvalue
                Exit For
            End If
            'nextoffset
            Dim channellen As UShort = GetChannelSize(ci)
            offsetvalue += channellen
        Next
        Return startoffsetvalue
    End Function

    Public Function GetSizeOfDataRecord() As UShort
        'data channels only
        Dim offsetvalue As UShort = 0
        ' Sizes 2, 4 and 8 sum to 14; Buffer_CG adds 8 for the time value.
        For ci As Integer = 0 To logger_part.Channels.Rows.Count - 1
            'nextoffset
            Dim channellen As UShort = GetChannelSize(ci)
            offsetvalue += channellen
        Next
        Return offsetvalue

    End Function

    ''' <summary>
    ''' Every helper below advances offset and TotalBytesWritten by the same amount, which keeps the
    ''' counter equal to the absolute file offset.
    ''' </summary>
    Public Sub BufferInBuffer(ByVal buffer As Byte(), ByRef containerBuffer As Byte(), ByRef offset As Integer)

        Array.Copy(buffer, 0, containerBuffer, offset, buffer.Length)
        offset += buffer.Length
        TotalBytesWritten += buffer.Length

    End Sub

    Public Sub StringInBuffer(ByVal stringa As String, ByRef containerBuffer As Byte(), ByRef offset As Integer, Optional encodingCode As Integer = 65001)

        Dim textEncoding As Encoding = Encoding.GetEncoding(encodingCode)
        ' Encoding code 65001 is UTF-8; the byte count, not the character count, is what advances
        ' the offset.
        Dim Byteda As Byte() = textEncoding.GetBytes(stringa)

        Array.Copy(Byteda, 0, containerBuffer, offset, Byteda.Length)
        offset += Byteda.Length
        TotalBytesWritten += Byteda.Length

    End Sub

    Public Sub NumberInBuffer(ByVal numero As Byte, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '1 byte conversion
        containerBuffer(offset) = numero
        offset += 1
        TotalBytesWritten += 1

    End Sub

    Public Sub NumberInBuffer(ByVal numero As UShort, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '2 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)
        ' Len of a numeric variable is its size in bytes, 2 here, so only the value's own bytes
        ' are copied.
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

    Public Sub NumberInBuffer(ByVal numero As Short, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '2 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

    Public Sub NumberInBuffer(ByVal numero As UInteger, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '4 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

    Public Sub NumberInBuffer(ByVal numero As Integer, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '4 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)
        ' 4 bytes, same pattern as the other overloads.
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

    Public Sub NumberInBuffer(ByVal numero As ULong, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '8 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)
        ' 8 bytes; used for the HD start time in nanoseconds.
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

    Public Sub NumberInBuffer(ByVal numero As Single, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '4 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

    Public Sub NumberInBuffer(ByVal numero As Double, ByRef containerBuffer As Byte(), ByRef offset As Integer)

        '8 byte conversion
        Dim dataByte() As Byte = BitConverter.GetBytes(numero)

        ' 8 bytes, used for limits, formula parameters and trigger times.
        Array.Copy(dataByte, 0, containerBuffer, offset, Len(numero))
        offset += Len(numero)
        TotalBytesWritten += Len(numero)

    End Sub

End Class
End Namespace
