' Presents a page of on/off device options. Each box is filled from an integer flag held in
' DeviceSetupModule, and every toggle writes all of the options back through
' DevicesXml.Salva_Settaggi. Load2 is the entry point: it derives the page name, applies localized
' captions and the window title, and then runs Gestione_frmSetCom_LOAD_FRMSETCOM. That routine
' clamps the stored flags and sets the boxes. Each CheckedChanged handler calls
' Gestione_frmSetCom_SAVE, which copies every box into its DeviceSetupModule field, persists it
' and refreshes menu visibility. The shared IsLoading flag stops the handlers that fire during
' loading from saving. ChiusuraControllo restores the host window state and then raises CloseMe.
Imports LandaVik.ECTDeviceFunctions
Imports ECTDbClassLibrary
Imports GallaNor
Imports IxneLor
Imports AppSession
Imports Constants

Namespace ZenteVex
''' <summary>
''' The option state lives in DeviceSetupModule fields, not in the form. The check boxes are a view
''' of those fields: they are filled once on load and copied back on every change.
''' </summary>
Public Class FrmSetCom

    ''' <summary>
    ''' Set by Load2 to the page name that ConvertMenuNameToPage derives from the menu id that
    ''' opened this page.
    ''' </summary>
    Private ParentCode As String

    ''' <summary>
    ''' True only while the load routine assigns Checked values. Gestione_frmSetCom_SAVE tests it,
    ''' so the CheckedChanged events raised by those assignments don't write a half-loaded page back
    ''' to the store. Only the load routine sets and clears it.
    ''' </summary>
    Private IsLoading As Boolean

#Region "EVENTI"

    ''' <summary>
    ''' Raised only by ChiusuraControllo, after the watcher and the menu bar have been dealt with.
    ''' The page never closes itself; closing is left to whoever handles this event.
    ''' </summary>
    Public Event CloseMe()

    ''' <summary>
    ''' Stops frmMDI.MyFileSystemWatcher from raising events and turns the menu bar (MainToolStripDev) on if it is off. Only then
    ''' does it ask the host to close this page.
    ''' </summary>
    Public Sub ChiusuraControllo()
        frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
        If Not (frmMDI.MainToolStripDev.Enabled) Then
            frmMDI.MainToolStripDev.Enabled = True
        End If
        RaiseEvent CloseMe()
    End Sub

#End Region

    ''' <summary>
    ''' id_menu drives both the page name kept in ParentCode and the localized title. The load
    ''' routine runs last, so the CheckedChanged events it provokes happen after captions and title
    ''' are in place, and IsLoading still blocks them from saving.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)
        ParentCode = UiHelpers.AppUtilities.ConvertMenuNameToPage(id_menu)
        ' Applies the texts for the current LanguageCode from the main menu data to this form's
        ' controls, by form name.
        Call FormAndControlModule.Carico_lingua_form(MenuData.MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, True)
        ' The title shown in the host window is the localized text of the same menu entry, looked
        ' up under the "frmMainMenu" group.
        frmMDI.Title.Text = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)
        Gestione_frmSetCom_LOAD_FRMSETCOM()
    End Sub

#Region "ROUTINES123"


    '*************************************************************************
    '*************************************************************************
    'GESTIONE DELLE VARIE OPZIONI
    '*************************************************************************
    '*************************************************************************

    Public Sub Gestione_frmSetCom_LOAD_FRMSETCOM()

        ' Set before any Checked assignment below. Each assignment can raise CheckedChanged and
        ' reach Gestione_frmSetCom_SAVE, which must ignore it.
        IsLoading = True
        ' The custom calibration choice appears only when the device functions enable it. The
        ' three-column layout is re-split so the visible calibration options fill the width.
        If (LandaVik.ECTDeviceFunctions.CustomCalibrationIsEnabled) Then
            customCalibrationOption.Visible = True
            ' With all three options shown, each column gets 33.
            SpecialCalibrationLayout.ColumnStyles.Item(0).Width = 33
            SpecialCalibrationLayout.ColumnStyles.Item(1).Width = 33
            SpecialCalibrationLayout.ColumnStyles.Item(2).Width = 33
            ' Any stored value other than 0 or 1 becomes 0. For example, a stored 2 loads as an
            ' unchecked box, and the next save writes the unchecked flag.
            If DeviceSetupModule.CustomMapEnabled <> 0 And DeviceSetupModule.CustomMapEnabled <> 1 Then DeviceSetupModule.CustomMapEnabled = 0
        Else

            customCalibrationOption.Visible = False

            ' With the custom option hidden, the first two columns share the width at 50 each.
            SpecialCalibrationLayout.ColumnStyles.Item(0).Width = 50
            SpecialCalibrationLayout.ColumnStyles.Item(1).Width = 50
            ' The third column is collapsed to width 0.
            SpecialCalibrationLayout.ColumnStyles.Item(2).Width = 0

            ' Forced to 0 whatever was stored, so the hidden box loads unchecked. Because save
            ' runs on every toggle, the next change writes the unchecked value under CustomMap,
            ' which keeps a disabled feature off in the store.
            DeviceSetupModule.CustomMapEnabled = 0
        End If

        ' Each flag that is later read with "= 1" gets the same clamp: a value outside 0 and 1
        ' becomes 0. For example, LearnEnabled = -1 becomes 0, and learnCalibrationOption loads
        ' unchecked instead of being judged by an unexpected number.
        If DeviceSetupModule.LearnEnabled <> 0 And DeviceSetupModule.LearnEnabled <> 1 Then DeviceSetupModule.LearnEnabled = 0
        If DeviceSetupModule.SetupMapEnabled <> 0 And DeviceSetupModule.SetupMapEnabled <> 1 Then DeviceSetupModule.SetupMapEnabled = 0


        If DeviceSetupModule.CustomMapEnabled <> 0 And DeviceSetupModule.CustomMapEnabled <> 1 Then
            DeviceSetupModule.CustomMapEnabled = 0
        End If

        ' Made visible on every load, independent of the custom calibration switch above.
        CustomToolsCheckBox.Visible = True
        If DeviceSetupModule.CustomToolsEnabled <> 0 And DeviceSetupModule.CustomToolsEnabled <> 1 Then DeviceSetupModule.CustomToolsEnabled = 0


        ' MD5 calculation and the MD5 check command are two separate flags. Each is clamped on its
        ' own, so one can be on while the other is off.
        If DeviceSetupModule.CalculateMd5Enabled <> 0 And DeviceSetupModule.CalculateMd5Enabled <> 1 Then
            DeviceSetupModule.CalculateMd5Enabled = 0
        End If

        If DeviceSetupModule.Md5CheckEnabled <> 0 And DeviceSetupModule.Md5CheckEnabled <> 1 Then DeviceSetupModule.Md5CheckEnabled = 0

        ' The next three flags are stored under keys with the same HDP_CRP prefix, but each is
        ' clamped and saved separately.
        If DeviceSetupModule.HdpCrpMode <> 0 And DeviceSetupModule.HdpCrpMode <> 1 Then DeviceSetupModule.HdpCrpMode = 0


        If DeviceSetupModule.ShowDeviceName <> 0 And DeviceSetupModule.ShowDeviceName <> 1 Then
            DeviceSetupModule.ShowDeviceName = 0
        End If

        If DeviceSetupModule.IncludeDeviceNameInCrp <> 0 And DeviceSetupModule.IncludeDeviceNameInCrp <> 1 Then
            DeviceSetupModule.IncludeDeviceNameInCrp = 0
        End If

        If DeviceSetupModule.ShowMessageAfterAdding <> 0 And DeviceSetupModule.ShowMessageAfterAdding <> 1 Then
            DeviceSetupModule.ShowMessageAfterAdding = 0
        End If

        ' The remaining flags in this group get the same 0/1 clamp, so the "= 1" reads below can
        ' see only 0 or 1 for them.
        If DeviceSetupModule.NkftEnabled <> 0 And DeviceSetupModule.NkftEnabled <> 1 Then DeviceSetupModule.NkftEnabled = 0

        If DeviceSetupModule.CrpOutputEnabled <> 0 And DeviceSetupModule.CrpOutputEnabled <> 1 Then DeviceSetupModule.CrpOutputEnabled = 0

        If DeviceSetupModule.MemoryAreasReading <> 0 And DeviceSetupModule.MemoryAreasReading <> 1 Then DeviceSetupModule.MemoryAreasReading = 0

        If DeviceSetupModule.ResetDiagEnabled <> 0 And DeviceSetupModule.ResetDiagEnabled <> 1 Then DeviceSetupModule.ResetDiagEnabled = 0

        If DeviceSetupModule.OutputDiagnosisEnabled <> 0 And DeviceSetupModule.OutputDiagnosisEnabled <> 1 Then DeviceSetupModule.OutputDiagnosisEnabled = 0

        If DeviceSetupModule.CounterResetEnabled <> 0 And DeviceSetupModule.CounterResetEnabled <> 1 Then DeviceSetupModule.CounterResetEnabled = 0

        ' These seven flags are not clamped above and are tested with "<> 0". Any non-zero stored
        ' value, such as 2 or -1, shows as checked. The next save replaces it with what
        ' BoolToInt01 returns for the box state.
        NameAndDateChange.Checked = (DeviceSetupModule.NameAndDateChangeEnabled <> 0)
        NameAndDateChangeConfirmation.Checked = (DeviceSetupModule.NameAndDateChangeConfirmation <> 0)
        continuouslyReadECUID.Checked = (DeviceSetupModule.ConsistencyCheckEnabled <> 0)
        VisualizzaStatoCifratura.Checked = (DeviceSetupModule.EncryptionFlag <> 0)
        RemovableDrivesDetectionCheckBox.Checked = (DeviceSetupModule.RemovableDrivesDetection <> 0)
        NetworkDrivesDetectionCheckBox.Checked = (DeviceSetupModule.NetworkDrivesDetection <> 0)
        AutomaticallySelectTheSameDeviceInAllPages.Checked = (DeviceSetupModule.AutoSelectSameDeviceInAllPages <> 0)
        ' After clamping, only 0 or 1 can remain in these flags, so "= 1" gives the same result as
        ' "<> 0" for them.
        learnCalibrationOption.Checked = (DeviceSetupModule.LearnEnabled = 1)
        setupCalibrationOption.Checked = (DeviceSetupModule.SetupMapEnabled = 1)
        ' When custom calibration is disabled, CustomMapEnabled is already 0 here, so the hidden
        ' box is set unchecked.
        customCalibrationOption.Checked = (DeviceSetupModule.CustomMapEnabled = 1)
        CustomToolsCheckBox.Checked = (DeviceSetupModule.CustomToolsEnabled = 1)
        calculateMD5ofDownloadedCalibrations.Checked = (DeviceSetupModule.CalculateMd5Enabled = 1)
        ShowMD5VerificationCommand.Checked = (DeviceSetupModule.Md5CheckEnabled = 1)
        ' The HdpCrpMode flag drives _HDRCRPManagement_0. The two boxes after it read the related
        ' device name flags.
        _HDRCRPManagement_0.Checked = (DeviceSetupModule.HdpCrpMode = 1)
        ShowDeviceName.Checked = (DeviceSetupModule.ShowDeviceName = 1)
        IncludeDeviceNameInCRPFiles.Checked = (DeviceSetupModule.IncludeDeviceNameInCrp = 1)
        ShowMessageAfterAddingFile.Checked = (DeviceSetupModule.ShowMessageAfterAdding = 1)
        NewKernelFilesTransmission.Checked = (DeviceSetupModule.NkftEnabled = 1)
        _CRPenable_0.Checked = (DeviceSetupModule.CrpOutputEnabled = 1)
        LetturaMemoriaEnabled.Checked = (DeviceSetupModule.MemoryAreasReading = 1)
        _ResetDiagEnable_0.Checked = (DeviceSetupModule.ResetDiagEnabled = 1)
        _DiagnosiOutput_0.Checked = (DeviceSetupModule.OutputDiagnosisEnabled = 1)
        _CounterReset_0.Checked = (DeviceSetupModule.CounterResetEnabled = 1)
        ' Cleared only after every box has been set. From here on, each CheckedChanged saves.
        IsLoading = False

    End Sub


    ''' <summary>
    ''' Saves the whole page, not just the box that changed. For each option, the Checked state is
    ''' converted into its DeviceSetupModule field first. That same field is then passed as text to
    ''' Salva_Settaggi, so the in-memory flag and the stored value always match. Does nothing while
    ''' IsLoading is True.
    ''' </summary>
    Public Sub Gestione_frmSetCom_SAVE()

        ' Blocks the CheckedChanged events raised by the load routine. Without this guard, loading
        ' would rewrite every setting using boxes that were only partly assigned.
        If Not IsLoading Then

            ' TrueToOne turns the box state into the integer flag. The load routine reads these
            ' flags back with "= 1" after clamping them to 0 or 1.
            DeviceSetupModule.LearnEnabled = MathModule.TrueToOne(learnCalibrationOption.Checked)
            ' Each call passes the device pair (RemoteDevice and AlterDevice), the shared settings
            ' section, the option's key and attribute, and the value as text. The two trailing
            ' False arguments are the same for every option saved here.
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "Learn",
                    "Enabled",
                    CStr(DeviceSetupModule.LearnEnabled),
                    False,
                    False)

            DeviceSetupModule.SetupMapEnabled = MathModule.TrueToOne(setupCalibrationOption.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "SetupMap",
                    "Enabled",
                    CStr(DeviceSetupModule.SetupMapEnabled),
                    False,
                    False)

            ' Saved even when the box is hidden. The load routine forced it unchecked in that
            ' case, so the stored CustomMap value becomes the unchecked flag.
            DeviceSetupModule.CustomMapEnabled = MathModule.TrueToOne(customCalibrationOption.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "CustomMap",
                    "Enabled",
                    CStr(DeviceSetupModule.CustomMapEnabled),
                    False,
                    False)

            DeviceSetupModule.CustomToolsEnabled = MathModule.TrueToOne(CustomToolsCheckBox.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "CustomTools",
                    "Enabled",
                    CStr(DeviceSetupModule.CustomToolsEnabled),
                    False,
                    False)

            ' CalculateMD5 and MD5CheckCommand are written as two separate keys, matching the two
            ' separate flags.
            DeviceSetupModule.CalculateMd5Enabled = MathModule.TrueToOne(calculateMD5ofDownloadedCalibrations.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "CalculateMD5",
                    "Enabled",
                    CStr(DeviceSetupModule.CalculateMd5Enabled),
                    False,
                    False)

            DeviceSetupModule.Md5CheckEnabled = MathModule.TrueToOne(ShowMD5VerificationCommand.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "MD5CheckCommand",
                    "Enabled",
                    CStr(DeviceSetupModule.Md5CheckEnabled),
                    False,
                    False)

            ' Stored under the "HDP_CRP" key. The three options that follow use keys with the same
            ' prefix plus a suffix.
            DeviceSetupModule.HdpCrpMode = MathModule.TrueToOne(_HDRCRPManagement_0.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "HDP_CRP",
                    "Enabled",
                    CStr(DeviceSetupModule.HdpCrpMode),
                    False,
                    False)

            DeviceSetupModule.ShowDeviceName = MathModule.TrueToOne(ShowDeviceName.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "HDP_CRP_ShowDeviceName",
                    "Enabled",
                    CStr(DeviceSetupModule.ShowDeviceName),
                    False,
                    False)

            DeviceSetupModule.IncludeDeviceNameInCrp = MathModule.TrueToOne(IncludeDeviceNameInCRPFiles.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "HDP_CRP_IncludeDeviceNameInCRP",
                    "Enabled",
                    CStr(DeviceSetupModule.IncludeDeviceNameInCrp),
                    False,
                    False)

            DeviceSetupModule.ShowMessageAfterAdding = MathModule.TrueToOne(ShowMessageAfterAddingFile.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "HDP_CRP_ShowMessageAfterAddingFile",
                    "Enabled",
                    CStr(DeviceSetupModule.ShowMessageAfterAdding),
                    False,
                    False)

            ' NkftEnabled is written under the short key "NKFT".
            DeviceSetupModule.NkftEnabled = MathModule.TrueToOne(NewKernelFilesTransmission.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "NKFT",
                    "Enabled",
                    CStr(DeviceSetupModule.NkftEnabled),
                    False,
                    False)

            ' The remaining TrueToOne options follow the same pattern. The key name differs from
            ' the box name, for example _CRPenable_0 is stored under "CRPOutput".
            DeviceSetupModule.CrpOutputEnabled = MathModule.TrueToOne(_CRPenable_0.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "CRPOutput",
                    "Enabled",
                    CStr(DeviceSetupModule.CrpOutputEnabled),
                    False,
                    False)

            DeviceSetupModule.ResetDiagEnabled = MathModule.TrueToOne(_ResetDiagEnable_0.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "ResetDiag",
                    "Enabled",
                    CStr(DeviceSetupModule.ResetDiagEnabled),
                    False,
                    False)

            DeviceSetupModule.OutputDiagnosisEnabled = MathModule.TrueToOne(_DiagnosiOutput_0.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "OutputDiagnosis",
                    "Enabled",
                    CStr(DeviceSetupModule.OutputDiagnosisEnabled),
                    False,
                    False)

            DeviceSetupModule.CounterResetEnabled = MathModule.TrueToOne(_CounterReset_0.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "CounterReset",
                    "Enabled",
                    CStr(DeviceSetupModule.CounterResetEnabled),
                    False,
                    False)

            ' From here on, BoolToInt01 is used instead of TrueToOne. These are the flags the load
            ' routine reads with "<> 0", so any non-zero value this stores for a checked box loads
            ' back as checked.
            DeviceSetupModule.NameAndDateChangeEnabled = MathModule.BoolToInt01(NameAndDateChange.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "NameAndDateChange",
                    "Enabled",
                    CStr(DeviceSetupModule.NameAndDateChangeEnabled),
                    False,
                    False)

            ' Saved even while its box is disabled because NameAndDateChange is off, so the last
            ' confirmation choice is kept for when the feature is switched back on.
            DeviceSetupModule.NameAndDateChangeConfirmation = MathModule.BoolToInt01(NameAndDateChangeConfirmation.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "NameAndDateChangeConfirmationRequest",
                    "Enabled",
                    CStr(DeviceSetupModule.NameAndDateChangeConfirmation),
                    False,
                    False)

            ' continuouslyReadECUID is stored under the ConsistencyCheckDeviceFirmware key, not a
            ' key matching the box name.
            DeviceSetupModule.ConsistencyCheckEnabled = MathModule.BoolToInt01(continuouslyReadECUID.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "ConsistencyCheckDeviceFirmware",
                    "Enabled",
                    CStr(DeviceSetupModule.ConsistencyCheckEnabled),
                    False,
                    False)

            ' Unlike every other option here, this one is written to the "Visible" attribute of
            ' the Encryption key rather than to "Enabled".
            DeviceSetupModule.EncryptionFlag = MathModule.BoolToInt01(VisualizzaStatoCifratura.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "Encryption",
                    "Visible",
                    CStr(DeviceSetupModule.EncryptionFlag),
                    False,
                    False)

            ' The drive detection options are two separate keys, so removable and network
            ' detection can be switched independently.
            DeviceSetupModule.RemovableDrivesDetection = MathModule.BoolToInt01(RemovableDrivesDetectionCheckBox.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "RemovableDrivesDetection",
                    "Enabled",
                    CStr(DeviceSetupModule.RemovableDrivesDetection),
                    False,
                    False)

            DeviceSetupModule.NetworkDrivesDetection = MathModule.BoolToInt01(NetworkDrivesDetectionCheckBox.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "NetworkDrivesDetection",
                    "Enabled",
                    CStr(DeviceSetupModule.NetworkDrivesDetection),
                    False,
                    False)

            DeviceSetupModule.AutoSelectSameDeviceInAllPages = MathModule.BoolToInt01(AutomaticallySelectTheSameDeviceInAllPages.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "AutomaticallySelectTheSameDeviceInAllPages",
                    "Enabled",
                    CStr(DeviceSetupModule.AutoSelectSameDeviceInAllPages),
                    False,
                    False)

            ' Saved last. The load routine clamps this flag to 0 or 1 and reads it with "= 1",
            ' unlike the other BoolToInt01 flags.
            DeviceSetupModule.MemoryAreasReading = MathModule.BoolToInt01(LetturaMemoriaEnabled.Checked)
            DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    DeviceHelpers.SettingsSection,
                    "MemoryAreasReading",
                    "Enabled",
                    CStr(DeviceSetupModule.MemoryAreasReading),
                    False,
                    False)
            ' Runs only after every flag has been stored, so the menu refresh sees the complete
            ' new state rather than a partly updated one.
            MenuNavigation.MenuController.RefreshMenuVisibility()

        End If


    End Sub

    ''' <summary>
    ''' Each option box has a handler of this shape that only delegates to the full save. Toggling
    ''' any one box therefore rewrites every option on the page.
    ''' </summary>
    Private Sub learnCalibrationOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles learnCalibrationOption.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Fires even while the box is hidden if its Checked value is changed, as happens during
    ''' loading, where IsLoading keeps it from saving.
    ''' </summary>
    Private Sub customCalibrationOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles customCalibrationOption.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub setupCalibrationOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles setupCalibrationOption.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _HDRCRPManagement_0_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _HDRCRPManagement_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub NewKernelFilesTransmission_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NewKernelFilesTransmission.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _CRPenable_0_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _CRPenable_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _ResetDiagEnable_0_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ResetDiagEnable_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _DiagnosiOutput_0_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _DiagnosiOutput_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _CounterReset_0_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _CounterReset_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' showActiveDeviceCheck triggers the same full save as the other boxes.
    ''' </summary>
    Private Sub showActiveDeviceCheck_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles showActiveDeviceCheck.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Before saving, enables the confirmation box only while name and date change is on. This line
    ''' sits outside the IsLoading guard, so it also runs when the load routine changes
    ''' NameAndDateChange.Checked, because WinForms raises CheckedChanged only when the value
    ''' actually changes.
    ''' </summary>
    Private Sub NameAndDateChange_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NameAndDateChange.CheckedChanged
        NameAndDateChangeConfirmation.Enabled = NameAndDateChange.Checked
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' The confirmation state is saved whether or not its box is currently enabled.
    ''' </summary>
    Private Sub NameAndDateChangeConfirmation_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NameAndDateChangeConfirmation.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyTimer.Tick

    End Sub

    ''' <summary>
    ''' Saves under the ConsistencyCheckDeviceFirmware key, like every other toggle through the full
    ''' save.
    ''' </summary>
    Private Sub continuouslyReadECUID_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles continuouslyReadECUID.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' During loading this fires after the clamp above has already settled MemoryAreasReading, and
    ''' the save it calls is blocked by IsLoading.
    ''' </summary>
    Private Sub LetturaMemoriaEnabled_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LetturaMemoriaEnabled.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    Private Sub AutomaticallySelectTheSameDeviceInAllPages_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AutomaticallySelectTheSameDeviceInAllPages.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub ShowDeviceName_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowDeviceName.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub IncludeDeviceNameInCRPFiles_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IncludeDeviceNameInCRPFiles.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    Private Sub ShowMessageAfterAddingFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowMessageAfterAddingFile.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    ''' <summary>
    ''' Toggling this box changes the Encryption "Visible" attribute, together with all other
    ''' options.
    ''' </summary>
    Private Sub VisualizzaStatoCifratura_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VisualizzaStatoCifratura.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Removable and network drive detection each have their own handler, and both reach the same
    ''' full save.
    ''' </summary>
    Private Sub RemovableDrivesDetectionCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RemovableDrivesDetectionCheckBox.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    ''' <summary>
    ''' The MD5 calculation box and the MD5 verification command box below save to separate keys but
    ''' through the same routine.
    ''' </summary>
    Private Sub calculateMD5ofDownloadedCalibrations_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles calculateMD5ofDownloadedCalibrations.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    Private Sub ShowMD5VerificationCommand_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowMD5VerificationCommand.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    ''' <summary>
    ''' CustomToolsCheckBox is always visible after loading, so this handler can fire whether or not
    ''' custom calibration is enabled.
    ''' </summary>
    Private Sub CustomToolsCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CustomToolsCheckBox.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    ''' <summary>
    ''' Last of the handlers. Like the rest, it relies on IsLoading to stay silent while the page is
    ''' being filled.
    ''' </summary>
    Private Sub NetworkDrivesDetectionCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NetworkDrivesDetectionCheckBox.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

#End Region

End Class
End Namespace
