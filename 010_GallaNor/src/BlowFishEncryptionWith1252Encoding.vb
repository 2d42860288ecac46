' Decrypts Blowfish-enciphered byte arrays and strings, chaining each 8-byte block to the one
' before it, with the P and S tables held per instance. The constructor fills the tables with
' fixed starting values and keeps a copy of them. Assigning ASCIICheev restores that copy and runs
' the key schedule through Encipher. DimmiByte then deciphers every block with Decipher,
' BlowFishF, SafeAdd and the big-endian word helpers, and strips a 12-byte prefix whose last four
' bytes give the payload length. DimmiStringa and ConvertHexText wrap this for text through a
' growable byte buffer, the Converti helpers move between ASCII text, hex text and bytes, and
' Sproteggi decrypts with a fresh instance keyed from SetKey. Keying has to happen before any
' block is deciphered, since Decipher reads the tables the schedule leaves behind.
Imports System.Text

''' <summary>
''' Each instance owns its own tables, buffer and current key. The Static locals in Encipher,
''' Decipher, BlowFishF, SafeAdd and the byte helpers are also kept per instance between calls, so
''' two calls running at once on one instance would share them.
''' </summary>
Public Class BlowFishEncryptionWith1252Encoding

    'Blowfish Cryptography Algorithm

    Public Event Progress(ByRef Percent As Integer)

    ''' <summary>
    ''' Eighteen subkeys, indexes 0 to 17. Encipher and Decipher XOR entries 0 to 15 in the sixteen
    ''' half-rounds and 16 and 17 in the closing swap, and the key schedule overwrites all of them.
    ''' </summary>
    Private BFBoxes(17) As Integer                 'P boxes
    ''' <summary>
    ''' Four tables of 256 words each. BlowFishF indexes each table with one byte of its input, so
    ''' every byte value 0 to 255 is a valid index.
    ''' </summary>
    Private BFSBoxes(3, 255) As Integer            'S boxes
    ''' <summary>
    ''' Snapshot taken at the end of the constructor. Every new key copies these values back first,
    ''' so the schedule always starts from the same tables and never builds on an earlier key.
    ''' </summary>
    Private InitBFBoxes(17) As Integer             'Initial P boxes
    Private InitBFSBoxes(3, 255) As Integer        'Initial S boxes

    ''' <summary>
    ''' Last key applied, which ASCIICheev compares against to skip rekeying with the same string.
    ''' It starts as Nothing, which VB string comparison treats as equal to an empty string.
    ''' </summary>
    Private ActiveCheev As String
    ''' <summary>
    ''' Selects in BlowFishF between plain Integer addition and SafeAdd. Only the constructor
    ''' assigns it, and it sets it to False, so the SafeAdd form is the one that runs.
    ''' </summary>
    Private CBC As Boolean

    ''' <summary>
    ''' Sized BufferLength + 1 bytes because VB array bounds are inclusive. ConvertHexText is the
    ''' only caller that fills it, which it does through AppendToBuffer.
    ''' </summary>
    Private DataBuffer() As Byte                   'Used to hold messages as byte array
    ''' <summary>
    ''' Acts as the next write index, which is also the count of valid bytes that ConvertHexText
    ''' decodes.
    ''' </summary>
    Private BufferOffset As Integer                'Length of unprocessed data in buffer
    ''' <summary>
    ''' Holds the highest index of DataBuffer, so the capacity is always one more than this value.
    ''' </summary>
    Private BufferLength As Integer                'Highest current length of buffer

    ''' <summary>
    ''' Callers run ClearBuffer first so that the offset and length start from a known state. With
    ''' code page 1252 each character encodes to one byte, so Len(Text) matches the byte count for
    ''' characters that code page can represent. A positive Length copies only that many bytes.
    ''' </summary>
    Private Sub AppendToBuffer(ByVal Text As String, Optional ByVal Length As Integer = 0)
        'Append a string to the buffer, enlarging it when needed
        Dim cnt As Integer

        If Length > 0 Then
            cnt = Length
        Else
            cnt = Len(Text)
        End If
        ' The buffer grows by 1024 at most once per call. With the offset at 1020 and 10 bytes to
        ' add, 1030 > 1024, so the length becomes 2048 and the bytes land at 1020 to 1029.
        If cnt + BufferOffset > BufferLength Then
            BufferLength += 1024
            ReDim Preserve DataBuffer(BufferLength)
        End If
        ' The whole string is encoded and only its first cnt bytes are copied. A Length above the
        ' encoded size makes Array.Copy throw rather than pad.
        Array.Copy(Encoding.GetEncoding(1252).GetBytes(Text), 0, DataBuffer, BufferOffset, cnt)
        BufferOffset += cnt
    End Sub

    ''' <summary>
    ''' Runs the key schedule. It restores the starting tables, XORs key words into the 18 P
    ''' entries, and then replaces all P entries and all 1024 S entries with successive encryptions
    ''' of a running block under the tables being built. DimmiByte assigns it whenever it receives a
    ''' non-empty key, and data can only be deciphered with the tables left by the key it was made
    ''' with.
    ''' </summary>
    Public WriteOnly Property ASCIICheev() As String
        Set(ByVal Value As String)

            '/// <summary>
            '/// Initialise the blowfish box to be used for the following decryption
            '/// </summary>
            '/// <param name="Value">Code to key the blowfish (any data as a string)</param>

            Dim cnt1, cnt2, cnt3, cnt4, CheevIndex, CheevLength As Integer
            Dim CheevNumber As Integer
            Dim CheevBytes() As Byte
            Dim CheevByteArray() As Byte

            ' Setting the key already in use leaves the tables as they are, which spares 521
            ' encryptions per DimmiByte call with a repeated key. On a fresh instance an empty
            ' string matches the unset field, so nothing happens. After another key has been set,
            ' an empty string passes this test and CheevBytes(0) below throws because the byte
            ' array is empty.
            If ActiveCheev <> Value Then
                ActiveCheev = Value
                ' Array.Copy with Length copies every element of the two-dimensional S array in
                ' row-major order. These two calls therefore restore all 18 P entries and all 1024
                ' S entries.
                Array.Copy(InitBFBoxes, BFBoxes, BFBoxes.Length)
                Array.Copy(InitBFSBoxes, BFSBoxes, BFSBoxes.Length)

                ' Length is counted in characters, and the US-ASCII encoding yields one byte per
                ' character, with characters above 127 becoming '?'.
                CheevLength = Len(Value)                              'Get the length of the string
                CheevBytes = Encoding.GetEncoding(20127).GetBytes(Value)    'Get the string as an array of bytes

                CheevIndex = 0
                cnt1 = 0
                ' Eighteen passes, one per P entry, each consuming four key bytes. The key index
                ' wraps, so a short key is reused cyclically: a 5-byte key feeds bytes 0 to 3,
                ' then 4, 0, 1, 2, then 3, 4, 0, 1, and so on.
                Do                                                     'Fill the P-boxes
                    CheevNumber = 0
                    cnt2 = 0
                    Do                                                 'Build a 32 bit cheev
                        ' On a little-endian platform GetBytes puts the low byte first. Copying
                        ' bytes 0 to 2 onto 1 to 3 moves every byte up one place while byte 0
                        ' keeps its old value, and the new key byte is then ORed into it. Key
                        ' bytes 01, 02, 04, 08 therefore build 0x01, then 0x0103, then 0x010307,
                        ' and finally 0x0103070F.
                        CheevByteArray = BitConverter.GetBytes(CheevNumber)         'Reading an integer straight from the cheev is machine dependent
                        Array.Copy(CheevByteArray, 0, CheevByteArray, 1, 3)
                        CheevNumber = BitConverter.ToInt32(CheevByteArray, 0)
                        CheevNumber = CheevNumber Or CheevBytes(CheevIndex)
                        CheevIndex = CheevIndex + 1                                 'Increment counters
                        If CheevIndex >= CheevLength Then                           'Start from the beginning of the cheev if we are at the end
                            CheevIndex = 0
                        End If
                        cnt2 = cnt2 + 1
                    Loop While cnt2 <= 3

                    ' The XOR is applied to the restored starting value, so each P entry now mixes
                    ' the fixed table with four key bytes.
                    BFBoxes(cnt1) = BFBoxes(cnt1) Xor CheevNumber      'Add the 32 bit cheev to the P-Box
                    cnt1 = cnt1 + 1
                Loop While cnt1 <= 17

                ' The running block starts as 0,0, and each pair of P entries is replaced by the
                ' encryption of the previous output. This takes nine encryptions, for indexes 0
                ' and 1 through 16 and 17. Later encryptions already use the entries replaced
                ' before them, so this order has to be kept.
                cnt3 = 0                                            'Replace the P-box entries two at a time
                cnt4 = 0
                cnt1 = 0
                Do
                    ' cnt3 and cnt4 come back through ByRef holding the encrypted block. That
                    ' output becomes both the new P pair and the input to the next encryption.
                    Encipher(cnt3, cnt4)
                    BFBoxes(cnt1) = cnt3
                    BFBoxes(cnt1 + 1) = cnt4

                    cnt1 = cnt1 + 2
                Loop While cnt1 <= 17

                ' cnt3 and cnt4 carry on from the last P encryption instead of restarting at zero.
                ' Each S table takes 128 encryptions, written to index pairs 0 and 1 through 254
                ' and 255, for 512 in all.
                cnt1 = 0                                            'Fill the S-Boxes
                Do
                    cnt2 = 0
                    Do
                        Encipher(cnt3, cnt4)                             'Factor in the previous blowfish cycles' entries
                        BFSBoxes(cnt1, cnt2) = cnt3
                        BFSBoxes(cnt1, cnt2 + 1) = cnt4

                        cnt2 = cnt2 + 2
                    Loop While cnt2 <= 255
                    cnt1 = cnt1 + 1
                Loop While cnt1 <= 3
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts a fresh 1025-byte array, since ReDim without Preserve discards the old contents, and
    ''' sets the write index back to zero. ConvertHexText calls it both before filling the buffer
    ''' and after reading it.
    ''' </summary>
    Private Sub ClearBuffer()
        'Clear the buffer

        BufferOffset = 0
        BufferLength = 1024
        ReDim DataBuffer(BufferLength)
    End Sub

    ''' <summary>
    ''' Performs sixteen half-rounds in eight loop passes. Each pass XORs P(cnt1) into the left half
    ''' and feeds it through BlowFishF into the right, then does the same the other way with P(cnt1
    ''' + 1), so P0 to P15 are used in order. The caller's variables are updated in place through
    ''' ByRef.
    ''' </summary>
    Private Sub Encipher(ByRef Xl As Integer, ByRef Xr As Integer)

        '///	<summary>
        '///	Encrypt 2 32-bit integers together (a 64bit block)
        '///	</summary>
        '///	<param name="Xl">The high 32-bits of the block to encipher</param>
        '///	<param name="Xr">The low 32-bits of the block to encipher</param>

        Static cnt1, cnt2 As Integer
        Static Temp As Integer

        ' Static values persist between calls, which is why both counters are reset at the top of
        ' every call.
        cnt1 = 0
        cnt2 = 0
        Do
            ' Xl is updated before it feeds BlowFishF, and Xr is updated before the second call,
            ' so each half-round sees the other half's newest value. Decipher undoes these steps
            ' in exactly the reverse order.
            Xl = Xl Xor BFBoxes(cnt1)
            Xr = Xr Xor BlowFishF(Xl)

            Xr = Xr Xor BFBoxes(cnt1 + 1)
            Xl = Xl Xor BlowFishF(Xr)
            cnt1 = cnt1 + 2
            cnt2 = cnt2 + 1
        Loop While cnt2 <= 7

        ' The last pass leaves the halves one swap ahead. The output swaps them back while XORing
        ' P16 into the new right half and P17 into the new left half.
        Temp = Xr
        Xr = Xl Xor BFBoxes(16)
        Xl = Temp Xor BFBoxes(17)
    End Sub

    ''' <summary>
    ''' Undoes Encipher by running the same steps backwards. The closing swap is undone first with
    ''' P17 and P16, and then the half-rounds run in reverse with P15 down to P0.
    ''' </summary>
    Private Sub Decipher(ByRef Xl As Integer, ByRef Xr As Integer)

        '///	<summary>
        '///	Decrypt 2 32-bit integers together (a 64bit block)
        '///	</summary>
        '///	<param name="Xl">The high 32-bits of the block to decipher</param>
        '///	<param name="Xr">The low 32-bits of the block to decipher</param>

        Static cnt1 As Integer
        Static cnt2 As Integer
        Static Temp As Integer

        ' Recovers the halves Encipher had before its closing swap. XORing P17 out of the left
        ' word gives the old right half, and XORing P16 out of the right word gives the old left
        ' half.
        Temp = Xr
        Xr = Xl Xor BFBoxes(17)
        Xl = Temp Xor BFBoxes(16)

        ' cnt1 steps through 14, 12, and so on down to 0. Each pass uses P(cnt1 + 1) and then
        ' P(cnt1), reading 15 and 14 first and 1 and 0 last, the mirror of the Encipher order.
        cnt1 = 14
        cnt2 = 0
        Do
            Xl = Xl Xor BlowFishF(Xr)
            Xr = Xr Xor BFBoxes(cnt1 + 1)
            Xr = Xr Xor BlowFishF(Xl)

            Xl = Xl Xor BFBoxes(cnt1)
            cnt1 = cnt1 - 2
            cnt2 = cnt2 + 1
        Loop While cnt2 <= 7
    End Sub

    ''' <summary>
    ''' Text is turned into its UTF-16 bytes, deciphered in place by DimmiByte, and decoded back as
    ''' UTF-16, so the encrypted string carries two cipher bytes per character. With IsTextInHex it
    ''' is first rebuilt from hex by ConvertHexText. The Boolean from DimmiByte is not checked: when
    ''' the length rule fails the result is the input text unchanged, and when the length prefix is
    ''' rejected it is the deciphered bytes with the prefix still in front.
    ''' </summary>
    Public Function DimmiStringa(ByRef Text As String, Optional ByRef Cheev As String = "", Optional ByRef IsTextInHex As Boolean = False) As String
        'Decrypt a string
        '///<param name="Text">The string to decrypt</param>
        '///<param name="Cheev">The cheev to be used</param>
        '///	<param name="IsTextInHex">The String is in Hexadecimal ?</param>
        'IsTextInHex FUNZIONE SOLO CON SET CHEEV (SENNO' NON SONO QUA !
        Dim Stringa2 As String
        Dim VettoreByte() As Byte

        ' Text is ByRef, so the caller's variable is replaced by the converted text as well.
        If IsTextInHex = True Then Text = ConvertHexText(Text)
        ' Each character gives two bytes, so Text needs at least 8 characters and a character
        ' count that is a multiple of 4 to meet DimmiByte's 16-byte, whole-block rule. StrConv
        ' with VbStrConv.None leaves the string as it is.
        VettoreByte = Encoding.Unicode.GetBytes(StrConv(Text, VbStrConv.None))
        DimmiByte(VettoreByte, Cheev)
        Stringa2 = StrConv(Encoding.Unicode.GetString(VettoreByte), VbStrConv.None)
        DimmiStringa = Stringa2

    End Function

    ''' <summary>
    ''' Reads two hex digits at a time, turns each value into text with ChrASCII, and appends that
    ''' text as code page 1252 bytes. The collected bytes are then decoded as UTF-16 little-endian,
    ''' so each two appended bytes become one character of the result, with the first being the low
    ''' byte.
    ''' </summary>
    Private Function ConvertHexText(HexText As String) As String
        ClearBuffer()

        Dim cnt As Integer
        Dim Stringa2 As String

        ' Val of "&H" plus two digits gives the pair's value; for example, "4A" gives 74. With an
        ' odd-length input the last step reads a single digit.
        For cnt = 1 To Len(HexText) Step 2
            AppendToBuffer(LandaVik.StringModule.ChrASCII(CInt(Val("&H" & Mid(HexText, cnt, 2)))))
        Next

        ' Only the first BufferOffset bytes are decoded, which leaves out the zeroed spare
        ' capacity of the buffer.
        Stringa2 = Encoding.Unicode.GetString(DataBuffer, 0, BufferOffset)
        ClearBuffer()
        Return Stringa2
    End Function
    'TACCONE AD ACCETTATO SOLO SET CHEEV E NON CHEEV=""

    Public Function DimmiByte(ByRef VettoreB() As Byte, Optional ByRef Cheev As String = "") As Boolean
        'Decrypt an array of bytes
        '///<param name="VettoreB">The array of byte to decrypt (in/out parameter)</param>
        '///<param name="Cheev">The cheev to be used</param>

        Dim byte1 As Integer
        ' byte1 and byte2 hold the left and right words of the current block, read big-endian, and
        ' after Decipher they hold its plaintext words.
        Dim byte2 As Integer
        ' Prev1 and Prev2 keep the ciphertext words of the previous block. They start at 0, so the
        ' first block is just the Decipher output, and each later block is XORed with the block
        ' before it as it stood before decryption.
        Dim Prev1 As Integer
        Dim Prev2 As Integer
        Dim H, Percent, Plen As Integer
        Dim Temp1 As Integer
        ' Temp2 is the next block offset at which progress is reported. Starting it at 0 makes the
        ' first block report 0 percent.
        Dim Temp2 As Integer

        ' The array is decrypted in place and, on success, replaced through ByRef with a shorter
        ' array holding only the payload. When the length rule fails nothing is changed. When the
        ' length prefix is rejected, the array is left holding the deciphered bytes with the
        ' prefix still in front.
        DimmiByte = False
        ' An empty key keeps whatever tables the instance already has: those of the last key
        ' applied or, on a new instance, the unkeyed starting tables.
        If Len(Cheev) > 0 Then
            Me.ASCIICheev = Cheev
        End If

        Temp1 = VettoreB.Length
        ' Only whole 8-byte blocks are handled, and at least two are needed because the length
        ' prefix sits at offsets 8 to 11. Lengths of 16 and 24 pass, while 12 and 20 return False.
        If Temp1 < 16 OrElse Temp1 Mod 8 <> 0 Then
            Return False
        End If

        ' Each 8-byte block is read as two big-endian words, deciphered, XORed with the previous
        ' ciphertext words, and written back over itself.
        For H = 0 To Temp1 - 1 Step 8
            GetIntFromBytes(byte1, VettoreB, H)
            GetIntFromBytes(byte2, VettoreB, H + 4)
            Decipher(byte1, byte2)
            byte1 = byte1 Xor Prev1
            byte2 = byte2 Xor Prev2
            ' These reads come after Decipher but before PutIntToBytes, while the array still
            ' holds this block's ciphertext, so the next block gets the right chaining value.
            ' Moving them below the writes would chain on plaintext.
            GetIntFromBytes(Prev1, VettoreB, H)
            GetIntFromBytes(Prev2, VettoreB, H + 4)
            PutIntToBytes(byte1, VettoreB, H)
            PutIntToBytes(byte2, VettoreB, H + 4)
            ' With Temp1 = 800, the block at H = 0 reports 0 and sets Temp2 to 800 × 0.01 + 1 = 9.
            ' The next report comes at H = 16 with 2 percent and Temp2 = 25, and the one after at
            ' H = 32 with 4 percent.
            If H >= Temp2 Then
                ' Int truncates toward zero, so H = 760 of 800 gives 95. Because H never reaches
                ' Temp1, the loop never reports 100.
                Percent = CInt(Int(H / Temp1 * 100))
                Temp2 = Temp1 * ((Percent + 1) / 100) + 1
                RaiseEvent Progress(Percent)
            End If
        Next H
        ' The length is read with BitConverter in platform byte order, little-endian on the usual
        ' platforms, unlike the big-endian block words: bytes 11 00 00 00 at offsets 8 to 11 give
        ' 17. The first eight deciphered bytes are not used.
        Plen = System.BitConverter.ToInt32(VettoreB, 8)
        ' An accepted length leaves 12 to 19 bytes of the array beyond the payload: the 12-byte
        ' prefix plus up to 7 bytes of block padding. For a 32-byte array Plen may be 13 to 20, so
        ' 12 or 21 is rejected, as is any negative value.
        If Plen < 0 OrElse (Temp1 - Plen > 12 + 7) = True Or (Temp1 - Plen < 12) = True Then
            DimmiByte = False
            Exit Function
        Else
            ' The payload starts at offset 12 and is moved to the front before the array is cut to
            ' Plen bytes. A 16-byte array whose prefix reads 4 yields those 4 bytes, and one whose
            ' prefix reads 0 yields an empty array.
            Array.Copy(VettoreB, 3 * 4, VettoreB, 0, Plen)
            ReDim Preserve VettoreB(Plen - 1)
            ' Loop percentages stay below 100, so this closing report is sent on every successful
            ' call. The exception is a handler that sets the ByRef Progress argument to 100 during
            ' the loop, because that writes into Percent and skips this report.
            If Percent <> 100 Then
                RaiseEvent Progress(100)
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the four bytes of the input, most significant first, to pick an entry from S0 to S3 in
    ''' turn. These are combined as ((S0 + S1) Xor S2) + S3, with additions that wrap at 32 bits.
    ''' </summary>
    Private Function BlowFishF(ByVal Xin As Integer) As Integer
        Dim BFVar1 As Integer
        Static mBytBuff(3) As Byte  '//Buffer for conversion of int-byte[]

        '///	<summary>
        '///	Work out the BlowFish F-function on a 32-bit integer
        '///	</summary>
        '///	<param name="Xin">The input 32-bits</param>
        '///	<returns>The input with Blowfish F-function applied</returns>

        mBytBuff = BitConverter.GetBytes(Xin)

        ' On little-endian platforms GetBytes puts the least significant byte at index 0, so
        ' mBytBuff(3) is the top byte and indexes S0. The assignment above replaces the Static
        ' array with a new 4-byte array on each call.
        If CBC Then
            ' VB gives + higher precedence than Xor, so this is the same ((S0 + S1) Xor S2) + S3
            ' shape as the SafeAdd line. It uses ordinary Integer addition, which VB checks for
            ' overflow unless that check is turned off for the project.
            BFVar1 = (BFSBoxes(0, mBytBuff(3)) + BFSBoxes(1, mBytBuff(2)) Xor BFSBoxes(2, mBytBuff(1))) + BFSBoxes(3, mBytBuff(0))
        Else
            ' SafeAdd wraps instead of raising an overflow, so sums beyond the Integer range keep
            ' their low 32 bits.
            BFVar1 = SafeAdd(SafeAdd(BFSBoxes(0, mBytBuff(3)), BFSBoxes(1, mBytBuff(2))) Xor BFSBoxes(2, mBytBuff(1)), BFSBoxes(3, mBytBuff(0)))
        End If
        BlowFishF = BFVar1
    End Function

    ''' <summary>
    ''' Reads the four bytes from Index to Index + 3 as one big-endian word, so 01 02 03 04 becomes
    ''' 0x01020304. The bytes are reversed into FromB because ToInt32 reads in platform order, which
    ''' is little-endian on the usual platforms.
    ''' </summary>
    Private Sub GetIntFromBytes(ByRef Value As Integer, ByRef Data() As Byte, ByRef Index As Integer)
        'This Routine safely gets an int from a byte array (without unsafe macros) 
        Static FromB(3) As Byte

        FromB(3) = Data(Index)
        FromB(2) = Data(Index + 1)
        FromB(1) = Data(Index + 2)
        FromB(0) = Data(Index + 3)
        Value = BitConverter.ToInt32(FromB, 0)
    End Sub

    ''' <summary>
    ''' Inverse of GetIntFromBytes: 0x01020304 is written as 01 02 03 04 at Index to Index + 3. A
    ''' word that is read and then written back at the same index leaves the array unchanged.
    ''' </summary>
    Private Sub PutIntToBytes(ByRef Value As Integer, ByRef Data() As Byte, ByRef Index As Integer)
        'This Routine safely stores an integer to an existing byte array without unsafe macros 

        Static ToB(3) As Byte

        ToB = BitConverter.GetBytes(Value)
        Data(Index) = ToB(3)
        Data(Index + 1) = ToB(2)
        Data(Index + 2) = ToB(1)
        Data(Index + 3) = ToB(0)
    End Sub

    ''' <summary>
    ''' Adds byte by byte from the least significant byte, carrying as it goes, and drops the carry
    ''' out of the top byte. This gives the sum modulo 2^32 without an overflow exception:
    ''' 2147483647 + 1 gives -2147483648, and -1 + 1 gives 0.
    ''' </summary>
    Private Function SafeAdd(First As Integer, Second As Integer) As Integer
        'Adds two numbers together and truncates overflow.  
        Static AB(3) As Byte, TB(3) As Byte, Temp(3) As Byte
        Static Carry As Integer
        Static Sum As Integer
        Static cnt As Integer

        AB = BitConverter.GetBytes(First)
        TB = BitConverter.GetBytes(Second)

        Carry = 0
        For cnt = 0 To 3                                      'Perform chunk by chunk addition and carry
            Sum = CInt(AB(cnt)) + TB(cnt) + Carry
            Temp(cnt) = CByte(Sum And 255)
            ' The largest byte sum is 255 + 255 + 1 = 511, so the carry is always 0 or 1.
            Carry = Sum \ 256                                 'Calculate carry for next chunk
        Next
        SafeAdd = BitConverter.ToInt32(Temp, 0)
    End Function

    ''' <summary>
    ''' Fills the P and S tables with fixed starting values, then snapshots them into InitBFBoxes
    ''' and InitBFSBoxes. CBC is set to False, so BlowFishF uses SafeAdd. On Error Resume Next lets
    ''' construction carry on past any statement that fails.
    ''' </summary>
    Public Sub New()
        On Error Resume Next
        CBC = False
        ' The eighteen P entries, 0 to 17, written as signed 32-bit values.
        BFBoxes(0) = 608135816
        BFBoxes(1) = -2052912941
        BFBoxes(2) = 320440878
        BFBoxes(3) = 57701188
        BFBoxes(4) = -1542899678
        BFBoxes(5) = 698298832
        BFBoxes(6) = 137296536
        BFBoxes(7) = -330404727
        BFBoxes(8) = 1160258022
        BFBoxes(9) = 953160567
        BFBoxes(10) = -1101764913
        BFBoxes(11) = 887688300
        BFBoxes(12) = -1062458953
        BFBoxes(13) = -914599715
        BFBoxes(14) = 1065670069
        BFBoxes(15) = -1253635817
        BFBoxes(16) = -1843997223
        BFBoxes(17) = -1988494565
        ' S entries are assigned one index at a time across all four tables, from index 0 up to
        ' 255.
        BFSBoxes(0, 0) = -785314906
        BFSBoxes(1, 0) = -1730169428
        BFSBoxes(2, 0) = 805139163
        BFSBoxes(3, 0) = -803545161
        BFSBoxes(0, 1) = -1193168915
        BFSBoxes(1, 1) = 1780907670
        BFSBoxes(2, 1) = -1166241723
        BFSBoxes(3, 1) = -248741991
        BFSBoxes(0, 2) = 614570311
        BFSBoxes(1, 2) = -1282315017
        BFSBoxes(2, 2) = 134345442
        BFSBoxes(3, 2) = -2054226922
        BFSBoxes(0, 3) = 1667834072
        BFSBoxes(1, 3) = 1901547113
        BFSBoxes(2, 3) = -1537671517
        BFSBoxes(3, 3) = -191677058
        BFSBoxes(0, 4) = 227898511
        BFSBoxes(1, 4) = 1921955416
        BFSBoxes(2, 4) = 1904987480
        BFSBoxes(3, 4) = -2112533778
        BFSBoxes(0, 5) = 2069144605
        BFSBoxes(1, 5) = -1034266187
        BFSBoxes(2, 5) = -1674521287
        BFSBoxes(3, 5) = 720527379
        BFSBoxes(0, 6) = -976113629
        BFSBoxes(1, 6) = 677414384
        BFSBoxes(2, 6) = -901678824
        BFSBoxes(3, 6) = -1193592593
        BFSBoxes(0, 7) = -1904616272
        BFSBoxes(1, 7) = 1614419982
        BFSBoxes(2, 7) = 1822297739
        BFSBoxes(3, 7) = -1340175810
        BFSBoxes(0, 8) = -686458943
        BFSBoxes(1, 8) = -1120842969
        BFSBoxes(2, 8) = 2024746970
        BFSBoxes(3, 8) = 1432378464
        BFSBoxes(0, 9) = -430627341
        BFSBoxes(1, 9) = -1437226092
        BFSBoxes(2, 9) = 1464375394
        BFSBoxes(3, 9) = 1676153920
        BFSBoxes(0, 10) = 1439316330
        BFSBoxes(1, 10) = 715854006
        BFSBoxes(2, 10) = -1261675468
        BFSBoxes(3, 10) = 289532110
        BFSBoxes(0, 11) = -1588296017
        BFSBoxes(1, 11) = 2087905683
        BFSBoxes(2, 11) = -1276242927
        BFSBoxes(3, 11) = 1668267050
        BFSBoxes(0, 12) = 732546397
        BFSBoxes(1, 12) = 1947742710
        BFSBoxes(2, 12) = -832815594
        BFSBoxes(3, 12) = -1685613794
        BFSBoxes(0, 13) = -1344882125
        BFSBoxes(1, 13) = 1814351708
        BFSBoxes(2, 13) = 2050118529
        BFSBoxes(3, 13) = 680887927
        BFSBoxes(0, 14) = 999245976
        BFSBoxes(1, 14) = 1800124847
        BFSBoxes(2, 14) = -994056165
        BFSBoxes(3, 14) = 1713906067
        BFSBoxes(0, 15) = 1641548236
        BFSBoxes(1, 15) = -81679983
        BFSBoxes(2, 15) = 1216130144
        BFSBoxes(3, 15) = 1575780402
        BFSBoxes(0, 16) = -276538019
        BFSBoxes(1, 16) = -377129551
        BFSBoxes(2, 16) = -601480446
        BFSBoxes(3, 16) = -345695352
        BFSBoxes(0, 17) = 596196993
        BFSBoxes(1, 17) = -745100091
        BFSBoxes(2, 17) = 258830323
        BFSBoxes(3, 17) = -2081144263
        BFSBoxes(0, 18) = 772490370
        BFSBoxes(1, 18) = -1534844924
        BFSBoxes(2, 18) = 1774776394
        BFSBoxes(3, 18) = -1642095778
        BFSBoxes(0, 19) = 566650946
        BFSBoxes(1, 19) = -152474470
        BFSBoxes(2, 19) = 1728879713
        BFSBoxes(3, 19) = -1412200208
        BFSBoxes(0, 20) = 1783734482
        BFSBoxes(1, 20) = -665571480
        BFSBoxes(2, 20) = -1777359064
        BFSBoxes(3, 20) = -1420741725
        BFSBoxes(0, 21) = 1861159788
        BFSBoxes(1, 21) = 326777828
        BFSBoxes(2, 21) = -1170476976
        BFSBoxes(3, 21) = 2130389656
        BFSBoxes(0, 22) = -1578015459
        BFSBoxes(1, 22) = 967770486
        BFSBoxes(2, 22) = 1724537150
        BFSBoxes(3, 22) = -2109534584
        BFSBoxes(0, 23) = -1930525159
        BFSBoxes(1, 23) = 1164943284
        BFSBoxes(2, 23) = 2105845187
        BFSBoxes(3, 23) = 998989502
        BFSBoxes(0, 24) = -529566248
        BFSBoxes(1, 24) = -2050940813
        BFSBoxes(2, 24) = 1075463327
        BFSBoxes(3, 24) = 1455516326
        BFSBoxes(0, 25) = 1322494562
        BFSBoxes(1, 25) = 910128902
        BFSBoxes(2, 25) = 469688178
        BFSBoxes(3, 25) = 1117454909
        BFSBoxes(0, 26) = 936433444
        BFSBoxes(1, 26) = -804646328
        BFSBoxes(2, 26) = -619713837
        BFSBoxes(3, 26) = 1240580251
        BFSBoxes(0, 27) = 122909385
        BFSBoxes(1, 27) = -2137449605
        BFSBoxes(2, 27) = 634681816
        BFSBoxes(3, 27) = -152510729
        BFSBoxes(0, 28) = -469872614
        BFSBoxes(1, 28) = -1233564613
        BFSBoxes(2, 28) = -1754472259
        BFSBoxes(3, 28) = 79693498
        BFSBoxes(0, 29) = -1045868618
        BFSBoxes(1, 29) = 1084186820
        BFSBoxes(2, 29) = 1583128258
        BFSBoxes(3, 29) = 426386531
        BFSBoxes(0, 30) = 1761308591
        BFSBoxes(1, 30) = 1047286709
        BFSBoxes(2, 30) = 322548459
        BFSBoxes(3, 30) = 995290223
        BFSBoxes(0, 31) = 1845252383
        BFSBoxes(1, 31) = -1691314900
        BFSBoxes(2, 31) = -863943356
        BFSBoxes(3, 31) = -1352745719
        BFSBoxes(0, 32) = -1092366332
        BFSBoxes(1, 32) = -567063811
        BFSBoxes(2, 32) = 1712269319
        BFSBoxes(3, 32) = 422464435
        BFSBoxes(0, 33) = -1060394921
        BFSBoxes(1, 33) = 1170764815
        BFSBoxes(2, 33) = -771006663
        BFSBoxes(3, 33) = -1177289765
        BFSBoxes(0, 34) = 1434042557
        BFSBoxes(1, 34) = 442511882
        BFSBoxes(2, 34) = -694091578
        BFSBoxes(3, 34) = 1076654713
        BFSBoxes(0, 35) = 1738483198
        BFSBoxes(1, 35) = -81812532
        BFSBoxes(2, 35) = -1901729288
        BFSBoxes(3, 35) = -617471240
        BFSBoxes(0, 36) = 1014306527
        BFSBoxes(1, 36) = -43947243
        BFSBoxes(2, 36) = 793779912
        BFSBoxes(3, 36) = -1392160085
        BFSBoxes(0, 37) = 842905082
        BFSBoxes(1, 37) = -48003232
        BFSBoxes(2, 37) = 1395751752
        BFSBoxes(3, 37) = 1040244610
        BFSBoxes(0, 38) = -1638115397
        BFSBoxes(1, 38) = -898659168
        BFSBoxes(2, 38) = 445077038
        BFSBoxes(3, 38) = -552113701
        BFSBoxes(0, 39) = -717051658
        BFSBoxes(1, 39) = 679411651
        BFSBoxes(2, 39) = -1402522938
        BFSBoxes(3, 39) = -1940957837
        BFSBoxes(0, 40) = 1767581616
        BFSBoxes(1, 40) = -1144366904
        BFSBoxes(2, 40) = -503340195
        BFSBoxes(3, 40) = -1192226400
        BFSBoxes(0, 41) = 284835224
        BFSBoxes(1, 41) = -48135240
        BFSBoxes(2, 41) = 1258075500
        BFSBoxes(3, 41) = 768725851
        BFSBoxes(0, 42) = -1705778055
        BFSBoxes(1, 42) = -1225243291
        BFSBoxes(2, 42) = -762426948
        BFSBoxes(3, 42) = 1274779536
        BFSBoxes(0, 43) = -505548070
        BFSBoxes(1, 43) = -1530167757
        BFSBoxes(2, 43) = 1660621633
        BFSBoxes(3, 43) = -823867672
        BFSBoxes(0, 44) = -283063590
        BFSBoxes(1, 44) = 913787905
        BFSBoxes(2, 44) = -797008130
        BFSBoxes(3, 44) = 737222580
        BFSBoxes(0, 45) = -1780753843
        BFSBoxes(1, 45) = -1366257256
        BFSBoxes(2, 45) = -357724559
        BFSBoxes(3, 45) = 1804850592
        BFSBoxes(0, 46) = -795946544
        BFSBoxes(1, 46) = -1345903136
        BFSBoxes(2, 46) = -1908647121
        BFSBoxes(3, 46) = -1904896841
        BFSBoxes(0, 47) = -1879645445
        BFSBoxes(1, 47) = -233690268
        BFSBoxes(2, 47) = -2004305902
        BFSBoxes(3, 47) = -1878134756
        BFSBoxes(0, 48) = 1336762016
        BFSBoxes(1, 48) = 1754252060
        BFSBoxes(2, 48) = -774901359
        BFSBoxes(3, 48) = -1280786003
        BFSBoxes(0, 49) = 791618072
        BFSBoxes(1, 49) = -1106372745
        BFSBoxes(2, 49) = -361419266
        BFSBoxes(3, 49) = -1962795103
        BFSBoxes(0, 50) = -442446833
        BFSBoxes(1, 50) = -1250986776
        BFSBoxes(2, 50) = 413987798
        BFSBoxes(3, 50) = -829824359
        BFSBoxes(0, 51) = -1264037920
        BFSBoxes(1, 51) = -49028937
        BFSBoxes(2, 51) = 2093235073
        BFSBoxes(3, 51) = -760370983
        BFSBoxes(0, 52) = 375366246
        BFSBoxes(1, 52) = -2137688315
        BFSBoxes(2, 52) = -1815317740
        BFSBoxes(3, 52) = 555357303
        BFSBoxes(0, 53) = -424861595
        BFSBoxes(1, 53) = 2008414854
        BFSBoxes(2, 53) = -950779147
        BFSBoxes(3, 53) = -73583153
        BFSBoxes(0, 54) = -338841844
        BFSBoxes(1, 54) = 2067696032
        BFSBoxes(2, 54) = -700376109
        BFSBoxes(3, 54) = -1373733303
        BFSBoxes(0, 55) = 2428461
        BFSBoxes(1, 55) = 544322398
        BFSBoxes(2, 55) = 577241275
        BFSBoxes(3, 55) = 1471733935
        BFSBoxes(0, 56) = 610547355
        BFSBoxes(1, 56) = -267798242
        BFSBoxes(2, 56) = 1432588573
        BFSBoxes(3, 56) = 1507829418
        BFSBoxes(0, 57) = 2025931657
        BFSBoxes(1, 57) = -648391809
        BFSBoxes(2, 57) = 545086370
        BFSBoxes(3, 57) = 48609733
        BFSBoxes(0, 58) = -2094660746
        BFSBoxes(1, 58) = 1653985193
        BFSBoxes(2, 58) = 298326376
        BFSBoxes(3, 58) = 1316178497
        BFSBoxes(0, 59) = -1287180854
        BFSBoxes(1, 59) = 2064951626
        BFSBoxes(2, 59) = 458293330
        BFSBoxes(3, 59) = -1705826027
        BFSBoxes(0, 60) = -703637697
        BFSBoxes(1, 60) = -1130641692
        BFSBoxes(2, 60) = 727753846
        BFSBoxes(3, 60) = -2115603456
        BFSBoxes(0, 61) = 146436021
        BFSBoxes(1, 61) = 1461446943
        BFSBoxes(2, 61) = -224990101
        BFSBoxes(3, 61) = 705550613
        BFSBoxes(0, 62) = -1235000031
        BFSBoxes(1, 62) = -407242314
        BFSBoxes(2, 62) = -13368018
        BFSBoxes(3, 62) = -981117340
        BFSBoxes(0, 63) = 1404054877
        BFSBoxes(1, 63) = -1449160799
        BFSBoxes(2, 63) = 146425753
        BFSBoxes(3, 63) = 1854211946
        BFSBoxes(0, 64) = 1266315497
        BFSBoxes(1, 64) = -1246549692
        BFSBoxes(2, 64) = -613086930
        BFSBoxes(3, 64) = -1004984797
        BFSBoxes(0, 65) = -1385257296
        BFSBoxes(1, 65) = 1235738493
        BFSBoxes(2, 65) = -1662099272
        BFSBoxes(3, 65) = -1880247706
        BFSBoxes(0, 66) = -324367247
        BFSBoxes(1, 66) = 1771706367
        BFSBoxes(2, 66) = 1449415276
        BFSBoxes(3, 66) = -1028546847
        BFSBoxes(0, 67) = 422970021
        BFSBoxes(1, 67) = 1963543593
        BFSBoxes(2, 67) = -1604775104
        BFSBoxes(3, 67) = -468174274
        BFSBoxes(0, 68) = 1062508698
        BFSBoxes(1, 68) = 1531092325
        BFSBoxes(2, 68) = 1804592342
        BFSBoxes(3, 68) = -1711849514
        BFSBoxes(0, 69) = -1580033017
        BFSBoxes(1, 69) = -269995787
        BFSBoxes(2, 69) = 1294809318
        BFSBoxes(3, 69) = -265986623
        BFSBoxes(0, 70) = 1289560198
        BFSBoxes(1, 70) = -2072974554
        BFSBoxes(2, 70) = 1669523910
        BFSBoxes(3, 70) = 35572830
        BFSBoxes(0, 71) = 157838143
        BFSBoxes(1, 71) = 1052438473
        BFSBoxes(2, 71) = 1016535060
        BFSBoxes(3, 71) = 1802137761
        BFSBoxes(0, 72) = 1753167236
        BFSBoxes(1, 72) = 1386275462
        BFSBoxes(2, 72) = -1214491899
        BFSBoxes(3, 72) = -1437595849
        BFSBoxes(0, 73) = 1040679964
        BFSBoxes(1, 73) = 2145300060
        BFSBoxes(2, 73) = -1904392980
        BFSBoxes(3, 73) = 1461121720
        BFSBoxes(0, 74) = -1338320329
        BFSBoxes(1, 74) = -263189491
        BFSBoxes(2, 74) = -266592508
        BFSBoxes(3, 74) = 33600511
        BFSBoxes(0, 75) = -1374882534
        BFSBoxes(1, 75) = 1018524850
        BFSBoxes(2, 75) = 629373528
        BFSBoxes(3, 75) = -603381315
        BFSBoxes(0, 76) = -779021319
        BFSBoxes(1, 76) = 2091462646
        BFSBoxes(2, 76) = -1808644237
        BFSBoxes(3, 76) = 586499841
        BFSBoxes(0, 77) = 988145025
        BFSBoxes(1, 77) = 935516892
        BFSBoxes(2, 77) = -927631820
        BFSBoxes(3, 77) = -1695294041
        BFSBoxes(0, 78) = -1455136442
        BFSBoxes(1, 78) = 265290510
        BFSBoxes(2, 78) = -322386114
        BFSBoxes(3, 78) = -1535828415
        BFSBoxes(0, 79) = -499593831
        BFSBoxes(1, 79) = 1005194799
        BFSBoxes(2, 79) = 847297441
        BFSBoxes(3, 79) = 406762289
        BFSBoxes(0, 80) = 1314163512
        BFSBoxes(1, 80) = 1332590856
        BFSBoxes(2, 80) = 1866599683
        BFSBoxes(3, 80) = -167115585
        BFSBoxes(0, 81) = 750260880
        BFSBoxes(1, 81) = 613907577
        BFSBoxes(2, 81) = 1450815602
        BFSBoxes(3, 81) = -1129346641
        BFSBoxes(0, 82) = -560302305
        BFSBoxes(1, 82) = -644675568
        BFSBoxes(2, 82) = -1282691566
        BFSBoxes(3, 82) = -590397650
        BFSBoxes(0, 83) = 1427272223
        BFSBoxes(1, 83) = 778793252
        BFSBoxes(2, 83) = 1343938022
        BFSBoxes(3, 83) = -1618686585
        BFSBoxes(0, 84) = 2052605720
        BFSBoxes(1, 84) = 1946737175
        BFSBoxes(2, 84) = -1130390852
        BFSBoxes(3, 84) = -380928628
        BFSBoxes(0, 85) = -327488454
        BFSBoxes(1, 85) = -612033030
        BFSBoxes(2, 85) = 1661551462
        BFSBoxes(3, 85) = -1000029230
        BFSBoxes(0, 86) = -283371449
        BFSBoxes(1, 86) = 840292616
        BFSBoxes(2, 86) = -582796489
        BFSBoxes(3, 86) = 616741398
        BFSBoxes(0, 87) = 312560963
        BFSBoxes(1, 87) = 711312465
        BFSBoxes(2, 87) = 1351876610
        BFSBoxes(3, 87) = 322626781
        BFSBoxes(0, 88) = 1910503582
        BFSBoxes(1, 88) = 271666773
        BFSBoxes(2, 88) = -2119403562
        BFSBoxes(3, 88) = 1594956187
        BFSBoxes(0, 89) = 70604529
        BFSBoxes(1, 89) = -677132437
        BFSBoxes(2, 89) = 1007753275
        BFSBoxes(3, 89) = 1495573769
        BFSBoxes(0, 90) = -225450259
        BFSBoxes(1, 90) = -1745748998
        BFSBoxes(2, 90) = -1631928532
        BFSBoxes(3, 90) = 504708206
        BFSBoxes(0, 91) = -2031925904
        BFSBoxes(1, 91) = -353800271
        BFSBoxes(2, 91) = -2045878774
        BFSBoxes(3, 91) = 1514023603
        BFSBoxes(0, 92) = 1998579484
        BFSBoxes(1, 92) = 1312622330
        BFSBoxes(2, 92) = 694541497
        BFSBoxes(3, 92) = -1712906993
        BFSBoxes(0, 93) = -2143385130
        BFSBoxes(1, 93) = 1382467621
        BFSBoxes(2, 93) = 776784248
        BFSBoxes(3, 93) = -1676627094
        BFSBoxes(0, 94) = -971698502
        BFSBoxes(1, 94) = -1797068168
        BFSBoxes(2, 94) = -1510196141
        BFSBoxes(3, 94) = 503983604
        BFSBoxes(0, 95) = -218673497
        BFSBoxes(1, 95) = 907881277
        BFSBoxes(2, 95) = 423175695
        BFSBoxes(3, 95) = 432175456
        BFSBoxes(0, 96) = 1378068232
        BFSBoxes(1, 96) = -149744970
        BFSBoxes(2, 96) = -340918674
        BFSBoxes(3, 96) = -356311194
        BFSBoxes(0, 97) = -474200683
        BFSBoxes(1, 97) = -1501837181
        BFSBoxes(2, 97) = -1317062703
        BFSBoxes(3, 97) = 26017576
        BFSBoxes(0, 98) = -1020076561
        BFSBoxes(1, 98) = -1100195163
        BFSBoxes(2, 98) = 1700274565
        BFSBoxes(3, 98) = 1756076034
        BFSBoxes(0, 99) = -288447217
        BFSBoxes(1, 99) = -617638597
        BFSBoxes(2, 99) = 720338349
        BFSBoxes(3, 99) = 1533947780
        BFSBoxes(0, 100) = 354530856
        BFSBoxes(1, 100) = 688349552
        BFSBoxes(2, 100) = -321042571
        BFSBoxes(3, 100) = 1637815568
        BFSBoxes(0, 101) = 332179504
        BFSBoxes(1, 101) = -345916010
        BFSBoxes(2, 101) = 53804574
        BFSBoxes(3, 101) = -1442618417
        BFSBoxes(0, 102) = -1250730864
        BFSBoxes(1, 102) = 1282449977
        BFSBoxes(2, 102) = -711025141
        BFSBoxes(3, 102) = -877994476
        BFSBoxes(0, 103) = -288586052
        BFSBoxes(1, 103) = 1617046695
        BFSBoxes(2, 103) = -1666491221
        BFSBoxes(3, 103) = -1292663698
        BFSBoxes(0, 104) = 1686838959
        BFSBoxes(1, 104) = 431878346
        BFSBoxes(2, 104) = -1608291911
        BFSBoxes(3, 104) = 1700445008
        BFSBoxes(0, 105) = 1080580658
        BFSBoxes(1, 105) = 1009431731
        BFSBoxes(2, 105) = 832498133
        BFSBoxes(3, 105) = -1071531785
        BFSBoxes(0, 106) = -1688990951
        BFSBoxes(1, 106) = -2023776103
        BFSBoxes(2, 106) = -1778935426
        BFSBoxes(3, 106) = 1648197032
        BFSBoxes(0, 107) = -130578278
        BFSBoxes(1, 107) = -1746719369
        BFSBoxes(2, 107) = 300782431
        BFSBoxes(3, 107) = 375919233
        BFSBoxes(0, 108) = 238389289
        BFSBoxes(1, 108) = -941219882
        BFSBoxes(2, 108) = -1763778655
        BFSBoxes(3, 108) = 2019080857
        BFSBoxes(0, 109) = 1475708069
        BFSBoxes(1, 109) = 455242339
        BFSBoxes(2, 109) = -1685863425
        BFSBoxes(3, 109) = 448939670
        BFSBoxes(0, 110) = -843904277
        BFSBoxes(1, 110) = 1395535956
        BFSBoxes(2, 110) = -1881585436
        BFSBoxes(3, 110) = 1841049896
        BFSBoxes(0, 111) = 1491858159
        BFSBoxes(1, 111) = 885456874
        BFSBoxes(2, 111) = -30872223
        BFSBoxes(3, 111) = -293847949
        BFSBoxes(0, 112) = 1565136089
        BFSBoxes(1, 112) = -396052509
        BFSBoxes(2, 112) = 1108368660
        BFSBoxes(3, 112) = 540939232
        BFSBoxes(0, 113) = 1173283510
        BFSBoxes(1, 113) = -1549095958
        BFSBoxes(2, 113) = -613658859
        BFSBoxes(3, 113) = -87339056
        BFSBoxes(0, 114) = -951913406
        BFSBoxes(1, 114) = -278217803
        BFSBoxes(2, 114) = 1699691293
        BFSBoxes(3, 114) = 1103962373
        BFSBoxes(0, 115) = -669091426
        BFSBoxes(1, 115) = -2038084153
        BFSBoxes(2, 115) = -464828566
        BFSBoxes(3, 115) = 1031889488
        BFSBoxes(0, 116) = -815619598
        BFSBoxes(1, 116) = 1535977030
        BFSBoxes(2, 116) = -58162272
        BFSBoxes(3, 116) = -1043876189
        BFSBoxes(0, 117) = 2132092099
        BFSBoxes(1, 117) = 1774941330
        BFSBoxes(2, 117) = 1199868427
        BFSBoxes(3, 117) = 1452454533
        BFSBoxes(0, 118) = 157007616
        BFSBoxes(1, 118) = -1390851939
        BFSBoxes(2, 118) = 342012276
        BFSBoxes(3, 118) = 595725824
        BFSBoxes(0, 119) = 1480756522
        BFSBoxes(1, 119) = 206960106
        BFSBoxes(2, 119) = 497939518
        BFSBoxes(3, 119) = 591360097
        BFSBoxes(0, 120) = 863170706
        BFSBoxes(1, 120) = -1919713727
        BFSBoxes(2, 120) = -698356495
        BFSBoxes(3, 120) = 1814182875
        BFSBoxes(0, 121) = 2094937945
        BFSBoxes(1, 121) = -873565088
        BFSBoxes(2, 121) = 1082520231
        BFSBoxes(3, 121) = -831049106
        BFSBoxes(0, 122) = -1509457788
        BFSBoxes(1, 122) = 435703966
        BFSBoxes(2, 122) = -386934699
        BFSBoxes(3, 122) = 1641649973
        BFSBoxes(0, 123) = -1452693590
        BFSBoxes(1, 123) = -989067582
        BFSBoxes(2, 123) = 1510255612
        BFSBoxes(3, 123) = -2146710820
        BFSBoxes(0, 124) = -1639679442
        BFSBoxes(1, 124) = -1018874748
        BFSBoxes(2, 124) = -36346107
        BFSBoxes(3, 124) = 236887753
        BFSBoxes(0, 125) = -613164077
        BFSBoxes(1, 125) = 274041037
        BFSBoxes(2, 125) = 1734335097
        BFSBoxes(3, 125) = -479771840
        BFSBoxes(0, 126) = -976997275
        BFSBoxes(1, 126) = 1899903192
        BFSBoxes(2, 126) = 1026095262
        BFSBoxes(3, 126) = -244449504
        BFSBoxes(0, 127) = 356393447
        BFSBoxes(1, 127) = -1884275382
        BFSBoxes(2, 127) = -421290197
        BFSBoxes(3, 127) = -612127241
        BFSBoxes(0, 128) = -381855128
        BFSBoxes(1, 128) = -1803468553
        BFSBoxes(2, 128) = -162781668
        BFSBoxes(3, 128) = -1805047500
        BFSBoxes(0, 129) = 1091903735
        BFSBoxes(1, 129) = 1979897079
        BFSBoxes(2, 129) = -1124832466
        BFSBoxes(3, 129) = -727580568
        BFSBoxes(0, 130) = -737663887
        BFSBoxes(1, 130) = 857797738
        BFSBoxes(2, 130) = 1136121015
        BFSBoxes(3, 130) = 1342202287
        BFSBoxes(0, 131) = 507115054
        BFSBoxes(1, 131) = -1759230650
        BFSBoxes(2, 131) = 337727348
        BFSBoxes(3, 131) = -1081374656
        BFSBoxes(0, 132) = 1301675037
        BFSBoxes(1, 132) = -1766485585
        BFSBoxes(2, 132) = 1895095763
        BFSBoxes(3, 132) = 1721773893
        BFSBoxes(0, 133) = -1078195732
        BFSBoxes(1, 133) = 62756741
        BFSBoxes(2, 133) = 2142006736
        BFSBoxes(3, 133) = 835421444
        BFSBoxes(0, 134) = -1762973773
        BFSBoxes(1, 134) = 1442658625
        BFSBoxes(2, 134) = -635090970
        BFSBoxes(3, 134) = -1412822374
        BFSBoxes(0, 135) = 676362277
        BFSBoxes(1, 135) = 1392781812
        BFSBoxes(2, 135) = 170690266
        BFSBoxes(3, 135) = -373920261
        BFSBoxes(0, 136) = 1759253602
        BFSBoxes(1, 136) = -683120384
        BFSBoxes(2, 136) = 1745797284
        BFSBoxes(3, 136) = 664899054
        BFSBoxes(0, 137) = 1329594018
        BFSBoxes(1, 137) = -393761396
        BFSBoxes(2, 137) = -1249058810
        BFSBoxes(3, 137) = 2062866102
        BFSBoxes(0, 138) = -1429332356
        BFSBoxes(1, 138) = -751345684
        BFSBoxes(2, 138) = -830954599
        BFSBoxes(3, 138) = 1080764994
        BFSBoxes(0, 139) = 553557557
        BFSBoxes(1, 139) = -638351943
        BFSBoxes(2, 139) = -298199125
        BFSBoxes(3, 139) = 991055499
        BFSBoxes(0, 140) = 499776247
        BFSBoxes(1, 140) = 1265440854
        BFSBoxes(2, 140) = 648242737
        BFSBoxes(3, 140) = -354183246
        BFSBoxes(0, 141) = 980351604
        BFSBoxes(1, 141) = -581221582
        BFSBoxes(2, 141) = 1749149687
        BFSBoxes(3, 141) = -898096901
        BFSBoxes(0, 142) = -83167922
        BFSBoxes(1, 142) = -654396521
        BFSBoxes(2, 142) = 1161844396
        BFSBoxes(3, 142) = -1169648345
        BFSBoxes(0, 143) = 1431517754
        BFSBoxes(1, 143) = 545492359
        BFSBoxes(2, 143) = -26498633
        BFSBoxes(3, 143) = -795437749
        BFSBoxes(0, 144) = 1437099964
        BFSBoxes(1, 144) = -1592419752
        BFSBoxes(2, 144) = -861329053
        BFSBoxes(3, 144) = -1713251533
        BFSBoxes(0, 145) = -1507177898
        BFSBoxes(1, 145) = 1060185593
        BFSBoxes(2, 145) = 1593081372
        BFSBoxes(3, 145) = -1876348548
        BFSBoxes(0, 146) = -34019326
        BFSBoxes(1, 146) = 69676912
        BFSBoxes(2, 146) = -2135222948
        BFSBoxes(3, 146) = 86519011
        BFSBoxes(0, 147) = -1782508216
        BFSBoxes(1, 147) = -456757982
        BFSBoxes(2, 147) = 1220612927
        BFSBoxes(3, 147) = -955283748
        BFSBoxes(0, 148) = 133810670
        BFSBoxes(1, 148) = 1090789135
        BFSBoxes(2, 148) = 1078426020
        BFSBoxes(3, 148) = 1569222167
        BFSBoxes(0, 149) = 845107691
        BFSBoxes(1, 149) = -711212847
        BFSBoxes(2, 149) = -222510705
        BFSBoxes(3, 149) = 1091646820
        BFSBoxes(0, 150) = 628848692
        BFSBoxes(1, 150) = 1613405280
        BFSBoxes(2, 150) = -537335645
        BFSBoxes(3, 150) = 526609435
        BFSBoxes(0, 151) = 236106946
        BFSBoxes(1, 151) = 48312990
        BFSBoxes(2, 151) = -1352249391
        BFSBoxes(3, 151) = -892239595
        BFSBoxes(0, 152) = 1797494240
        BFSBoxes(1, 152) = 859738849
        BFSBoxes(2, 152) = 992217954
        BFSBoxes(3, 152) = -289490654
        BFSBoxes(0, 153) = -2051890674
        BFSBoxes(1, 153) = -424014439
        BFSBoxes(2, 153) = -562951028
        BFSBoxes(3, 153) = 765654824
        BFSBoxes(0, 154) = -804095931
        BFSBoxes(1, 154) = -1783130883
        BFSBoxes(2, 154) = 1685915746
        BFSBoxes(3, 154) = -405998096
        BFSBoxes(0, 155) = 1414112111
        BFSBoxes(1, 155) = -2021832454
        BFSBoxes(2, 155) = -1013056217
        BFSBoxes(3, 155) = -214004450
        BFSBoxes(0, 156) = 172450625
        BFSBoxes(1, 156) = -1724973196
        BFSBoxes(2, 156) = 980381355
        BFSBoxes(3, 156) = -185008841
        BFSBoxes(0, 157) = -1475158944
        BFSBoxes(1, 157) = -1578377736
        BFSBoxes(2, 157) = -1726226100
        BFSBoxes(3, 157) = -613520627
        BFSBoxes(0, 158) = -964995824
        BFSBoxes(1, 158) = 1835478071
        BFSBoxes(2, 158) = 660984891
        BFSBoxes(3, 158) = -590288892
        BFSBoxes(0, 159) = -248967737
        BFSBoxes(1, 159) = -872349789
        BFSBoxes(2, 159) = -1254551662
        BFSBoxes(3, 159) = 1762651403
        BFSBoxes(0, 160) = 1719377915
        BFSBoxes(1, 160) = -824476260
        BFSBoxes(2, 160) = -1601057013
        BFSBoxes(3, 160) = -652910941
        BFSBoxes(0, 161) = -1156370552
        BFSBoxes(1, 161) = 1364962596
        BFSBoxes(2, 161) = 2073328063
        BFSBoxes(3, 161) = 1983633131
        BFSBoxes(0, 162) = 926494387
        BFSBoxes(1, 162) = -871278215
        BFSBoxes(2, 162) = -2144935273
        BFSBoxes(3, 162) = -198299347
        BFSBoxes(0, 163) = 1749200295
        BFSBoxes(1, 163) = -966120645
        BFSBoxes(2, 163) = 309677260
        BFSBoxes(3, 163) = 2016342300
        BFSBoxes(0, 164) = 1779581495
        BFSBoxes(1, 164) = -1215147545
        BFSBoxes(2, 164) = 111262694
        BFSBoxes(3, 164) = 1274766160
        BFSBoxes(0, 165) = 443224088
        BFSBoxes(1, 165) = 298511866
        BFSBoxes(2, 165) = 1025883608
        BFSBoxes(3, 165) = -488520759
        BFSBoxes(0, 166) = 1145181785
        BFSBoxes(1, 166) = 168956806
        BFSBoxes(2, 166) = -653464466
        BFSBoxes(3, 166) = -710153686
        BFSBoxes(0, 167) = 1689216846
        BFSBoxes(1, 167) = -628709281
        BFSBoxes(2, 167) = -1094719096
        BFSBoxes(3, 167) = 1692713982
        BFSBoxes(0, 168) = -1648590761
        BFSBoxes(1, 168) = -252198778
        BFSBoxes(2, 168) = 1618508792
        BFSBoxes(3, 168) = 1610833997
        BFSBoxes(0, 169) = -771914938
        BFSBoxes(1, 169) = -164094032
        BFSBoxes(2, 169) = 2001055236
        BFSBoxes(3, 169) = -684262196
        BFSBoxes(0, 170) = -2092799181
        BFSBoxes(1, 170) = -266425487
        BFSBoxes(2, 170) = -1333771897
        BFSBoxes(3, 170) = 1006657119
        BFSBoxes(0, 171) = 2006996926
        BFSBoxes(1, 171) = -1108824540
        BFSBoxes(2, 171) = 1430667929
        BFSBoxes(3, 171) = -1084739999
        BFSBoxes(0, 172) = 1314452623
        BFSBoxes(1, 172) = -220332638
        BFSBoxes(2, 172) = -193663176
        BFSBoxes(3, 172) = -2021016126
        BFSBoxes(0, 173) = 1399257539
        BFSBoxes(1, 173) = -927756684
        BFSBoxes(2, 173) = -1267338667
        BFSBoxes(3, 173) = 1190975929
        BFSBoxes(0, 174) = 2062231137
        BFSBoxes(1, 174) = -1960976508
        BFSBoxes(2, 174) = -2073424263
        BFSBoxes(3, 174) = -1856006686
        BFSBoxes(0, 175) = 1181637006
        BFSBoxes(1, 175) = 548689776
        BFSBoxes(2, 175) = -1932175983
        BFSBoxes(3, 175) = -922558900
        BFSBoxes(0, 176) = -1190417183
        BFSBoxes(1, 176) = -1149106736
        BFSBoxes(2, 176) = 296247880
        BFSBoxes(3, 176) = 1970579870
        BFSBoxes(0, 177) = -1216407114
        BFSBoxes(1, 177) = -525738999
        BFSBoxes(2, 177) = 1714227617
        BFSBoxes(3, 177) = -1003338189
        BFSBoxes(0, 178) = -396747006
        BFSBoxes(1, 178) = 166772364
        BFSBoxes(2, 178) = 1251581989
        BFSBoxes(3, 178) = 493813264
        BFSBoxes(0, 179) = 448347421
        BFSBoxes(1, 179) = 195405023
        BFSBoxes(2, 179) = -1584991729
        BFSBoxes(3, 179) = 677966185
        BFSBoxes(0, 180) = -591930749
        BFSBoxes(1, 180) = 1463355134
        BFSBoxes(2, 180) = -1578971493
        BFSBoxes(3, 180) = 1338867538
        BFSBoxes(0, 181) = 1343315457
        BFSBoxes(1, 181) = -1492745222
        BFSBoxes(2, 181) = -1610435132
        BFSBoxes(3, 181) = 233230375
        BFSBoxes(0, 182) = -1694987225
        BFSBoxes(1, 182) = 2000651841
        BFSBoxes(2, 182) = -1017099258
        BFSBoxes(3, 182) = 1638401717
        BFSBoxes(0, 183) = -266896856
        BFSBoxes(1, 183) = -1057650976
        BFSBoxes(2, 183) = 6314154
        BFSBoxes(3, 183) = 819756386
        BFSBoxes(0, 184) = 300326615
        BFSBoxes(1, 184) = 590932579
        BFSBoxes(2, 184) = 1405279636
        BFSBoxes(3, 184) = -1027467724
        BFSBoxes(0, 185) = -1144263082
        BFSBoxes(1, 185) = -1866680610
        BFSBoxes(2, 185) = -335774303
        BFSBoxes(3, 185) = -833020554
        BFSBoxes(0, 186) = 1862657033
        BFSBoxes(1, 186) = 1266418056
        BFSBoxes(2, 186) = 963775037
        BFSBoxes(3, 186) = 2089974820
        BFSBoxes(0, 187) = -2031914401
        BFSBoxes(1, 187) = 1917689273
        BFSBoxes(2, 187) = 448879540
        BFSBoxes(3, 187) = -744572676
        BFSBoxes(0, 188) = -313240200
        BFSBoxes(1, 188) = 150775221
        BFSBoxes(2, 188) = -667058989
        BFSBoxes(3, 188) = 1303187396
        BFSBoxes(0, 189) = 508620638
        BFSBoxes(1, 189) = -1318983944
        BFSBoxes(2, 189) = -1568336679
        BFSBoxes(3, 189) = 1817252668
        BFSBoxes(0, 190) = 1876281319
        BFSBoxes(1, 190) = 1457606340
        BFSBoxes(2, 190) = 908771278
        BFSBoxes(3, 190) = -574175177
        BFSBoxes(0, 191) = -677760460
        BFSBoxes(1, 191) = -1838972398
        BFSBoxes(2, 191) = 1729034894
        BFSBoxes(3, 191) = 1080033504
        BFSBoxes(0, 192) = 976866871
        BFSBoxes(1, 192) = -738527793
        BFSBoxes(2, 192) = -1413318857
        BFSBoxes(3, 192) = 1522871579
        BFSBoxes(0, 193) = 1555064734
        BFSBoxes(1, 193) = 1336096578
        BFSBoxes(2, 193) = -746444992
        BFSBoxes(3, 193) = -1715692610
        BFSBoxes(0, 194) = -720269667
        BFSBoxes(1, 194) = -1089506539
        BFSBoxes(2, 194) = -701686658
        BFSBoxes(3, 194) = -956251013
        BFSBoxes(0, 195) = -1215554709
        BFSBoxes(1, 195) = 564236357
        BFSBoxes(2, 195) = -1301368386
        BFSBoxes(3, 195) = 1781952180
        BFSBoxes(0, 196) = 1464380207
        BFSBoxes(1, 196) = -1131123079
        BFSBoxes(2, 196) = -962365742
        BFSBoxes(3, 196) = 1699332808
        BFSBoxes(0, 197) = 1393555694
        BFSBoxes(1, 197) = 1183702653
        BFSBoxes(2, 197) = -713881059
        BFSBoxes(3, 197) = 1288719814
        BFSBoxes(0, 198) = 691649499
        BFSBoxes(1, 198) = -1447410096
        BFSBoxes(2, 198) = -1399511320
        BFSBoxes(3, 198) = -1101077756
        BFSBoxes(0, 199) = -1577396752
        BFSBoxes(1, 199) = 1781354906
        BFSBoxes(2, 199) = 1676643554
        BFSBoxes(3, 199) = -1702433246
        BFSBoxes(0, 200) = -1064713544
        BFSBoxes(1, 200) = 1126444790
        BFSBoxes(2, 200) = -1524759638
        BFSBoxes(3, 200) = -1661808476
        BFSBoxes(0, 201) = -2084544070
        BFSBoxes(1, 201) = -1679201715
        BFSBoxes(2, 201) = -1880812208
        BFSBoxes(3, 201) = -1167828010
        BFSBoxes(0, 202) = 673620729
        BFSBoxes(1, 202) = -1489356063
        BFSBoxes(2, 202) = 1269405062
        BFSBoxes(3, 202) = -279616791
        BFSBoxes(0, 203) = -953159725
        BFSBoxes(1, 203) = -145557542
        BFSBoxes(2, 203) = 1057255273
        BFSBoxes(3, 203) = 2012875353
        BFSBoxes(0, 204) = -2132498155
        BFSBoxes(1, 204) = -2018474495
        BFSBoxes(2, 204) = -1693849939
        BFSBoxes(3, 204) = 993977747
        BFSBoxes(0, 205) = -376373926
        BFSBoxes(1, 205) = -1640704105
        BFSBoxes(2, 205) = 753973209
        BFSBoxes(3, 205) = 36408145
        BFSBoxes(0, 206) = -1764381638
        BFSBoxes(1, 206) = 25011837
        BFSBoxes(2, 206) = -774947114
        BFSBoxes(3, 206) = 2088578344
        BFSBoxes(0, 207) = 530523599
        BFSBoxes(1, 207) = -1376601957
        BFSBoxes(2, 207) = 1524020338
        BFSBoxes(3, 207) = 1518925132
        BFSBoxes(0, 208) = -534139791
        BFSBoxes(1, 208) = -535190042
        BFSBoxes(2, 208) = 1202760957
        BFSBoxes(3, 208) = -309069157
        BFSBoxes(0, 209) = -388774771
        BFSBoxes(1, 209) = 674977740
        BFSBoxes(2, 209) = -120232407
        BFSBoxes(3, 209) = 2031300136
        BFSBoxes(0, 210) = 2019492241
        BFSBoxes(1, 210) = -311074731
        BFSBoxes(2, 210) = -141160892
        BFSBoxes(3, 210) = -472686964
        BFSBoxes(0, 211) = 352677332
        BFSBoxes(1, 211) = -1997247046
        BFSBoxes(2, 211) = 60907813
        BFSBoxes(3, 211) = 90501309
        BFSBoxes(0, 212) = -1007968747
        BFSBoxes(1, 212) = 1016092578
        BFSBoxes(2, 212) = -1759044884
        BFSBoxes(3, 212) = -1455814870
        BFSBoxes(0, 213) = 457141659
        BFSBoxes(1, 213) = 509813237
        BFSBoxes(2, 213) = -174299397
        BFSBoxes(3, 213) = 652014361
        BFSBoxes(0, 214) = 1966332200
        BFSBoxes(1, 214) = -1319764491
        BFSBoxes(2, 214) = 55981186
        BFSBoxes(3, 214) = -1967506245
        BFSBoxes(0, 215) = 676427537
        BFSBoxes(1, 215) = -1039476232
        BFSBoxes(2, 215) = -1412673177
        BFSBoxes(3, 215) = -861040033
        BFSBoxes(0, 216) = 1307055953
        BFSBoxes(1, 216) = 942726286
        BFSBoxes(2, 216) = 933058658
        BFSBoxes(3, 216) = -1826555503
        BFSBoxes(0, 217) = -361066302
        BFSBoxes(1, 217) = -79791154
        BFSBoxes(2, 217) = 1361170020
        BFSBoxes(3, 217) = 2001714738
        BFSBoxes(0, 218) = -1464409218
        BFSBoxes(1, 218) = -1020707514
        BFSBoxes(2, 218) = 1222529897
        BFSBoxes(3, 218) = 1679025792
        BFSBoxes(0, 219) = -1565652976
        BFSBoxes(1, 219) = -580013532
        BFSBoxes(2, 219) = 1770335741
        BFSBoxes(3, 219) = 151462246
        BFSBoxes(0, 220) = -1281735158
        BFSBoxes(1, 220) = 1682292957
        BFSBoxes(2, 220) = 1483529935
        BFSBoxes(3, 220) = 471910574
        BFSBoxes(0, 221) = 1539241949
        BFSBoxes(1, 221) = 458788160
        BFSBoxes(2, 221) = -858652289
        BFSBoxes(3, 221) = 1807016891
        BFSBoxes(0, 222) = -576558466
        BFSBoxes(1, 222) = 978976581
        BFSBoxes(2, 222) = 1043663428
        BFSBoxes(3, 222) = -1129001515
        BFSBoxes(0, 223) = 1927990952
        BFSBoxes(1, 223) = -94075717
        BFSBoxes(2, 223) = -1922690386
        BFSBoxes(3, 223) = -1086558393
        BFSBoxes(0, 224) = -761535389
        BFSBoxes(1, 224) = 1412390302
        BFSBoxes(2, 224) = -1362987237
        BFSBoxes(3, 224) = -162634896
        BFSBoxes(0, 225) = 1947078029
        BFSBoxes(1, 225) = -413461673
        BFSBoxes(2, 225) = -126740879
        BFSBoxes(3, 225) = -1353482915
        BFSBoxes(0, 226) = 1077988104
        BFSBoxes(1, 226) = 1320477388
        BFSBoxes(2, 226) = 886195818
        BFSBoxes(3, 226) = 18198404
        BFSBoxes(0, 227) = -508558296
        BFSBoxes(1, 227) = -1785185763
        BFSBoxes(2, 227) = 112762804
        BFSBoxes(3, 227) = -831610808
        BFSBoxes(0, 228) = 1866414978
        BFSBoxes(1, 228) = 891333506
        BFSBoxes(2, 228) = 18488651
        BFSBoxes(3, 228) = 661792760
        BFSBoxes(0, 229) = 1628790961
        BFSBoxes(1, 229) = -409780260
        BFSBoxes(2, 229) = -1153795797
        BFSBoxes(3, 229) = 876946877
        BFSBoxes(0, 230) = -1601685023
        BFSBoxes(1, 230) = 1372485963
        BFSBoxes(2, 230) = 791857591
        BFSBoxes(3, 230) = -1608533303
        BFSBoxes(0, 231) = -534984578
        BFSBoxes(1, 231) = -1127755274
        BFSBoxes(2, 231) = -822013501
        BFSBoxes(3, 231) = -1578587449
        BFSBoxes(0, 232) = 445679433
        BFSBoxes(1, 232) = -732971622
        BFSBoxes(2, 232) = -790962485
        BFSBoxes(3, 232) = -720709064
        BFSBoxes(0, 233) = 54117162
        BFSBoxes(1, 233) = -963561881
        BFSBoxes(2, 233) = -1913048708
        BFSBoxes(3, 233) = -525259953
        BFSBoxes(0, 234) = -140617289
        BFSBoxes(1, 234) = 1140177722
        BFSBoxes(2, 234) = -220915201
        BFSBoxes(3, 234) = 668550556
        BFSBoxes(0, 235) = -1080614356
        BFSBoxes(1, 235) = 367459370
        BFSBoxes(2, 235) = 261225585
        BFSBoxes(3, 235) = -1684794075
        BFSBoxes(0, 236) = -85617823
        BFSBoxes(1, 236) = -826893077
        BFSBoxes(2, 236) = -1029151655
        BFSBoxes(3, 236) = 314222801
        BFSBoxes(0, 237) = -1228863650
        BFSBoxes(1, 237) = -486184436
        BFSBoxes(2, 237) = 282218597
        BFSBoxes(3, 237) = -888953790
        BFSBoxes(0, 238) = -521376242
        BFSBoxes(1, 238) = 379116347
        BFSBoxes(2, 238) = 1285071038
        BFSBoxes(3, 238) = 846784868
        BFSBoxes(0, 239) = -1625320142
        BFSBoxes(1, 239) = -523005217
        BFSBoxes(2, 239) = -744475605
        BFSBoxes(3, 239) = -1989021154
        BFSBoxes(0, 240) = 453669953
        BFSBoxes(1, 240) = 1268987020
        BFSBoxes(2, 240) = -977374944
        BFSBoxes(3, 240) = -1015663912
        BFSBoxes(0, 241) = -550133875
        BFSBoxes(1, 241) = -1684459730
        BFSBoxes(2, 241) = -435458233
        BFSBoxes(3, 241) = 266596637
        BFSBoxes(0, 242) = -447948204
        BFSBoxes(1, 242) = 517658769
        BFSBoxes(2, 242) = -832407089
        BFSBoxes(3, 242) = -851542417
        BFSBoxes(0, 243) = 370717030
        BFSBoxes(1, 243) = -47440635
        BFSBoxes(2, 243) = -2070949179
        BFSBoxes(3, 243) = -151313767
        BFSBoxes(0, 244) = -182193321
        BFSBoxes(1, 244) = -1506642397
        BFSBoxes(2, 244) = -1817692879
        BFSBoxes(3, 244) = 1456262402
        BFSBoxes(0, 245) = -1393524382
        BFSBoxes(1, 245) = 1517677493
        BFSBoxes(2, 245) = 1846949527
        BFSBoxes(3, 245) = -1999473716
        BFSBoxes(0, 246) = -560569710
        BFSBoxes(1, 246) = -2118563376
        BFSBoxes(2, 246) = 1280348187
        BFSBoxes(3, 246) = 1908823572
        BFSBoxes(0, 247) = -423180355
        BFSBoxes(1, 247) = 846861322
        BFSBoxes(2, 247) = 1172426758
        BFSBoxes(3, 247) = -1007518822
        BFSBoxes(0, 248) = -911584259
        BFSBoxes(1, 248) = 1655181056
        BFSBoxes(2, 248) = -1155153950
        BFSBoxes(3, 248) = 901632758
        BFSBoxes(0, 249) = 1897031941
        BFSBoxes(1, 249) = -1308360158
        BFSBoxes(2, 249) = -1228157060
        BFSBoxes(3, 249) = -847864789
        BFSBoxes(0, 250) = 1393639104
        BFSBoxes(1, 250) = 373351379
        BFSBoxes(2, 250) = 950779232
        BFSBoxes(3, 250) = 625454576
        BFSBoxes(0, 251) = -1170726756
        BFSBoxes(1, 251) = -146354570
        BFSBoxes(2, 251) = 2007998917
        BFSBoxes(3, 251) = 544563296
        BFSBoxes(0, 252) = -2050228658
        BFSBoxes(1, 252) = -1964470824
        BFSBoxes(2, 252) = 2058025392
        BFSBoxes(3, 252) = 1291430526
        BFSBoxes(0, 253) = 424198748
        BFSBoxes(1, 253) = 50039436
        BFSBoxes(2, 253) = 29584100
        BFSBoxes(3, 253) = -689184263
        BFSBoxes(0, 254) = -1865090967
        BFSBoxes(1, 254) = -1503863136
        BFSBoxes(2, 254) = 1057563949
        BFSBoxes(3, 254) = -1039604065
        BFSBoxes(0, 255) = -1219600078
        BFSBoxes(1, 255) = -831004069
        BFSBoxes(2, 255) = 1469046755
        BFSBoxes(3, 255) = 985887462
        ' These copies must come after every table assignment, since each keying in ASCIICheev
        ' restores the tables from them.
        Array.Copy(BFBoxes, InitBFBoxes, BFBoxes.Length)
        Array.Copy(BFSBoxes, InitBFSBoxes, BFSBoxes.Length)
    End Sub

    ''' <summary>
    ''' Both parameters are ByRef, and one call fills buffer and may also rewrite Stringa, so the
    ''' caller sees both outputs.
    ''' </summary>
    Public Sub ConvertiStringaASCIIOppureHexInBuffer(ByRef Stringa As String, ByRef buffer() As Byte)

        ' When the mask call returns something other than Stringa, the text is treated as
        ' characters: its US-ASCII bytes go into buffer, and Stringa is rewritten in place as
        ' their hex form. Otherwise Stringa is read as hex digits into buffer.
        If LandaVik.StringModule.MASCHERA_INPUT_STRINGA_CUSTOM(Stringa, "0123456789ABCDEF", "") <> Stringa Then
            ' US-ASCII turns any character above 127 into '?', so such characters come out of the
            ' hex step as "3F".
            buffer = Encoding.GetEncoding(20127).GetBytes(Stringa)
            Stringa = ""
            For i As Integer = 1 To buffer.Length
                ' Hex gives uppercase digits without padding, so "00" is prefixed and the last two
                ' characters are kept. Byte 10 becomes "0A" and 255 becomes "FF", so "Hi" becomes
                ' "4869".
                Dim t1 As String = Right("00" & Hex(buffer(i - 1)), 2)
                Stringa &= t1
            Next
        Else
            ' The size is Length / 2 rounded by CInt, which rounds halves to even. 8 digits give 4
            ' bytes, 5 digits give 2 bytes, and 7 digits give 4 bytes, with the last of those
            ' staying 0 because the loop only reads whole pairs. An empty string gives an empty
            ' array.
            ReDim buffer(CInt(Stringa.Length / 2) - 1)
            For i As Integer = 1 To Stringa.Length - 1 Step 2
                ' (i - 1) / 2 is exact because i is always odd, so the pair starting at position 1
                ' goes to index 0 and the pair at position 3 goes to index 1.
                buffer(CInt((i - 1) / 2)) = CByte(Val("&h" & Mid(Stringa, i, 2)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Decodes as US-ASCII, where bytes above 127 become '?'.
    ''' </summary>
    Public Sub ConvertiBufferInStringaASCII(ByVal Buffone() As Byte, ByRef Stringa As String)
        Stringa = Encoding.GetEncoding(20127).GetString(Buffone)

    End Sub

    ''' <summary>
    ''' Decrypts Buffone with a new instance, so the tables, key and Progress handlers of this
    ''' instance are not involved. The fixed key is always applied from the starting tables. Buffone
    ''' is ByRef: on success it is replaced by the shorter payload array from DimmiByte, and when
    ''' the length prefix is rejected it still holds the deciphered bytes.
    ''' </summary>
    Public Function Sproteggi(ByRef Buffone() As Byte) As Boolean

        Dim ObjBF As BlowFishEncryptionWith1252Encoding
        ObjBF = New BlowFishEncryptionWith1252Encoding
        Sproteggi = False

        ' SetKey always returns the same non-empty string, so this test always passes and the
        ' result depends only on DimmiByte.
        Dim TT As String = SetKey()
        If TT <> "" Then
            If ObjBF.DimmiByte(Buffone, TT) Then
                Sproteggi = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns a fixed key string assembled from single characters. It does not key any instance
    ''' itself; Sproteggi passes the string to DimmiByte, which applies it.
    ''' </summary>
    Public Function SetKey() As String
        SetKey = "S" & "p" & "e" & "c" & "i" & "a" & "l" & " " & "R" & "e" & "s" & "e" & "t"
    End Function
End Class
