' Saves one open calibration table, chosen by index e, to the path m, and picks the file format
' from the extension. Before writing, it works on a copy of the table bytes. When a type-50
' descriptor exists it may write the file name into the table header, and when a type-10
' descriptor exists it recomputes the checksum into the buffer; each result is copied back into
' Calibration_0based_Array. The extension then selects one writer: WriteCdfFile, an XML DataSet
' with base64 data and notes, a plain or raw table file, SalvaBuffer, or SalvaBufferSRecord after
' an address-range dialog. Only when no writer flags a failure does it refresh the editor's name,
' date, checksum label and saved state and return True.
Imports System.Text
Imports System.Xml
Imports LandaVik
Imports GallaNor
Imports TalvaLor
Imports App.Data
Imports App.State
Imports App.Messages
Imports App.Menus
Imports DeviceHelpers

Namespace CalibrationGrid2
    Partial Module CalibrationGridModule

        ''' <summary>
        ''' e indexes both ApplicationState.Calibrations and ApplicationState.CalibrationEditors, m
        ''' is the full target path, and o set to True skips the rename prompt. The ByRef s becomes
        ''' True only when the user cancels that prompt, which returns False before anything is
        ''' written.
        ''' </summary>
        Function SaveCalibrationTable(ByVal e As System.Int32, ByVal m As String, ByVal o As Boolean, ByRef s As Boolean) As Boolean
            ' y is the return value and is set only at the very end; z is the failure flag that
            ' the writer branches set on error, and it gates every post-save state update.
            Dim y, z As Boolean
            Dim bytesread As Integer

            ' Stays 0 when there is no checksum descriptor or the checksum calculation fails; the
            ' .CDFX branch passes it to WriteCdfFile.
            Dim crcvalue As Integer

            ' Assigned only when the S-record address dialog is confirmed; otherwise that branch
            ' exits before reading it.
            Dim tipo_checksum As Byte

            ' Filled by ReadChecksum after a successful save; codeIndex is then handed to
            ' ShowChecksumLabel.
            Dim cods, codeIndex As Integer
            Dim i As Integer
            Dim percorso_s As String

            Dim Device As String = ""
            Dim nome_file As String = "", estensione As String = ""
            Dim change_file_name As Boolean = False

            s = False
            y = False

            z = False

            Dim nome_new_tabella As String
            Dim data_new_tabella As String
            Dim ora_new_tabella As String

            ' Start from the name, date and time already held for the table. They change only if
            ' the header is rewritten with the file name, and they are stored back only after a
            ' successful save of a TabelType 0 table.
            nome_new_tabella = ApplicationState.Calibrations(e).NomeInCalibrazione
            data_new_tabella = ApplicationState.Calibrations(e).DataInCalibrazione
            ora_new_tabella = ApplicationState.Calibrations(e).OraInCalibrazione

            Dim storage() As Byte

            ReDim storage(-1)

            ' salvo la tabella attuale
            ReDim storage(ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1)

            ' For TabelType 1 the bytes from before any header or checksum update are kept here
            ' and restored after the write, so the in-memory table keeps its original content
            ' while the file gets the updated bytes. For other types the array is allocated but
            ' never filled or read.
            If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 Then
                For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                    storage(i) = ApplicationState.Calibrations(e).Calibration_0based_Array(i)
                Next
            End If

            Dim dcbi As New GallaNor.OggettoDescrittoreClassFromDatabase()
            ' The returned descriptor's byte_inizio and lunghezza_in_bytes give where the header
            ' update below writes the name; Nothing means no rename can happen.
            dcbi = FindType50Object(e)

            ' check if we need change name in file or not
            Dim nome_file_senza_estensione As String
            nome_file_senza_estensione = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(m)
            ' Cut the file name to the field length, e.g. a 12-character name with a length of 8
            ' keeps its first 8 characters; a length of 0 or less leaves the name whole.
            If GetType50ObjectLength(e) > 0 Then
                If Len(nome_file_senza_estensione) > GetType50ObjectLength(e) And GetType50ObjectLength(e) > 0 Then
                    nome_file_senza_estensione = Left(nome_file_senza_estensione, GetType50ObjectLength(e))
                End If

            End If

            ' Renaming is possible only with a name descriptor and exactly one item in
            ' ApplicationState.ItemCount; with any other count the header is left alone.
            If dcbi Is Nothing Then
                change_file_name = False
            Else
                If ApplicationState.ItemCount = 1 Then
                    change_file_name = True
                    ' se attivata la gestione del cambio nome in base a quello interno

                    If ApplicationState.AskChangeNameMode = 1 And o = False Then

                        ' si chiede come procedere
                        Dim messaggio As String
                        messaggio = nome_file_senza_estensione

                        ' Yes/No/Cancel with No as the default, showing the already-truncated name
                        ' in message 90. Cancel leaves the table and the file untouched.
                        Select Case GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm,
                                    StartupModule.SettingsDataSet,
                                    StartupModule.ResourceDataSet,
                                    ApplicationState.LanguageCode,
                                    MsgBoxStyle.YesNoCancel Or
                                    MsgBoxStyle.DefaultButton2,
                                    90, New String() {messaggio})

                            Case MsgBoxResult.Yes
                                change_file_name = True
                            Case MsgBoxResult.No
                                change_file_name = False
                            Case MsgBoxResult.Cancel
                                s = True
                                Return (False)
                        End Select
                    End If

                Else
                    change_file_name = False
                End If
            End If

            ' Only estensione is used afterwards, both to pick the writer and as an argument to
            ' the S-record writer.
            FileModule.Split_FileName_Into_Parts(m, Device, nome_file, estensione)

            Dim mystorage() As Byte

            ' Working copy that receives the header and checksum updates before they go back into
            ' the table.
            ReDim mystorage(ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1)

            For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                mystorage(i) = ApplicationState.Calibrations(e).Calibration_0based_Array(i)
            Next

            If change_file_name Then
                ' si aggiorna il nome interno della tabella a quello del file
                If Not dcbi Is Nothing Then

                    Dim nome_interno_str, data_str, ora_str As String

                    nome_interno_str = ""
                    data_str = ""
                    ora_str = ""

                    ' Writes the name into mystorage and returns the name, date and time now held
                    ' in the header; the trimmed name is what gets shown after a successful save.
                    Call ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(nome_file_senza_estensione, dcbi.lunghezza_in_bytes.QByte, dcbi.byte_inizio.QByte, mystorage, nome_interno_str, data_str, ora_str)

                    nome_new_tabella = Trim(nome_interno_str)
                    data_new_tabella = data_str
                    ora_new_tabella = ora_str
                End If
            End If

            ' Copy the renamed buffer back so every later copy taken from the table in the writer
            ' branches includes the new header bytes.
            For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                ApplicationState.Calibrations(e).Calibration_0based_Array(i) = mystorage(i)
            Next

            crcvalue = 0

            Dim buffer_checksum() As Byte
            ReDim buffer_checksum(-1)

            Dim dcbi_con_checksum As New GallaNor.OggettoDescrittoreClassFromDatabase()
            ' Nothing here skips the checksum step and leaves crcvalue at 0. Otherwise SubType
            ' selects the algorithm, and byte_inizio with lunghezza_in_bytes tell
            ' AggiornaCheckSumBufferTabella where the result goes.
            dcbi_con_checksum = FindType10Object(e)
            ' Aggiorno il crc

            If Not dcbi_con_checksum Is Nothing Then

                Dim calcola_ck As New ZalreTra.CheckSum

                If calcola_ck.CalculateCheckSum(CType(dcbi_con_checksum.SubType, ZalreTra.CheckSum.SolteViaSumTypeId), mystorage, dcbi_con_checksum.byte_inizio.QByte, buffer_checksum, bytesread) Then

                    ' Reads the first two result bytes as low then high, e.g. {&H34, &H12} gives
                    ' &H1234 = 4660. It is taken before the reversal below, so crcvalue does not
                    ' depend on the device byte order.
                    crcvalue = buffer_checksum(0) + buffer_checksum(1) * 256

                    ' Reverses the whole checksum array so it is stored high byte first when the
                    ' device's LSBMSB is False.
                    If ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        ' big endian: parte superiore e dopo inferiore
                        Array.Reverse(buffer_checksum)
                    End If

                    ' The ordered checksum lands in mystorage, which is then copied into the table
                    ' so the writers below pick it up.
                    Call ECTCalibrationMethods.AggiornaCheckSumBufferTabella(mystorage, buffer_checksum, dcbi_con_checksum.lunghezza_in_bytes.QByte, dcbi_con_checksum.byte_inizio.QByte)

                    For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                        ApplicationState.Calibrations(e).Calibration_0based_Array(i) = mystorage(i)
                    Next

                Else
                    ' errore, algoritmo non trovato
                    GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 95, New String() {CStr(bytesread)})
                End If

            End If

            ' These notes controls end up visible only when the XML branch runs, since every other
            ' path leaves them hidden.
            With ApplicationState.CalibrationEditors(e)
                .NOTE_TITOLO.Visible = False
                .note_su_tabella_GO.Visible = False
            End With

            ' Upper-casing lets any spelling of the extension match the cases, e.g. "map.tabx"
            ' selects ".TABX".
            percorso_s = UCase("." & estensione)

            Select Case percorso_s

                Case ".CDFX"

                    ' prima elimino file
                    Try
                        ' Delete errors are swallowed; the writer that follows reports its own
                        ' failure.
                        If IO.File.Exists(m) Then
                            IO.File.Delete(m)
                        End If
                    Catch
                    End Try

                    ' Re-copy from the table so the CDF content carries the header and checksum
                    ' updates made above.
                    ReDim mystorage(ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1)
                    For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                        mystorage(i) = ApplicationState.Calibrations(e).Calibration_0based_Array(i)
                    Next
                    If WriteCdfFile(e, m, nome_new_tabella, data_new_tabella,
                                        ora_new_tabella,
                                        crcvalue,
                                        mystorage,
                                  True, Nothing) Then
                        DeviceUtilities.ShowGreenToast(m)
                    Else
                        z = True
                    End If
                Case ".TABX", ".ECFX", ".LRNX"
                    With ApplicationState.CalibrationEditors(e)
                        .NOTE_TITOLO.Visible = True
                        .note_su_tabella_GO.Visible = True
                    End With

                    Dim convert_in_base64 As String

                    ' prima elimino file
                    Try
                        If IO.File.Exists(m) Then
                            IO.File.Delete(m)
                        End If
                    Catch
                    End Try

                    ' Fresh copy of the updated table for the XML Data column.
                    ReDim mystorage(ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1)
                    For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                        mystorage(i) = ApplicationState.Calibrations(e).Calibration_0based_Array(i)
                    Next

                    ' Base64 keeps arbitrary binary bytes intact inside the XML text.
                    convert_in_base64 = Convert.ToBase64String(mystorage)

                    ' The DataSet name becomes the XML root element, here the file name without
                    ' extension.
                    Dim DS2 As New DataSet() With {.DataSetName = IO.Path.GetFileNameWithoutExtension(m)}

                    ' One table named CDFA with four columns and a single row holding device key,
                    ' descriptor name, notes and data.
                    Dim DT2 As DataTable = DS2.Tables.Add("CDFA")
                    DT2.Columns.Add(CommonModuleAC.AggiungiCampo("DeviceName", 10, Nothing))
                    DT2.Columns.Add(CommonModuleAC.AggiungiCampo("Descriptor", 10, Nothing))
                    ' campo per le note
                    DT2.Columns.Add(CommonModuleAC.AggiungiCampo("Notes", 10, Nothing))
                    DT2.Columns.Add(CommonModuleAC.AggiungiCampo("Data", 10, Nothing))
                    Dim DR2 As DataRow
                    DR2 = DT2.NewRow()
                    DR2("DeviceName") = ApplicationState.Calibrations(e).Device_della_calibrazione_DeviceKey
                    DR2("Descriptor") = ApplicationState.Calibrations(e).descriptorName

                    ' Notes are UTF-8 encoded and then base64-encoded, so any characters or line
                    ' breaks survive in the XML.
                    DR2("Notes") = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(ApplicationState.Calibrations(e).Notes))

                    DR2("Data") = convert_in_base64
                    DT2.Rows.Add(DR2)
                    ' Creating the writer creates the file at m; this call sits outside the Try
                    ' below.
                    Dim writeXml As XmlTextWriter = New XmlTextWriter(m, Encoding.UTF8)
                    writeXml.Formatting = Formatting.Indented
                    ' True writes the XML declaration with standalone="yes".
                    writeXml.WriteStartDocument(True)

                    Try
                        ' WriteSchema puts the column schema in the file. A write error suppresses
                        ' the toast and flags the save as failed. The writer is still flushed and closed.
                        DS2.WriteXml(writeXml, XmlWriteMode.WriteSchema)
                        DeviceUtilities.ShowGreenToast(m)
                    Catch
                        z = True
                    End Try
                    writeXml.Flush()
                    writeXml.Close()

                ' The descriptor's custom extension is tested after the fixed cases, so it applies
                ' only when it differs from every extension listed before it.
                Case ".TAB", ".ECF", ".LRN", ApplicationState.Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot
                    ' prima elimino file
                    Try
                        If IO.File.Exists(m) Then
                            IO.File.Delete(m)
                        End If
                    Catch
                    End Try

                    Dim file_ok As Boolean = False

                    ' Binary_Format writes the table bytes unchanged and overwrites the file, and
                    ' any exception leaves file_ok False. Otherwise ScriviFileTabellaDaBuffer gets
                    ' mystorage, which already holds the header and checksum updates.
                    If ApplicationState.Calibrations(e).BasicCalibrationInfo.Binary_Format Then
                        ' crea file binario
                        ReDim mystorage(ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1)
                        For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                            mystorage(i) = ApplicationState.Calibrations(e).Calibration_0based_Array(i)
                        Next

                        Try
                            My.Computer.FileSystem.WriteAllBytes(m, mystorage, False)
                            file_ok = True
                        Catch
                        End Try

                    Else
                        file_ok = TalvaLor.CalibrationModule.ScriviFileTabellaDaBuffer(m, mystorage)
                    End If

                    If file_ok Then
                        ' per il backup se scritto ok
                        DeviceUtilities.ShowGreenToast(m)
                    Else
                        z = True
                    End If

                Case ".BIN"
                    ' crea file binario

                    Dim messaggio As String = ""
                    Dim ok_save_buffer As Boolean
                    Dim EmptyString As String = ""

                    ' Unlike the branches above, no delete happens first. SalvaBuffer gets the
                    ' path, the buffer, the device path and the descriptor name, and it reports a
                    ' failure through messaggio, which is shown with message 225.
                    ok_save_buffer = TalvaLor.CalibrationModule.SalvaBuffer(0, m, mystorage, 0, False, ApplicationState.Calibrations(e).Device_della_calibrazione_fullPathDeviceName, ApplicationState.Calibrations(e).descriptorName, EmptyString, messaggio)

                    If Not ok_save_buffer Then
                        Dim devs() As String = New String() {messaggio}

                        GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 225, devs)

                        ' non devo andare avanti
                        z = True
                    Else

                        ' per il backup se scritto ok
                        DeviceUtilities.ShowGreenToast(m)

                    End If
                Case ".S19", ".S28", ".S37", ".HEX"

                    Dim addr As UInt64
                    ' The default range runs from the table's absolute start to start + length -
                    ' 1, e.g. start &H8000 with 256 bytes ends at &H80FF. A confirmed dialog
                    ' replaces both ends and sets the checksum type.
                    addr = ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()

                    Dim addr_end As UInt64
                    addr_end = Convert.ToUInt64(ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1)

                    Dim checksum_type As Byte

                    Dim addr_min As UInt64
                    Dim addr_max As UInt64
                    Dim addr_min_cbox As Integer

                    Dim bRes As Boolean

                    ' When the dialog returns False, message 226 appears only if bRes is False as
                    ' well; either way the save is flagged failed and the branch is left.
                    If SelectSrecordCalibration(e, MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_OUT_TITLE", Nothing), ApplicationState.Calibrations(e).default_Calibration_Category, ApplicationState.Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot, addr_min_cbox, addr_min, addr_max, checksum_type, bRes, False, False, True) Then
                        addr = addr_min
                        addr_end = addr_max
                        tipo_checksum = checksum_type
                    Else
                        If bRes = False Then
                            Dim myparamms As String() = New String() {}
                            GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 226, myparamms)
                        End If
                        z = True
                        Exit Select
                    End If

                    Dim ok_save_bufsrecord As Boolean

                    Dim err_message As String

                    Dim error_found As Boolean
                    Dim startaddr As Integer

                    Dim ritorno_idx As Integer

                    Dim risposta As MsgBoxResult

                    ' The stored SRecordAddressSpace index seeds startaddr, and Val turns a
                    ' missing or non-numeric setting into 0. SalvaBufferSRecord may hand back a
                    ' new index in ritorno_idx.
                    startaddr = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsFileName, "SRecordAddressSpace", "Index", False)))
                    ritorno_idx = startaddr
                    error_found = False
                    err_message = ""

                    ' A range shorter than the buffer means only part of the table fits, so the
                    ' user must confirm with message 228 (default No). For example, &H8000-&H807F
                    ' is 128 bytes against a 256-byte table. Answering No flags failure without
                    ' another message.
                    If (addr_end - addr) + 1 < mystorage.Length Then
                        risposta = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 228, New String() {Str((addr_end - addr) + 1), Str(mystorage.Length)})
                    Else
                        risposta = MsgBoxResult.Yes
                    End If

                    If risposta = MsgBoxResult.Yes Then
                        ' The last argument is True when DeviceAlterFlag is not set.
                        ok_save_bufsrecord = TalvaLor.CalibrationModule.SalvaBufferSRecord(
                                            estensione,
                                            addr,
                                            addr_end,
                                            mystorage,
                                            tipo_checksum,
                                            m,
                                            startaddr,
                                            ritorno_idx,
                                            error_found,
                                            err_message,
                                            StartupModule.SettingsDataSet,
                                            ApplicationState.LanguageCode,
                                            (Not StartupModule.DeviceAlterFlag))

                        If ok_save_bufsrecord Then

                            ' The returned index is saved only after a successful write; Str adds
                            ' a leading space, which Val ignores when the setting is read back.
                            Call StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsFileName, "SRecordAddressSpace", "Index", Str(ritorno_idx), False, False)
                            ' per il backup anche se srecord save avvenuto ok
                            DeviceUtilities.ShowGreenToast(m)
                        Else
                            ' errore srecord
                            If error_found Then
                                Dim messaggi_print(0) As String
                                messaggi_print(0) = err_message
                                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 225, messaggi_print)
                            End If
                            z = True
                        End If
                    Else
                        z = True
                    End If

            End Select

            ' faccio in modo che se stato letto da file non si ricarica da quello
            If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 Then

                ' Puts back the bytes captured at the start, undoing the header and checksum
                ' copies for TabelType 1.
                For i = 0 To ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella - 1 Step 1
                    ApplicationState.Calibrations(e).Calibration_0based_Array(i) = storage(i)
                Next
            End If

            ' A failed save skips all of this, leaving name, date, file path and modified state as
            ' they were.
            If Not z Then
                ApplicationState.Calibrations(e).IllegalNameAndDateField = False
                ApplicationState.CalibrationEditors(e).IllegalName.Visible = False
                ApplicationState.CalibrationEditors(e).ToolTip_form.SetToolTip(ApplicationState.CalibrationEditors(e).IllegalName, "")
                ' Only TabelType 0 tables take the new name, date and time; the date label shows
                ' FormattaData's date followed by the time.
                If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Then
                    ' aggiornamento nome della tabella in calibrazione
                    ApplicationState.Calibrations(e).NomeInCalibrazione = nome_new_tabella
                    ApplicationState.Calibrations(e).DataInCalibrazione = data_new_tabella
                    ApplicationState.Calibrations(e).OraInCalibrazione = ora_new_tabella

                    ApplicationState.CalibrationEditors(e).NOME_LABEL.Text = nome_new_tabella
                    Call RefreshCalibrationTabs(e)
                    ApplicationState.CalibrationEditors(e).DATA_LABEL.Text = ApplicationState.Calibrations(e).FormattaData(data_new_tabella) & " " & ora_new_tabella

                End If

                Dim FDCBI As OggettoDescrittoreClassFromDatabase = New OggettoDescrittoreClassFromDatabase()
                ' Rereads the checksum from the updated table into cods and codeIndex;
                ' ShowChecksumLabel then gets the checksum descriptor, which may be Nothing.
                Call ReadChecksum(e, FDCBI, cods, codeIndex, False)
                ' aggiornata interfaccia grafica
                Call ShowChecksumLabel(e, dcbi_con_checksum, codeIndex)

                If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Then

                    ' For TabelType 0 the saved path becomes the table's file, and its folder
                    ' becomes the editor directory.
                    ApplicationState.Calibrations(e).file_tabella = m
                    ApplicationState.Calibrations(e).DIRTROVATA_EDITOR = FileModule.GetPath(m)

                End If

                ' sempre vero quando ho aperto o salvato tabella
                ApplicationState.Calibrations(e).CalibrazioneCaricata = True
                ' Called only after the file path and the loaded flag have been updated.
                Call SetCalibrationWindowNameSetup(e)
                If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Then

                    ' Clears the modified and new flags; with NewToBeSaved False, Savetofilemenu2
                    ' becomes enabled.
                    Call ApplicationState.SetTableModified(e, False)
                    ApplicationState.Calibrations(e).NewToBeSaved = False
                    ApplicationState.CalibrationEditors(e).Savetofilemenu2.Enabled = Not ApplicationState.Calibrations(e).NewToBeSaved
                End If

                y = True
            End If
            ' True only when the non-failure block ran; a cancel returns earlier with False.
            Return y

        End Function

    End Module
End Namespace
