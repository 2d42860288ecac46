' Lets the user pick a bin file and calibrations from grids and sends the bin file, optionally
' with a calibration converted to binary, to the selected device. Selection handlers disable their
' grid while they run. They keep only one row selected, store the chosen row's second cell
' (uppercased) in the grid's Tag or in the _encryptionKey, _firmwarePath and _binaryPath fields,
' then refresh the transfer controls. SendCalibrationToDevice reads that selection, checks the
' device and calibration, builds the binary and hands everything to
' DeviceGridSelection.RunOmniProgram. The memory-map lookups and ReleaseDatabase share
' DeviceGridSelection.CachedDataSet, so the lookups assume it is still loaded.
Imports TalvaLor
Imports TalvaLor.Programming
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports LandaVik.ECTDeviceFunctions
Imports LandaVik.FileModule
Imports ECTDbClassLibrary
Imports Authorization
Imports AppSession
Imports Constants
Imports DeviceGridHelpers
Imports DeviceTools
Imports EcuInterfaceControl
Imports EctClientSupport
Imports MenuData
Imports UiHelpers

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits UserControl

    ''' <summary>
    ''' Disposes the dataset the memory-map lookups read. It does nothing when none is cached, and
    ''' the shared reference is not cleared here.
    ''' </summary>
    Private Sub ReleaseDatabase()
        If DeviceGridSelection.CachedDataSet IsNot Nothing Then DeviceGridSelection.CachedDataSet.Dispose()
    End Sub

    ''' <summary>
    ''' Runs a transfer only after several checks pass. A device row must be selected and have no
    ''' children, and its file must exist. The bin file must exist and free up before the timeout. A
    ''' chosen calibration must match the device and convert to binary. If any check fails, the
    ''' method returns with no transfer.
    ''' </summary>
    Private Sub SendCalibrationToDevice(ByVal useSelectedCalibration As Boolean)

        ' The empty instruction array is passed as-is to RunOmniProgram.
        Dim instructions(-1) As Instruction
        Dim deviceFilePath As String = ""
        ' With TransmitPageMode 0 the device checks are skipped, deviceFilePath stays empty, and only
        ' the bin file is sent with no calibration.
        If DeviceGridUtilities.TransmitPageMode <> 0 Then
            ' controlli sul device sono non scrittibile o visibile nell albero
            If DirectCast(ListaDevice, DataGridView).SelectedRows.Count = 0 Then Exit Sub

            ' se il device selezionato ha dei figli non andiamo avanti
            Dim rowIndex As Integer = DirectCast(ListaDevice, DataGridView).SelectedRows(0).Index
            ' The hidden DeviceIndexColumn maps the grid row to its row in the Devices table, so
            ' the two need not share an order.
            Dim deviceIndex As Integer = CInt(ListaDevice.Rows(rowIndex).Cells("DeviceIndexColumn").Value)
            If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("ChildrenCount")) > 0 Then Exit Sub
            deviceFilePath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(DirectCast(ListaDevice, DataGridView), rowIndex)
            ' The path may carry a multi-device suffix, so it is stripped before checking the file
            ' on disk; the unstripped path is still what gets passed on.
            If Not System.IO.File.Exists(CleanMultiDeviceSuffix(deviceFilePath)) Then Exit Sub
        End If

        ' verifichiamo che il file di trasferimento non sia in uso
        Dim binName As String = GetSelectedBinName()
        ' Bin path is the active tree row's tag plus the separator plus the selected bin name,
        ' then unescaped.
        Dim binFilePath As String = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl) & System.IO.Path.DirectorySeparatorChar & binName)
        ' When the bin file does not exist, nothing below runs and no message is shown.
        If DeviceGridUtilities.CheckFileExists(binFilePath) Then
            Dim waitTimer As New Stopwatch
            waitTimer.Start()
            Do
                ' Checked before each in-use test, so a file still locked after _waitTimeoutMs
                ' shows message 103 with its path and the send is dropped.
                If waitTimer.ElapsedMilliseconds > _waitTimeoutMs Then
                    AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, New String() {binFilePath})
                    Exit Sub
                End If
            Loop While FileIsInUse(binFilePath)

            ' prendiamo se occorre il file della calibrazione specifica
            Dim calibrationFilePath As String = ""
            Dim binaryData As HybridData = Nothing
            Dim isConsistent As Boolean

            If DeviceGridUtilities.TransmitPageMode <> 0 Then
                Dim Nom_Cal_sel As String = GetSelectedFileName(GeneralCalibrationList)
                ' A calibration is used only when a name is selected and the caller asked for it;
                ' otherwise calibrationFilePath stays empty and no conversion happens.
                If Nom_Cal_sel <> "" And useSelectedCalibration Then
                    calibrationFilePath = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl) & System.IO.Path.DirectorySeparatorChar & Nom_Cal_sel)
                Else
                    calibrationFilePath = ""
                End If

                Dim calibrationBuffer() As Byte = Nothing

                ' verifichiamo la coerenza della calibrazione selezionata con il device selezionato
                If calibrationFilePath <> "" Then
                    isConsistent = False
                    ' The buffer reference is taken inside the Using block because the HybridData
                    ' is disposed on leaving it; the same buffer feeds the consistency check and
                    ' the later conversion.
                    Using sourceData As New HybridData(calibrationFilePath)
                        calibrationBuffer = sourceData.Buffer
                        isConsistent = VerificaCalibrazioneXMLConDevice(sourceData.Buffer, calibrationFilePath, deviceFilePath)
                    End Using
                    ' A calibration that does not match the device aborts the whole send.
                    If Not isConsistent Then Exit Sub
                End If

                If calibrationFilePath <> "" Then
                    ' creazione automatica del file binario con la calibrazione
                    Dim binaryCalibration As New Calibration(DeviceSetupModule.DefaultLanguage, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceSetupModule.IsExpertMode,
                        DeviceSetupModule.DevicesXml, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DeviceHelpers.ErrorMessages) With {.Requested_Calibration_Category_assignment = DeviceGridUtilities.ActiveCategory}

                    ' Device id, table type 0 and the loaded database's encryption flag are set on
                    ' the calibration before conversion.
                    binaryCalibration.BasicCalibrationInfo.Devicename = DeviceSetupModule.CurrentDeviceId
                    binaryCalibration.BasicCalibrationInfo.TabelType = 0
                    binaryCalibration.BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DeviceGridSelection.IsLoadedDeviceEncrypted
                    ' Converts the calibration buffer, using the cached dataset and the loaded
                    ' device id, into binaryData for RunOmniProgram. On failure any partial
                    ' binaryData is disposed, the calibration object is closed and the user is
                    ' warned.
                    If Not binaryCalibration.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, frmMDI, MainFormHelper.IsOnlineMode, DeviceGridSelection.LoadedDeviceId, DeviceGridSelection.CachedDataSet, DeviceGridSelection.IsLoadedDeviceEncrypted, 0, calibrationBuffer, "",
                        System.IO.Path.GetExtension(calibrationFilePath), "", binaryData, DeviceSetupModule.KeyFieldMode, 0) Then

                        If binaryData IsNot Nothing Then
                            binaryData.Dispose()
                            binaryData = Nothing
                        End If
                        MsgBox("Failed To convert calibration file To binary format", MsgBoxStyle.Exclamation, "!")

                        binaryCalibration.Close()
                        Exit Sub
                    End If

                    ' Closed on success too, since only binaryData is needed afterwards.
                    binaryCalibration.Close()
                End If
            End If

            ' eseguiamo la verifica della corrispondenza della calibrazione con il programma
            With DeviceSetupModule.ServerNodes(0)
                Dim interfaceCode As Integer = 0, interfaceVersion As Integer = 0
                .ECTCommObj.SCO_Server_CheckCodiceInterfacciaCan(AuthorizationBits.ConnectionState, interfaceCode, interfaceVersion)
            End With
            Dim programResult As String = ""
            Dim keyValues(-1) As KeyValue

            Dim RichiestaTrasferimentoDirettoDallaGriglia As Boolean
            Dim RichiestaIDatidellaEEPROM As Boolean
            ' A return of 0 is the only case followed up. When the program asks for a direct
            ' transfer from the grid, message 40 gets the negated and plain EEPROM flag as its two
            ' arguments, e.g. "True" and "False" when EEPROM data is not requested.
            If DeviceGridSelection.RunOmniProgram(frmMDI, False, binFilePath, "", 0, "", 0, binaryData, calibrationFilePath, DeviceGridUtilities.ActiveCategory, 0, deviceFilePath,
                "", instructions, keyValues, 1, programResult, "0", RichiestaTrasferimentoDirettoDallaGriglia,
                RichiestaIDatidellaEEPROM) = 0 Then

                If RichiestaTrasferimentoDirettoDallaGriglia Then
                    AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 40,
                        New String() {CStr(Not RichiestaIDatidellaEEPROM), CStr(RichiestaIDatidellaEEPROM)})
                End If
            End If
            ' binaryData is disposed whatever RunOmniProgram returned, including when it stayed
            ' Nothing because no calibration was used.
            If binaryData IsNot Nothing Then
                binaryData.Dispose()
                binaryData = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans MemoryMap rows for an ID equal to entryId, ignoring case and outer spaces, e.g. " eep
    ''' " matches "EEP". Returns True at the first such row with a non-empty TogetherWith; a match
    ''' with an empty TogetherWith does not stop the scan. A missing or empty table gives False.
    ''' </summary>
    Private Function HasMemoryMapEntry(ByVal entryId As String) As Boolean
        HasMemoryMapEntry = False
        ' restituisce il valore vero se il registro risulta legato ad altri registri via registro "TogetherWith" della mappa stessa
        If DeviceGridSelection.CachedDataSet.Tables.Contains("MemoryMap") Then
            Dim memoryMap As DataTable = DeviceGridSelection.CachedDataSet.Tables("MemoryMap")
            If memoryMap.Rows.Count > 0 Then
                For I As Integer = 1 To memoryMap.Rows.Count
                    If Trim(UCase(CStr(memoryMap.Rows(I - 1)("ID")))) = Trim(UCase(entryId)) Then
                        If CStr(memoryMap.Rows(I - 1)("TogetherWith")) <> "" Then HasMemoryMapEntry = True : Exit For
                    End If
                Next I
            End If
        End If

    End Function

    ''' <summary>
    ''' Compares "." plus each MemoryMap ID with the default extension derived from the active
    ''' category and the selected calibration's extension, e.g. ID "cal" matches ".CAL". Returns
    ''' True on the first match with a non-empty TogetherWith, else False.
    ''' </summary>
    Private Function HasDefaultExtensionMapEntry() As Boolean
        ' restituisce il valore vero se il registro risulta legato ad altri registri via registro "TogetherWith" della mappa stessa
        If DeviceGridSelection.CachedDataSet.Tables.Contains("MemoryMap") Then
            Dim memoryMap As DataTable = DeviceGridSelection.CachedDataSet.Tables("MemoryMap")
            Dim customExtension As String = GetSelectedCalibrationExtension()
            ' 14-11-2011 cerchiamo l'estensione di default della categoria della calibrazione
            Dim defaultExtension As String = ZenbeDor.GetDefaultCalibrationExtensionBasedOnCategoryandExtraCustomExtension(DeviceGridUtilities.ActiveCategory, customExtension)
            If memoryMap.Rows.Count > 0 Then
                For I As Integer = 1 To memoryMap.Rows.Count
                    If Trim(UCase("." & CStr(memoryMap.Rows(I - 1)("ID")))) = Trim(UCase(defaultExtension)) Then
                        If CStr(memoryMap.Rows(I - 1)("TogetherWith")) <> "" Then Return True
                    End If
                Next I
            End If
        End If
        Return False
    End Function

    Private Sub BinListClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListaBin.SelectionChanged
        ' Disabling the grid guards against re-entry, since deselecting extra rows in
        ' UpdateSelectedBinInfo raises SelectionChanged again and that nested call must return at
        ' once.
        If ListaBin.Enabled = False Then Exit Sub
        ListaBin.Enabled = False
        UpdateSelectedBinInfo() ' diamo i nomi ai campi globali alla selezione di un elemento della griglia
        RefreshTransferControls(False)
        ListaBin.Enabled = True
        ' Focus is forced back once the grid is re-enabled.
        ClientHelpers.ForceFocusDataGridView(ListaBin)

    End Sub

    Private Sub UpdateSelectedBinInfo()
        Dim selectedIndex As Integer

        ' variabili globali

        If ListaBin.SelectedRows.Count = 0 Then

            ' With nothing selected the three selection fields are cleared so stale values are not
            ' reused.
            _encryptionKey = ""
            _firmwarePath = ""
            _binaryPath = ""

        Else

            selectedIndex = ListaBin.SelectedRows(0).Index

            ' deseleziona eventuali altre selezioni multiple
            For Each row As DataGridViewRow In ListaBin.SelectedRows
                ' Only the first selected row is kept; the other rows are deselected.
                If Not row.Index = selectedIndex Then
                    row.Selected = False
                End If
            Next

            ' variabili globali

            _encryptionKey = UCase$(CStr(ListaBin.Rows(selectedIndex).Cells(1).Value))

            ' Example: tree tag "C:\DATA" and cell value "app.bin" give _encryptionKey "APP.BIN"
            ' and _firmwarePath "C:\DATA\APP.BIN".
            _firmwarePath = UCase(AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl) & "\" & _encryptionKey))

            _binaryPath = UCase(GetFileExtWithoutDot(UCase(Trim(_firmwarePath))))

            ListaBin.Tag = _encryptionKey

        End If

    End Sub

    ''' <summary>
    ''' Fills the target list only while it is empty, so later calls leave the list, the checked
    ''' item and the saved setting unchanged.
    ''' </summary>
    Private Sub PopulateTargetCalibrations(ByVal rows() As DataRow)


        Dim itemText, CalibrationName As String
        Dim Index As Integer = -1
        Try

            ' Reads the saved "ListaDestTab" index; if reading throws, Index stays -1.
            Index = Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "ListaDestTab", False))
        Catch ex As Exception
        End Try

        If GeneralTargetCalibrationList.Items.Count = 0 Then
            ' Only uploadable rows are added, but the number shown is the row's position in the
            ' whole array, e.g. rows 1 and 3 uploadable give "#1" and "#3".
            For I As Integer = 1 To rows.Length
                If Convert.ToBoolean(rows(I - 1)("UploadableCalibration")) Then

                    CalibrationName = ""
                    Dim Cargoid As String = StringaNonNull(rows(I - 1)("ID"))
                    Try
                        ' The description column is "DescL" plus the default language number; if
                        ' it is missing, the error is logged and the description stays empty.
                        CalibrationName = StringaNonNull(rows(I - 1)("DescL" & Trim(Str(DeviceSetupModule.DefaultLanguage))))
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                    ' Example: position 2, description "Main", ID "T2" give "#2 Main (T2)"; Str
                    ' adds a leading space for positives, so it is trimmed.
                    itemText = "#" & Str(I).Trim & " " & CalibrationName & " (" & Cargoid & ")"

                    GeneralTargetCalibrationList.Items.Add(itemText)
                    ' These three lists grow with Items, so the same index addresses an entry's
                    ' description, ID and row position.
                    _calibrationDescriptions.Add(CalibrationName)
                    _calibrationIds.Add(Cargoid)
                    _calibrationIndexes.Add(I)

                End If
            Next

            ' An item is checked only when there are at least two. A saved index at or beyond the
            ' count falls back to item 0; e.g. saved 5 with 3 items checks item 0.
            If GeneralTargetCalibrationList.Items.Count > Index Then
                If Index >= 0 Then
                    If GeneralTargetCalibrationList.Items.Count > 1 Then
                        GeneralTargetCalibrationList.SetItemChecked(Index, True)
                    End If
                Else
                    If GeneralTargetCalibrationList.Items.Count > 0 Then
                        If GeneralTargetCalibrationList.Items.Count > 1 Then
                            GeneralTargetCalibrationList.SetItemChecked(0, True)
                        End If
                        Index = 0
                    End If
                End If
            Else
                If GeneralTargetCalibrationList.Items.Count > 0 Then
                    If GeneralTargetCalibrationList.Items.Count > 1 Then
                        GeneralTargetCalibrationList.SetItemChecked(0, True)
                    End If
                    Index = 0
                End If
            End If

            If GeneralTargetCalibrationList.Items.Count > 0 Then
                ' Makes sure the saved value is always a valid index into the list.
                If Index < 0 Or Index >= GeneralTargetCalibrationList.Items.Count Then
                    Index = 0
                End If

                DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "ListaDestTab", CStr(Index), False, False)
            Else
                ' With no uploadable rows, -1 is stored.
                DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "ListaDestTab", CStr(-1), False, False)
            End If

            ' With fewer than two targets there is nothing to choose, so the panel is collapsed.
            TabelleEDestinazioni.Panel1Collapsed = (GeneralTargetCalibrationList.Items.Count < 2)
        End If
    End Sub

    ''' <summary>
    ''' Shared by the general and setup calibration grids; disabling the sender guards against
    ''' re-entry when UpdateSelectedDeviceTag deselects rows.
    ''' </summary>
    Private Sub DeviceGridClick(ByVal sender As Object, ByVal e As EventArgs) Handles GeneralCalibrationList.SelectionChanged, SetupCalibrationList.SelectionChanged
        Dim grid As DataGridView = DirectCast(sender, DataGridView)
        If grid.Enabled = False Then Exit Sub
        grid.Enabled = False
        UpdateSelectedDeviceTag(grid)
        RefreshTransferControls(False)
        grid.Enabled = True
        ClientHelpers.ForceFocusDataGridView(grid)

    End Sub

    ''' <summary>
    ''' Keeps only the first selected row and stores its second cell, uppercased, in the grid's Tag.
    ''' With no selection the Tag keeps its old value, unlike the bin list, which clears its fields.
    ''' </summary>
    Private Sub UpdateSelectedDeviceTag(ByVal grid As DataGridView)
        Dim selectedIndex As Integer
        If grid.SelectedRows.Count <> 0 Then

            selectedIndex = grid.SelectedRows(0).Index
            ' deseleziona eventuali altre selezioni multiple
            For Each row As DataGridViewRow In grid.SelectedRows
                If Not row.Index = selectedIndex Then
                    row.Selected = False
                End If
            Next row
            grid.Tag = UCase(CStr(grid.Rows(selectedIndex).Cells(1).Value))

        End If
    End Sub

End Class
End Namespace
