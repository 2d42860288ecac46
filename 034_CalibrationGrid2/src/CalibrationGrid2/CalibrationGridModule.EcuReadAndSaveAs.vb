' Reads calibration table bytes from the ECU into the in-memory calibration buffer, and saves a
' calibration under a new file name. DownloadCalibrationRange turns a table-relative byte range
' into an absolute address and has ReadEcuMemoryChunked fetch it in fixed-size requests into a
' base-1 buffer. It then writes that buffer into Calibration_0based_Array. SaveCalibrationAs runs
' the save dialog, confirms overwrites and checks the name against the length given by the first
' type 50 object. For a complete table it downloads the whole table before calling
' SaveCalibrationTable, then refreshes menus and tabs. The type 50 and type 10 lookups scan
' OGGETTI_ARRAY from 1 to num_oggetti and stop at the first match.
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic
Imports LandaVik.LorneNex
Imports System.Threading.Thread
Imports TalvaLor
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.FileModule
Imports LandaVik.LorneNex.AlterDeviceEnum
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports System.Runtime.InteropServices.Marshal
Imports LandaVik.ProjectModule
Imports LandaVik.ComboModule
Imports LandaVik.StringModule
Imports System.IO
Imports System.Drawing.Printing
Imports ZalreTra
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Runtime.InteropServices
Imports App.State
Imports App.Data

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    '---------------------------------------------------------------------
    ' restituisce False se l'indice è oltre la fine della tabella
    Function TryReadCalibrationByte(ByVal IndiceEditor As Integer, ByVal IndiceRispettoInizioTabella As Long, ByRef OutValue As Byte) As Boolean

        ' Indexes at or past num_bytes_tabella return False without assigning OutValue, so the
        ' caller keeps the value it passed in.
        If IndiceRispettoInizioTabella >= ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.num_bytes_tabella Then
            Return False
        End If

        Try
            ' The table-relative index is used directly as the 0-based array index, so index 0
            ' reads the table's first byte.
            OutValue = ApplicationState.Calibrations(IndiceEditor).Calibration_0based_Array(IndiceRispettoInizioTabella)
        Catch ex As Exception
            ' A failed read sets 0 and returns False.
            SuperDebugPrint(ex.Message)
            OutValue = 0
            Return False
        End Try

        Return True

    End Function


    'Serve per riconoscere se è stato scaricato tutto in fase di apertura
    Function DownloadCalibrationRange(ByVal IndiceEditor As Integer, ByVal ByteInizioDaDownloadare As Long, ByVal ByteFineDaDownloadare As Long, ByVal LunghezzaMassimaDownloadBuff As Integer) As Boolean
        ' Downloads an inclusive table-relative byte range and stores it in the calibration array;
        ' returns True on success or on an empty range.
        Dim ret As Boolean

        Dim numbytesDaDownloadare As Integer
        Dim IndirizzoAssolutoPartenzaOggettoDaLeggere As ULong

        Dim indice1 As Integer
        'calcola il VERO indirizzo del dato richiesto
        IndirizzoAssolutoPartenzaOggettoDaLeggere = _
                                               ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + ByteInizioDaDownloadare 'ritorna un ulong

        ' The range is inclusive: start 10 and end 19 give 10 bytes, read from the selected
        ' table's start address plus 10.
        numbytesDaDownloadare = (ByteFineDaDownloadare - ByteInizioDaDownloadare) + 1

        ' An end one below the start gives zero bytes, which counts as success with no ECU read
        ' and nothing changed.
        If numbytesDaDownloadare = 0 Then 'errore computazionale
            ret = True
        Else
            ' Bounds 0 to numbytes so elements 1..numbytes can be used base-1;
            ' ReadEcuMemoryChunked replaces the whole array when it succeeds.
            Dim TempBuffer(numbytesDaDownloadare) As Byte

            'serve per correggere il max numero di byte della lettura
            'a seconda della tabella
            If LunghezzaMassimaDownloadBuff <= 0 Then
                ' With no chunk size given, tables of up to 4096 bytes are read 128 bytes at a
                ' time, and larger ones in a single request for the whole range. Example: 300
                ' bytes of a 2000-byte table go out as requests of 128, 128 and 44.
                If ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.num_bytes_tabella <= 4096 Then
                    'per le calibrazioni del setup è inutile, perchè viene letta, comunque tutta
                    LunghezzaMassimaDownloadBuff = 128
                Else
                    LunghezzaMassimaDownloadBuff = numbytesDaDownloadare
                End If
            End If

            ' Reads are always privileged here. TempBuffer is passed ByRef and is replaced only
            ' when every request succeeds.
            ret = ReadEcuMemoryChunked(IndiceEditor, ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.Devicename, IndirizzoAssolutoPartenzaOggettoDaLeggere, numbytesDaDownloadare, LunghezzaMassimaDownloadBuff, True, TempBuffer)

            If ret Then
                ' Shifts the base-1 buffer into the 0-based array by the start offset: with start
                ' 10, TempBuffer(1) lands at index 10 and TempBuffer(10) at index 19.
                For indice1 = 1 To UBound(TempBuffer)
                    ApplicationState.Calibrations(IndiceEditor).Calibration_0based_Array(ByteInizioDaDownloadare + indice1 - 1) = TempBuffer(indice1)
                Next indice1
            End If
        End If

        ' On failure the calibration array is left exactly as it was.
        Return ret

    End Function

    ''' <summary>
    ''' Reads NumByteDaLeggere bytes from an absolute ECU address in requests of at most
    ''' LunghezzaMassimaDownloadBuff bytes. The result is a base-1 array whose upper bound equals
    ''' the byte count. It returns False on a zero chunk size, a non-positive byte count, a failed
    ''' request or a short reply. In each of those cases the output array is not replaced.
    ''' </summary>
    Function ReadEcuMemoryChunked(ByVal IndiceEditor As Integer, ByVal DevName As String, ByVal IndirizzoAssolutoIniziale As ULong, ByVal NumByteDaLeggere As Integer, ByVal LunghezzaMassimaDownloadBuff As Integer, _
                                 ByVal PrivilegedAccess As Boolean, ByRef MyDownloadedBytesArray() As Byte) As Boolean


        ' Restituisce l'array di byte totali letti
        'per ottimizzare i parametri inizio 1
        ' QUESTO COMANDO SERVE PER DOWNLOADARE un AREA non necessariamente in variabili e NON di TIPO RAM
        'LunghezzaMassimaDownloadBuff base 1
        'MyDownloadBytesArray base-1


        Dim ErroreLettura As Boolean
        Dim TempStartIndex As Integer
        Dim NumBytesLetti As Integer
        Dim indice1 As Integer
        Dim NumberOfTotalDownload As Integer
        Dim BytestoDownload As Integer
        Dim RestOfBytestoDownload As Integer
        Dim MyTotalDownloadedByteArray() As Byte
        Dim IndirizzoAssolutoVariabile As ULong
        Dim Counter As Integer
        Dim ByteOffsetCorrente As Integer

        ' Starts empty; each download call refills it as a base-1 buffer whose upper bound tells
        ' how many bytes came back.
        Dim Temp_ByteArray(-1) As Byte

        If LunghezzaMassimaDownloadBuff = 0 Then
            ReadEcuMemoryChunked = False 'errore nella chiamata
            Exit Function
        End If

        ReadEcuMemoryChunked = False 'errore nella chiamata
        If Math.Sign(IndirizzoAssolutoIniziale) < 0 Or NumByteDaLeggere <= 0 Then
            Exit Function
        End If
        BytestoDownload = LunghezzaMassimaDownloadBuff
        ' Example: 300 bytes with chunk 128 give 2 full requests and a remainder of 44. If the
        ' chunk is larger than the count, there are no full requests and the remainder is the
        ' whole count.
        NumberOfTotalDownload = Int(NumByteDaLeggere / BytestoDownload)
        RestOfBytestoDownload = NumByteDaLeggere - (BytestoDownload * NumberOfTotalDownload)
        ' Staging buffer, used base-1 with index 0 unused, so partial results never reach the
        ' caller.
        ReDim MyTotalDownloadedByteArray(NumByteDaLeggere) 'aggiungendo uno l'array è nominalmente base-1
        IndirizzoAssolutoVariabile = IndirizzoAssolutoIniziale
        ByteOffsetCorrente = 0

        For indice1 = 1 To NumberOfTotalDownload
            'NOTA IMPORTANTE: dovendo fare una routine PRIVILEGIATA, è NECESSARIO inserire Privilege_Read a
            'true; nel caso non serva ad un programmatore, che lo toglieitusato qui perche poi  download verra fatto con routine
            'NON PRIVILEGIATA !!!!
            ErroreLettura = (ApplicationState.Calibrations(IndiceEditor).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer _
            (PrivilegedAccess, DevName, IndirizzoAssolutoVariabile, BytestoDownload, Temp_ByteArray) = 1)
            ' ErroreLettura is True when the download call returned 1, and only that result lets
            ' reading continue; any other result ends the function with False.
            If ErroreLettura = False Then
                Exit Function
            End If
            NumBytesLetti = UBound(Temp_ByteArray)
            ' A reply whose upper bound differs from the requested size aborts, so a short read
            ' never leaves a gap in the staging buffer.
            If NumBytesLetti <> BytestoDownload Then Exit Function
            TempStartIndex = ByteOffsetCorrente
            ' Copies from index 1 of the reply into staging at offset+1; after two 128-byte
            ' chunks, the next one starts at staging index 257.
            Array.ConstrainedCopy(Temp_ByteArray, 1, MyTotalDownloadedByteArray, TempStartIndex + 1, NumBytesLetti)
            'i+1 è il numero di byte totali letti fino a questo momento
            ByteOffsetCorrente = ByteOffsetCorrente + NumBytesLetti
            'calcola l'indirizzo della variabile successiva da scaricare
            IndirizzoAssolutoVariabile = IndirizzoAssolutoVariabile + BytestoDownload
            Counter = indice1 * BytestoDownload 'attenzione a non lasciare un vuoto tra due tabelle

        Next indice1

        ' The remainder request starts at the address just past the last full chunk, which is
        ' start + 256 in the 300-byte example.
        If RestOfBytestoDownload > 0 Then
            ErroreLettura = (ApplicationState.Calibrations(IndiceEditor).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer _
          (PrivilegedAccess, DevName, IndirizzoAssolutoVariabile, RestOfBytestoDownload, Temp_ByteArray) = 1)
            If ErroreLettura = False Then
                Exit Function
            End If
            NumBytesLetti = UBound(Temp_ByteArray)
            If NumBytesLetti <> RestOfBytestoDownload Then Exit Function
            TempStartIndex = ByteOffsetCorrente
            Array.ConstrainedCopy(Temp_ByteArray, 1, MyTotalDownloadedByteArray, TempStartIndex + 1, NumBytesLetti)
            ByteOffsetCorrente = ByteOffsetCorrente + NumBytesLetti
        End If

        ' The caller's array is replaced only here, after all requests succeeded; its upper bound
        ' is the total read, equal to NumByteDaLeggere.
        ReDim MyDownloadedBytesArray(ByteOffsetCorrente)
        Array.ConstrainedCopy(MyTotalDownloadedByteArray, 1, MyDownloadedBytesArray, 1, ByteOffsetCorrente)

        Return True 'nessun errore

    End Function

#Region "Gestione salvataggio con nome e faccina di qualita"

    ''' <summary>
    ''' Asks for a file name and saves the calibration to it. Ritorno_Salvataggio_Quality_Pressed is
    ''' reset here and is otherwise set only through SaveCalibrationTable. Cancelling the dialog or
    ''' declining a prompt ends the sub without saving.
    ''' </summary>
    Sub SaveCalibrationAs(ByVal IndiceEditor As Integer, ByVal CC_HotKey As Boolean, ByRef Ritorno_Salvataggio_Quality_Pressed As Boolean)
        Ritorno_Salvataggio_Quality_Pressed = False
        Dim DefaultExt As String = ""
        Dim Filter As String = ""
        'CUSTOM
        'tolto ALL_XML_CALIBRATION_FILES perchè i custom devono esser sempre file binari
        Select Case ApplicationState.Calibrations(IndiceEditor).Requested_Calibration_Category
            ' Each fixed category gets its own default extension and filter; the XML variant is
            ' appended as a second description/pattern pair only when XML filters are enabled.
            Case LandaVik.LorneNex.SoftwareCategory.MAIN
                DefaultExt = ".TAB"
                Filter = "Main calib. file (*.TAB)|*.TAB"
                If AppOptions.CalibrationManager.XmlFiltersEnabled Then
                    Filter = Filter & "|XML Main calib. file (*.TABX)|*.TABX"
                End If

            Case LandaVik.LorneNex.SoftwareCategory.SETUP
                DefaultExt = ".ECF"
                Filter = "Setup calib. file (*.ECF)|*.ECF"
                If AppOptions.CalibrationManager.XmlFiltersEnabled Then
                    Filter = Filter & "|XML Setup calib. file (*.ECFX)|*.ECFX"
                End If

            Case LandaVik.LorneNex.SoftwareCategory.LEARN
                DefaultExt = ".LRN"
                Filter = "Learn calib. file (*.LRN)|*.LRN"
                If AppOptions.CalibrationManager.XmlFiltersEnabled Then
                    Filter = Filter & "|XML Learn calib. file (*.LRNX)|*.LRNX"
                End If

            ' Custom calibrations take their extension from the descriptor, with a leading dot
            ' added and upper-cased, and use it both as default and as the only category pattern,
            ' with no XML variant.
            Case LandaVik.LorneNex.SoftwareCategory.CUSTOM
                ' extension del file che si vuole caricare, che è
                'contenuta nel descrittore
                DefaultExt = AddStartingDotToExtensionIfMissingAndConvertToUpperCase( _
                  ApplicationState.Calibrations(IndiceEditor).descriptorCustomCalibrationExtensionWithStartingDot)
                '8c. prepara la maschera del file dialog
                Filter = _
                    "Custom calib. file (*" & _
                    AddStartingDotToExtensionIfMissingAndConvertToUpperCase( _
                   ApplicationState.Calibrations(IndiceEditor).descriptorCustomCalibrationExtensionWithStartingDot) & _
                    ")|*" & AddStartingDotToExtensionIfMissingAndConvertToUpperCase( _
              ApplicationState.Calibrations(IndiceEditor).descriptorCustomCalibrationExtensionWithStartingDot)

        End Select

        ' The other-calibrations filter is always appended; the Sxx save filters are added only
        ' for ELF-oriented tables.
        Filter = Filter & LandaVik.LorneNex.filtroAltreCalibrazioniBin
        If ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.ElfOriented = True Then
            Filter = Filter & LandaVik.LorneNex.filtroAltreCalibrazioniSxx_Save1 & LandaVik.LorneNex.filtroAltreCalibrazioniSxx_Save2
        End If


        'qua prendo il default salvataggio dalla icx
        Dim DefaultSaveFileNameFromIcxConfig As String
        ' The last extension chosen is stored per device and category under "DefaultSaveEXT"
        ' followed by the category number, and is written back after a confirmed choice below.
        DefaultSaveFileNameFromIcxConfig = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CurrentDeviceName, "Editor", "DefaultSaveEXT" + CType(ApplicationState.Calibrations(IndiceEditor).Requested_Calibration_Category, Byte).ToString.Trim, False)

        If DefaultSaveFileNameFromIcxConfig <> "" Then
            ' A stored extension is used only if the current filter contains it; otherwise, for
            ' example after XML filters were turned off, the category default stays.
            If Filter.Contains(DefaultSaveFileNameFromIcxConfig) Then
                DefaultExt = DefaultSaveFileNameFromIcxConfig
            End If
        End If

        Dim Titolo As String
        Titolo = App.Menus.MenuTextHelper.GetOpenFileCommandText("SAVE_XCALIBRATION_TITLE", "STANDARD_SAVE")
' Loop target when the chosen name is rejected; the dialog is set up again on every pass.
tornamelo:

        My.Forms.MainForm.FiledialogSave.InitialDirectory = ApplicationState.Calibrations(IndiceEditor).DIRTROVATA_EDITOR  'settata nella load di editor
        My.Forms.MainForm.FiledialogSave.Title = Titolo
        My.Forms.MainForm.FiledialogSave.Filter = Filter
        My.Forms.MainForm.FiledialogSave.DefaultExt = DefaultExt

        If DefaultExt <> "" Then
            Dim myArray() As String
            Dim myArrayCount As Integer
            ' Segments alternate description and pattern, so a match on a description at even
            ' index i selects the 1-based FilterIndex i/2+1. Example: ".ECFX" in the setup filter
            ' with XML enabled is first found at i=2, giving index 2; ".ECF" matches at i=0,
            ' giving index 1.
            myArray = Split(Filter, "|")
            myArrayCount = myArray.Length
            For i As Integer = 0 To myArrayCount
                If myArray(i).ToUpper.Contains(DefaultExt.ToUpper) Then
                    Try
                        My.Forms.MainForm.FiledialogSave.FilterIndex = Convert.ToInt32(i / 2) + 1
                    Catch ex As Exception
                    End Try
                    Exit For
                End If
            Next


        End If

        My.Forms.MainForm.FiledialogSave.FileName = ApplicationState.Calibrations(IndiceEditor).NomeInCalibrazione
        My.Forms.MainForm.FiledialogSave.AddExtension = True
        My.Forms.MainForm.FiledialogSave.RestoreDirectory = True
        ' The built-in overwrite prompt is off because existing files get their own database
        ' message below.
        My.Forms.MainForm.FiledialogSave.OverwritePrompt = False
        Dim oldstatelavora As Boolean
        ' IsFileDialogOpen is raised while the dialog is shown and restored to its previous value
        ' on both OK and cancel.
        oldstatelavora = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        If My.Forms.MainForm.FiledialogSave.ShowDialog(My.Forms.MainForm) <> System.Windows.Forms.DialogResult.OK Then
            CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = oldstatelavora
            Exit Sub
        End If
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = oldstatelavora

        'PRENDO I NUOVO DIR
        Dim NuovoFileDaSaveare As Boolean = False
        ' The chosen folder becomes the starting folder for this calibration's next dialog, even
        ' if the save is later abandoned.
        ApplicationState.Calibrations(IndiceEditor).DIRTROVATA_EDITOR = LandaVik.FileModule.GetPath(My.Forms.MainForm.FiledialogSave.FileName)
        'prima di salvare, controllo che non esista
        Dim NomeSaveas As String
        If System.IO.File.Exists(My.Forms.MainForm.FiledialogSave.FileName) Then
            Dim UserRet As Microsoft.VisualBasic.MsgBoxResult
            Dim MyExtraMsg As String() = {vbCrLf + My.Forms.MainForm.FiledialogSave.FileName}
            ' Message 25 shows the existing path; only Yes continues, while No and Cancel both end
            ' the sub without saving.
            UserRet = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet,
                                                                                        StartupModule.ResourceDataSet, ApplicationState.LanguageCode,
                                                                                        vbYesNoCancel, 25, MyExtraMsg)

            If UserRet = MsgBoxResult.Cancel Then
                Exit Sub
            ElseIf UserRet = MsgBoxResult.Yes Then
                NuovoFileDaSaveare = True
            Else
                Exit Sub
            End If
        Else
            NuovoFileDaSaveare = True
        End If
        If NuovoFileDaSaveare Then
            ' Here NomeSaveas is the bare file name without extension, used for the length check;
            ' it is replaced by the full path further down.
            NomeSaveas = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(My.Forms.MainForm.FiledialogSave.FileName)

            ' The chosen extension is stored as the new default before the name is validated, so
            ' it persists even if the save is then abandoned.
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CurrentDeviceName, "Editor", "DefaultSaveEXT" + CType(ApplicationState.Calibrations(IndiceEditor).Requested_Calibration_Category, Byte).ToString.Trim, System.IO.Path.GetExtension(My.Forms.MainForm.FiledialogSave.FileName).ToUpper, False, False)

            Dim DescrittoreMaster As OggettoDescrittoreClassFromDatabase
            DescrittoreMaster = FindType50Object(IndiceEditor)
            ' Without a type 50 object there is no length limit, and any non-empty name goes on to
            ' the save.
            If DescrittoreMaster Is Nothing Then
                If Len(NomeSaveas) > 0 Then
                    GoTo proseguiSave
                End If
            Else
                ' The limit is the raw type 50 length, without the minimum of 8 that
                ' GetType50SizeAndIndex applies. A length of 0 means no limit on the name.
                If GetType50ObjectLength(IndiceEditor) > 0 Then 'esiste l'array descritto in 50
                    'CONTROLLO IL CHECK NUMERO CARATTERI, che se diverso da zero vale comunque per tutti
                    If Len(NomeSaveas) > 0 Then
                        ' Example: a limit of 8 with the name "ENGINE_MAP01" gives 12 > 8, and the
                        ' messages receive 8, 12 and the truncated "ENGINE_M".
                        If Len(NomeSaveas) > GetType50ObjectLength(IndiceEditor) Then
                            ' The warning appears only when ItemCount is 1; with any other count,
                            ' an over-long name is saved without asking.
                            If ApplicationState.ItemCount = 1 Then
                                ' ho anche fatto attivare la conferma al primo errore

                                If ApplicationState.Conf_Edit_Prima_Conf_DB_Master = 1 And CC_HotKey = 0 Then
                                    '   ma faccio vedere il messaggio solo se non c'è il control
                                    Dim UserRet As Microsoft.VisualBasic.MsgBoxResult
                                    ' Message 45 is used when Conf_Edit_Prima_Conf_DB_Master is 1
                                    ' and CC_HotKey is False (the Boolean compared with 0). Yes
                                    ' saves the long name, Cancel exits, and No falls through to
                                    ' reopen the dialog.
                                    Dim MyExtraMsg As String() = {GetType50ObjectLength(IndiceEditor), Len(NomeSaveas), Microsoft.VisualBasic.Left(NomeSaveas, GetType50ObjectLength(IndiceEditor))}
                                    UserRet = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, _
                                                                                                                          StartupModule.ResourceDataSet, _
                                                                                                                          ApplicationState.LanguageCode, vbYesNoCancel, 45, MyExtraMsg)
                                    If UserRet = MsgBoxResult.Cancel Then
                                        Exit Sub
                                    ElseIf UserRet = MsgBoxResult.Yes Then
                                        GoTo proseguiSave
                                    End If
                                Else
                                    Dim UserRet As Microsoft.VisualBasic.MsgBoxResult
                                    ' Message 46 covers every other case, with the same meaning
                                    ' for Yes, No and Cancel.
                                    Dim MyExtraMsg As String() = {GetType50ObjectLength(IndiceEditor), Len(NomeSaveas), Microsoft.VisualBasic.Left(NomeSaveas, GetType50ObjectLength(IndiceEditor))}
                                    UserRet = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, _
                                                                                                                          StartupModule.ResourceDataSet, _
                                                                                                                          ApplicationState.LanguageCode, vbYesNoCancel, 46, MyExtraMsg)
                                    If UserRet = MsgBoxResult.Cancel Then
                                        Exit Sub
                                    ElseIf UserRet = MsgBoxResult.Yes Then
                                        GoTo proseguiSave
                                    End If
                                End If
                            Else
                                GoTo proseguiSave
                            End If
                        Else
                            GoTo proseguiSave
                        End If
                    End If
                Else
                    ' A type 50 length of 0 imposes no limit, so only an empty name sends the user
                    ' back to the dialog.
                    If Len(NomeSaveas) > 0 Then
                        GoTo proseguiSave
                    End If
                End If
            End If

        End If
        ' Reached on an empty name or No to the length warning. The dialog
        ' opens again with the same filter and title.
        GoTo tornamelo

' From here NomeSaveas holds the full trimmed path; a path of four characters or fewer ends the
' sub without saving.
proseguiSave:

        'estraggo il file dal save Dialog
        If Len(Trim(My.Forms.MainForm.FiledialogSave.FileName)) > 4 Then
            NomeSaveas = Trim(My.Forms.MainForm.FiledialogSave.FileName)
        Else
            Exit Sub
        End If

        If NomeSaveas <> "" Then
            'salva le modifiche fino a qua
            IsDownloadInProgress = True
            ' A complete table is saved only after all num_bytes_tabella bytes are in memory. If
            ' the download fails, GiaLettaTutta stays False, the communication problem is shown and
            ' nothing is written, though menus are still refreshed and the workspace exported.
            If ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.TabelType = LandaVik.LorneNex.TablesStructure.CompleteTable Then
                ' GiaLettaTutta marks the whole table as held in memory, so once it is True, later
                ' saves skip the download. The download covers bytes 0 to num_bytes_tabella-1
                ' using the table's MaxDownloadBuffer; a value of 0 or less lets
                ' DownloadCalibrationRange pick the chunk size.
                If ApplicationState.Calibrations(IndiceEditor).GiaLettaTutta = False Then
                    'verifica se si e' scaricata la tabella per intero altrimenti la legge a spizzichi!
                    If DownloadCalibrationRange(IndiceEditor, 0, ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.num_bytes_tabella - 1, ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.MaxDownloadBuffer) Then
                        ApplicationState.Calibrations(IndiceEditor).GiaLettaTutta = True
                        'aggiorna lo stato della tabella
                        MarkAllObjectsRead(IndiceEditor)
                    Else
                        ApplicationState.Calibrations(IndiceEditor).ECTCommObj.MessaggioProblemaComunicazione(ApplicationState.Calibrations(IndiceEditor).BasicCalibrationInfo.Devicename, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)
                    End If
                End If
                If ApplicationState.Calibrations(IndiceEditor).GiaLettaTutta Then
                    ' Other table structures skip the download and are saved straight from memory
                    ' in the branch below.
                    SaveCalibrationTable(IndiceEditor, NomeSaveas, False, Ritorno_Salvataggio_Quality_Pressed)
                End If
            Else
                'Colonne   
                SaveCalibrationTable(IndiceEditor, NomeSaveas, False, Ritorno_Salvataggio_Quality_Pressed)

            End If
            ' IsDownloadInProgress stays True from before any download until after the menu
            ' refresh, on both the complete-table and the other branch.
            Calibration.Conversion.ComparisonModule.RefreshCalibrationMenus(True)
            IsDownloadInProgress = False

            ReportServices.WorkspaceState.ExportWorkspace()

        End If
        ' Tabs are refreshed whenever the path passed the length check, whether or not the table
        ' was actually written.
        RefreshCalibrationTabs(IndiceEditor)
    End Sub

    'max_char da DB
    Function GetObjectSizeInBytes(ByVal DescrittoreMaster As OggettoDescrittoreClassFromDatabase) As Integer
        ' Raw byte length from the descriptor, raised to a minimum of 8: a length of 5 gives 8 and
        ' a length of 20 gives 20.
        Dim ritorno As Integer
        With DescrittoreMaster
            ritorno = .lunghezza_in_bytes.QByte
        End With

        'minimo metto 8 
        If ritorno < 8 Then
            ritorno = 8
        End If

        Return ritorno
    End Function

    'max_char con SW da studio
    Function GetType50ObjectLength(ByVal IndiceEditor As Integer) As Integer

        ' Raw length of the first type 50 object, with no minimum applied; 0 when none exists,
        ' which SaveCalibrationAs treats as no name limit.
        Dim ritorno As Integer
        ritorno = 0
        ' Descriptor objects are indexed from 1 to num_oggetti.
        For i As Integer = 1 To ApplicationState.Calibrations(IndiceEditor).num_oggetti
            With ApplicationState.Calibrations(IndiceEditor).OGGETTI_ARRAY(i)
                Select Case .tipo
                    Case 50  'ogni array NON lungo nasconde l'array lungo
                        ritorno = .lunghezza_in_bytes.QByte
                        Exit For
                End Select
            End With
        Next i
        Return ritorno
    End Function

    'restituisce il MAX CHAR DEL 50
    Function GetType50SizeAndIndex(ByVal IndiceEditor As Integer, ByRef IndiceArray As Integer) As Integer
        'IndiceArray vale -1 se non esiste
        Dim ritorno As Integer
        ' Defaults are size 8 and index -1. When a type 50 object exists, the size is its length
        ' raised to at least 8 and IndiceArray is its 1-based position.
        IndiceArray = -1
        ritorno = 8
        For i As Integer = 1 To ApplicationState.Calibrations(IndiceEditor).num_oggetti
            With ApplicationState.Calibrations(IndiceEditor).OGGETTI_ARRAY(i)
                Select Case .tipo
                    Case 50  'ogni array NON lungo nasconde l'array lungo
                        ritorno = GetObjectSizeInBytes(ApplicationState.Calibrations(IndiceEditor).OGGETTI_ARRAY(i))
                        IndiceArray = i
                        Exit For
                End Select
            End With
        Next i
        Return ritorno
    End Function

    'code 50
    Function FindType50Object(ByVal IndiceEditor As Integer) As GallaNor.OggettoDescrittoreClassFromDatabase
        ' Returns the first object with tipo 50, or Nothing; SaveCalibrationAs uses Nothing to
        ' skip the name length check.
        With ApplicationState.Calibrations(IndiceEditor)
            For i As Integer = 1 To .num_oggetti
                If .OGGETTI_ARRAY(i).tipo = 50 Then
                    Return .OGGETTI_ARRAY(i)
                End If
            Next
        End With
        Return Nothing
    End Function

    'code 10
    Function FindType10Object(ByVal IndiceEditor As Integer) As GallaNor.OggettoDescrittoreClassFromDatabase
        ' Same search as the type 50 lookup, for the first object with tipo 10.
        With ApplicationState.Calibrations(IndiceEditor)
            For i As Integer = 1 To .num_oggetti
                If .OGGETTI_ARRAY(i).tipo = 10 Then
                    Return .OGGETTI_ARRAY(i)
                End If
            Next
        End With
        Return Nothing
    End Function

#End Region

End Module
End Namespace
