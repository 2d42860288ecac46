' Loads and saves DataSet contents as XML files that can end in a CRC16 signature comment and can
' be passed through an encryption helper, with the password kept in a padded comment. Writers
' serialize the DataSet with its schema and may add the password comment. They then compute a
' CRC16 over everything written so far, append it as a final comment, and optionally send the
' whole file through the helper. Readers open the file in a five-second retry loop built on
' FS_OpenFileInStream and decide from the leading bytes whether it is plain XML or needs the
' helper. They load it into an XmlDocument and then into the DataSet; the database reader also
' recomputes the CRC over all but the last 20 bytes. Both sides rely on one fixed tail: the
' password comment fills 43 bytes ending 20 bytes before the end, and a CRLF plus the signature
' comment fill the last 20.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports LandaVik
Imports LandaVik.StringModule
Imports TorriRix


Public Class XMLClass
    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose(Boolean); no other member reads it, so methods keep working after disposal.
    ''' </summary>
    Protected disposed As Boolean = False

    ''' <summary>
    ''' False until the Boolean overload of DoLogInitialization sets it; Logme checks it.
    ''' </summary>
    Private EnablingLog As Boolean

    Public Sub DoLogInitialization(ByVal logIsAcrive As Boolean)
        EnablingLog = logIsAcrive
    End Sub

    Public Sub DoLogInitialization(ByVal logFileNameWithoutPath As String)
    End Sub

    Public Sub Logme(ByVal message As String)
        If EnablingLog Then
        End If
    End Sub

    ''' <summary>
    ''' Returns False for a missing file, a lock timeout, a first character that is not '&lt;', an
    ''' XML or DataSet load error, a CRC or verification error, or a wrong password. A missing or
    ''' mismatched signature does not cause False: it only leaves signatureExists or signatureIsOk
    ''' False.
    ''' </summary>
    Public Function Read_DATABASE_AS_XML_FROM_FILESYSTEM(ByVal databaseFullName As String, ByVal tryToUnprotect As Boolean, ByVal passwordtoUnprotect As String, ByRef databaseDataset As DataSet, ByRef IsLocked As Boolean, ByRef signatureExists As Boolean, ByRef signatureIsOk As Boolean, ByRef signatureValue As String, ByRef databaseIsEncryptedWithELVENOLibCrypt As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean
        Dim MySavedPassword As String = ""

        Logme("Internal XML reading: " & databaseFullName)

        ' Outputs are reset before any check, so an early False return reports an empty DataSet
        ' and cleared flags unless a later step has already changed them.
        databaseDataset = New DataSet()

        IsLocked = False
        signatureExists = False
        signatureIsOk = False
        signatureValue = ""
        databaseIsEncryptedWithELVENOLibCrypt = False
        databaseIsPasswordProtected = False

        If File.Exists(databaseFullName) Then
            Logme("File exists: " & databaseFullName)
            Dim MyStream As FileStream = Nothing
            Dim MyStopWatch As New Stopwatch
            MyStopWatch.Start()
            ' FS_OpenFileInStream returns True when the open failed, so this loop retries without
            ' pausing until the file opens or 5000 ms have passed.
            While FS_OpenFileInStream(databaseFullName, MyStream, FileMode.Open, FileAccess.Read)
                If MyStopWatch.ElapsedMilliseconds > 5000 Then
                    Logme("Device XML read - Can't open stream - file is locked:" & databaseFullName)
                    IsLocked = True
                    Return False
                End If
            End While
            MyStopWatch.Stop()

            ' Keeps its single element when the file is shorter than the 31-character header, and
            ' the UBound check below then rejects the file.
            Dim Buffer(0) As Byte
            Dim Byte0 As Byte
            Dim EncryptedHeader As Boolean = False

            Try
                MyStream.Position = 0
            Catch ex As Exception

                Logme("Device XML read - can't set stream position:" & databaseFullName)

            End Try

            Dim HeaderInfo As String = ""
            Try
                ' The header text is 31 characters, so the first 31 bytes are read and compared as
                ' ASCII.
                If MyStream.Length >= "ENCRYPTED by ELVENOLibCrypt.dll".Length Then
                    ReDim Preserve Buffer("ENCRYPTED by ELVENOLibCrypt.dll".Length - 1)
                    MyStream.Read(Buffer, 0, "ENCRYPTED by ELVENOLibCrypt.dll".Length)
                    HeaderInfo = ASCIIEncoding.ASCII.GetString(Buffer)
                End If

            Catch ex As Exception
                Logme("Device XML read - can't get stream header:" & databaseFullName)

            End Try
            Logme("Header: " & HeaderInfo)
            ' Only a file starting with this exact text goes through the helper; any other file
            ' must look like plain XML.
            If HeaderInfo = "ENCRYPTED by ELVENOLibCrypt.dll" Then
                EncryptedHeader = True

            Else
                ' At least four bytes are needed to look past a byte order mark; Buffer here holds
                ' either 1 element (short file) or 31.
                If UBound(Buffer) < 3 Then
                    Return False
                End If

                ' 239, 187, 191 is the UTF-8 byte order mark (EF BB BF), so the first real
                ' character is then the fourth byte.
                If Buffer(0) = 239 And Buffer(1) = 187 And Buffer(2) = 191 Then
                    Byte0 = Buffer(3)
                Else
                    Byte0 = Buffer(0)
                End If
                If Byte0 <> 60 Then              '60 = "<"
                    Logme("Device XML read - Unable to read db (buffer(0) != 60):" & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex As Exception
                        Logme("Device XML read -  Unable to close stream:" & databaseFullName)
                    End Try
                    Return False
                End If
            End If

            If EncryptedHeader Then
                '
                'Password Unprotect & Unencrypt 
                '
                ReDim Buffer(0)
                ' Buffer is replaced by whatever the helper returns for the file; the header bytes
                ' read above are discarded.
                Dim ProtectedDataFile As New ECTSCLibrary.ELVENOLibCrypt3264Helper(Folders.GET_Directory_Data_ECT(""))
                ProtectedDataFile.ProtectedFile_readAllBytes(databaseFullName, Buffer)
                ' A result whose length differs from the file on disk counts as decrypted content;
                ' a result of equal length is still loaded, but the encrypted flag stays False.
                If Buffer.Length <> MyStream.Length Then
                    databaseIsEncryptedWithELVENOLibCrypt = True
                    If Buffer.Length > 63 Then
                        Dim MyGuessedPasswordProtringInCrc As String = ""
                        Dim StartPosizione As Integer
                        Dim EndPosizione As Integer
                        Try
                            ' Tail layout: "<!--CP[" (7) + 32 padded characters + "]-->" (4) = 43
                            ' bytes, then CRLF (2) + "<!--CRC[0xhhhh]-->" (18) = 20 bytes, so the
                            ' password comment starts at Length - 63. This holds only when each
                            ' password character is one byte.
                            MyGuessedPasswordProtringInCrc = Encoding.UTF8.GetString(Buffer, Buffer.Length - 63, 43)
                            Dim MyGuessedPassword As String = ""
                            '    <!--CRC[0xFF5E]-->
                            '    <!--CP[short_password_that_can_have_spaces_at_final_positions_to_make_it_32_chars_long]-->
                            Try
                                ' If extraction throws, MyGuessedPassword stays empty and the file
                                ' is not treated as password-protected.
                                EstrapolaStringaFraDelimitatori(1, MyGuessedPasswordProtringInCrc, "<!--CP[", "]-->", MyGuessedPassword, StartPosizione, EndPosizione, StringComparison.OrdinalIgnoreCase)
                            Catch exInt As Exception
                            End Try
                            ' Only a 32-character value counts, which matches the writer's
                            ' PadRight(32). Trim strips that padding, and any leading spaces,
                            ' before the comparison further down.
                            If Len(MyGuessedPassword) = 32 Then
                                databaseIsPasswordProtected = True
                                MySavedPassword = Trim(MyGuessedPassword)
                            End If
                        Catch ex As Exception
                        End Try

                    End If

                End If
                ' The XML is parsed from the helper's output, not from the file bytes, so the
                ' DataSet and the later CRC both use the decrypted text.
                Dim xStream As New MemoryStream(Buffer)
                xStream.Flush()
                xStream.Position = 0
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.Load(xStream)
                    xStream.Close()
                Catch ex As Exception
                    xStream.Close()
                    Logme("Device XML read - LoadXml - Can't read db:" & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try
                Try
                    databaseDataset.ReadXml(New XmlNodeReader(xmlDoc))
                Catch ex As Exception
                    ' In this branch a DataSet load failure hands the caller Nothing rather than a
                    ' partly filled DataSet.
                    databaseDataset = Nothing
                    Logme("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & databaseFullName)

                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try
            Else
                '
                'Not encrypted with ELVENOLibCrypt.dll 
                '
                Try
                    ' Length - 1 as the upper bound gives exactly Length bytes for the whole file.
                    ReDim Buffer(MyStream.Length - 1)
                Catch ex As Exception
                    Logme("Device XML read - Can't size buffer" & Str(MyStream.Length) & vbCrLf & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try

                Try
                    ' The header read left the position at 31 (or 1), so the whole file is read
                    ' again from the start.
                    MyStream.Position = 0
                Catch ex As Exception
                    Logme("Device XML read - Can't move stream position:" & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try

                Try
                    MyStream.Read(Buffer, 0, MyStream.Length)
                Catch ex As Exception
                    Logme("Device XML read - Can't read buffer" & Str(MyStream.Length) & vbCrLf & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try

                Try
                    ' Later steps use only Buffer; MyStream is only closed after this.
                    MyStream.Position = 0
                Catch ex As Exception
                    Logme("Device XML read - Can't move stream position:" & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try

                Dim xStream As New MemoryStream(Buffer)
                xStream.Flush()
                xStream.Position = 0
                Logme("Buffer created")
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.Load(xStream)
                    xStream.Close()
                Catch ex As Exception
                    xStream.Close()
                    Logme("Device XML read - LoadXml - Can't read db:" & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try
                Try
                    ' Unlike the encrypted branch, a failure here leaves databaseDataset as the
                    ' partial read left it.
                    databaseDataset.ReadXml(New XmlNodeReader(xmlDoc))
                Catch ex As Exception
                    Logme("Device XML read - LoadXml - Can't read db:" & databaseFullName)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & databaseFullName)
                    End Try
                    Return False
                End Try


            End If
            Try
                ' A close failure returns False even though the DataSet is already loaded.
                MyStream.Close()
            Catch ex As Exception
                Logme("Device XML read - can't close stream:" & databaseFullName)
                Return False
            End Try

            ' Check signature
            Dim MyCrc16EndingStringLen As Integer = Len("" & vbCrLf & "<!--CRC[0x0000]-->")
            Dim Crc1 As Byte
            Dim Crc2 As Byte

            Try
                ' For encrypted files this hashes the helper's output, so the signature is checked
                ' against the decrypted text.
                Crc.Crc16(Buffer, Buffer.Length - MyCrc16EndingStringLen, Crc1, Crc2)
            Catch ex As Exception
                Logme("Device XML read - error in crc16 dll:" & databaseFullName)
                Return False
            End Try
            Dim MySignatureString As String
            signatureIsOk = False
            If Buffer.Length > 20 Then
                Dim StringaFindelFileXml As String = ""
                Dim StartPosizioneCrc As Integer
                Dim EndPosizioneCrc As Integer
                Try
                    ' The last 20 bytes should be CRLF plus the signature comment; the delimiters
                    ' below pick out its four hex digits.
                    StringaFindelFileXml = Encoding.UTF8.GetString(Buffer, Buffer.Length - 20, 20)
                Catch ex As Exception
                    Logme("Device XML read - can't get crc string:" & databaseFullName)
                    Return False
                End Try
                MySignatureString = ""
                Try
                    EstrapolaStringaFraDelimitatori(1, StringaFindelFileXml, "<!--CRC[0x", "]-->", MySignatureString, StartPosizioneCrc, EndPosizioneCrc, StringComparison.OrdinalIgnoreCase)
                Catch ex As Exception
                    Logme("Device XML read - can't get crc from string:" & databaseFullName)
                    Return False
                End Try
                ' Example: "FF5E" gives B1 = &HFF = 255 and B2 = &H5E = 94, compared with Crc1 and
                ' Crc2 in that order. Any other length leaves signatureExists False without
                ' failing the read.
                If Len(MySignatureString) = 4 Then
                    signatureExists = True
                    Dim B1 As Byte
                    Dim B2 As Byte
                    Try
                        B1 = Val("&H" & Left(MySignatureString, 2))
                        B2 = Val("&H" & Right(MySignatureString, 2))
                        signatureValue = MySignatureString
                    Catch ex As Exception
                        Logme("Device XML read - can't get crc b1 and b2:" & databaseFullName)
                        Return False
                    End Try
                    ' A mismatch only leaves signatureIsOk False; the read still returns True.
                    If B1 = Crc1 And B2 = Crc2 Then
                        signatureIsOk = True
                    End If
                End If
            End If
            Try
                ' An exception from this check returns False, with the DataSet already filled.
                VerificaFormaleCampiDelleTabelleDelDataset(databaseDataset)
            Catch ex As Exception
                Logme("Device XML read - can't verify db:" & databaseFullName)
                Logme("Device XML read - can't verify db:" & databaseFullName)
                Return False
            End Try
            ' The password matters only when the file had a 32-character CP comment and the caller
            ' asked to unprotect. A match clears both flags; a mismatch returns False with the
            ' DataSet already loaded. With tryToUnprotect False the read succeeds and both flags
            ' stay True.
            If databaseIsPasswordProtected Then
                If tryToUnprotect Then
                    If passwordtoUnprotect = MySavedPassword Then
                        databaseIsEncryptedWithELVENOLibCrypt = False
                        databaseIsPasswordProtected = False
                    Else
                        Return False
                    End If
                End If
            End If


            Return True
        End If
        Logme("File does not exists: " & databaseFullName)
        Return False
    End Function

    ''' <summary>
    ''' Same open, detect and load steps as the database reader, but with no header text, signature
    ''' check, verification or password comparison. Encryption is inferred only from the first
    ''' non-BOM byte not being '&lt;'.
    ''' </summary>
    Public Function MyRead_GENERAL_AS_XML_FROM_FILESYSTEM(ByVal filename As String, ByRef Db As DataSet, ByRef IsLocked As Boolean, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean
        ' Read an xml database. This means the dataset has table with only strings (no need for iogetfieldAsXXX
        Dim Buffer() As Byte
        Db = New DataSet()
        Dim EncryptionOn As Boolean = True
        databaseIsEncrypted = False
        databaseIsPasswordProtected = False
        IsLocked = False


        If File.Exists(filename) Then
            Dim MyStream As FileStream = Nothing
            Dim T_Start As Integer
            ' Same 5000 ms retry rule as the database reader, measured with TickCount instead of a
            ' Stopwatch.
            T_Start = SystemClock.Clock.TickCount
            While FS_OpenFileInStream(filename, MyStream, FileMode.Open, FileAccess.Read)
                If SystemClock.Clock.TickCount - T_Start > 5000 Then
                    Logme("Device XML read - Can't open stream - file is locked:" & filename)
                    IsLocked = True
                    Return False
                End If
            End While
            ' Four bytes are read to look past a byte order mark, so files of four bytes or fewer
            ' are rejected first.
            If MyStream.Length <= 4 Then
                Return False
            End If
            ReDim Buffer(3)
            MyStream.Read(Buffer, 0, 4)
            Dim Byte0 As Byte
            If Buffer(0) = 239 And Buffer(1) = 187 And Buffer(2) = 191 Then
                Byte0 = Buffer(3)
            Else
                Byte0 = Buffer(0)
            End If
            If Byte0 <> 60 Then              '60 = "<"
                If Not EncryptionOn Then
                    Return False
                End If
                ReDim Buffer(0)
                Dim ProtectedDataFile As New ECTSCLibrary.ELVENOLibCrypt3264Helper(Folders.GET_Directory_Data_ECT(""))

                ProtectedDataFile.ProtectedFile_readAllBytes(filename, Buffer)
                ' Both a length change and room for the 63-byte tail are needed before the file is
                ' flagged as encrypted. A password comment is only detected here, never compared.
                If Buffer.Length <> MyStream.Length AndAlso Buffer.Length > 63 Then
                    databaseIsEncrypted = True
                    Dim MyGuessedPasswordProtringInCrc As String = ""
                    Dim StartPosizione As Integer
                    Dim EndPosizione As Integer
                    Try
                        MyGuessedPasswordProtringInCrc = Encoding.UTF8.GetString(Buffer, Buffer.Length - 63, 43)
                        Dim MyGuessedPassword As String = ""

                        '    <!--CRC[0xFF5E]-->
                        '    <!--CP[short_password_that_can_have_spaces_at_final_positions_to_make_it_32_chars_long]-->
                        Try
                            EstrapolaStringaFraDelimitatori(1, MyGuessedPasswordProtringInCrc, "<!--CP[", "]-->", MyGuessedPassword, StartPosizione, EndPosizione, StringComparison.OrdinalIgnoreCase)
                        Catch exInt As Exception
                        End Try

                        If Len(MyGuessedPassword) = 32 Then
                            databaseIsPasswordProtected = True
                        End If

                    Catch ex As Exception
                    End Try

                End If
                Dim xStream As New MemoryStream(Buffer)
                xStream.Flush()
                xStream.Position = 0
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.Load(xStream)
                    xStream.Close()
                Catch ex As Exception
                    xStream.Close()
                    Logme("Device XML read - Can't create XmlDocument from string derived by stream buffer:" & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try
                Try
                    Db.ReadXml(New XmlNodeReader(xmlDoc))
                Catch ex As Exception
                    Db = Nothing
                    Logme("Device XML read - Can't read db (funzione readXMl):" & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try
            Else
                Try
                    ' The four-byte probe moved the position, hence the reset below before the
                    ' whole file is read.
                    ReDim Buffer(MyStream.Length - 1)
                Catch ex As Exception
                    Logme("Device XML read - Can't size buffer" & Str(MyStream.Length) & vbCrLf & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try
                Try
                    MyStream.Position = 0
                Catch ex As Exception
                    Logme("Device XML read - Can't move stream position:" & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try
                Try
                    MyStream.Read(Buffer, 0, MyStream.Length)
                Catch ex As Exception
                    Logme("Device XML read - Can't read buffer" & Str(MyStream.Length) & vbCrLf & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try
                Try
                    MyStream.Position = 0
                Catch ex As Exception
                    Logme("Device XML read - Can't move stream position:" & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try
                Dim xStream2 As New MemoryStream(Buffer)
                xStream2.Flush()
                xStream2.Position = 0
                Dim xmlDoc As New XmlDocument

                Try
                    xmlDoc.Load(xStream2)
                    xStream2.Close()
                Catch ex As Exception
                    xStream2.Close()
                    Logme("Device XML read - Can't create XmlDocument from string derived by stream buffer:" & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try

                Try
                    Db.ReadXml(New XmlNodeReader(xmlDoc))
                Catch ex As Exception
                    Db = Nothing
                    Logme("Device XML read - Can't read db (funzione readXMl):" & filename)
                    Try
                        MyStream.Close()
                    Catch ex2 As Exception
                        Logme("Device XML read - can't close stream:" & filename)
                    End Try
                    Return False
                End Try

            End If
            Try
                MyStream.Close()
            Catch ex As Exception
                Logme("Device XML read - can't close stream:" & filename)
                Return False
            End Try
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes a copy of db_in with its schema in the given code page, with no signature or password
    ''' comment. Any exception after the stream opens is swallowed and reported as False.
    ''' </summary>
    Public Function MyWrite_GENERAL_AS_XML_TO_FILESYSTEM(ByVal db_in As DataSet, ByVal FullDatabaseName As String, ByRef IsLocked As Boolean, ByVal MyEncoding As Integer) As Boolean
        Dim OperazioneRiuscita As Boolean = False
        Dim db_out As DataSet
        db_out = db_in.Copy
        IsLocked = False
        Dim MyStream As FileStream = Nothing
        Dim T_Start As Integer
        T_Start = SystemClock.Clock.TickCount
        ' FileMode.Create truncates or creates the file as soon as an attempt succeeds.
        While FS_OpenFileInStream(FullDatabaseName, MyStream, FileMode.Create, FileAccess.ReadWrite)
            If SystemClock.Clock.TickCount - T_Start > 5000 Then
                Logme("Common XML write - Can't open stream - file is locked:" & FullDatabaseName)
                IsLocked = True
                Return OperazioneRiuscita
            End If
        End While
        Try
            ' Locks the first byte while writing, so other attempts to lock or access that range
            ' fail until Unlock.
            MyStream.Lock(0, 1)
            Dim MyWriter As New XmlTextWriter(MyStream, Encoding.GetEncoding(MyEncoding))
            MyWriter.Formatting = Formatting.Indented
            MyWriter.WriteStartDocument(True)
            db_out.WriteXml(MyWriter, XmlWriteMode.WriteSchema)
            MyWriter.Flush()
            MyStream.Unlock(0, 1)
            MyWriter.Close()
            MyStream.Close()
            OperazioneRiuscita = True
        Catch ex As Exception
        End Try
        Return OperazioneRiuscita
    End Function


    Public Function Write_DATABASE_AS_XML_TO_FILESYSTEM(ByVal databaseFullName As String, ByVal databaseDataset As DataSet, ByVal toBeProtectedWithPassword As Boolean, ByVal passwordToProtect As String, ByRef isLocked As Boolean, ByRef signatureValue As String, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean
        ' Code page 65001 is UTF-8.
        Return Write_DATABASE_AS_XML_TO_FILESYSTEM_With_Encoding(databaseFullName, databaseDataset, 65001, toBeProtectedWithPassword, passwordToProtect, isLocked, signatureValue, databaseIsEncrypted, databaseIsPasswordProtected)
    End Function

    Public Function Write_DATABASE_AS_XML_TO_FILESYSTEM_With_Encoding(ByVal databaseFullName As String, ByVal databaseDataset As DataSet, ByVal EncodingCode As UInt16, ByVal toBeProtectedWithPassword As Boolean, ByVal passwordToProtect As String, ByRef isLocked As Boolean, ByRef signatureValue As String, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean
        Dim EncryptionPassword As String = ""

        isLocked = False
        Dim MyStream As FileStream = Nothing
        Dim T_Start As Integer
        T_Start = SystemClock.Clock.TickCount
        While FS_OpenFileInStream(databaseFullName, MyStream, FileMode.Create, FileAccess.ReadWrite)
            ' A read-only file fails at once instead of waiting out the 5000 ms retry.
            If FileModule.IsFileReadOnly(databaseFullName) Then
                isLocked = True
                Return False
            End If
            If SystemClock.Clock.TickCount - T_Start > 5000 Then
                Logme("Device XML write - Can't open stream - file is locked:" & databaseFullName)
                isLocked = True
                Return False
            End If
        End While
        MyStream.Lock(0, 1)
        ' The signature comment is read back as the last 20 bytes (vbCrLf and the comment), so lines end in vbCrLf on every platform.
        Dim MyWriter As New XmlTextWriter(New StreamWriter(MyStream, Encoding.GetEncoding(EncodingCode)) With {.NewLine = vbCrLf})
        MyWriter.Formatting = Formatting.Indented
        MyWriter.WriteStartDocument(True)
        databaseDataset.WriteXml(MyWriter, XmlWriteMode.WriteSchema)
        If toBeProtectedWithPassword Then
            EncryptionPassword = passwordToProtect
            If EncryptionPassword <> "" Then
                ' With PadRight(32) the comment is exactly 43 characters, where the readers look
                ' for it at Length - 63; they recognize it only for passwords of at most 32
                ' one-byte characters. An empty password writes no comment even when protection is
                ' requested.
                MyWriter.WriteComment("CP[" & EncryptionPassword.PadRight(32) & "]")
            End If
        End If
        ' The signature covers the password comment too, so it must be in the stream before the read.
        MyWriter.Flush()
        ' Reads back every byte written so far, including any byte order mark the StreamWriter
        ' emitted, which the reader's CRC span also includes.
        MyStream.Position = 0
        Dim Buffer(MyStream.Length - 1) As Byte
        MyStream.Read(Buffer, 0, MyStream.Length)

        Dim Crc1 As Byte
        Dim Crc2 As Byte

        ' The stream ends just before the place of the CRC comment, which is why the reader hashes
        ' Length - 20 bytes.
        Crc.Crc16(Buffer, Buffer.Length, Crc1, Crc2)

        ' Example: Crc1 = 10 and Crc2 = 171 give Hex "A" and "AB", padded to "0A" and "AB", so the
        ' signature is "0AAB". It is always four uppercase hex digits, as the reader's length
        ' check expects.
        signatureValue = Right("00" & Hex(Crc1), 2) & Right("00" & Hex(Crc2), 2)

        ' Indented formatting writes CRLF before this top-level comment, which with the 18 comment
        ' characters makes the 20-byte tail.
        MyWriter.WriteComment("CRC[0x" & signatureValue & "]")
        MyWriter.Flush()
        MyStream.Unlock(0, 1)
        MyWriter.Close()
        MyStream.Close()
        ' Only for a non-empty password is the finished file, CRC comment included, read through
        ' the helper and written back through it. The CRC therefore covers the text before this
        ' step, matching a reader that hashes the helper's output.
        If EncryptionPassword <> "" Then
            ReDim Buffer(0)
            Dim ProtectedDataFile As New ECTSCLibrary.ELVENOLibCrypt3264Helper(Folders.GET_Directory_Data_ECT(""))

            ProtectedDataFile.ProtectedFile_readAllBytes(databaseFullName, Buffer)
            ProtectedDataFile.ProtectedFile_writeAllBytes(databaseFullName, Buffer)
            databaseIsEncrypted = True
            databaseIsPasswordProtected = True
        Else
            databaseIsEncrypted = False
            databaseIsPasswordProtected = False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Returns True when the open failed and False when it succeeded, so callers loop while it
    ''' returns True. Each failure's exception is discarded. On success MyStream holds an open
    ''' stream the caller must close.
    ''' </summary>
    Private Function FS_OpenFileInStream(ByVal FileFullName As String, ByRef MyStream As FileStream, ByVal FileMode As FileMode, ByVal FileAccess As FileAccess) As Boolean
        Try
            MyStream = New FileStream(FileFullName, FileMode, FileAccess)
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

#Region "IDisposable Support"

    ''' <summary>
    ''' Only records that disposal happened; the class keeps no stream or other resource in a field.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposed Then
        End If
        Me.disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
