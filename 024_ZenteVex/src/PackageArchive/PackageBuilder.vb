' Packs a set of image files into one binary package and unpacks such a package back into files
' under the temporary directory. BuildPackage writes an index table of (offset, length) pairs,
' then a header block with a section of 128-byte file names and a section of 128-byte paths, then
' the raw image bytes, and last a two-byte sum of all earlier bytes. IntToBytes and PadToLength
' supply its fixed-width fields. ExtractPackage reads the same layout back and checks the total
' length and the sum. It rebuilds names and folders from the two sections, then writes each image,
' using IsInsideFolder to keep every target under the temporary directory.
Namespace PackageArchive
Module PackageBuilder
    Public CRP_PURE_BINARY_TYPE As Integer

    '-----------------------------------------------------------------
    Public Sub BuildPackage(ByRef in_hdpPathFile() As String, ByRef in_hdpImmaginiPathFile() As String, ByRef in_outFileHDP As String)
        Dim symStr As String
        Dim contHDP As Integer
        Dim streamHDP As Byte()
        Dim streamTotHDP As Byte()
        Dim streamTempImage As Byte()
        Dim streamDimBytes() As Byte
        Dim CheckSumBytes(0 To 3) As Byte
        Dim stringBytes(0 To 127) As Byte
        Dim maxElementi As Integer
        Dim contImagePosBytes As Integer
        Dim contElements As Integer
        Dim contPosBytes As Integer
        Dim dimFileImage As Integer
        Dim contTotLenghtImageBytes As Integer
        Dim IntCheckSum As Integer
        Dim CheckSumBytes2(0 To 1) As Byte

        Dim headZero As Integer
        Dim startHeader As Integer
        Dim endHeader As Integer
        Dim startStringHDP As Integer
        Dim startStringImage As Integer

        '*** Build 128 bytes string of Images file number
        maxElementi = UBound(in_hdpImmaginiPathFile) + 1

        ' The header block starts with a count of 2 sections, then an (offset, length) pair for
        ' each, with offsets counted from the start of the block, so these five integers take
        ' startHeader = 4 + 8 * 2 = 20 bytes.
        headZero = 2
        startHeader = 4 + 8 * headZero
        startStringHDP = 4 + 128 * maxElementi
        startStringImage = 4 + 128 * maxElementi
        ' Each section is a 4-byte type code plus 128 bytes per image, so with 2 images endHeader
        ' = 20 + 2 * (4 + 256) = 540 bytes, the whole header block.
        endHeader = startHeader + startStringHDP + startStringImage

        ReDim streamTotHDP(endHeader - 1)
        contElements = 0

        ' IntToBytes replaces CheckSumBytes with a new 4-byte array each time, so every write
        ' below copies exactly 4 bytes and advances contElements by 4.
        IntToBytes(headZero, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1
        IntToBytes(startHeader + 0, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1
        IntToBytes(startStringHDP, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1
        ' The second section starts right after the first, at 20 + (4 + 128 * N), which is 280 for
        ' 2 images.
        IntToBytes(startHeader + startStringHDP, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1
        IntToBytes(startStringImage, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1
        ' Type code 1 marks the file-name section, which ExtractPackage reads into the names of
        ' the extracted files.
        IntToBytes(1, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1

        For contHDP = 0 To UBound(in_hdpImmaginiPathFile)
            ' Each name is cut or padded to 128 characters, and its UTF-8 bytes are cut to the 128
            ' the layout gives it (a short name with non-ASCII characters loses only pad spaces).
            symStr = PadToLength(LandaVik.FileModule.GetFileAndExt(in_hdpImmaginiPathFile(contHDP)), 128)
            stringBytes = System.Text.Encoding.GetEncoding(65001).GetBytes(symStr)
            ReDim Preserve stringBytes(127)

            'Add stringBytes
            System.Array.ConstrainedCopy(stringBytes, 0, streamTotHDP, contElements, UBound(stringBytes) + 1)
            contElements = contElements + UBound(stringBytes) + 1
        Next

        ' Type code 2 marks the path section, which ExtractPackage accepts only when its recorded
        ' length is 4 + 128 * N or 132.
        IntToBytes(2, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamTotHDP, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1
        For contHDP = 0 To UBound(in_hdpImmaginiPathFile)
            ' in_hdpPathFile is indexed within the image array's bounds, so it needs at least as
            ' many entries as in_hdpImmaginiPathFile. On extraction each entry names the temporary
            ' subfolder for the matching image.
            symStr = PadToLength(in_hdpPathFile(contHDP), 128)
            stringBytes = System.Text.Encoding.GetEncoding(65001).GetBytes(symStr)
            ReDim Preserve stringBytes(127)

            'Add stringBytes
            System.Array.ConstrainedCopy(stringBytes, 0, streamTotHDP, contElements, UBound(stringBytes) + 1)
            contElements = contElements + UBound(stringBytes) + 1
        Next

        ' The index table sits ahead of the header block: an entry count, then one (offset,
        ' length) pair per entry. Entry 0 is the header block and entries 1 to N are the images,
        ' so the table is 4 + 8 * (N + 1) bytes, or 28 for 2 images.
        contPosBytes = 4 + 8 * (maxElementi + 1)
        ReDim streamDimBytes(contPosBytes - 1)

        contElements = 0

        IntToBytes(maxElementi + 1, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamDimBytes, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1

        IntToBytes(contPosBytes, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamDimBytes, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1

        IntToBytes(endHeader, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, streamDimBytes, contElements, UBound(CheckSumBytes) + 1)
        contElements = contElements + UBound(CheckSumBytes) + 1

        ' Offsets count from the start of the file. The first image follows the index table and
        ' header block, at 28 + 540 = 568, and each later image starts where the previous one
        ' ended.
        contImagePosBytes = contPosBytes + endHeader
        For contHDP = 0 To UBound(in_hdpImmaginiPathFile)
            ' CInt raises an OverflowException for a file longer than Integer.MaxValue bytes,
            ' which ends the build before anything is written.
            dimFileImage = CInt(FileLen(in_hdpImmaginiPathFile(contHDP)))

            IntToBytes(contImagePosBytes, 4, CheckSumBytes)
            System.Array.ConstrainedCopy(CheckSumBytes, 0, streamDimBytes, contElements, UBound(CheckSumBytes) + 1)
            contElements = contElements + UBound(CheckSumBytes) + 1

            IntToBytes(dimFileImage, 4, CheckSumBytes)
            System.Array.ConstrainedCopy(CheckSumBytes, 0, streamDimBytes, contElements, UBound(CheckSumBytes) + 1)
            contElements = contElements + UBound(CheckSumBytes) + 1

            contImagePosBytes = contImagePosBytes + dimFileImage

            contTotLenghtImageBytes = contTotLenghtImageBytes + dimFileImage
        Next

        contElements = 0
        ' The package is the index table, then the header block, then every image in order, for
        ' example 28 + 540 + 100 + 50 = 718 bytes for images of 100 and 50 bytes.
        ReDim streamHDP(contPosBytes + endHeader + contTotLenghtImageBytes - 1)
        System.Array.ConstrainedCopy(streamDimBytes, 0, streamHDP, contElements, contPosBytes)
        contElements = contElements + contPosBytes
        System.Array.ConstrainedCopy(streamTotHDP, 0, streamHDP, contElements, endHeader)
        contElements = contElements + endHeader
        For contHDP = 0 To UBound(in_hdpImmaginiPathFile)
            ' Each image is read again and copied with the length it has now, so the index offsets
            ' match only if no file changed size since FileLen.
            streamTempImage = My.Computer.FileSystem.ReadAllBytes(in_hdpImmaginiPathFile(contHDP))
            dimFileImage = UBound(streamTempImage) + 1
            System.Array.ConstrainedCopy(streamTempImage, 0, streamHDP, contElements, dimFileImage)
            contElements = contElements + dimFileImage
        Next

        ' The byte sum is kept to its low 16 bits as it is added, and those are stored.
        IntCheckSum = 0
        For contHDP = 0 To UBound(streamHDP)
            IntCheckSum = (IntCheckSum + streamHDP(contHDP)) And &HFFFF
        Next
        ' IntToBytes stores the sum in platform byte order. On a little-endian machine its first
        ' two bytes are the low 16 bits, which ExtractPackage reads back with ToUInt16 in the same
        ' order.
        IntToBytes(IntCheckSum, 4, CheckSumBytes)
        System.Array.ConstrainedCopy(CheckSumBytes, 0, CheckSumBytes2, 0, 2)

        ' The package is written first, replacing any existing file, and the two checksum bytes
        ' are then appended, so the file is 2 bytes longer than streamHDP, 720 in the example
        ' above.
        My.Computer.FileSystem.WriteAllBytes(in_outFileHDP, streamHDP, False)
        '*** Add at the end of the HDP file Only for reading purpose
        My.Computer.FileSystem.WriteAllBytes(in_outFileHDP, CheckSumBytes2, True)

    End Sub

    '-----------------------------------------------------------------
    Public Function PadToLength(ByVal in_Stringa As String, ByVal in_dim As Integer) As String
        Dim stringFormatted As String

        ' Appending in_dim spaces and keeping the leftmost in_dim characters both pads and cuts:
        ' ab with 5 gives ab and three spaces, and abcdefg with 5 gives abcde.
        stringFormatted = Left(in_Stringa & Space(in_dim), in_dim)

        'Return the string formatted
        Return stringFormatted
    End Function

    '-----------------------------------------------------------------
    Public Sub IntToBytes(ByVal in_Integer As Integer, ByVal in_dim As Integer, ByRef outStreamByte() As Byte)
        ' in_dim is not used. The result is always the 4 bytes BitConverter gives for an Integer,
        ' in platform byte order, and it replaces the caller's array through ByRef rather than
        ' filling it.
        Dim convertedValue() As Byte

        convertedValue = BitConverter.GetBytes(in_Integer)

        outStreamByte = convertedValue

    End Sub

    '-----------------------------------------------------------------
    Public Function ExtractPackage(ByVal in_Form As System.Windows.Forms.Form, ByVal in_File As String, ByRef out_fileHDPImages() As String, ByRef out_fileHDRImages() As String, ByRef out_hdpImagesTempPathFolder As String) As Boolean
        Dim nomeImmagine As String
        Dim contElementStream As Integer
        Dim contImages As Integer
        Dim contHDR As Integer
        Dim CheckSumBytes(0 To 3) As Byte
        Dim stringBytes(0 To 127) As Byte
        Dim maxElementi As Integer
        Dim contImagePosBytes() As Integer
        Dim contLenElementBytes() As Integer
        Dim contHDRPosBytes() As Integer
        Dim contHDRLenBytes() As Integer
        Dim streamTempMetadata() As Byte
        Dim contHDRType As Integer
        Dim numFileImage As Integer
        Dim out_fileHDRImageTemp() As String
        Dim checkSumFileByte() As Byte
        Dim contByte As Integer
        Dim calculatedCheckSumFile As Integer
        Dim calculatedCheckSum16 As UShort
        Dim readedCheckSumFile As UShort
        Dim HDP_image_temp_path_folder As String
        Dim resultFromReadHDP As Boolean = True

        ' Any exception below, such as a count or offset that points outside the file's bytes, is
        ' caught and turns the result into False.
        Try
            Dim contByteHDP As Integer = 0
            'Read the HDP file 
            Dim myArray As Byte() = My.Computer.FileSystem.ReadAllBytes(in_File)
            Dim sizeByte As Integer = UBound(myArray) + 1
            ' The first integer is the index entry count, N + 1 for N images. Len of an Integer is
            ' 4, so each Len step moves contByteHDP past the integer just read.
            maxElementi = BitConverter.ToInt32(myArray, contByteHDP)
            contByteHDP = contByteHDP + Len(maxElementi)
            ReDim contImagePosBytes(0 To maxElementi - 1)
            ReDim contLenElementBytes(0 To maxElementi - 1)

            ' maxElementi now holds the image count N. A package whose count is 1 or 0 skips
            ' everything and returns True, leaving the output arrays as they were.
            maxElementi = maxElementi - 1
            If maxElementi >= 1 Then
                ReDim out_fileHDRImages(0 To maxElementi - 1)
                ReDim out_fileHDRImageTemp(0 To maxElementi - 1)
                ReDim out_fileHDPImages(0 To maxElementi - 1)

                ' Entry 0 is the header block and entries 1 to N are the images, in the order
                ' BuildPackage writes them.
                contImagePosBytes(0) = BitConverter.ToInt32(myArray, contByteHDP)
                contByteHDP = contByteHDP + Len(contImagePosBytes(0))
                contLenElementBytes(0) = BitConverter.ToInt32(myArray, contByteHDP)
                contByteHDP = contByteHDP + Len(contLenElementBytes(0))
                For contImages = 1 To maxElementi
                    contImagePosBytes(contImages) = BitConverter.ToInt32(myArray, contByteHDP)
                    contByteHDP = contByteHDP + Len(contImagePosBytes(contImages))
                    contLenElementBytes(contImages) = BitConverter.ToInt32(myArray, contByteHDP)
                    contByteHDP = contByteHDP + Len(contLenElementBytes(contImages))
                Next

                ' The last entry's end plus the 2 checksum bytes must equal the file size, for
                ' example 668 + 50 + 2 = 720. Otherwise data message 171 is shown and False is
                ' returned.
                numFileImage = contImagePosBytes(maxElementi) + contLenElementBytes(maxElementi) + 2
                If sizeByte <> numFileImage Then
                    UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 171, Nothing)
                    resultFromReadHDP = False
                    GoTo exit_from_sub
                End If

                'Check the consistence of the file
                contByteHDP = numFileImage - 2
                ' The stored sum is the file's last two bytes, read as an unsigned 16-bit value.
                readedCheckSumFile = System.BitConverter.ToUInt16(myArray, contByteHDP)
                ReDim checkSumFileByte(0 To numFileImage - 2 - 1)

                contByteHDP = 0
                System.Array.ConstrainedCopy(myArray, contByteHDP, checkSumFileByte, 0, UBound(checkSumFileByte) + 1)
                ' The sum covers every byte before those two and is kept to 16 bits as
                ' BuildPackage does. It is then compared after the same Integer-to-bytes step, and
                ' a mismatch shows data message 172 and returns False.
                calculatedCheckSumFile = 0
                For contByte = 0 To UBound(checkSumFileByte)
                    calculatedCheckSumFile = (calculatedCheckSumFile + checkSumFileByte(contByte)) And &HFFFF
                Next

                'Check integrita file HDP
                IntToBytes(calculatedCheckSumFile, 4, CheckSumBytes)
                calculatedCheckSum16 = System.BitConverter.ToUInt16(CheckSumBytes, 0)
                If readedCheckSumFile <> calculatedCheckSum16 Then
                    UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 172, Nothing)
                    resultFromReadHDP = False
                    GoTo exit_from_sub
                End If

                ' Section offsets inside the header block are relative to its start, which index
                ' entry 0 gives.
                contByteHDP = contImagePosBytes(0)

                ' Reads the section count and an (offset, length) pair per section; a package from
                ' BuildPackage has 2 sections.
                contHDRType = BitConverter.ToInt32(myArray, contByteHDP)
                contByteHDP = contByteHDP + Len(contHDRType)

                ReDim contHDRPosBytes(0 To contHDRType - 1)
                ReDim contHDRLenBytes(0 To contHDRType - 1)

                For contHDR = 0 To contHDRType - 1
                    contHDRPosBytes(contHDR) = BitConverter.ToInt32(myArray, contByteHDP)
                    contByteHDP = contByteHDP + Len(contHDRPosBytes(contHDR))
                    contHDRLenBytes(contHDR) = BitConverter.ToInt32(myArray, contByteHDP)
                    contByteHDP = contByteHDP + Len(contHDRLenBytes(contHDR))
                Next

                For contHDR = 0 To contHDRType - 1
                    contByteHDP = contImagePosBytes(0) + contHDRPosBytes(contHDR)

                    contElementStream = BitConverter.ToInt32(myArray, contByteHDP)
                    contByteHDP = contByteHDP + Len(contElementStream)

                    ' Only type codes 1 and 2 are handled, and a section with any other code is
                    ' skipped. Both cases fill one slot per image, indexed 0 to N - 1.
                    Select Case contElementStream
                        Case 1
                            'HDR
                            'Lunghezza fissa con indirizzamento dell'immagine
                            For contImages = 0 To maxElementi - 1
                                Array.ConstrainedCopy(myArray, contByteHDP, stringBytes, 0, UBound(stringBytes) + 1)
                                contByteHDP = contByteHDP + UBound(stringBytes) + 1
                                '*** Make string from byte
                                nomeImmagine = PadToLength("", 128)
                                nomeImmagine = System.Text.Encoding.GetEncoding(65001).GetString(stringBytes).Trim

                                ' The stored extension is folded into the name and replaced
                                ' according to the package's own extension. In an .HDP package
                                ' pic.png becomes pic_PNG.HDR, and in a .CRP package it becomes
                                ' pic_PNG.CPT. A name that already has the target extension is
                                ' kept, and any other package extension leaves the name as stored.
                                Dim extension As String = System.IO.Path.GetExtension(nomeImmagine).Trim.ToUpper

                                Dim hdp_estensione As String = System.IO.Path.GetExtension(in_File).ToUpper
                                Select Case hdp_estensione
                                    Case ".HDP"
                                        If extension.ToUpper <> ".HDR" Then
                                            nomeImmagine = System.IO.Path.GetFileNameWithoutExtension(nomeImmagine) & Replace(extension, ".", "_") & ".HDR"
                                        End If
                                    Case ".CRP"
                                        If extension.ToUpper <> ".CPT" Then
                                            nomeImmagine = System.IO.Path.GetFileNameWithoutExtension(nomeImmagine) & Replace(extension, ".", "_") & ".CPT"
                                        End If
                                End Select

                                out_fileHDRImageTemp(contImages) = Trim$(nomeImmagine)
                                LandaVik.StringModule.SostituisciStringa(out_fileHDRImageTemp(contImages), "\\", "\")

                            Next
                        Case 2
                            'Path Option Array
                            'Variable length with image number address
                            If contHDRLenBytes(contHDR) = 4 + 128 * maxElementi Then
                                For contImages = 0 To maxElementi - 1
                                    Array.ConstrainedCopy(myArray, contByteHDP, stringBytes, 0, UBound(stringBytes) + 1)
                                    contByteHDP = contByteHDP + UBound(stringBytes) + 1
                                    '*** Make string from byte
                                    nomeImmagine = PadToLength("", 128)
                                    nomeImmagine = System.Text.Encoding.GetEncoding(65001).GetString(stringBytes)
                                    '*** Save here the string in a array of string and then make string
                                    '*** after whole HDR git reading
                                    out_fileHDPImages(contImages) = Trim$(nomeImmagine)
                                Next
                            ElseIf contHDRLenBytes(contHDR) = 132 Then
                                'Manage case compatibility not HDP
                                Array.ConstrainedCopy(myArray, contByteHDP, stringBytes, 0, UBound(stringBytes) + 1)
                                contByteHDP = contByteHDP + UBound(stringBytes)
                                '*** Make string from byte
                                nomeImmagine = PadToLength("", 128)
                                nomeImmagine = System.Text.Encoding.GetEncoding(65001).GetString(stringBytes)
                                For contImages = 0 To maxElementi - 1
                                    out_fileHDPImages(contImages) = Trim$(nomeImmagine)
                                Next
                            Else
                                'Error case not allowed
                                out_fileHDRImageTemp = New String(0) {}
                                out_fileHDPImages = New String(0) {}
                                resultFromReadHDP = False
                                Exit For
                            End If
                    End Select
                Next

                ' Images are extracted only when every section was read. Index entry i holds image
                ' i, whose path and name are in slot i - 1.
                If resultFromReadHDP = True Then
                    For contImages = 1 To maxElementi
                        contByteHDP = contImagePosBytes(contImages)
                        ReDim streamTempMetadata(0 To contLenElementBytes(contImages) - 1)
                        Array.ConstrainedCopy(myArray, contByteHDP, streamTempMetadata, 0, UBound(streamTempMetadata) + 1)
                        contByteHDP = contByteHDP + UBound(streamTempMetadata)
                        'Format the image HDP file
                        'NEW OLD management remove Path image into HDP file for oldening possibilty
                        If out_fileHDPImages(contImages - 1) <> "" Then
                            ' The image goes into a subfolder of the temporary directory named by
                            ' its path entry, or into a fixed default subfolder when that entry is
                            ' empty. Doubled backslashes are collapsed.
                            HDP_image_temp_path_folder = Replace(LandaVik.FileModule.GetTemporaryDirectory & "\" & out_fileHDPImages(contImages - 1), "\\", "\")
                        Else
                            HDP_image_temp_path_folder = Replace(LandaVik.FileModule.GetTemporaryDirectory & "\HDPCRPDefaultWorkingDirectory", "\\", "\")
                        End If
                        ' Both checks stop with False if a stored path or name, once . and .. are
                        ' resolved, would lead outside the temporary directory or outside the
                        ' chosen folder. Images already written stay on disk.
                        If Not IsInsideFolder(LandaVik.FileModule.GetTemporaryDirectory, HDP_image_temp_path_folder) Then
                            resultFromReadHDP = False
                            GoTo exit_from_sub
                        End If
                        Call LandaVik.FileModule.SafeMakeDir(HDP_image_temp_path_folder)
                        out_fileHDRImages(contImages - 1) = Replace(HDP_image_temp_path_folder & "\" & out_fileHDRImageTemp(contImages - 1), "\\", "\")
                        If Not IsInsideFolder(HDP_image_temp_path_folder, out_fileHDRImages(contImages - 1)) Then
                            resultFromReadHDP = False
                            GoTo exit_from_sub
                        End If

                        ' Passing False replaces any existing file, so two images whose names map
                        ' to the same target keep only the last one written.
                        My.Computer.FileSystem.WriteAllBytes(out_fileHDRImages(contImages - 1), streamTempMetadata, False)
                    Next
                    resultFromReadHDP = True
                End If
            End If
' Both error exits jump here, still inside the Try, so the False already set is what gets
' returned.
exit_from_sub:

        Catch ex As Exception
            resultFromReadHDP = False
        End Try
        Return resultFromReadHDP

    End Function

    '-----------------------------------------------------------------
    Private Function IsInsideFolder(ByVal in_baseFolder As String, ByVal in_path As String) As Boolean
        ' Both paths are made absolute and given exactly one trailing separator. So C:\Temp
        ' becomes C:\Temp\, and C:\Temp2\x is not counted as inside it, while a path equal to the
        ' base is.
        Dim basePath As String = System.IO.Path.GetFullPath(in_baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        Dim fullPath As String = System.IO.Path.GetFullPath(in_path).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        ' The prefix comparison ignores case.
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

End Module
End Namespace
