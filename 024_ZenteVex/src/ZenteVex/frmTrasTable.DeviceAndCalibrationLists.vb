' Rebuilds the transmit page of this user control in one pass: it reloads the device grid for the
' current page mode and category, and hides leaf devices that have nothing to send in that mode.
' It then restores the selected device, working directory and saved list selections from settings
' keyed by WorkingFolder, fills the target calibration checklist from the cached MemoryMap table,
' and finally enables the transmit buttons. Input controls are disabled at the start and
' re-enabled at the end, and _isLoadingSelection stays True throughout. The order matters: device
' data loads before the directory is restored, the directory before the calibration lists, and the
' list Tags are set before the buttons read them.
Imports AppSession
Imports AppStartup
Imports Constants
Imports DeviceGridHelpers
Imports DeviceTools
Imports EctClientSupport
Imports TalvaLor
Imports ECTDbListClassLibrary
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports MainMenuMessaging
Imports UiHelpers

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Each list's Tag ends up holding the name of its selected entry, or "" when nothing matched.
    ''' The button logic near the end reads only those Tags, so every restore step must run before
    ''' it.
    ''' </summary>
    Private Sub RefreshDeviceAndCalibrationLists()
        ' Set for the whole refresh and cleared only as the last statement, so any code that reads
        ' it sees True while the lists are being repopulated and reselected.
        _isLoadingSelection = True
        Call MainFormState.ResetAuthorization()

        'disabilitazione controlli
        ListaDevice.Enabled = False
        ' The address combo and the directory tree are disabled together with the grid, because
        ' the path-restore step below writes to both of them.
        indirizzo.Enabled = False
        TreeDirectoryControl.Enabled = False

        ' The three calibration lists and the bin list are also disabled here. Each is re-enabled
        ' separately once its saved selection has been restored.
        ListaBin.Enabled = False
        GeneralCalibrationList.Enabled = False
        GeneralTargetCalibrationList.Enabled = False
        SetupCalibrationList.Enabled = False
        ' Both transmit buttons start disabled. They are turned back on only near the end, based
        ' on the ListaBin and GeneralCalibrationList Tags.
        TrasmettiFirmware.Enabled = False
        TrasmettiEntrambi.Enabled = False

        ' IsMultiDevice, NumeroFigli and CurrentDeviceIDInExtendedFullForm are refilled for each
        ' grid row in the visibility loop below.
        Dim IsMultiDevice As Boolean
        Dim i As Integer
        Dim NumeroFigli As Integer
        Dim RowIndex As Integer
        Dim CurrentDeviceIDInExtendedFullForm As String
        Dim SelectedRowIndex As Integer

        'Caricamento Device
        Dim ColumnNames(0) As String
        ' Dim x(0) gives one-element arrays whose only element is Nothing. They are passed as the
        ' extra column name and value arguments to the loader.
        Dim ColumnValues(0) As Object

        ' Only TransmitPageMode 1 and 2 reload the grid. Any other value leaves ListaDevice with its
        ' previous rows.
        Select Case DeviceGridUtilities.TransmitPageMode
            ' Mode 1 always asks for the binary count columns plus the main and setup calibration
            ' count columns, whatever the active category is.
            Case 1
                Call ECTDeviceListModule.CaricaListDeviceInExpandableDataGridView(frmMDI, _
                                          DeviceSetupModule.RemoteDevice, _
                                          DeviceSetupModule.Remotable32Agent, _
                                          DeviceSetupModule.DevicesXml, _
                                          DeviceSetupModule.AlterDevice, _
                                          MainMenuMessenger.GetProgrammerWindowName(), _
                                          ListaDevice, _
                                          0, _
                                          DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), _
                                          DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), _
                                          DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), _
                                          DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), _
                                          ColumnNames, _
                                          ColumnValues, _
                                          False, _
                                          {"BinariesCount", _
                                          "S19HEXExportableBinaryCount", _
                                          "UploadableMainCalibrationCount", _
                                          "S19HEXExportableMainCalibrationCount", _
                                          "UploadableSetupCalibrationCount", _
                                          "S19HEXExportableSetupCalibrationCount"})
            ' Mode 2 asks only for the two count columns that belong to the active software
            ' category.
            Case 2
                ' Starts empty, so a category outside the four cases below passes an empty column
                ' list to the loader.
                Dim ColSoftwareCategoryList() As String = {}
                Select Case DeviceGridUtilities.ActiveCategory
                    Case LandaVik.LorneNex.SoftwareCategory.MAIN_CALIBRATION
                        ColSoftwareCategoryList = {"UploadableMainCalibrationCount", "S19HEXExportableMainCalibrationCount"}
                    Case LandaVik.LorneNex.SoftwareCategory.LEARN_CALIBRATION
                        ColSoftwareCategoryList = {"UploadableLearnCalibrationCount", "S19HEXExportableLearnCalibrationCount"}
                    Case LandaVik.LorneNex.SoftwareCategory.SETUP_CALIBRATION
                        ColSoftwareCategoryList = {"UploadableSetupCalibrationCount", "S19HEXExportableSetupCalibrationCount"}
                    Case LandaVik.LorneNex.SoftwareCategory.CUSTOM_CALIBRATION
                        ColSoftwareCategoryList = {"UploadableCustomCalibrationCount", "S19HEXExportableCustomCalibrationCount"}
                End Select

                Call ECTDeviceListModule.CaricaListDeviceInExpandableDataGridView(frmMDI, _
                                         DeviceSetupModule.RemoteDevice, _
                                         DeviceSetupModule.Remotable32Agent, _
                                         DeviceSetupModule.DevicesXml, _
                                         DeviceSetupModule.AlterDevice, _
                                         MainMenuMessenger.GetProgrammerWindowName(), _
                                         ListaDevice, _
                                         0, _
                                         DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), _
                                         DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), _
                                         DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), _
                                         DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), _
                                         ColumnNames, _
                                         ColumnValues, _
                                         False, _
                                         ColSoftwareCategoryList)
        End Select


        ' Called once right after loading and again at the end, because hiding rows below changes
        ' how many rows can be scrolled.
        Call FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' MultiSelect is switched on after the load call, so the setting is in force for the
        ' selection restore that follows.
        ListaDevice.MultiSelect = True

        ' The visibility pass. It decides each row's visibility from the device table data, not
        ' from the grid contents.
        For i = 0 To ListaDevice.Rows.Count - 1
            ' A grid row index is not the same as a Devices table row, so DeviceIndexColumn maps
            ' grid row i to its row in the Devices table. All later lookups for this row use that
            ' mapped index.
            RowIndex = CInt(ListaDevice.Rows.Item(i).Cells("DeviceIndexColumn").Value)
            CurrentDeviceIDInExtendedFullForm = CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(RowIndex)("Description"))
            ' A value of 0 or -1 marks a row with no children. Only those leaf rows are filtered;
            ' any row with children is forced visible by the Else branch.
            NumeroFigli = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(RowIndex)("ChildrenCount"))

            IsMultiDevice = DeviceSetupModule.DevicesXml.DtbHa_MapInsideFw(RowIndex)

            ' Or evaluates both sides, which is harmless here because both are plain comparisons.
            If NumeroFigli = 0 Or NumeroFigli = -1 Then
                Select Case DeviceGridUtilities.TransmitPageMode
                    ' In mode 1 a leaf row stays visible if it has any of binaries, transmittable
                    ' calibrations or setup calibrations. It is hidden only when all three flags
                    ' are False.
                    Case 1
                        If (DeviceSetupModule.DevicesXml.DtbHa_Binari(RowIndex) = False And _
                            DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_Trasmissibili(RowIndex) = False And _
                            DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_SETUP_Trasmissibili(RowIndex) = False) Then
                            ListaDevice.Rows.Item(i).Visible = False
                        End If
                    Case 2
                        Select Case DeviceGridUtilities.ActiveCategory
                            ' For the main category a leaf row is hidden when it has no
                            ' transmittable calibrations, and it is also hidden when IsMultiDevice
                            ' is True, even if calibrations exist.
                            Case LandaVik.LorneNex.SoftwareCategory.MAIN_CALIBRATION
                                If (DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_Trasmissibili(RowIndex) = False) Then
                                    ListaDevice.Rows.Item(i).Visible = False
                                ElseIf IsMultiDevice = True Then
                                    ListaDevice.Rows.Item(i).Visible = False
                                End If
                            ' The learn, setup and custom categories each test only their own
                            ' transmittable flag.
                            Case LandaVik.LorneNex.SoftwareCategory.LEARN_CALIBRATION
                                If (DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_LEARN_Trasmissibili(RowIndex) = False) Then
                                    ListaDevice.Rows.Item(i).Visible = False
                                End If
                            Case LandaVik.LorneNex.SoftwareCategory.SETUP_CALIBRATION
                                If (DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_SETUP_Trasmissibili(RowIndex) = False) Then
                                    ListaDevice.Rows.Item(i).Visible = False
                                End If
                            Case LandaVik.LorneNex.SoftwareCategory.CUSTOM_CALIBRATION
                                If (DeviceSetupModule.DevicesXml.DtbHa_Calibrazioni_CUSTOM_Trasmissibili(RowIndex) = False) Then
                                    ListaDevice.Rows.Item(i).Visible = False
                                End If
                        End Select
                End Select
            Else
                ' Parent rows are set visible explicitly, so an earlier hide cannot leave a group
                ' header hidden.
                ListaDevice.Rows.Item(i).Visible = True
            End If
        Next

        ' Runs only after every row's Visible flag has been settled by the loop above.
        Call AdvancedDataGridViewModule.EliminaNodiRigheInvisibili(ListaDevice)

        ' Restores the device selection saved under the "Device" key for WorkingFolder.
        Call DeviceGridSelection.SelectDeviceInTree(ListaDevice, WorkingFolder, "Device")

        SelectedRowIndex = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)
        ' If no saved selection could be restored, the first displayed row is selected instead.
        ' FirstDisplayedScrollingRowIndex is -1 when no row is displayed, and that case is
        ' excluded, as is a grid with no visible rows.
        If SelectedRowIndex < 0 AndAlso DeviceHelpers.CountVisibleRows(ListaDevice) > 0 AndAlso ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
            ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Selected = True
            SelectedRowIndex = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)
        End If

        If SelectedRowIndex >= 0 Then
            ' Device data is loaded only when a row ended up selected. With an empty or fully
            ' hidden grid the previously loaded device data remains.
            Call LoadDeviceData(DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, SelectedRowIndex))
        End If


        ' The directory restore runs only when a "Directory" setting exists for WorkingFolder.
        ' Otherwise the tree and address combo keep their current state.
        If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                DeviceSetupModule.AlterDevice, _
                                                                DeviceHelpers.SettingsSection, _
                                                                WorkingFolder, "Directory") <> "" Then
            Dim PathHistory As List(Of String)
            Dim PathUncFile As String  'Path qui deve comparire la directory o file selezionato
            ' "DirectoryH" holds the path history. When it is present, it is parsed and loaded
            ' into the address combo before the current path is applied.
            If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                DeviceSetupModule.AlterDevice, _
                DeviceHelpers.SettingsSection, _
                WorkingFolder, _
                "DirectoryH") <> "" Then
                PathHistory = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                               DeviceSetupModule.AlterDevice, _
                                                                               DeviceHelpers.SettingsSection, _
                                                                               WorkingFolder, _
                                                                               "DirectoryH"), "")
                Call ClientHelpers.FillAddressCombo(indirizzo, PathHistory)
            End If

            PathUncFile = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                               DeviceSetupModule.AlterDevice, _
                                                                               DeviceHelpers.SettingsSection, _
                                                                               WorkingFolder, _
                                                                               "Directory")

            ' Values of two characters or fewer are skipped entirely; for example, "c:" has a
            ' length of 2, so the tree is left untouched.
            If Len(PathUncFile) > 2 Then
                Try
                    ' A stored path that no longer exists falls back to "c:\", so the tree and
                    ' combo always agree on the path that was set.
                    If System.IO.Directory.Exists(PathUncFile) Then
                        Call AppUtilities.SelectGridPath(TreeDirectoryControl, PathUncFile)
                        indirizzo.Text = PathUncFile
                    Else
                        Call AppUtilities.SelectGridPath(TreeDirectoryControl, "c:\")
                        indirizzo.Text = "c:\"
                    End If
                    ' Validation runs in both branches, after indirizzo.Text has been assigned.
                    Call Validazione_indirizzo()
                Catch ex As Exception
                    ' A failure while selecting or validating is only printed, and the refresh
                    ' carries on with whatever tree state resulted.
                    Call CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If
        End If

        ' Must come after the path restore, because the calibration lists are built from the tree
        ' row that is active at this point.
        Call RefreshCalibrationLists(AppUtilities.FindActiveRowTag(TreeDirectoryControl))

        Dim ListaItem As String

        ' Restores the bin list selection by matching the saved name against column 1. Trim drops
        ' stray spaces from the stored value.
        ListaItem = Trim(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                            DeviceSetupModule.AlterDevice, _
                                                                            DeviceHelpers.SettingsSection, _
                                                                            WorkingFolder, _
                                                                            "ListaBinSelectedName"))
        ListaBin.Enabled = False
        ' The Tag is cleared first, so it stays "" when nothing can be selected. The button logic
        ' at the end treats "" as having no firmware selected.
        ListaBin.Tag = ""
        Dim Partenza1 As Integer

        ' On a match, Partenza1 receives the matching row index. Row 0 is deselected before the
        ' match is selected, which removes a default first-row selection.
        If AppUtilities.TryFindRowByText(ListaBin, ListaItem, 1, Partenza1) = True Then
            ListaBin.Tag = ListaItem
            AppUtilities.ScrollToMatchingRow(ListaBin, ListaItem, 1, Partenza1)
            ListaBin.Rows(0).Selected = False
            ListaBin.Rows(Partenza1).Selected = True
        Else

            ' With no saved match, the code falls back to row 0, but only when the list has more
            ' than one row. A single-row list therefore keeps an empty Tag.
            If ListaBin.Rows.Count > 1 Then
                Partenza1 = 0
                ListaItem = CStr(ListaBin.Rows(Partenza1).Cells(1).Value)
                ListaBin.Tag = ListaItem
                AppUtilities.ScrollToMatchingRow(ListaBin, ListaItem, 1, Partenza1)
                ListaBin.Rows(Partenza1).Selected = True
            End If
        End If
        ListaBin.Enabled = True

        Dim ListaTab As String

        ListaTab = Trim(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                            DeviceSetupModule.AlterDevice, _
                                                                            DeviceHelpers.SettingsSection, _
                                                                            WorkingFolder, _
                                                                            "ListaTabSelectedName"))
        ' Same restore pattern for the general calibration list, using the "ListaTabSelectedName"
        ' key. Unlike the bin list, its fallback applies as soon as one row exists.
        GeneralCalibrationList.Enabled = False 'sarebbe strano effettuare operazioni su orfani
        GeneralCalibrationList.Tag = ""
        Dim PartenzaTab As Integer

        If AppUtilities.TryFindRowByText(GeneralCalibrationList, ListaTab, 1, PartenzaTab) = True Then
            GeneralCalibrationList.Tag = ListaTab
            AppUtilities.ScrollToMatchingRow(GeneralCalibrationList, ListaTab, 1, PartenzaTab)
            GeneralCalibrationList.Rows(0).Selected = False
            GeneralCalibrationList.Rows(PartenzaTab).Selected = True
        ElseIf GeneralCalibrationList.Rows.Count > 0 Then
            PartenzaTab = 0
            ListaTab = CStr(GeneralCalibrationList.Rows(PartenzaTab).Cells(1).Value)
            GeneralCalibrationList.Tag = ListaTab
            AppUtilities.ScrollToMatchingRow(GeneralCalibrationList, ListaTab, 1, PartenzaTab)
            GeneralCalibrationList.Rows(PartenzaTab).Selected = False
            GeneralCalibrationList.Rows(PartenzaTab).Selected = True
        End If
        GeneralCalibrationList.Enabled = True


        'creare la lista setup
        Dim ListaSetupTab As String

        ' Same pattern again for the setup list. PartenzaTab is reused here and is overwritten by
        ' TryFindRowByText.
        ListaSetupTab = Trim(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                            DeviceSetupModule.AlterDevice, _
                                                                            DeviceHelpers.SettingsSection, _
                                                                            WorkingFolder, _
                                                                            "ListaSetupTabSelectedName"))
        SetupCalibrationList.Enabled = False 'sarebbe strano effettuare operazioni su orfani
        SetupCalibrationList.Tag = ""

        If AppUtilities.TryFindRowByText(SetupCalibrationList, ListaSetupTab, 1, PartenzaTab) = True Then
            SetupCalibrationList.Tag = ListaSetupTab
            AppUtilities.ScrollToMatchingRow(SetupCalibrationList, ListaSetupTab, 1, PartenzaTab)
            SetupCalibrationList.Rows(0).Selected = False
            SetupCalibrationList.Rows(PartenzaTab).Selected = True
        ElseIf SetupCalibrationList.Rows.Count > 0 Then
            PartenzaTab = 0
            ListaSetupTab = CStr(SetupCalibrationList.Rows(PartenzaTab).Cells(1).Value)
            SetupCalibrationList.Tag = ListaSetupTab
            AppUtilities.ScrollToMatchingRow(SetupCalibrationList, ListaSetupTab, 1, PartenzaTab)
            SetupCalibrationList.Rows(PartenzaTab).Selected = False
            SetupCalibrationList.Rows(PartenzaTab).Selected = True
        End If
        SetupCalibrationList.Enabled = True


        Call UpdateSelectedBinInfo()

        ' Both calibration lists are passed after their Tags and selections have been settled
        ' above.
        Call UpdateSelectedDeviceTag(GeneralCalibrationList)
        Call UpdateSelectedDeviceTag(SetupCalibrationList)

        ' Called here with True while the device grid is still disabled, and again with False near
        ' the end after everything has been re-enabled.
        Call RefreshTransferControls(True)

        Try
            ' If this call throws, SelectedRowIndex keeps the value computed earlier, before the
            ' device data was loaded.
            SelectedRowIndex = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)
        Catch ex As Exception
        End Try

        If SelectedRowIndex >= 0 Then
            Dim CurrentDeviceStringID As String

            ' ValueColumn holds the device ID in whatever form the grid shows. It is resolved to a
            ' full file path, and any multi-device suffix is stripped before the existence check.
            CurrentDeviceStringID = CStr(ListaDevice.Rows(SelectedRowIndex).Cells("ValueColumn").Value)
            ' The target list is rebuilt only when that file exists and the cached data set has a
            ' MemoryMap table. Otherwise GeneralTargetCalibrationList keeps its previous items.
            If IO.File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceSetupModule.DevicesXml.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(CurrentDeviceStringID))) _
                AndAlso DeviceGridSelection.CachedDataSet IsNot Nothing AndAlso DeviceGridSelection.CachedDataSet.Tables.Contains("MemoryMap") Then

                Dim CalibrationRows() As DataRow = {}
                Dim CalibrationTypeCount As New ECTDbClassLibrary.CalibrationTypeCount

                ' Filters MemoryMap by the active category, then fills CalibrationRows and the
                ' per-type counts by reference.
                Call DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(DeviceGridSelection.CachedDataSet.Tables("MemoryMap"), DeviceGridUtilities.ActiveCategory, "", _
                                                                  CalibrationRows, CalibrationTypeCount)

                ' With no uploadable calibrations, the target list and the three side lists are
                ' left exactly as they were.
                If CalibrationTypeCount.UploadableCalibrationCount > 0 Then
                    Dim CalibrationIndex As Integer
                    Dim CalibrationRowsCount As Integer
                    Dim TemplateDescrLang As String = ""
                    Dim ElementDescr As String = ""
                    Dim tmp_element_calid As String

                    'Svuoto Liste
                    GeneralTargetCalibrationList.Items.Clear()
                    ' These three lists stay aligned with GeneralTargetCalibrationList: checklist
                    ' item k has its description, ID and source position at index k in each list.
                    _calibrationDescriptions.Clear()
                    _calibrationIds.Clear()
                    _calibrationIndexes.Clear()
                    CalibrationRowsCount = CalibrationRows.Length
                    ' The loop counter is 1-based and counts every row in CalibrationRows,
                    ' including skipped ones. If only rows 1 and 3 are uploadable, the items are
                    ' numbered #1 and #3, and _calibrationIndexes holds 1 and 3.
                    For CalibrationIndex = 1 To CalibrationRowsCount
                        If Convert.ToBoolean(CalibrationRows(CalibrationIndex - 1)("UploadableCalibration")) = True Then

                            TemplateDescrLang = ""
                            ElementDescr = ""
                            tmp_element_calid = StringModule.StringaNonNull(CalibrationRows(CalibrationIndex - 1)("ID"))

                            Try
                                ' The column name is built from the default language; for example,
                                ' a DefaultLanguage of 2 gives "DescL2", because Str adds a
                                ' leading space that Trim removes. If that column is missing, the
                                ' exception is printed and the description stays "".
                                TemplateDescrLang = StringModule.StringaNonNull(CalibrationRows(CalibrationIndex - 1)("DescL" & Trim(Str(DeviceSetupModule.DefaultLanguage))))
                            Catch ex As Exception
                                Call CommonModuleAC.SuperDebugPrint(ex.Message)
                            End Try

                            ' For example, position 3 with description "Pump" and ID "C12"
                            ' produces "#3 Pump (C12)". Str(3) returns " 3", and Trim removes the
                            ' space.
                            ElementDescr = "#" & Str(CalibrationIndex).Trim & " " & TemplateDescrLang & " (" & tmp_element_calid & ")"

                            GeneralTargetCalibrationList.Items.Add(ElementDescr)
                            _calibrationDescriptions.Add(TemplateDescrLang)
                            _calibrationIds.Add(tmp_element_calid)
                            _calibrationIndexes.Add(CalibrationIndex)
                        End If
                    Next
                    ' Every item is unchecked only when the list holds more than one item. A
                    ' single item keeps whatever checked state Add gave it.
                    For CalibrationIndex = 0 To GeneralTargetCalibrationList.Items.Count - 1
                        If GeneralTargetCalibrationList.Items.Count > 1 Then
                            GeneralTargetCalibrationList.SetItemChecked(CalibrationIndex, False)
                        End If
                    Next
                    Dim SelectedGeneralIndex As Integer = -1
                    Try
                        ' "ListaDestTab" holds a 0-based checklist position. Val returns 0 for an
                        ' empty or non-numeric setting, so a missing setting selects item 0
                        ' through the first branch rather than the Else branch.
                        SelectedGeneralIndex = CInt(Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, _
                                                                                                            DeviceSetupModule.AlterDevice, _
                                                                                                            DeviceHelpers.SettingsSection, _
                                                                                                            WorkingFolder, _
                                                                                                            "ListaDestTab")))
                    Catch ex As Exception

                    End Try
                    If SelectedGeneralIndex > -1 Then
                        ' A stored index is applied only when it lies inside the list and the list
                        ' has at least two items. For example, an index of 5 with 4 items checks
                        ' nothing.
                        If GeneralTargetCalibrationList.Items.Count > 0 AndAlso GeneralTargetCalibrationList.Items.Count > SelectedGeneralIndex AndAlso GeneralTargetCalibrationList.Items.Count > 1 Then
                            GeneralTargetCalibrationList.SetItemChecked(SelectedGeneralIndex, True)
                        End If
                    ElseIf GeneralTargetCalibrationList.Items.Count > 0 AndAlso GeneralTargetCalibrationList.Items.Count > 1 Then
                        GeneralTargetCalibrationList.SetItemChecked(0, True)
                    End If


                End If
            End If
        End If

        'Sistemo le cose relative alla trasmissione campi
        If CStr(GeneralCalibrationList.Tag) = "" Then
            ' The combined transmit button needs a selected general calibration. The ListaBin test
            ' below can turn it off again.
            TrasmettiEntrambi.Enabled = False
        Else
            TrasmettiEntrambi.Enabled = True

        End If

        ' With no bin selected, both buttons are disabled, whatever the calibration Tag says. So
        ' TrasmettiEntrambi ends enabled only when both Tags are non-empty.
        If CStr(ListaBin.Tag) = "" Then
            TrasmettiFirmware.Enabled = False
            TrasmettiEntrambi.Enabled = False
        Else
            TrasmettiFirmware.Enabled = True
        End If

        ' Re-applied because rows were hidden and selections changed after the first call.
        Call FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        ListaDevice.Enabled = True
        TreeDirectoryControl.Enabled = True
        indirizzo.Enabled = True
        ' Every input control is re-enabled unconditionally at this point, even a list whose
        ' restore selected nothing.
        ListaBin.Enabled = True
        GeneralCalibrationList.Enabled = True
        GeneralTargetCalibrationList.Enabled = True
        SetupCalibrationList.Enabled = True


        SelectedRowIndex = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)

        ' This second call runs with all lists enabled and their Tags final.
        Call RefreshTransferControls(False)
        SelectedRowIndex = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)
        ' Runs after the button Enabled states have been settled above.
        Call AppendShortcutToButtonTexts()

        ' Cleared only here, after the last control update, so the whole refresh runs with the
        ' flag set.
        _isLoadingSelection = False
    End Sub


End Class
End Namespace
