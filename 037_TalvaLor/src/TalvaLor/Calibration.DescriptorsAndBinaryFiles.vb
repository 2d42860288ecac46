' Turns calibration files of several formats into one in-memory HybridData buffer, and lists
' calibration descriptors from the device database.
' CreaFileBinarioCheContieneIDatiDellaCalibrazione is the entry point. It uses IsBinaryFormat to
' decide whether the buffer is already binary. If not, it dispatches on the file extension to the
' S-record, CDFX or custom ASCII/XML converters. Afterwards it can clean the name field and
' rewrite the checksum area described by the type-50 and type-10 CalibrationValues rows, then
' truncate to MaxByte. S-record conversion first asks GetTabellaDiCategoriaData for a start/end
' address window and fill byte from the MemoryMap table, showing a chooser dialog when several
' windows qualify. The field descriptorCustomCalibrationExtensionWithStartingDot is shared between
' the custom-extension branch and IsBinaryFormat.
Imports ECTDbClassLibrary
Imports LandaVik.StringModule
Imports IxneLor
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Text

Namespace TalvaLor
Partial Public Class Calibration

    ''' <summary>
    ''' Fills DescriptorsList with the ID column of every CalibrationTypes row whose Category equals
    ''' the requested category; the four supported categories run the same query, and only the
    ''' filter value differs.
    ''' </summary>
    Public Sub GetDescriptorListOfTheSelectedCategory(db As DataSet, Categoria As LandaVik.LorneNex.SoftwareCategory, ByRef DescriptorsList As List(Of String))
        Dim RowArray As DataRow()
        ' The list is cleared first, so an unsupported category or a failed query leaves it empty
        ' rather than holding stale IDs.
        DescriptorsList.Clear()
        Dim Filtro As String
        Select Case Categoria
            Case LandaVik.LorneNex.SoftwareCategory.Cal
                Try
                    ' Concatenating the enum into the string writes its numeric value, so the
                    ' filter reads like "Category=2" and the Category column must hold the numeric
                    ' code.
                    Filtro = "Category=" & LandaVik.LorneNex.SoftwareCategory.Cal
                    ' A missing CalibrationTypes table or ID column throws here; the empty Catch
                    ' swallows it, leaving whatever IDs were added before the failure.
                    RowArray = db.Tables("CalibrationTypes").Select(Filtro)
                    For Each objRow In RowArray
                        DescriptorsList.Add(objRow("ID"))
                    Next
                Catch
                End Try

            Case LandaVik.LorneNex.SoftwareCategory.Appl
                Try
                    Filtro = "Category=" & LandaVik.LorneNex.SoftwareCategory.Appl
                    RowArray = db.Tables("CalibrationTypes").Select(Filtro)
                    For Each objRow In RowArray
                        DescriptorsList.Add(objRow("ID"))
                    Next
                Catch
                End Try

            Case LandaVik.LorneNex.SoftwareCategory.Codi
                Try
                    Filtro = "Category=" & LandaVik.LorneNex.SoftwareCategory.Codi
                    RowArray = db.Tables("CalibrationTypes").Select(Filtro)
                    For Each objRow In RowArray
                        DescriptorsList.Add(objRow("ID"))
                    Next
                Catch
                End Try

            Case LandaVik.LorneNex.SoftwareCategory.Prot
                Try
                    Filtro = "Category=" & LandaVik.LorneNex.SoftwareCategory.Prot
                    RowArray = db.Tables("CalibrationTypes").Select(Filtro)
                    For Each objRow In RowArray
                        DescriptorsList.Add(objRow("ID"))
                    Next
                Catch
                End Try

            ' Any other category returns with the list already cleared.
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Shows the descriptors in a single-selection list dialog and returns the chosen descriptor,
    ''' or an empty string when the dialog is closed without a choice.
    ''' </summary>
    Private Function SelectDescriptor(frmPare As Form, descriptorList As List(Of String)) As String
        Dim itms As New FrmListaStringhePlain
        ' Localises the dialog's captions from the language dataset before its properties and
        ' contents are set.
        FormAndControlModule.Carico_lingua_form(_languageDataSet, _languageCode, itms, "frmListaStringhePlain", False)
        itms.SearchVisible = False
        itms.My_MultiSelectFlag = False
        itms.My_RecordsCount = Nothing
        itms.My_Record = Nothing
        itms.My_List = New DataTable
        itms.My_Rowfilter = ""
        ' The one-column table holds a single "Descriptor" field; each list entry becomes one row
        ' in the loop below.
        itms.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Descriptor", 10))
        'DescriptorType::WINNAME@@@Descriptor Type
        itms.Text = VoceDiDatabaseMenu("frmDescriptorType", "WINNAME")
        For indice As Integer = 0 To descriptorList.Count - 1
            Dim row As DataRow
            row = itms.My_List.NewRow
            row("Descriptor") = descriptorList(indice)

            itms.My_List.Rows.Add(row)
        Next
        ' A 1x2 array maps the one internal column name (index 0) to its localised header (index
        ' 1).
        ReDim itms.My_ColumnNamesToShowInTheVariableList(0, 1)
        itms.My_ColumnNamesToShowInTheVariableList(0, 0) = "Descriptor"
        'DescriptorType::WINNAME@@@Descriptor Type
        itms.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu("frmDescriptorType", "WINNAME")

        itms.CaricaValori()

        ' _isDialogOpen is saved and restored rather than reset to False, so a dialog opened while
        ' another is already showing does not clear the outer state.
        Dim backupTOLA As Boolean = _isDialogOpen
        _isDialogOpen = True
        itms.ShowDialog(frmPare)
        _isDialogOpen = backupTOLA
        ' My_Record stays Nothing when the user cancels; otherwise row 0 is the single selected
        ' row.
        If itms.My_Record Is Nothing Then
            SelectDescriptor = ""
        Else
            SelectDescriptor = itms.My_Record(0)("Descriptor")
        End If
        itms.Dispose()
    End Function
    ''' <summary>
    ''' Looks up a localised menu string by table and entry name (with optional arguments) in the
    ''' current language, then turns escaped new-line markers into real line breaks.
    ''' </summary>
    Public Function VoceDiDatabaseMenu(TABELLA As String, VOCE As String, Optional arg() As String = Nothing) As String
        VoceDiDatabaseMenu = LandaVik.StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(GallaNor.EvneZa.GetMenuItem(_languageDataSet, TABELLA, _languageCode, VOCE, "", arg))
    End Function

    ''' <summary>
    ''' Returns True only when the MemoryMap row for this extension is marked Binary_Format and the
    ''' buffer is not recognised as ASCII or XML content.
    ''' </summary>
    Private Function IsBinaryFormat(readableOriginalCalibrationBuffer() As Byte, calibrationFileNameExtension As String, db As DataSet, calibrationARRAYIndex0Based As Integer) As Boolean
        IsBinaryFormat = False
        ' The extension is normalised to upper case without dots, so ".s19" is matched against a
        ' MemoryMap ID of "S19".
        Dim targetEXT As String = calibrationFileNameExtension.ToUpper.Replace(".", "")
        If db.Tables("MemoryMap").Columns.Contains("Binary_Format") Then

            Dim indice As Integer = -1
            ' Several MemoryMap rows can share one extension ID; the loop counts the matches and
            ' uses the one at position calibrationARRAYIndex0Based, so index 1 selects the second
            ' "S19" row.
            Dim rows() As DataRow = db.Tables("MemoryMap").Select("ID = '" & targetEXT & "'")
            For Each row In rows
                indice += 1
                ' If the index is past the last matching row, or no row matches, the result stays
                ' False.
                If calibrationARRAYIndex0Based = indice Then
                    IsBinaryFormat = CBool(row("Binary_Format"))
                    Exit For
                End If
            Next
        Else
            IsBinaryFormat = False
        End If
        ' Even a row flagged binary is overridden when the content itself parses as ASCII or XML,
        ' using the custom extension stored by the conversion method's Case Else branch.
        If IsBinaryFormat Then IsBinaryFormat = Not GallaNor.ECTCalibrationMethods.CalibrationASCIIFormatOrXML(readableOriginalCalibrationBuffer, calibrationFileNameExtension, descriptorCustomCalibrationExtensionWithStartingDot)
    End Function

    ''' <summary>
    ''' Reads the single type-10 CalibrationValues row for a calibration type into the descriptor's
    ''' start offset, byte length and SubType.
    ''' </summary>
    Private Function LoadType10Descriptor(db As DataSet, descriptorCalType As String, ByRef CalibrationLocationDescriptor As GallaNor.OggettoDescrittoreClass) As Boolean
        Dim rows() As DataRow
        LoadType10Descriptor = False
        ' descriptorCalType is inserted between quotes in the filter, so it must not contain a
        ' single quote.
        rows = db.Tables("CalibrationValues").Select("Type=10 AND CalibrationTypeID='" & descriptorCalType & "'")
        ' Exactly one match is required; zero or several rows count as "not defined".
        If rows.Length = 1 Then
            CalibrationLocationDescriptor.byte_inizio.QByte = CInt(rows(0)("OffsetByte"))
            CalibrationLocationDescriptor.lunghezza_in_bytes.QByte = CInt(rows(0)("NByte"))
            CalibrationLocationDescriptor.SubType = CUShort(rows(0)("SubType"))
            LoadType10Descriptor = True
            Exit Function
        Else
            ' On failure the ByRef descriptor is set to Nothing; callers test the object for
            ' Nothing rather than the Boolean result.
            CalibrationLocationDescriptor = Nothing
        End If
    End Function
    ''' <summary>
    ''' Same as LoadType10Descriptor but for the type-50 row, which the write path uses as the
    ''' name/text field area.
    ''' </summary>
    Private Function LoadType50Descriptor(db As DataSet, descriptorCalType As String, ByRef CalibrationLocationDescriptor As GallaNor.OggettoDescrittoreClass) As Boolean
        Dim rows() As DataRow
        LoadType50Descriptor = False

        ' Needs exactly one row of Type 50 for this calibration type, otherwise the descriptor
        ' becomes Nothing.
        rows = db.Tables("CalibrationValues").Select("Type=50 AND CalibrationTypeID='" & descriptorCalType & "'")
        If rows.Length = 1 Then
            CalibrationLocationDescriptor.byte_inizio.QByte = CInt(rows(0)("OffsetByte"))
            CalibrationLocationDescriptor.lunghezza_in_bytes.QByte = CInt(rows(0)("NByte"))
            CalibrationLocationDescriptor.SubType = CUShort(rows(0)("SubType"))
            LoadType50Descriptor = True
            Exit Function
        Else
            CalibrationLocationDescriptor = Nothing
        End If
    End Function
    ''' <summary>
    ''' Builds CalibrationHybridData from the calibration buffer and returns True on success; a null
    ''' or empty buffer, a conversion error or a checksum calculation failure returns False. When
    ''' descriptorNameToFixCheckSumAndNameField is given it also patches the name field and checksum
    ''' and writes the result to CalibrationHybridData.Filename, and MaxByte &gt; 0 caps the saved
    ''' file length.
    ''' </summary>
    Public Function CreaFileBinarioCheContieneIDatiDellaCalibrazione(silentmode As Boolean, parentform As Form, on_line_mode As Boolean, NomeCompletoFileDeviceTarget As String, db As DataSet, databaseIsEncrypted As Boolean, IndiceCalibrazioneTarget0Based As Integer, readableOriginalCalibrationBuffer() As Byte, customcalibrationextension As String, calibrationFileNameExtension As String, descriptorNameToFixCheckSumAndNameField As String, ByRef CalibrationHybridData As GallaNor.HybridData, CDFXKeyField As KeyFieldEnum, Optional MaxByte As Integer = 0) As Boolean
        ' Null and zero-length buffers are rejected before any database lookup.
        If readableOriginalCalibrationBuffer Is Nothing Then
            CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
        Else
            If readableOriginalCalibrationBuffer.Length = 0 Then
                CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
            Else
                ' Buffers already in binary form are wrapped directly; a non-empty GetError from
                ' HybridData means the data could not be used.
                If IsBinaryFormat(readableOriginalCalibrationBuffer, calibrationFileNameExtension, db, IndiceCalibrazioneTarget0Based) Then
                    CalibrationHybridData = New GallaNor.HybridData(readableOriginalCalibrationBuffer)
                    If CalibrationHybridData.GetError <> "" Then CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function
                Else
                    ' Non-binary input is handled by extension, compared in upper case, so ".s19"
                    ' and ".S19" take the same branch.
                    Select Case calibrationFileNameExtension.ToUpper
                        ' A .BIN buffer is taken as-is, like the binary case.
                        Case ".BIN" 'File gia' togliwrappato dal WRP. ASCII, o Exchange
                            CalibrationHybridData = New GallaNor.HybridData(readableOriginalCalibrationBuffer)
                            If CalibrationHybridData.GetError <> "" Then CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function
                        ' Motorola S-record variants are decoded into a flat byte image within the
                        ' address window chosen by GetTabellaDiCategoriaData.
                        Case ".S19", ".S28", ".S37"
                            Dim WriteMAC As Boolean
                            Dim MACDescriptor As String = ""
                            ' Loads the main device properties for the target device file before
                            ' converting; the MAC flag and descriptor outputs are not used in this
                            ' branch.
                            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remotable32Agent, JalvaNoObj, _communication, _deviceNames, False, WriteMAC, False, False, db, databaseIsEncrypted, NomeCompletoFileDeviceTarget, MACDescriptor)

                            Dim restOK As Boolean = False
                            Try
                                ' The device file name is passed as descriptorName, and the
                                ' 0-based target index becomes 1-based inside the callee by adding
                                ' one.
                                restOK = ConvertSrecordToHybridData(silentmode, parentform, on_line_mode, readableOriginalCalibrationBuffer, customcalibrationextension, calibrationFileNameExtension, CalibrationHybridData, NomeCompletoFileDeviceTarget, Requested_Calibration_Category, IndiceCalibrazioneTarget0Based)
                            Catch ex As Exception
                                CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function
                            End Try
                            If restOK = False Then CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function

                        Case ".CDFX"
                            Dim WriteMAC As Boolean
                            Dim MACDescriptor As String = ""
                            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remotable32Agent, JalvaNoObj, _communication, _deviceNames, False, WriteMAC, False, False, db, databaseIsEncrypted, NomeCompletoFileDeviceTarget, MACDescriptor)

                            Dim resetStartingOffsetAddress As Integer
                            Dim out_MemoryStartAddress As Integer
                            Dim out_ByteInSourceBuffer As Integer
                            Dim out_DataByteArray As Integer
                            Dim out_DataLenghtInBytes As Integer
                            ' ReadCdfx parses the whole CDFX buffer ("All") and leaves the image
                            ' in the Calibration_0based_Array field, so it must succeed before
                            ' that array is wrapped below.
                            If Not ReadCdfx(False, False, parentform, "All", 0, db, readableOriginalCalibrationBuffer, True, CDFXKeyField, resetStartingOffsetAddress, out_MemoryStartAddress, out_ByteInSourceBuffer, out_DataByteArray, out_DataLenghtInBytes) Then
                                CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                                Exit Function
                            End If
                            ' The HybridData is built from the class-level array filled by
                            ' ReadCdfx, not from the input buffer.
                            CalibrationHybridData = New GallaNor.HybridData(Calibration_0based_Array)
                            If CalibrationHybridData.GetError <> "" Then CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function
                        Case Else
                            'Ora e' un database custom, non prevedibile.

                            If GallaNor.ECTCalibrationMethods.IsACustomCalibrationExtension(calibrationFileNameExtension, db) Then descriptorCustomCalibrationExtensionWithStartingDot = calibrationFileNameExtension.ToUpper
                            ' A registered custom extension is first stored in the shared field,
                            ' so both this test and later IsBinaryFormat calls treat that
                            ' extension as a custom table format.
                            If GallaNor.ECTCalibrationMethods.CalibrationASCIIFormatOrXML(readableOriginalCalibrationBuffer, calibrationFileNameExtension, descriptorCustomCalibrationExtensionWithStartingDot) Then
                                If GallaNor.ECTCalibrationMethods.ConvertiTabellaInBinarioBase0ContenutoInHybridData(readableOriginalCalibrationBuffer, calibrationFileNameExtension, CalibrationHybridData) = False Then CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function
                            Else
                                ' Content that is neither ASCII nor XML under an unrecognised
                                ' extension cannot be converted here and returns False.
                                CreaFileBinarioCheContieneIDatiDellaCalibrazione = False : Exit Function  'Chi lo ha chiamato deve avere gestito il CalibrationXMLvalue (Imbustato, o file binario non WRP).
                            End If
                    End Select
                End If

                'Le calibrazioni per la scrittura vengono corrette qui:

                If descriptorNameToFixCheckSumAndNameField <> "" Then
                    ' mustsave becomes True when a name-field byte is replaced or a new checksum
                    ' is written; only then is the file rewritten.
                    Dim mustsave As Boolean = False
                    Dim fileXMLCalibrationContent() As Byte = CalibrationHybridData.Buffer

                    Dim WriteMAC As Boolean
                    Dim customCalDescriptor As String = ""
                    DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remotable32Agent, JalvaNoObj, _communication, _deviceNames, False, WriteMAC, False, False, db, databaseIsEncrypted, NomeCompletoFileDeviceTarget, customCalDescriptor)

                    Dim appoDescrittoreCustom As New GallaNor.OggettoDescrittoreClass
                    ' The type-50 descriptor marks the name/text field; if its row is absent the
                    ' object becomes Nothing and the clean-up is skipped.
                    LoadType50Descriptor(db, descriptorNameToFixCheckSumAndNameField, appoDescrittoreCustom)
                    If Not appoDescrittoreCustom Is Nothing Then
                        For indice As Integer = 0 To appoDescrittoreCustom.lunghezza_in_bytes.QByte - 1 'Da 0 al numero di byte del DESCRITTORE di Calibrazione
                            ' Any byte below a space (control characters such as 0x00 or 0x0A)
                            ' inside the field is replaced by 0x20, so a field "AB" 0x00 0x00
                            ' becomes "AB  ".
                            If fileXMLCalibrationContent(appoDescrittoreCustom.byte_inizio.QByte + indice) < Asc(" ") Then
                                mustsave = True
                                fileXMLCalibrationContent(appoDescrittoreCustom.byte_inizio.QByte + indice) = Asc(" ")
                            End If
                        Next
                    End If

                    Dim appoDescrittoreCalibrazioneEstesa As New GallaNor.OggettoDescrittoreClass
                    ' The type-10 descriptor gives the offset and length of the extended checksum
                    ' area and, through SubType, the value handed to CalculateCheckSum.
                    LoadType10Descriptor(db, descriptorNameToFixCheckSumAndNameField, appoDescrittoreCalibrazioneEstesa)
                    If Not appoDescrittoreCalibrazioneEstesa Is Nothing Then

                        Dim MacroCheckSumData(-1) As Byte 'Rappresenta il buffer della Check Sum Estesa 
                        Dim lunghezza_CRC_in_bytes As Integer = 0
                        Dim CheckSumProviderObj As New ZalreTra.CheckSum
                        ' CalculateCheckSum receives the buffer and the checksum area's start
                        ' offset, and returns the new checksum bytes and their length.
                        If CheckSumProviderObj.CalculateCheckSum(appoDescrittoreCalibrazioneEstesa.SubType, fileXMLCalibrationContent, appoDescrittoreCalibrazioneEstesa.byte_inizio.QByte, MacroCheckSumData, lunghezza_CRC_in_bytes) Then
                            ' When the device's LSBMSB flag is False the checksum bytes are
                            ' reversed, so they are stored in the device's byte order.
                            If Not _communication.DevIDVAR(customCalDescriptor).LSBMSB Then Array.Reverse(MacroCheckSumData)
                            Dim conto_check_sum_VECCHIO_presente_nella_Calibrazione(UBound(MacroCheckSumData)) As Byte
                            GallaNor.ECTCalibrationMethods.LeggiCheckSumBufferTabella(fileXMLCalibrationContent, conto_check_sum_VECCHIO_presente_nella_Calibrazione, appoDescrittoreCalibrazioneEstesa.lunghezza_in_bytes.QByte, appoDescrittoreCalibrazioneEstesa.byte_inizio.QByte)
                            If Not _communication.DevIDVAR(customCalDescriptor).LSBMSB Then Array.Reverse(conto_check_sum_VECCHIO_presente_nella_Calibrazione)
                            ' Writes the new checksum bytes into the area at byte_inizio, bounded
                            ' by the descriptor's length.
                            GallaNor.ECTCalibrationMethods.AggiornaCheckSumBufferTabella(fileXMLCalibrationContent, MacroCheckSumData, appoDescrittoreCalibrazioneEstesa.lunghezza_in_bytes.QByte, appoDescrittoreCalibrazioneEstesa.byte_inizio.QByte)
                            mustsave = True
                        Else
                            ' On checksum failure the caller's DataSet is disposed before
                            ' returning False, so the caller must not use db afterwards.
                            db.Dispose()
                            CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                            Exit Function
                        End If
                    End If
                    ' Saves the HybridData buffer to its file name, overwriting the file rather
                    ' than appending.
                    If mustsave Then My.Computer.FileSystem.WriteAllBytes(CalibrationHybridData.Filename, CalibrationHybridData.Buffer, False)
                End If

                ' MaxByte of 0 (the default) or less leaves the file length unchanged.
                If MaxByte > 0 Then
                    Dim calibrationToSave() As Byte = CalibrationHybridData.Buffer
                    If calibrationToSave.Length > MaxByte Then
                        ' Only longer buffers are cut: with 70000 bytes and MaxByte 65536, the
                        ' first 65536 bytes are written back to the file.
                        Array.Resize(calibrationToSave, MaxByte)
                        My.Computer.FileSystem.WriteAllBytes(CalibrationHybridData.Filename, calibrationToSave, False)
                    End If
                End If

                ' Reaching here means conversion and any optional fixes succeeded.
                CreaFileBinarioCheContieneIDatiDellaCalibrazione = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Decodes an S-record buffer into a flat byte array covering the address window from
    ''' GetTabellaDiCategoriaData and wraps it in a new HybridData; returns False on lookup,
    ''' conversion or wrapping failure.
    ''' </summary>
    Private Function ConvertSrecordToHybridData(silentmode As Boolean, parentform As Form, on_line_mode As Boolean, calibrationpath_listreadable_buffer As Byte(), customcalibrationextension As String, calibrationFileNameExtension As String, ByRef RADICEcalibrazionepath_listreadable_buffer As GallaNor.HybridData, descriptorName As String, Category As LandaVik.LorneNex.SoftwareCategory, CalibrationID_index1based As Integer) As Boolean
        Dim Partenza As ULong
        Dim Arrivo As ULong
        Dim riempimento As Byte
        Dim ok_partenza_datiflash_trovato As Boolean
        Dim I_STATO_VALORE_CALIBRAZIONE_FILE_SELEZIONATO As Integer
        Dim Indice_file_calibrazione_attivo As Integer = 0
        Dim Indirizzo_partenza_datiflash_trovato(-1) As Byte
        Dim messaggio_errore As String = ""
        ' The caller's index plus one is the 1-based MemoryMap target; the "found" flag receives
        ' the Escaped output, and the zero passed as buffer size means only the MaxSize window is
        ' offered.
        Dim restOK As Boolean = GetTabellaDiCategoriaData(silentmode, parentform, on_line_mode, descriptorName, Category, customcalibrationextension, CalibrationID_index1based + 1, I_STATO_VALORE_CALIBRAZIONE_FILE_SELEZIONATO, Indice_file_calibrazione_attivo, Partenza, Arrivo, riempimento, ok_partenza_datiflash_trovato)
        If restOK Then

            'ATTENZIONE! Attenzione alla terminazione della stringa MESSAGGIO_ERRORE nella conversione (che genera un errore QUI sotto)

            If GallaNor.ECTCalibrationMethods.ConvertiDaSrecord(calibrationpath_listreadable_buffer, Indirizzo_partenza_datiflash_trovato, messaggio_errore, Partenza, Arrivo) = 0 Then
                ' ConvertiDaSrecord returns 0 on success and fills
                ' Indirizzo_partenza_datiflash_trovato with the image of the Partenza..Arrivo
                ' range.
                GoTo continuaqua
            Else
                ' A non-zero result shows message 225 with the converter's error text, unless
                ' running silently.
                If silentmode = False Then Call Filtered_Gestione_MsgBox(silentmode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, MsgBoxStyle.Critical, 225, messaggio_errore)
                Return False
            End If
        Else
            ' The flag is False when no window could be found, which shows message 226; True means
            ' the user closed the chooser without choosing, which returns False with no message.
            If ok_partenza_datiflash_trovato = False Then
                If silentmode = False Then Call Filtered_Gestione_MsgBox(silentmode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, MsgBoxStyle.Critical, 226, messaggio_errore)
                Return False
            Else
                Return False
            End If
        End If

continuaqua:

        Try
            ' Wrapping can fail either through a non-empty GetError or by throwing; both return
            ' False, and only the exception shows message 225.
            RADICEcalibrazionepath_listreadable_buffer = New GallaNor.HybridData(Indirizzo_partenza_datiflash_trovato)
            If RADICEcalibrazionepath_listreadable_buffer.GetError <> "" Then
                Return False
            Else
            End If
        Catch
            If silentmode = False Then Call Filtered_Gestione_MsgBox(silentmode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, MsgBoxStyle.Critical, 225, "")
            Return False
        End Try

        Return True
        End Function

    ''' <summary>
    ''' Finds the S-record address window (start, end, fill byte) for a calibration in the device's
    ''' MemoryMap and reports which 1-based MemoryMap entry was chosen. It returns False when the
    ''' device file cannot be read, the S-record columns are missing, a considered entry lacks data,
    ''' or the user cancels the chooser.
    ''' </summary>
    Public Function GetTabellaDiCategoriaData(silentmode As Boolean, parentform As Form, on_Line_mode As Boolean, NomeCompletoFileDeviceTarget As String, Category As LandaVik.LorneNex.SoftwareCategory, CustomCalibrationExtension As String, IndiceInBase1AssolutoNellaTabellaMemoryMapCalibrazioneTARGET As Integer, ByRef IndiceInBase1AssolutoNellaTabellaMemoryMapCalibrazioneSELEZIONATA As Integer, DimensioneBufferPerSalvataggio As Integer, ByRef Partenza As ULong, ByRef Arrivo As ULong, ByRef riempimento As Byte, ByRef Escaped As Boolean) As Boolean
        GetTabellaDiCategoriaData = False
        'Provo a vedere se l'indice e' giusto
        Dim appoDB As New DataSet
        Dim databaseIsEncrypted As Boolean = False
        Dim erroreDisponibilita As Boolean
        ' The device database is read into a temporary DataSet, which is disposed at the end on
        ' every path through the method.
        If JalvaNoObj.MyRead_GENERAL_MACRO(_remoteDeviceManager, 1, CInt(_alterDeviceType), appoDB, NomeCompletoFileDeviceTarget, False, databaseIsEncrypted, False) Then

            Dim PIECE_OF_CODE As String = ""
            Dim WriteMAC As Boolean
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remotable32Agent, JalvaNoObj, _communication, _deviceNames, False, WriteMAC, False, False, appoDB, databaseIsEncrypted, NomeCompletoFileDeviceTarget, PIECE_OF_CODE)
            Dim srecords As DataTable = appoDB.Tables("MemoryMap")
            Dim rows() As DataRow = {}  'MemoryMap ID Size  AreaSize PasswordStartAddress PasswordMaxSize ACKSlave OffsetAddress SegNo CalVer

            Dim Sole_For_The_Counter As ECTDbClassLibrary.CalibrationTypeCount = Nothing

            ' Narrows the MemoryMap rows to those belonging to the requested category and custom
            ' extension; the position in this filtered array is what the target index refers to.
            JalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(appoDB.Tables("MemoryMap"), Category, CustomCalibrationExtension, rows, Sole_For_The_Counter)

            Dim ListaCalibrazioniDisponibiliPerLaSelezione As New List(Of CalibraType)
            Dim indice_calibra As CalibraType
            Dim nuovo_indice_calibra As Integer = 0

            ' Without rows, or without any of SRecordStartAddress, SRecordMaxSize or SRecordFill,
            ' nothing is offered and the result stays False.
            If (rows.Length = 0 Or srecords.Columns.Contains("SRecordStartAddress") = False Or srecords.Columns.Contains("SRecordMaxSize") = False Or srecords.Columns.Contains("SRecordFill") = False) Then
            Else

                For indicemac = 0 To rows.Length - 1
                    ' A target index of 0 or below considers every filtered row; a positive index
                    ' considers only that 1-based position.
                    If IndiceInBase1AssolutoNellaTabellaMemoryMapCalibrazioneTARGET <= 0 Or IndiceInBase1AssolutoNellaTabellaMemoryMapCalibrazioneTARGET = indicemac + 1 Then
                        Dim SrecordStartAddress As GallaNor.AddressS = _communication.Get_XA_AMMStartAddress(on_Line_mode, PIECE_OF_CODE, rows(indicemac), "SRecordStartAddress")
                        Dim SrecordMaxSize As String = StringaNonNull(rows(indicemac), "SRecordMaxSize")
                        Dim SrecordFill As String = StringaNonNull(rows(indicemac), "SRecordFill")
                        ' A start address, a max size and a fill value must all be present; a
                        ' missing one sets erroreDisponibilita and fails the whole lookup, even if
                        ' other rows are valid.
                        If SrecordStartAddress.IsOK() And SrecordMaxSize <> "" And SrecordFill <> "" Then
                            Partenza = SrecordStartAddress.ReadOnlyAddressValue
                            Dim valore As ULong = ValTollerante_BinEsaDecSeparatori(SrecordMaxSize)
                            If Partenza >= 0 And valore > 0 Then
                                ' The end address is inclusive: start 0x1000 with max size 0x800
                                ' gives end 0x17FF.
                                Arrivo = CULng(Partenza + (valore - 1))
                                Dim indcal As New CalibraType
                                indcal.IDInBase1AssolutoSenzaFiltraturaDellaCalibrazioneNelMemoryMap = indicemac + 1
                                indcal.Partenza = Partenza
                                indcal.Arrivo = Arrivo
                                indcal.fbs = SrecordFill
                                indcal.source = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_MAXSIZE")
                                indice_calibra = indcal
                                nuovo_indice_calibra = nuovo_indice_calibra + 1
                                ListaCalibrazioniDisponibiliPerLaSelezione.Add(indice_calibra)

                                ' When a positive buffer size differs from the max size, a second
                                ' candidate for the same entry is added: start 0x1000 with size
                                ' 0x400 ends at 0x13FF.
                                If DimensioneBufferPerSalvataggio > 0 Then
                                    If CULng(DimensioneBufferPerSalvataggio) <> valore Then
                                        Arrivo = CULng(Partenza + (DimensioneBufferPerSalvataggio - 1))
                                        indcal = New CalibraType
                                        indcal.IDInBase1AssolutoSenzaFiltraturaDellaCalibrazioneNelMemoryMap = indicemac + 1
                                        indcal.Partenza = Partenza
                                        indcal.Arrivo = Arrivo
                                        indcal.fbs = SrecordFill
                                        indcal.source = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_FILESIZE")
                                        indice_calibra = indcal
                                        nuovo_indice_calibra = nuovo_indice_calibra + 1
                                        ListaCalibrazioniDisponibiliPerLaSelezione.Add(indice_calibra)
                                    End If
                                End If
                            Else
                                ' A max size that parses to zero also counts as unavailable.
                                erroreDisponibilita = True
                            End If
                        Else
                            erroreDisponibilita = True
                        End If
                    End If
                Next
                ' Any unavailable entry makes the result False even when other candidates were
                ' collected.
                If Not erroreDisponibilita AndAlso ListaCalibrazioniDisponibiliPerLaSelezione.Count > 0 Then
                    ' With a single candidate, or in silent mode, the first candidate is taken
                    ' without asking, so silent runs always use the MaxSize window of the first
                    ' usable entry.
                    If ListaCalibrazioniDisponibiliPerLaSelezione.Count = 1 Or silentmode = True Then
                        IndiceInBase1AssolutoNellaTabellaMemoryMapCalibrazioneSELEZIONATA = ListaCalibrazioniDisponibiliPerLaSelezione(0).IDInBase1AssolutoSenzaFiltraturaDellaCalibrazioneNelMemoryMap
                        Partenza = ListaCalibrazioniDisponibiliPerLaSelezione(0).Partenza
                        Arrivo = ListaCalibrazioniDisponibiliPerLaSelezione(0).Arrivo
                        ' The fill value is parsed leniently (binary, hex or decimal with
                        ' separators) and must fit in a byte, 0 to 255.
                        riempimento = CType(ValTollerante_BinEsaDecSeparatori(ListaCalibrazioniDisponibiliPerLaSelezione(0).fbs), Byte)
                        GetTabellaDiCategoriaData = True
                    Else
                        ' Several candidates are listed in a dialog with ID, hex start, hex end
                        ' and source; FillByte is stored in the table so it can be read back from
                        ' the chosen row.
                        Dim SelezioneCalibra As New FrmListaStringhePlain
                        FormAndControlModule.Carico_lingua_form(_languageDataSet, _languageCode, SelezioneCalibra, "frmListaStringhePlain", False)
                        SelezioneCalibra.SearchVisible = False
                        SelezioneCalibra.My_MultiSelectFlag = False
                        SelezioneCalibra.My_RecordsCount = Nothing
                        SelezioneCalibra.My_Record = Nothing
                        SelezioneCalibra.My_List = New DataTable
                        SelezioneCalibra.My_Rowfilter = ""
                        SelezioneCalibra.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ID", 3))
                        SelezioneCalibra.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Start", 10))
                        SelezioneCalibra.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("End", 10))
                        SelezioneCalibra.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Source", 10))
                        SelezioneCalibra.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("FillByte", 10))
                        'SRECORDLIST_TITLE=START/END Addresses of the Copied Srecord files
                        SelezioneCalibra.Text = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_TITLE")
                        For indice As Integer = 0 To ListaCalibrazioniDisponibiliPerLaSelezione.Count - 1
                            Dim row As DataRow
                            row = SelezioneCalibra.My_List.NewRow
                            row("ID") = ListaCalibrazioniDisponibiliPerLaSelezione(indice).IDInBase1AssolutoSenzaFiltraturaDellaCalibrazioneNelMemoryMap
                            row("Start") = "0x" & Hex(ListaCalibrazioniDisponibiliPerLaSelezione(indice).Partenza)
                            row("End") = "0x" & Hex(ListaCalibrazioniDisponibiliPerLaSelezione(indice).Arrivo)
                            row("FillByte") = ListaCalibrazioniDisponibiliPerLaSelezione(indice).fbs
                            row("Source") = ListaCalibrazioniDisponibiliPerLaSelezione(indice).source

                            SelezioneCalibra.My_List.Rows.Add(row)
                        Next
                        ' The 4x2 array maps four internal column names to their localised
                        ' headers; FillByte is not in this list.
                        ReDim SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(3, 1)
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ID")
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(1, 0) = "Start"
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_STARTADDRESS")
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(2, 0) = "End"
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(2, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ENDADDRESS")
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(3, 0) = "Source"
                        SelezioneCalibra.My_ColumnNamesToShowInTheVariableList(3, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE")
                        SelezioneCalibra.CaricaValori()
                        Dim backupTOLA As Boolean = _isDialogOpen
                        _isDialogOpen = True

                        SelezioneCalibra.ShowDialog(parentform)
                        _isDialogOpen = backupTOLA
                        ' Closing the dialog without a choice sets Escaped, which the S-record
                        ' converter uses to stay silent.
                        If SelezioneCalibra.My_Record Is Nothing Then
                            Escaped = True
                            GetTabellaDiCategoriaData = False
                        Else
                            ' Start and End are read back from their "0x" hex text, so the lenient
                            ' parser must accept that prefix.
                            IndiceInBase1AssolutoNellaTabellaMemoryMapCalibrazioneSELEZIONATA = CInt(Val(SelezioneCalibra.My_Record(0)("ID")))
                            Partenza = CULng(ValTollerante_BinEsaDecSeparatori(SelezioneCalibra.My_Record(0)("Start")))
                            Arrivo = CULng(ValTollerante_BinEsaDecSeparatori(SelezioneCalibra.My_Record(0)("End")))
                            riempimento = CType(ValTollerante_BinEsaDecSeparatori(SelezioneCalibra.My_Record(0)("FillByte")), Byte)
                            GetTabellaDiCategoriaData = True
                        End If
                        SelezioneCalibra.Dispose()
                    End If
                End If
            End If
        Else

        End If
        ' Releases the temporary device database whether or not a window was found.
        appoDB.Dispose()
    End Function

    ''' <summary>
    ''' Closes communication on the first server node only, doing nothing when the list or its first
    ''' entry is Nothing.
    ''' </summary>
    Public Sub CloseCommunication()
        If _serverNodeList IsNot Nothing Then
            If _serverNodeList(0) IsNot Nothing Then
                _serverNodeList(0).CloseCommunicationWithTheNode()
            End If
        End If
    End Sub

End Class
End Namespace
