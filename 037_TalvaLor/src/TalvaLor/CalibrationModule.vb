' Saves a downloaded calibration memory buffer to disk, with the format chosen by the destination
' file's extension: an XML DataSet wrapping base64 data, raw binary, a decimal text table, Intel
' HEX built in this module, or Motorola S-records produced by a native library. SalvaBufferSRecord
' pads or truncates the buffer to a flash address range and picks an address width, optionally
' through a dialog, before handing it to SalvaBuffer. For HEX output, SalvaBuffer writes the
' buffer to a temporary file, and Bin2Hex reads it back, filling a shared RigaType array and a
' running count through CreaRiga and CalcoloChecksumHEX. The HEX and S-record branches both use
' the same fixed temporary file name. Other helpers map calibration categories to extensions,
' query calibration-type tables, split a table name into name, date and time, and build tree nodes
' for a combo.
Imports System.IO
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports System.Runtime.InteropServices
Namespace TalvaLor
Public Module CalibrationModule


#Region "TIPI - TYPES"
    ''' <summary>
    ''' One Intel HEX record: Size is the number of data bytes, the low 16 bits of StartAddress form
    ''' the address field, recordtype is 0 for data or 4 for an extended linear address, and
    ''' checkSum is the final byte. Init must run before memoryValue is written, because the array
    ''' is otherwise Nothing; it gives 16 slots, the most any data row here holds. EndAddress is
    ''' filled in but never written out by Bin2Hex.
    ''' </summary>
    Public Structure RigaType
        Dim StartAddress As ULong
        Dim EndAddress As ULong

        Dim Size As UShort
        Dim memoryValue() As Byte
        Dim recordtype As Byte
        Dim checkSum As Byte

        Sub Init()
            ReDim memoryValue(&HF)
        End Sub
    End Structure


#End Region

    Public Function SalvaBuffer(
                               ByVal StartAddressRAM As ULong,
                               ByVal filedestinazione As String,
                               ByVal BufferTabella_Scaricata() As Byte,
                               ByVal sizeAddressSpace_in As Integer,
                               ByVal Binary_Format As Boolean,
                               ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String,
                               ByVal DescriptorName As String,
                               ByVal extra_CUSTOM_CALIBRATION_EXTENSION_WITH_STARTING_DOT As String,
                               ByRef errormessage As String
                               ) As Boolean

        ' The existing destination is removed first, so if a later branch fails the previous file
        ' is already gone.
        If File.Exists(filedestinazione) Then My.Computer.FileSystem.DeleteFile(filedestinazione)

        Dim nomefileBase As String = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(filedestinazione)
        ' The comparisons below are case-sensitive against upper-case literals with a leading dot,
        ' so the extension must come back in upper case to match a branch. An unmatched extension
        ' falls through to the final False.
        Dim estens As String = "." & LandaVik.FileModule.GetExtension(filedestinazione)

        If estens = ".LRNX" OrElse estens = ".ECFX" OrElse estens = ".TABX" Then


            Try

                Dim isodepoch As String

                ' The whole buffer is stored as a single base64 string in the Data column of one
                ' row.
                isodepoch = Convert.ToBase64String(BufferTabella_Scaricata)

                Dim ds As New DataSet


                ds.DataSetName = Path.GetFileNameWithoutExtension(filedestinazione)
                Dim dt As DataTable = ds.Tables.Add("CDFA")
                Dim cdfanotes As String = ""

                dt.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("DeviceName", 10, Nothing))
                dt.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Descriptor", 10, Nothing))
                dt.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Notes", 10, Nothing))
                dt.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Data", 10, Nothing))
                Dim dr As DataRow
                dr = dt.NewRow


                dr("DeviceName") = Path.GetFileName(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                dr("Descriptor") = DescriptorName
                ' Notes holds the base64 of the UTF-8 bytes of cdfanotes, which nothing here sets.
                dr("Notes") = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cdfanotes))
                dr("Data") = isodepoch
                dt.Rows.Add(dr)

                ' WriteSchema embeds the table schema in the XML, so reading the file back
                ' restores the four columns.
                ds.WriteXml(filedestinazione, XmlWriteMode.WriteSchema)

            Catch ex As Exception
                ' Any failure while building or writing the XML returns False and leaves
                ' errormessage as it was.
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                Return False
            End Try

            Return True


        ElseIf estens = ".LRN" OrElse estens = ".ECF" OrElse estens = ".TAB" OrElse estens = extra_CUSTOM_CALIBRATION_EXTENSION_WITH_STARTING_DOT Then


            ' The same extensions are written either as raw bytes or as the decimal text table,
            ' depending on Binary_Format.
            If Binary_Format Then
                My.Computer.FileSystem.WriteAllBytes(filedestinazione, BufferTabella_Scaricata, False)
            Else
                If Not ScriviFileTabellaDaBuffer(filedestinazione, BufferTabella_Scaricata) Then Return False
            End If

            Return True


        ElseIf estens = ".BIN" Then


            My.Computer.FileSystem.WriteAllBytes(filedestinazione, BufferTabella_Scaricata, False)

            Return True



        ElseIf estens = ".HEX" Then


            ' The ULong start address is narrowed to UInt32; under VB's default integer overflow
            ' checks, values above UInt32.MaxValue raise an OverflowException.
            Dim StartPointer As UInt32 = StartAddressRAM
            Dim esito As Integer

            ' Bin2Hex works from a file, so the buffer goes to a fixed file in the temp directory
            ' first. The S-record branches reuse the same path.
            Dim FileTempHex As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"

            My.Computer.FileSystem.WriteAllBytes(FileTempHex, BufferTabella_Scaricata, False)
            esito = Bin2Hex(FileTempHex, filedestinazione, StartPointer)

            If esito = 0 Then Return True
            ' A nonzero code is reported as " (n)"; Trim removes the leading space that Str adds
            ' to positive numbers.
            errormessage = " (" & Trim(Str(esito)) & ")"
            Return False


        ElseIf estens = ".S19" Then


            ' sizeAddressSpace_in is passed as the third library argument. When called from
            ' SalvaBufferSRecord it is the width index plus 2, that is 2, 3 or 4 address bytes.
            Dim lung As UInt32 = sizeAddressSpace_in
            Dim StartPointer As UInt32 = StartAddressRAM
            Dim esito As Integer

            ' The 255-space string gives data2s19_getError room to write its message. VB Declare
            ' passes a ByVal String as ANSI text and copies the callee's changes back.
            Dim msg As String = Space(255)
            Dim lung_msg As Integer = 255

            Dim FileTempBIN As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"
            My.Computer.FileSystem.WriteAllBytes(FileTempBIN, BufferTabella_Scaricata, False)

            ' The native call takes the temp binary, the destination, the address width, the start
            ' address and two zero arguments, and returns 0 on success.
            esito = data2s19_bin2SRecord(FileTempBIN, filedestinazione, lung, StartPointer, 0, 0)

            If esito = 0 Then Return True
            data2s19_getError(esito, msg, lung_msg)
            ' The returned message is cleaned and the numeric code is appended in parentheses.
            errormessage = LandaVik.StringModule.PULISCI_STRINGA(msg, False, False) & " (" & Trim(Str(esito)) & ")"
            Return False

        ElseIf estens = ".S28" Then


            Dim lung As UInt32 = sizeAddressSpace_in
            Dim StartPointer As UInt32 = StartAddressRAM
            Dim esito As Integer

            Dim msg As String = Space(255)
            Dim lung_msg As Integer = 255


            Dim FileTempBIN As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"
            My.Computer.FileSystem.WriteAllBytes(FileTempBIN, BufferTabella_Scaricata, False)

            ' The arguments match the .S19 branch, so the output differs only through
            ' sizeAddressSpace_in.
            esito = data2s19_bin2SRecord(FileTempBIN, filedestinazione, lung, StartPointer, 0, 0)

            If esito = 0 Then Return True
            data2s19_getError(esito, msg, lung_msg)
            errormessage = LandaVik.StringModule.PULISCI_STRINGA(msg, False, False) & " (" & Trim(Str(esito)) & ")"
            Return False

        ElseIf estens = ".S37" Then


            Dim lung As UInt32 = sizeAddressSpace_in
            Dim StartPointer As UInt32 = StartAddressRAM
            Dim esito As Integer

            Dim msg As String = Space(255)
            Dim lung_msg As Integer = 255

            Dim FileTempBIN As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"
            My.Computer.FileSystem.WriteAllBytes(FileTempBIN, BufferTabella_Scaricata, False)

            ' Same call again; only lung and StartPointer vary between callers.
            esito = data2s19_bin2SRecord(FileTempBIN, filedestinazione, lung, StartPointer, 0, 0)

            If esito = 0 Then Return True
            data2s19_getError(esito, msg, lung_msg)
            errormessage = LandaVik.StringModule.PULISCI_STRINGA(msg, False, False) & " (" & Trim(Str(esito)) & ")"
            Return False

        End If

        ' No branch matched, so nothing is written and errormessage is left unchanged.
        Return False

    End Function

    ''' <summary>
    ''' Fits the buffer to the inclusive flash range, derives the smallest S-record address width
    ''' that can reach its end, lets FileIndex or a dialog override it, and then saves through
    ''' SalvaBuffer. The output format comes from the extension of nuovo_nome_completo; Estensione
    ''' only affects the width choice. It returns False on cancel or on a save failure, and sets
    ''' ErroreDuranteIlSalvataggio only in the save-failure case.
    ''' </summary>
    Public Function SalvaBufferSRecord(
                                      ByVal Estensione As String,
                                      ByVal StartAddressFlash As ULong,
                                      ByVal StopAddressFlash As ULong,
                                      ByVal Buffer_in() As Byte,
                                      ByVal riempimento As Byte,
                                      ByVal nuovo_nome_completo As String,
                                      ByVal FileIndex As Integer,
                                      ByRef SizeAddressSpaceIndex As Integer,
                                      ByRef ErroreDuranteIlSalvataggio As Boolean,
                                      ByRef ErrorMessage As String,
                                      ByVal ApplicationMenu As DataSet,
                                      ByVal LinguaSel As String,
                                      Optional ByVal domandaPerModificareAddressSpaceIndex As Boolean = False) As Boolean


        Dim cancel As Boolean

        ' The freshly sized array is replaced by a reference to Buffer_in. ReDim Preserve below
        ' then allocates a new array, so the caller's array is not changed.
        Dim buffer(Buffer_in.Length - 1) As Byte
        buffer = Buffer_in

        ' Inclusive range: Start &H1000 and Stop &H10FF give 256 bytes. Longer input is truncated
        ' to this size and shorter input is padded.
        Dim Buf_Size As Integer = StopAddressFlash - StartAddressFlash + 1

        ReDim Preserve buffer(Buf_Size - 1)

        ' Runs only when Buffer_in is shorter than the range, filling the tail with riempimento.
        For i As Integer = Buffer_in.Length To Buf_Size - 1
            buffer(i) = riempimento
        Next

        ErroreDuranteIlSalvataggio = False

        If StartAddressFlash >= 0 Then

            Dim MinIndex As Integer = 0
            Dim SRecordSizeAddressSpace As Integer = 0

            ' For HEX no width is chosen, so SizeAddressSpaceIndex keeps the caller's value, which
            ' SalvaBuffer's HEX branch ignores.
            If UCase("." & Estensione) <> ".HEX" Then

                ' Estensione arrives without a dot. Extensions other than these three leave the
                ' index at 0.
                Select Case UCase("." & Estensione)
                    Case ".S19"
                        '--------------------------------------- S19 ------------------------------------------------

                        SRecordSizeAddressSpace = 0

                        '0---> 2 Bytes
                        '1---> 3 Bytes
                        '2---> 4 Bytes
                        '3---> 5 Bytes

                    Case ".S28"
                        '--------------------------------------- S28 ------------------------------------------------
                        SRecordSizeAddressSpace = 1

                    Case ".S37"
                        '--------------------------------------- S37 ------------------------------------------------
                        SRecordSizeAddressSpace = 2

                End Select

                ' The end of the range decides the minimum width. For example, Start &HF000 with
                ' 8192 bytes ends at &H11000, which is above &H10000, so MinIndex becomes 1
                ' (3-byte addresses); anything above &H1000000 needs index 2.
                If StartAddressFlash + Buf_Size > 2 ^ 16 Then MinIndex = 1

                If StartAddressFlash + Buf_Size > 2 ^ 24 Then MinIndex = 2

                ' A format whose width is too small for the range, such as S19 at MinIndex 1, is
                ' widened.
                If SRecordSizeAddressSpace < MinIndex Then
                    SRecordSizeAddressSpace = MinIndex
                End If

                ' FileIndex wins only inside MinIndex..2. With MinIndex 1, a FileIndex of 0 is
                ' ignored, a FileIndex of 2 is used, and negative values are always ignored.
                If FileIndex >= MinIndex And FileIndex <= 2 Then
                    SRecordSizeAddressSpace = FileIndex
                End If


                SizeAddressSpaceIndex = SRecordSizeAddressSpace

                If domandaPerModificareAddressSpaceIndex Then
                    ' The dialog starts at the computed index, offers nothing below MinIndex, and
                    ' its result replaces the output.
                    SizeAddressSpaceIndex = CustomAddressSpace(ApplicationMenu, LinguaSel, SRecordSizeAddressSpace, MinIndex, cancel)
                End If

            End If


            ' cancel stays False unless the dialog set it.
            If cancel Then Return False


            ' Adding 2 turns the index into an address byte count. The empty descriptor arguments
            ' matter only for the XML branch.
            If Not SalvaBuffer(StartAddressFlash, nuovo_nome_completo, buffer, SizeAddressSpaceIndex + 2, False, "", "", "", ErrorMessage) Then
                ErroreDuranteIlSalvataggio = True
                Return False
            End If


            Return True
        End If


        Return False
    End Function


    ''' <summary>
    ''' Writes each byte in decimal, right-aligned in a 4-character field, 8 values per CRLF line.
    ''' Str(5) gives " 5", padding gives "    5" and Right keeps "   5"; 255 becomes " 255". An
    ''' empty array writes an empty file, and any exception returns False.
    ''' </summary>
    Public Function ScriviFileTabellaDaBuffer(ByVal FILECOMPLETO As String, ByVal BufferTabella_0Based() As Byte) As Boolean

        Try

            Dim si As New Text.StringBuilder
            Dim ll As New Text.StringBuilder
            Dim x As String
            For i = 0 To UBound(BufferTabella_0Based)
                x = "   " & Str((BufferTabella_0Based(i)))
                ll.Append(Right(x, 4))
                ' After every eighth value the line is flushed and the line builder is reset.
                If (i + 1) Mod 8 = 0 Then
                    si.Append(ll)
                    si.Append(vbCrLf)
                    ll.Length = 0
                End If
            Next
            ' Flushes the partial last line; 10 bytes give a second line of 2 values.
            If ll.Length > 0 Then
                si.Append(ll)
                si.Append(vbCrLf)
                ll.Length = 0
            End If

            File.WriteAllText(FILECOMPLETO, si.ToString)
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Native S-record writer. The call sites pass input file, output file, address width, start
    ''' address and two zeros, and treat 0 as success.
    ''' </summary>
    Private Declare Function data2s19_bin2SRecord Lib "lib_data2s19.dll" _
        (ByVal p0 As String _
        , ByVal p1 As String _
        , ByVal p2 As UInteger _
        , ByVal p3 As UInteger _
        , ByVal p4 As UInteger _
        , ByVal p5 As UInteger) As Integer

    ''' <summary>
    ''' Writes the text for error code p0 into p1, with p2 giving the buffer length the caller
    ''' allocated.
    ''' </summary>
    Private Declare Sub data2s19_getError Lib "lib_data2s19.dll" _
        (ByVal p0 As Integer _
        , ByVal p1 As String _
        , ByVal p2 As Integer)


    ''' <summary>
    ''' Reads the binary back, cuts it into data records of up to 16 consecutive bytes starting at
    ''' startAddress, and inserts a type-04 record whenever the upper 16 address bits change. It
    ''' then writes every record plus the end-of-file record. It returns 0 once written, and read or
    ''' write failures propagate as exceptions.
    ''' </summary>
    Public Function Bin2Hex(ByVal filetmp As String, ByVal filedestinazione As String, ByVal startAddress As ULong) As Integer


        Dim rese As Integer = 0

        Dim bufferRiferimento() As Byte
        bufferRiferimento = File.ReadAllBytes(filetmp)

        Dim Righe_Array() As RigaType
        Dim Righe_Count As Integer = 0
        ' One slot is reserved per input byte; records are filled by index and the array is
        ' trimmed after the loop.
        ReDim Righe_Array(bufferRiferimento.Length - 1)

        Dim paging As UShort = 0
        Dim RowIndex As Integer = 0
        Dim RowStartAddress As ULong = 0
        Dim RowEndAddress As ULong = 0
        ' BufferRiga collects the bytes of the row being built, and RowIndex is how many it holds.
        Dim BufferRiga(&HF) As Byte
        For i = 0 To bufferRiferimento.Length - 1

            BufferRiga(RowIndex) = bufferRiferimento(i)

            Dim Address As UInt32 = startAddress + i

            If RowIndex = 0 Then RowStartAddress = Address

            RowEndAddress = Address

            ' Within the first 64 KiB paging stays 0, so no type-04 record is emitted there.
            If Address > &HFFFF& Then

                ' The page is the upper 16 bits: &H12345 gives page &H0001.
                Address = Address >> 16
                Dim current_paging As UShort = Address And &HFFFF&
                If current_paging <> paging Then

                    ' The current byte already sits at BufferRiga(RowIndex), but RowIndex excludes
                    ' it, so CreaRiga flushes only the earlier bytes. The current byte then moves
                    ' to slot 0 and starts a new row, so no data record spans a page boundary.
                    If RowIndex > 0 Then
                        CreaRiga(Righe_Array, Righe_Count, RowIndex, BufferRiga, RowStartAddress, RowEndAddress)
                        BufferRiga(0) = bufferRiferimento(i)
                        RowIndex = 0
                        RowStartAddress = startAddress + i
                    End If
                    ' The type-04 record is appended after the flushed row, so it comes before the
                    ' data of the new page.
                    Righe_Count += 1
                    Righe_Array(Righe_Count - 1).Init()
                    Righe_Array(Righe_Count - 1).Size = 2
                    Righe_Array(Righe_Count - 1).recordtype = 4
                    Righe_Array(Righe_Count - 1).StartAddress = &H0&
                    Righe_Array(Righe_Count - 1).EndAddress = &H0&


                    ' Splits the page into two bytes: &H12 becomes "0012", giving &H00 and &H12. A
                    ' start of &H10000 yields ":020000040001F9".
                    Dim str As String = Hex(current_paging).PadLeft(4, "0")
                    Righe_Array(Righe_Count - 1).memoryValue(0) = Val("&h" & str.Substring(0, 2))
                    Righe_Array(Righe_Count - 1).memoryValue(1) = Val("&h" & str.Substring(2, 2))

                    CalcoloChecksumHEX(Righe_Array(Righe_Count - 1))

                    paging = current_paging

                End If

            End If

            ' This counts the current byte, including one just moved to slot 0.
            RowIndex += 1
            ' Rows are 16 consecutive bytes from startAddress and are not aligned to 16-byte
            ' address boundaries.
            If RowIndex = 16 Then
                CreaRiga(Righe_Array, Righe_Count, RowIndex, BufferRiga, RowStartAddress, RowEndAddress)
                RowIndex = 0

            End If

        Next

        If RowIndex > 0 Then
            CreaRiga(Righe_Array, Righe_Count, RowIndex, BufferRiga, RowStartAddress, RowEndAddress)
        End If

        ' Trims to the records actually built. Empty input gives a zero-length array, so the file
        ' holds only the end-of-file record.
        ReDim Preserve Righe_Array(Righe_Count - 1)

        Dim h As String = ""
        Dim v As String = ""
        For i = 0 To UBound(Righe_Array)

            ' Count, address and type as hex. Right keeps the low 16 bits of the address, so
            ' &H12345 is written as "2345".
            v = ":" & Right("00" & Hex(Righe_Array(i).Size), 2) _
            & Right(New String("0", 4) & Hex(Righe_Array(i).StartAddress), 4) _
            & Right("00" & Hex(Righe_Array(i).recordtype), 2)

            For j = 0 To Righe_Array(i).Size - 1
                v += Right("00" & Hex(Righe_Array(i).memoryValue(j)), 2)
            Next

            v += Right("0000" & Hex(Righe_Array(i).checkSum), 2)


            h += v & vbCrLf

        Next

        '--------------------

        v = ":00000001FF"
        ' End-of-file record, written without a trailing CRLF.
        h += v

        File.WriteAllText(filedestinazione, h)

        Return rese

    End Function


    ''' <summary>
    ''' Arrays are reference types, so writes through the ByVal Righe land in the caller's array,
    ''' while the ByRef count advances. It copies the first indiceDiRiga bytes into a new type-0
    ''' record at index Righe_Count - 1.
    ''' </summary>
    Public Sub CreaRiga(ByVal Righe() As RigaType, ByRef Righe_Count As Integer, ByVal indiceDiRiga As Integer, ByVal BufferRiga() As Byte, ByVal StartAddressRiga As ULong, ByVal EndAddressRiga As ULong)

        Righe_Count += 1
        Righe(Righe_Count - 1).Init()
        Righe(Righe_Count - 1).Size = indiceDiRiga
        Righe(Righe_Count - 1).recordtype = 0
        Righe(Righe_Count - 1).StartAddress = StartAddressRiga
        Righe(Righe_Count - 1).EndAddress = EndAddressRiga


        For i = 1 To Righe(Righe_Count - 1).Size
            Righe(Righe_Count - 1).memoryValue(i - 1) = BufferRiga(i - 1)
        Next

        CalcoloChecksumHEX(Righe(Righe_Count - 1))

    End Sub


    ''' <summary>
    ''' Sums the count, the two low address bytes, the type and the data bytes, then keeps the low
    ''' byte of &amp;H10000 minus the sum, so all bytes of the record sum to 0 mod 256. A 1-byte
    ''' record at &amp;H0010 holding &amp;H41 sums to &amp;H52, and &amp;HFFAE gives checksum
    ''' &amp;HAE. The sum stays far below &amp;H10000, so the subtraction never wraps.
    ''' </summary>
    Public Sub CalcoloChecksumHEX(ByRef riga As RigaType)

        Dim checkSum As UInteger = 0

        checkSum += riga.Size

        Dim data_34_indirizzosome() As Byte
        ' On a little-endian machine bytes 0 and 1 are the low two address bytes, the ones in the
        ' address field.
        data_34_indirizzosome = BitConverter.GetBytes(riga.StartAddress)

        For i = 1 To 0 Step -1
            checkSum += data_34_indirizzosome(i)
        Next


        checkSum += riga.recordtype

        For i = 0 To riga.Size - 1
            checkSum += riga.memoryValue(i)
        Next

        checkSum = &HFFFF& - checkSum + 1

        data_34_indirizzosome = BitConverter.GetBytes(checkSum)

        ' Byte 0 is the low byte of the result on a little-endian machine.
        riga.checkSum = data_34_indirizzosome(0)

    End Sub


    ''' <summary>
    ''' The settings record is a value type, since its fields are set right after assigning Nothing.
    ''' The form therefore holds its own copy, and the result and cancel flag are read back from
    ''' frm.frmAddressSpace_var, not the local. ShowDialog blocks until the user closes the form,
    ''' and the form is disposed afterwards.
    ''' </summary>
    Public Function CustomAddressSpace(ByVal mainmenu As DataSet, ByVal Linguasel As String, ByVal defaultindex As Integer, ByVal firstavailableindex As Integer, ByRef cancel As Boolean) As Integer

        Dim frmAddressSpace_Var As GallaNor.EvneZa.FrmAddressSpace_var_type
        frmAddressSpace_Var = Nothing

        frmAddressSpace_Var.FirstAvailableIndex = firstavailableindex
        frmAddressSpace_Var.DefaultIndex = defaultindex
        frmAddressSpace_Var.cancel = False

        Dim frm As New IxneLor.FrmAddressSpace
        frm.frmAddressSpace_var = frmAddressSpace_Var

        frm.CaricoValori(mainmenu, Linguasel)
        frm.ShowDialog()

        CustomAddressSpace = frm.frmAddressSpace_var.ResultIndex
        cancel = frm.frmAddressSpace_var.cancel

        frm.Dispose()

    End Function

    ''' <summary>
    ''' Splits a name such as "Mappa A 11-22 33:44" into name "Mappa A", date "11-22" and hour
    ''' "33:44" by testing space-delimited tokens from the right. If nothing matches, the whole
    ''' trimmed string is the name.
    ''' </summary>
    Public Sub IsolaPartiNomeTabella(ByVal NomeCompleto As String, ByRef NomeTabella As String, ByRef DataTabella As String, ByRef OraTabella As String)

        Dim TabellaDate As String
        Dim TabellaHour As String

        NomeTabella = ""
        DataTabella = ""
        OraTabella = ""

        TabellaDate = ""
        TabellaHour = ""

        Dim j As Integer = Len(NomeCompleto)

        If j = 0 Then

            Exit Sub

        End If

        Dim ll As String = ""


        ' Stays at j+1 when no token is accepted, so the name copy takes every character.
        Dim inizioParoleIndex As Integer = j + 1

        ' ll accumulates characters since the last accepted token. A token matching neither mask
        ' is not cleared, so it stays joined to the words on its left.
        For i = j To 1 Step -1

            Dim a As String = Mid(NomeCompleto, i, 1)

            ll = a & ll

            ' Tokens are tested only on reaching a character with code 32 (ASCII space), so the
            ' leftmost token is never tested: "33:44" alone stays the name.
            If LandaVik.StringModule.ASCASCII(a) = 32 Then

                Dim s1 As String = LandaVik.StringModule.PULISCI_STRINGA(ll, False, False).Trim

                ' The hour is tested first, so a token of digits only also counts as the hour when
                ' none has been found yet.
                If s1 <> "" AndAlso TabellaHour = "" AndAlso LandaVik.StringModule.MASCHERA_INPUT_STRINGA_CUSTOM(s1, "0123456789:.", "") = s1 Then

                    TabellaHour = s1

                    ll = ""

                    If inizioParoleIndex > i Then inizioParoleIndex = i

                End If

                ' Requiring ll <> "" stops a token just taken as the hour from also being taken as
                ' the date.
                If s1 <> "" AndAlso ll <> "" AndAlso TabellaDate = "" AndAlso LandaVik.StringModule.MASCHERA_INPUT_STRINGA_CUSTOM(s1, "0123456789-/", "") = s1 Then

                    TabellaDate = s1

                    ll = ""

                    If inizioParoleIndex > i Then inizioParoleIndex = i

                End If

            End If

        Next

        ' The name is everything before the leftmost accepted token's leading space.
        For i = 1 To inizioParoleIndex - 1

            Dim a As String = Mid(NomeCompleto, i, 1)

            NomeTabella = NomeTabella & a

        Next

        NomeTabella = Trim(NomeTabella)
        DataTabella = Trim(TabellaDate)
        OraTabella = Trim(TabellaHour)

    End Sub

    ''' <summary>
    ''' Returns calibration types of the category sorted by sortstring, narrowed to ID = the custom
    ''' extension when one is given. ".abc." becomes "ABC" after dots are stripped, and single
    ''' quotes are doubled for the filter syntax.
    ''' </summary>
    Public Function GetCalibrationTypesBasedOnCategoryAndOptionallyCustomExtension(ByVal tabellaMemoryMap As DataTable, ByVal categoria As LandaVik.LorneNex.SoftwareCategory, ByVal customCalibrationExtension As String, ByVal sortstring As String) As DataRow()

        Dim rese() As DataRow
        ReDim rese(-1)

        customCalibrationExtension = customCalibrationExtension.ToUpper.Trim("."c)

        ' Str yields the category's numeric value with a leading space, which Trim removes.
        Dim criterio As String = "CalibrationType = " & Trim(Str(categoria))

        If customCalibrationExtension <> "" Then
            criterio &= " AND ID = '" & Replace(customCalibrationExtension, "'", "''") & "'"
        End If

        rese = tabellaMemoryMap.Select(criterio, sortstring)

        GetCalibrationTypesBasedOnCategoryAndOptionallyCustomExtension = rese

    End Function

    ''' <summary>
    ''' Returns the CustomDescriptorCalibrationExtension of the single CalibrationTypes row whose ID
    ''' matches. Zero or duplicate matches, or a missing column, leave "".
    ''' </summary>
    Public Sub GetCustomExtensionBasedOnDescriptorName(ByVal db As DataSet, ByVal descrittoreSelezionato As String, ByRef forcedExtension As String)
        forcedExtension = ""

        Dim crit As String
        crit = "ID='" & Replace(descrittoreSelezionato, "'", "''") & "'"

        Dim righe3() As DataRow = db.Tables("CalibrationTypes").Select(crit)

        If righe3.Length = 1 AndAlso righe3(0).Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then
            forcedExtension = LandaVik.StringModule.StringaNonNull(righe3(0)("CustomDescriptorCalibrationExtension"))
        End If

    End Sub


    ''' <summary>
    ''' The three fixed categories map to the extensions SalvaBuffer writes without an X. Any other
    ''' category uses the custom extension normalised with a leading dot and upper case, or "" if
    ''' none is given.
    ''' </summary>
    Public Function GetStandardCalibrationExtensonBasedOnCategoryandExtraCustomExtension(ByVal submode As LandaVik.LorneNex.SoftwareCategory, ByVal extraCustomExtension As String) As String

        Dim AdditionalExtension As String = ""

        Select Case submode

            Case LandaVik.LorneNex.SoftwareCategory.systemArea

                AdditionalExtension = Trim(".TAB")

            Case LandaVik.LorneNex.SoftwareCategory.parameters

                AdditionalExtension = Trim(".LRN")

            Case LandaVik.LorneNex.SoftwareCategory.software

                AdditionalExtension = Trim(".ECF")

            Case Else

                If extraCustomExtension <> "" Then

                    AdditionalExtension = LandaVik.FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(Trim(extraCustomExtension).ToUpper)

                End If

        End Select

        Return AdditionalExtension

    End Function

    ''' <summary>
    ''' Builds a node with up to three named cells (cname, cdesc, cindex) in that order and returns
    ''' it, also assigning it to nuovonodo. The combo supplies only the font family; the node is not
    ''' added to it here.
    ''' </summary>
    Public Function AggiungiNodoCalibrazione(ByVal CalibrationComboBox As ComboTree,
                                             ByVal screenBasedMultiplier As Single,
                                             ByRef nuovonodo As Node,
                                             ByVal calname As String,
                                             ByVal caldesc As String,
                                             ByVal cindex As String,
                                             ByVal forecolor As System.Drawing.Color,
                                             Optional ByVal VisibilityDictionary As Dictionary(Of String, Boolean) = Nothing
                                             ) As Node


        nuovonodo = New Node
        nuovonodo.Style = New ElementStyle

        ' The font size is derived from the screen-based multiplier.
        nuovonodo.Style.Font = New System.Drawing.Font(CalibrationComboBox.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(screenBasedMultiplier))


        Dim cel As Cell
        Dim isFirst As Integer = 0

        Dim isVisible As Boolean

        isVisible = False
        ' isVisible True means the cell is omitted. That happens only when the dictionary maps the
        ' cell name to False; a missing key or a null dictionary shows the cell.
        If VisibilityDictionary IsNot Nothing Then

            Dim CellName As String = "cname"

            If VisibilityDictionary.ContainsKey(CellName) AndAlso VisibilityDictionary.Item(CellName) = False Then
                isVisible = True
            End If

        End If

        If Not isVisible Then
            cel = New Cell()
            cel.StyleNormal = New ElementStyle
            cel.StyleNormal.TextColor = forecolor
            cel.Name = "cname"
            cel.Text = calname
            ' The first shown cell replaces index 0 and later ones are appended, so hidden cells
            ' leave no gaps.
            If isFirst = 0 Then
                nuovonodo.Cells(0) = cel
            Else
                nuovonodo.Cells.Add(cel)
            End If
            isFirst += 1
        End If

        isVisible = False
        If VisibilityDictionary IsNot Nothing Then

            Dim CellName As String = "cdesc"

            If VisibilityDictionary.ContainsKey(CellName) AndAlso VisibilityDictionary.Item(CellName) = False Then
                isVisible = True
            End If

        End If

        If Not isVisible Then
            cel = New Cell()
            cel.StyleNormal = New ElementStyle
            cel.StyleNormal.TextColor = forecolor
            cel.Name = "cdesc"
            cel.Text = caldesc
            If isFirst = 0 Then
                nuovonodo.Cells(0) = cel
            Else
                nuovonodo.Cells.Add(cel)
            End If
            isFirst += 1
        End If

        isVisible = False

        If VisibilityDictionary IsNot Nothing Then

            Dim CellName As String = "cindex"

            If VisibilityDictionary.ContainsKey(CellName) AndAlso VisibilityDictionary.Item(CellName) = False Then
                isVisible = True
            End If

        End If

        If Not isVisible Then
            cel = New Cell()
            cel.StyleNormal = New ElementStyle
            cel.StyleNormal.TextColor = forecolor
            cel.Name = "cindex"
            cel.Text = cindex
            If isFirst = 0 Then
                nuovonodo.Cells(0) = cel
            Else
                nuovonodo.Cells.Add(cel)
            End If
            isFirst += 1
        End If

        Return nuovonodo
    End Function

End Module
End Namespace
