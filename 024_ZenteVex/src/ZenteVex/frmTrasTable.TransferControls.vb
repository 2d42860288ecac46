' Recomputes which transfer, save and send controls the page shows and enables for the loaded
' device, and stores the current address in its path history. RefreshTransferControls is guarded
' by _hasChanges, which it sets on entry and clears near the end, so a nested call made while it
' is still running returns without doing anything. It persists the address under "Directory" and
' "DirectoryH" and refills the address combo from the same list. The button states come from
' TransmitPageMode, ActiveCategory, authorization bits and the rows of the cached "MemoryMap"
' table, and the "PrgProgrammerHeader" table switches some of them. The three DeviceGridSelection
' flags are reset to False on each pass and set again only where the MemoryMap rows call for it.
Imports ECTDbClassLibrary
Imports LandaVik.LorneNex
Imports RemoteDeviceManagementInterface
Imports DevComponents.DotNetBar.SuperGrid
Imports TorriRix
Imports DevComponents.DotNetBar
Imports ECTDbListClassLibrary
Imports IxneLor
Imports IxneLor.FormAndControlModule
Imports LandaVik.CMDModule
Imports LandaVik.ECTBaseMemoryRangeModule
Imports AppSession
Imports Authorization
Imports Constants
Imports DeviceGridHelpers
Imports DeviceTools
Imports EctClientSupport
Imports UiHelpers

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When e is True, the device grid is also reduced to a single selected row before the file
    ''' lists are examined.
    ''' </summary>
    Private Sub RefreshTransferControls(e As Boolean)
        Dim IndiceBin, IndiceSelezionato, i As Integer

        ' The flag is set before any control is touched, so grid events raised by the selection
        ' changes below cannot re-enter and repeat this work.
        If _hasChanges = False Then
            _hasChanges = True

            ' All three flags start False on every pass and are raised only by the MemoryMap
            ' checks further down, so a stale True from an earlier device never survives.
            DeviceGridSelection.IsSelectionDone = False
            DeviceGridSelection.IsRefreshPending = False
            DeviceGridSelection.IsDeviceListReady = False

            ' TransmitPageMode 0 collapses Panel1. The same index also picks the button set below and
            ' the split layout at the end.
            MainContainer.Panel1Collapsed = (DeviceGridUtilities.TransmitPageMode = 0)

            ' These helpers run before the file lists' Tag values are tested below, where an empty
            ' Tag marks a list that has not yet been given a first selection.
            UpdateSelectedBinInfo()

            UpdateSelectedDeviceTag(GeneralCalibrationList)
            UpdateSelectedDeviceTag(SetupCalibrationList)

            DeviceGridSelection.ClearDeviceSettings(WorkingFolder, "Device")

            ' The address text is read once so the saved "Directory" value and the history entry
            ' added below are the same string.
            Dim indirizzoCorrente As String = indirizzo.Text

            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "Directory", indirizzoCorrente, False, False)

            Dim Lista As List(Of String)
            ' The stored "DirectoryH" history is parsed together with the current address, then
            ' written back and used to refill the combo, so the combo shows exactly the list that
            ' was saved.
            Lista = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "DirectoryH", False), indirizzoCorrente)
            Dim StringaLista As String
            StringaLista = ClientHelpers.BuildPathHistoryString(Lista)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "DirectoryH", StringaLista, False, False)

            ClientHelpers.FillAddressCombo(indirizzo, Lista)

            ' Mode 0 shows only the binary send button and runs none of the MemoryMap logic below.
            If DeviceGridUtilities.TransmitPageMode = 0 Then
                GroupBoxFirmware.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmTrasTable", "TEXT5", Nothing)

                TrasmettiEntrambi.Visible = False
                TrasmettiFirmware.Visible = False
                TrasmettiBinario.Visible = True
                SalvaSRecord_B.Visible = False
                SaveGeneralCalibrationSRecord.Visible = False
                SaveSetupCalibrationSRecord.Visible = False

                ' Any mode other than 0 goes to the Else branch. In mode 0 the file list panel is
                ' always kept open.
                SplitFiles.Panel2Collapsed = False
            Else
                GroupBoxFirmware.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmTrasTable", "TEXT2", Nothing)
                TrasmettiBinario.Visible = False
                TrasmettiFirmware.Visible = True
                ' Or does not short-circuit, so both tests run. The panel collapses and the rest
                ' of the block is skipped when no device row is visible or _deviceHasNoChildren is
                ' False, and every button keeps its previous state.
                If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Or _deviceHasNoChildren = False Then
                    SplitFiles.Panel2Collapsed = True
                Else
                    Dim deviceSelezionato As Integer

                    ' This index drives each export count below and the setup send visibility at
                    ' the end of the block.
                    deviceSelezionato = DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(DeviceGridSelection.LoadedDeviceId)

                    SalvaSRecord_B.Visible = (DeviceSetupModule.DevicesXml.GetDevice_S19HEXExportableBinaryCount(deviceSelezionato) > 0)

                    ' The general S-record save button follows the export count for the active
                    ' category. A category outside these four cases leaves its visibility
                    ' unchanged.
                    Select Case DeviceGridUtilities.ActiveCategory
                        Case SoftwareCategory.Calibration
                            SaveGeneralCalibrationSRecord.Visible = (DeviceSetupModule.DevicesXml.GetDevice_S19HEXExportableMainCalibrationCount(deviceSelezionato) > 0)
                        Case SoftwareCategory.LEARN
                            SaveGeneralCalibrationSRecord.Visible = (DeviceSetupModule.DevicesXml.GetDevice_S19HEXExportableLearnCalibrationCount(deviceSelezionato) > 0)
                        Case SoftwareCategory.SETUP
                            SaveGeneralCalibrationSRecord.Visible = (DeviceSetupModule.DevicesXml.GetDevice_S19HEXExportableSetupCalibrationCount(deviceSelezionato) > 0)
                        Case SoftwareCategory.CustomCalibration
                            SaveGeneralCalibrationSRecord.Visible = (DeviceSetupModule.DevicesXml.GetDevice_S19HEXExportableCustomCalibrationCount(deviceSelezionato) > 0)
                    End Select

                    ' The setup S-record save always uses the setup count, whatever the active
                    ' category.
                    SaveSetupCalibrationSRecord.Visible = (DeviceSetupModule.DevicesXml.GetDevice_S19HEXExportableSetupCalibrationCount(deviceSelezionato) > 0)

                    ' The empty array and the counter are handed to the call below, which yields
                    ' the calibration subset later indexed by the destination selection and the
                    ' uploadable count read next.
                    Dim InGenCalList As DataRow() = New DataRow(-1) {}
                    Dim ContatoreTipiCalibrazione As New CalibrationTypeCount

                    DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(DeviceGridSelection.CachedDataSet.Tables("MemoryMap"), DeviceGridUtilities.ActiveCategory, "", InGenCalList, ContatoreTipiCalibrazione)

                    Dim numeroCalibrazioniUploadableNelDevice As Integer
                    ' This count decides whether the destination panel is shown and whether the
                    ' general calibration send controls appear at all.
                    numeroCalibrazioniUploadableNelDevice = ContatoreTipiCalibrazione.UploadableCalibrationCount

                    ' With a programmer header the NK binary save is shown but disabled here; it
                    ' is enabled only further down, when the binary list has rows. The binary send
                    ' button is hidden in both branches.
                    If DeviceGridSelection.CachedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                        SalvaBinNk.Visible = True
                        TrasmettiBinario.Visible = False
                        TrasmettiBinario.Enabled = False
                        SalvaBinNk.Enabled = False
                    Else
                        SalvaBinNk.Visible = False
                        TrasmettiBinario.Visible = False
                    End If

                    If e Then
                        ' The grid is hidden and disabled while its selection is rewritten, then
                        ' restored and repainted once the loop has finished.
                        ListaDevice.Visible = False
                        ListaDevice.Enabled = False
                        Dim selectedDeviceRow As Integer

                        ' -1 stands for "nothing selected"; any index of 0 or more is kept as the
                        ' single selection.
                        If ListaDevice.SelectedRows.Count = 0 Then
                            selectedDeviceRow = -1
                        Else
                            selectedDeviceRow = ListaDevice.SelectedRows(0).Index
                        End If

                        'solo uno deve essere selezionato...
                        If selectedDeviceRow < 0 Then
                            If (ListaDevice.SelectedRows.Count > 0) AndAlso ListaDevice.SelectedRows(0).Visible Then
                                selectedDeviceRow = ListaDevice.SelectedRows(0).Index
                            Else
                                ' As a fallback, the first row on screen is selected. When
                                ' FirstDisplayedScrollingRowIndex is -1, the index stays -1 and
                                ' the loop below clears the selection on every row.
                                If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
                                    ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Selected = True
                                    selectedDeviceRow = ListaDevice.SelectedRows(0).Index
                                End If
                            End If
                        End If

                        ' Every row except the kept index is deselected. For example, with rows 1,
                        ' 4 and 6 selected and SelectedRows(0) at index 4, only row 4 stays
                        ' selected.
                        For i = 0 To ListaDevice.Rows.Count - 1
                            If i <> selectedDeviceRow Then
                                If ListaDevice.Rows(i).Selected Then
                                    ListaDevice.Rows(i).Selected = False
                                End If
                            End If
                        Next

                        ListaDevice.Enabled = True
                        ListaDevice.Visible = True
                        ListaDevice.Refresh()
                    End If

                    ' The extension is the MemoryMap ID without its dot: Replace(".TAB", ".", "")
                    ' gives "TAB". A category outside these cases leaves it empty, so the filter
                    ' below looks for ID=''.
                    Dim Extension = ""
                    Select Case DeviceGridUtilities.ActiveCategory
                        Case SoftwareCategory.Calibration
                            Extension = Replace(".TAB", ".", "")
                        Case SoftwareCategory.LEARN
                            Extension = Replace(".LRN", ".", "")
                        Case SoftwareCategory.SETUP
                            Extension = Replace(".ECF", ".", "")
                        Case SoftwareCategory.CustomCalibration
                            Extension = GetSelectedCalibrationExtension()
                    End Select

                    Dim perTipoSelectedRow As DataRow() = DeviceGridSelection.CachedDataSet.Tables("MemoryMap").Select("ID='" & Extension & "'")

                    If perTipoSelectedRow.Length > 0 Then
                        ' IsRefreshPending becomes True only when the first matching row is routed
                        ' ServicesFromAppProcess. With no match it keeps the False set at the
                        ' start.
                        DeviceGridSelection.IsRefreshPending = (CInt((perTipoSelectedRow(0))("ToDeviceVia")) = ToDeviceVia.ServicesFromAppProcess)
                    End If

                    ' When the binary list is empty but MemoryMap has a BIN or TES entry, the
                    ' panel collapses and the jump skips every general and setup calibration
                    ' check. The split layout after the label still runs.
                    If ListaBin.Rows.Count = 0 Then
                        If HasMemoryMapEntry("BIN") Or HasMemoryMapEntry("TES") Then
                            SplitFiles.Panel2Collapsed = True
                            GoTo con1
                        Else
                            SplitFiles.Panel2Collapsed = False
                        End If
                    Else
                        SplitFiles.Panel2Collapsed = False
                    End If

                    If ListaBin.Rows.Count > 0 Then
                        ' An empty Tag marks the first pass: row 0 is selected, its column 1 text
                        ' is stored as the Tag, and the grid scrolls to it, so later passes keep
                        ' the user's choice.
                        If CStr(ListaBin.Tag) = "" Then
                            If ListaBin.Rows.Count > 0 Then
                                'primo giro
                                IndiceBin = 0
                                Dim valoreSelezionato As String
                                valoreSelezionato = CStr(ListaBin.Rows(IndiceBin).Cells(1).Value)
                                ListaBin.Rows(IndiceBin).Selected = True
                                ListaBin.Tag = valoreSelezionato

                                AppUtilities.ScrollToMatchingRow(ListaBin, valoreSelezionato, 1, IndiceBin)
                            End If
                        End If

                        ' Firmware send needs the printing authorization. With a programmer header
                        ' it also needs the ECU server, so it is enabled only when both hold, and
                        ' the NK save follows the server alone.
                        TrasmettiFirmware.Enabled = AuthorizationBits.FeaturePrinting
                        If DeviceGridSelection.CachedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                            SalvaBinNk.Enabled = DeviceSetupModule.IsEcuServerInstalled

                            If TrasmettiFirmware.Enabled Then
                                TrasmettiFirmware.Enabled = DeviceSetupModule.IsEcuServerInstalled
                            End If
                        End If
                    Else
                        ' With no binaries listed, nothing that acts on a binary can be used.
                        TrasmettiFirmware.Enabled = False
                        SalvaBinNk.Enabled = False
                        SalvaSRecord_B.Enabled = False
                    End If

                    'CALIBRAZIONI GENERICHE
                    If GeneralCalibrationList.Rows.Count > 0 Then
                        ' Same first-pass rule as the binary list: the first file is selected and
                        ' remembered in the Tag.
                        If CStr(GeneralCalibrationList.Tag) = "" Then
                            'primo giro
                            Dim Indice As Integer = 0
                            GeneralCalibrationList.Rows(Indice).Selected = True
                            GeneralCalibrationList.Tag = CStr(GeneralCalibrationList.Rows(Indice).Cells(1).Value)
                            AppUtilities.ScrollToMatchingRow(GeneralCalibrationList, CStr(GeneralCalibrationList.Tag), 1, IndiceBin)
                        End If

                        ' Sending needs the export authorization. The S-record save starts
                        ' disabled and is enabled only if the MemoryMap row below carries all
                        ' three S-record settings.
                        SendGeneralCalibration.Enabled = AuthorizationBits.FeatureExport
                        SaveGeneralCalibrationSRecord.Enabled = False

                        Dim GeneralExtension = LandaVik.FileModule.GetExtension(GetSelectedFileName(GeneralCalibrationList))

                        ' Exchange and S-record formats are mapped to the MemoryMap ID of their
                        ' category. For example, a selected file with extension CDFX in the
                        ' Calibration category is looked up as TAB, and TABX also becomes TAB.
                        ' Other extensions are kept as they are.
                        Select Case DeviceGridUtilities.ActiveCategory
                            Case SoftwareCategory.Calibration
                                Select Case "." & GeneralExtension
                                    Case ".TABX", ".CDFX", ".S19", ".S28", ".S37"
                                        GeneralExtension = Replace(".TAB", ".", "")
                                End Select
                            Case SoftwareCategory.LEARN
                                Select Case "." & GeneralExtension
                                    Case ".LRNX", ".CDFX", ".S19", ".S28", ".S37"
                                        GeneralExtension = Replace(".LRN", ".", "")
                                End Select
                            Case SoftwareCategory.SETUP
                                Select Case "." & GeneralExtension
                                    Case ".ECFX", ".CDFX", ".S19", ".S28", ".S37"
                                        GeneralExtension = Replace(".ECF", ".", "")
                                End Select
                            Case SoftwareCategory.CustomCalibration
                                ' For custom calibrations the ID comes from the selected
                                ' calibration type instead of the file name, with any dot removed.
                                GeneralExtension = GetSelectedCalibrationExtension()

                                Select Case "." & GeneralExtension
                                    Case GeneralExtension, ".CDFX", ".S19", ".S28", ".S37"
                                        GeneralExtension = Replace(GeneralExtension, ".", "")
                                End Select
                        End Select

                        ' The ID is inserted into the filter between single quotes, so the lookup
                        ' matches the MemoryMap ID column exactly.
                        Dim selectedGeneralRow As DataRow() = DeviceGridSelection.CachedDataSet.Tables("MemoryMap").Select("ID='" & GeneralExtension & "'")
                        If selectedGeneralRow.Length > 0 Then
                            ' A calibration routed through the Bootloader can be sent only when
                            ' the programmer header table is present.
                            If CInt((selectedGeneralRow(0))("ToDeviceVia")) = ToDeviceVia.Bootloader And Not DeviceGridSelection.CachedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                SendGeneralCalibration.Enabled = False
                            End If

                            ' The S-record save needs all three S-record columns to exist and to
                            ' be non-empty. Convert.ToString turns DBNull into an empty string, so
                            ' a null value also keeps the button disabled.
                            If selectedGeneralRow(0).Table.Columns.Contains("SRecordStartAddress") And selectedGeneralRow(0).Table.Columns.Contains("SRecordMaxSize") And selectedGeneralRow(0).Table.Columns.Contains("SRecordFill") Then
                                If (Convert.ToString(selectedGeneralRow(0)("SRecordStartAddress")) <> "" And Convert.ToString(selectedGeneralRow(0)("SRecordMaxSize")) <> "" And Convert.ToString(selectedGeneralRow(0)("SRecordFill")) <> "") Then
                                    SaveGeneralCalibrationSRecord.Enabled = True
                                    ' Either the general or the setup calibration can raise this
                                    ' flag. Neither lowers it once it has been raised.
                                    DeviceGridSelection.IsDeviceListReady = True
                                End If
                            End If
                        Else
                            ' A file type with no MemoryMap row cannot be sent.
                            SendGeneralCalibration.Enabled = False
                        End If
                    Else
                        ' An empty general list disables all three of its actions, whatever their
                        ' earlier state.
                        SendGeneralCalibration.Enabled = False
                        SaveGeneralCalibrationNK.Enabled = False
                        SaveGeneralCalibrationSRecord.Enabled = False
                    End If

                    'CALIBRAZIONE SETUP
                    If SetupCalibrationList.Rows.Count > 0 Then
                        ' First pass for the setup list: the first file is selected and remembered
                        ' in the Tag, as for the other lists.
                        If CStr(SetupCalibrationList.Tag) = "" Then
                            Dim Indice As Integer = 0
                            SetupCalibrationList.Rows(Indice).Selected = True
                            SetupCalibrationList.Tag = CStr(SetupCalibrationList.Rows(Indice).Cells(1).Value)
                            AppUtilities.ScrollToMatchingRow(SetupCalibrationList, CStr(SetupCalibrationList.Tag), 1, Indice)
                        End If
                        SendSetupCalibration.Enabled = AuthorizationBits.FeatureExport
                        SaveSetupCalibrationSRecord.Enabled = False

                        ' Setup files always map to the ECF ID, regardless of the active category.
                        Dim SetupExtension = LandaVik.FileModule.GetExtension(GetSelectedFileName(SetupCalibrationList))
                        Select Case "." & SetupExtension
                            Case ".ECFX", ".CDFX", ".S19", ".S28", ".S37"
                                SetupExtension = Replace(".ECF", ".", "")
                        End Select
                        Dim selectedSetupRow As DataRow() = DeviceGridSelection.CachedDataSet.Tables("MemoryMap").Select("ID='" & SetupExtension & "'")
                        If selectedSetupRow.Length > 0 Then
                            ' Bootloader-routed setup calibrations show the NK save. With a
                            ' programmer header, send and NK save depend on the ECU server, and
                            ' this replaces the FeatureExport value set above.
                            If CInt(selectedSetupRow(0)("ToDeviceVia")) = ToDeviceVia.Bootloader Then
                                SaveSetupCalibrationNK.Visible = True
                                If DeviceGridSelection.CachedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                    SendSetupCalibration.Enabled = SetupCalibrationList.Rows.Count > 0 And DeviceSetupModule.IsEcuServerInstalled
                                    SaveSetupCalibrationNK.Enabled = SetupCalibrationList.Rows.Count > 0 And DeviceSetupModule.IsEcuServerInstalled
                                Else
                                    SendSetupCalibration.Enabled = False
                                    SaveSetupCalibrationNK.Enabled = False
                                End If
                            Else
                                ' Any other route hides the setup NK save entirely.
                                SaveSetupCalibrationNK.Enabled = False
                                SaveSetupCalibrationNK.Visible = False
                            End If

                            ' Same three-column S-record rule as for the general calibration.
                            If selectedSetupRow(0).Table.Columns.Contains("SRecordStartAddress") And selectedSetupRow(0).Table.Columns.Contains("SRecordMaxSize") And selectedSetupRow(0).Table.Columns.Contains("SRecordFill") Then
                                If (Convert.ToString(selectedSetupRow(0)("SRecordStartAddress")) <> "" And Convert.ToString(selectedSetupRow(0)("SRecordMaxSize")) <> "" And Convert.ToString(selectedSetupRow(0)("SRecordFill")) <> "") Then
                                    SaveSetupCalibrationSRecord.Enabled = True
                                    DeviceGridSelection.IsDeviceListReady = True
                                End If
                            End If
                        Else
                            SendSetupCalibration.Enabled = False
                        End If
                    Else
                        SendSetupCalibration.Enabled = False
                        SaveSetupCalibrationNK.Enabled = False
                        SaveSetupCalibrationSRecord.Enabled = False
                    End If

                    ' With all three lists empty, the file panel is opened and none of the
                    ' destination or send-button logic that follows runs.
                    If ListaBin.Rows.Count = 0 And GeneralCalibrationList.Rows.Count = 0 And SetupCalibrationList.Rows.Count = 0 Then
                        SplitFiles.Panel2Collapsed = False
                    Else
                        Dim tabelleTipoNonCondivise As Boolean = False
                        ' The binary Tag was already filled whenever the binary list had rows, so
                        ' this branch runs when that list is empty or its first row's column 1
                        ' text was empty.
                        If CStr(ListaBin.Tag) = "" Then
                            'primo giro
                            If numeroCalibrazioniUploadableNelDevice > 0 Then
                                ' One uploadable calibration collapses the destination panel. With
                                ' more than one and no BIN or TES entry the expression is False,
                                ' so the panel opens; for example, a count of 3 gives
                                ' Panel1Collapsed = False. When BIN or TES exists, the panel is
                                ' left as it was.
                                If numeroCalibrazioniUploadableNelDevice = 1 Then
                                    TabelleEDestinazioni.Panel1Collapsed = True
                                Else
                                    If (Not HasMemoryMapEntry("BIN")) And (Not HasMemoryMapEntry("TES")) Then
                                        TabelleEDestinazioni.Panel1Collapsed = (numeroCalibrazioniUploadableNelDevice <= 1)
                                    End If
                                End If
                            End If
                        Else
                            Dim estensioneTabellaSelezionata = ""
                            ' The remembered binary is found again by its column 1 text. If it is
                            ' not found, the extension stays empty and the type checks below find
                            ' no entry.
                            If AppUtilities.TryFindRowByText(ListaBin, CStr(ListaBin.Tag), 1, IndiceSelezionato) Then
                                estensioneTabellaSelezionata = LandaVik.FileModule.GetFileExtWithoutDot(UCase(Trim(CStr(ListaBin.Rows(IndiceSelezionato).Cells(1).Value))))
                            End If

                            Dim estensioneInMaiuscolo As String
                            estensioneInMaiuscolo = UCase(estensioneTabellaSelezionata)

                            Dim TabMemoryMap As DataTable

                            TabMemoryMap = DeviceGridSelection.CachedDataSet.Tables("MemoryMap")
                            Dim dipendeDaPc As Boolean
                            ' The filter checks for any MemoryMap row whose ToDeviceVia is 1, 2, 3
                            ' or 4. If there is none, the firmware and combined send buttons and
                            ' IsSelectionDone keep their earlier values.
                            dipendeDaPc = TabMemoryMap.Select("(ToDeviceVia=" & Str(CByte(1)) &
                                          ") OR (ToDeviceVia=" & Str(CByte(3)) &
                                          ") OR (ToDeviceVia=" & Str(CByte(2)) &
                                          ") OR (ToDeviceVia=" & Str(CByte(4)) & ")").Length > 0

                            ' The binary S-record save starts disabled and is enabled only when
                            ' the selected binary's MemoryMap row has all three S-record settings.
                            SalvaSRecord_B.Enabled = False

                            If dipendeDaPc Then
                                Dim selectedRows As DataRow() = TabMemoryMap.Select("ID='" & estensioneInMaiuscolo & "'")
                                If selectedRows.Length > 0 Then
                                    ' This follows the same Bootloader rule as the calibrations.
                                    ' The combined send needs both the printing and the export
                                    ' authorization.
                                    If CInt((selectedRows(0))("ToDeviceVia")) = ToDeviceVia.Bootloader And Not DeviceGridSelection.CachedDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                        TrasmettiFirmware.Enabled = False
                                        TrasmettiEntrambi.Enabled = False
                                    Else
                                        TrasmettiFirmware.Enabled = AuthorizationBits.FeaturePrinting
                                        TrasmettiEntrambi.Enabled = AuthorizationBits.FeaturePrinting And AuthorizationBits.FeatureExport
                                    End If

                                    ' IsSelectionDone is True only for a binary routed through
                                    ' L5_flash or ServicesFromAppProcess.
                                    DeviceGridSelection.IsSelectionDone = (CInt((selectedRows(0))("ToDeviceVia")) = ToDeviceVia.L5_flash Or CInt((selectedRows(0))("ToDeviceVia")) = ToDeviceVia.ServicesFromAppProcess)

                                    If selectedRows(0).Table.Columns.Contains("SRecordStartAddress") And selectedRows(0).Table.Columns.Contains("SRecordMaxSize") And selectedRows(0).Table.Columns.Contains("SRecordFill") Then
                                        If (Convert.ToString(selectedRows(0)("SRecordStartAddress")) <> "" And Convert.ToString(selectedRows(0)("SRecordMaxSize")) <> "" And Convert.ToString(selectedRows(0)("SRecordFill")) <> "") Then
                                            SalvaSRecord_B.Enabled = True
                                        End If
                                    End If

                                    Dim FileExtension = "." & estensioneInMaiuscolo

                                    ' For binaries of type HDR, CPT, HDP or CRP, the NK save is
                                    ' disabled even if it was enabled earlier.
                                    Select Case FileExtension
                                        Case ".HDR", ".CPT", ".HDP", ".CRP"
                                            SalvaBinNk.Enabled = False
                                    End Select
                                Else
                                    ' A selected binary whose type has no MemoryMap row cannot be
                                    ' sent, either alone or combined.
                                    DeviceGridSelection.IsSelectionDone = False
                                    TrasmettiFirmware.Enabled = False
                                    TrasmettiEntrambi.Enabled = False
                                End If
                            End If

                            ' When the selected binary's type has its own MemoryMap entry, the
                            ' combined send replaces the single firmware send and the destination
                            ' panel collapses. The combined send stays disabled while there is no
                            ' general calibration to pair with it.
                            Dim tipoTrovatoInMemoryMap As Boolean = HasMemoryMapEntry(estensioneTabellaSelezionata)

                            If tipoTrovatoInMemoryMap Then
                                If tipoTrovatoInMemoryMap = True Then
                                    TrasmettiFirmware.Visible = False
                                    TrasmettiEntrambi.Visible = True

                                    TabelleEDestinazioni.Panel1Collapsed = True

                                    If GeneralCalibrationList.Rows.Count = 0 Then
                                        TrasmettiEntrambi.Enabled = False
                                    End If
                                End If
                            Else
                                TrasmettiFirmware.Visible = True
                                TrasmettiEntrambi.Visible = False

                                ' Otherwise the single firmware send is shown, and the destination
                                ' panel opens only when more than one calibration can be uploaded.
                                TabelleEDestinazioni.Panel1Collapsed = (numeroCalibrazioniUploadableNelDevice <= 1)
                            End If

                            ' This repeats the type lookup, so tabelleTipoNonCondivise matches the
                            ' result above when the MemoryMap table exists and stays False when it
                            ' does not.
                            If DeviceGridSelection.CachedDataSet.Tables.Contains("MemoryMap") Then
                                TabMemoryMap = DeviceGridSelection.CachedDataSet.Tables("MemoryMap")

                                tabelleTipoNonCondivise = HasMemoryMapEntry(estensioneTabellaSelezionata)
                            End If
                        End If

                        ' With uploadable calibrations, any category other than Calibration, or a
                        ' binary type without its own entry, uses the separate general send.
                        ' Otherwise the combined send takes over.
                        If numeroCalibrazioniUploadableNelDevice > 0 Then
                            If (DeviceGridUtilities.ActiveCategory <> SoftwareCategory.Calibration) Or Not tabelleTipoNonCondivise Then
                                GeneralCalibrationList.Enabled = False

                                ' A negative destination index (nothing chosen) is clamped to 0,
                                ' so -1 reads the first element of the calibration subset.
                                Dim SubsetSelectedIndexActive = IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(GeneralTargetCalibrationList)
                                If SubsetSelectedIndexActive < 0 Then
                                    SubsetSelectedIndexActive = 0
                                End If

                                Dim usaNorFlash As Boolean
                                ' The route of the chosen destination decides whether the NK save
                                ' is offered. The grid is disabled while these buttons change and
                                ' is enabled again afterwards.
                                usaNorFlash = (CInt((InGenCalList(SubsetSelectedIndexActive))("ToDeviceVia")) = ToDeviceVia.Bootloader)

                                SaveGeneralCalibrationNK.Visible = usaNorFlash
                                SaveGeneralCalibrationNK.Enabled = (GeneralCalibrationList.Rows.Count > 0 And DeviceSetupModule.IsEcuServerInstalled)
                                ' The general send is hidden whenever HasDefaultExtensionMapEntry
                                ' returns True.
                                SendGeneralCalibration.Visible = Not HasDefaultExtensionMapEntry()
                                TrasmettiEntrambi.Visible = False
                                GeneralCalibrationList.Enabled = True
                            Else
                                ' In the combined path the general calibration travels with the
                                ' binary, so its own send and NK save are hidden.
                                SaveGeneralCalibrationNK.Visible = False
                                TabelleEDestinazioni.Panel1Collapsed = True
                                TrasmettiEntrambi.Visible = True
                                SendGeneralCalibration.Visible = False
                            End If
                        Else
                            ' With no uploadable calibration in the device, the general send and
                            ' NK save are hidden.
                            SaveGeneralCalibrationNK.Visible = False
                            SendGeneralCalibration.Visible = False
                        End If

                        ' The setup send button is shown according to whether the device has
                        ' transmissible setup calibrations.
                        SendSetupCalibration.Visible = DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_SETUP_Trasmissibili(deviceSelezionato)
                    End If
' The jump target for the BIN/TES case, so that case still reaches the split layout below.
con1:
                End If
            End If

            ' This layout runs on every path, including after the jump to con1. A TransmitPageMode
            ' other than 0, 1 or 2 leaves these containers as they were.
            If DeviceGridUtilities.TransmitPageMode = 0 Then
                BinariETabelleSplitContainer.Panel2Collapsed = True
            ElseIf (DeviceGridUtilities.TransmitPageMode = 1) Then
                ' In mode 1 the binary panel is shown only for a binary device.
                BinariETabelleSplitContainer.Panel1Collapsed = Not _isBinaryDevice
            ElseIf (DeviceGridUtilities.TransmitPageMode = 2) Then
                ' Collapsing one panel shows the other (Mono's SplitContainer leaves it collapsed).
                BinariETabelleSplitContainer.Panel2Collapsed = False
                BinariETabelleSplitContainer.Panel1Collapsed = True

                ' In mode 2 the Calibration, LEARN and CustomCalibration categories collapse the
                ' second calibration panel, and every other category collapses the first.
                If (DeviceGridUtilities.ActiveCategory = SoftwareCategory.Calibration) Or (DeviceGridUtilities.ActiveCategory = SoftwareCategory.LEARN) Or (DeviceGridUtilities.ActiveCategory = SoftwareCategory.CustomCalibration) Then
                    CalibrationSplitContainer.Panel2Collapsed = True
                Else
                    CalibrationSplitContainer.Panel1Collapsed = True
                End If
            End If

            ' Clearing the flag re-arms the method. Because the body has no Try/Finally, the reset
            ' happens only when every step above has completed.
            _hasChanges = False

            ' The scroll bar correction is applied only to grids that end up visible.
            If ListaBin.Visible Then
                CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaBin)
            End If

            If GeneralCalibrationList.Visible Then
                CorreggiRappresentazioneVerticalScrollBarDataGridView(GeneralCalibrationList)
            End If

            If SetupCalibrationList.Visible Then
                CorreggiRappresentazioneVerticalScrollBarDataGridView(SetupCalibrationList)
            End If

            ' The button rows are laid out last, once every Visible value above has been settled.
            UpdateButtonRowLayouts()
        End If
    End Sub

End Class
End Namespace
