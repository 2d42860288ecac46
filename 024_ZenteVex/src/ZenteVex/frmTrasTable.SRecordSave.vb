' Exports S-record files for the device selected in ListaDevice, either from the raw bytes of the
' selected binary file or from a general or setup calibration that is first converted into a
' binary buffer. Both click handlers follow the same path: they refuse device rows that have
' children or whose device file is missing, wait up to _waitTimeoutMs for the source file to be
' released, then reopen a save dialog until the user picks a name with an extension and confirms
' any overwrite. The calibration path hands its converted buffer to SaveSRecordCalibration, which
' looks up the target address range, warns when the data is larger than that range, writes the
' S-record and stores the updated SRecordAddressSpace setting. DeviceSetupModule.IsStartupComplete
' is forced to True while each dialog is open and restored afterwards, and every write runs inside
' a FileSystemWatcherDisabling scope on frmMDI.MyFileSystemWatcher.
Imports TalvaLor
Imports TalvaLor.Programming
Imports LandaVik
Imports ECTDbClassLibrary
Imports ExpandableGridView
Imports RemoteDeviceManagementInterface
Imports System.IO
Imports GallaNor
Imports ZalreTra
Imports AppSession
Imports DeviceTools
Imports UiHelpers
Imports DeviceGridHelpers
Imports MenuData
Imports MainMenuMessaging
Imports EcuInterfaceControl

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits UserControl


    Private Sub SaveDeviceBinaryClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalvaSRecord_B.Click
        Dim AlterInstructions(-1) As Instruction
        Dim index As Integer
        Dim DeviceIndex As Integer
        ' Only the first selected row is used; with no selection the click does nothing.
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        index = ListaDevice.SelectedRows(0).Index
        ' The grid position and the DeviceIndexColumn value can differ; the column value is what
        ' indexes the Devices table.
        DeviceIndex = ListaDevice.Rows(index).Cells("DeviceIndexColumn").Value
        ' Rows whose ChildrenCount is above zero are not exported, so only devices without
        ' children go on.
        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex)("ChildrenCount")) > 0 Then Exit Sub
        Dim devicepath As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, index)
        ' Existence is checked on the path with the multi-device suffix removed, while devicepath,
        ' suffix included, is what later goes to SaveMemoryBuffer.
        If File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(devicepath)) = False Then Exit Sub
        Dim DeviceFileName As String = GetSelectedBinName()
        ' The source path is the active tree row's tag joined to the selected binary name, with
        ' escaped backslashes undone.
        Dim DeviceFilePath As String = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl) & "\" & DeviceFileName)
        If DeviceGridUtilities.CheckFileExists(DeviceFilePath) = False Then Exit Sub
        Dim timer As New Stopwatch
        timer.Start()
        ' Polls FileIsInUse with no pause between checks; if the file is still busy after
        ' _waitTimeoutMs, message 103 names the path and the export stops.
        Do
            If timer.ElapsedMilliseconds > _waitTimeoutMs Then
                AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, New String() {DeviceFilePath})
                Exit Sub
            End If
        Loop While FileModule.FileIsInUse(DeviceFilePath)
        Dim fileContents As Byte() = File.ReadAllBytes(DeviceFilePath)
        ' The whole file is held in memory, and an empty file ends the export without any message.
        If fileContents.Length = 0 Then Exit Sub

        Dim FiltersString As String = LorneNex.filtroAltreCalibrazioniSxx_Save1
        ' A leading pipe is removed so the filter string begins with a description, as
        ' SaveFileDialog.Filter expects description|pattern pairs.
        If FiltersString.StartsWith("|") Then FiltersString = FiltersString.Substring(1)
        Dim FileSaveTitle As String = MenuItems.GetOpenFileMenuItem("SAVE_XBIN_TITLE", "STANDARD_SAVE")

        Dim strFileName As String
        Dim saveFileDialog1 As New SaveFileDialog

' Each pass through this label re-applies all dialog settings, so the suggested name is reset to
' the source file's base name.
Again1:

        saveFileDialog1.InitialDirectory = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
        saveFileDialog1.FileName = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(DeviceFileName)

        saveFileDialog1.Title = FileSaveTitle
        ' This expression evaluates to "S19".
        saveFileDialog1.DefaultExt = UCase(Replace(".S19", ".", ""))
        saveFileDialog1.Filter = FiltersString
        saveFileDialog1.RestoreDirectory = True
        ' The dialog's own overwrite prompt is off because overwriting is confirmed through
        ' message 25 below.
        saveFileDialog1.OverwritePrompt = False
        Dim previousStartupComplete As Boolean = DeviceSetupModule.IsStartupComplete
        DeviceSetupModule.IsStartupComplete = True
        ' IsStartupComplete is restored to its saved value whether the dialog is cancelled or
        ' accepted.
        If saveFileDialog1.ShowDialog(frmMDI) <> DialogResult.OK Then
            DeviceSetupModule.IsStartupComplete = previousStartupComplete
            Exit Sub
        End If
        DeviceSetupModule.IsStartupComplete = previousStartupComplete

        Dim bOverWrite As Boolean = False
        If System.IO.File.Exists(saveFileDialog1.FileName) Then
            Dim overwriteAnswer As MsgBoxResult = AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 25, New String() {vbCrLf & saveFileDialog1.FileName})
            ' Cancel abandons the export, Yes allows writing, and any other answer leaves
            ' bOverWrite False so the dialog is shown again.
            If overwriteAnswer = MsgBoxResult.Cancel Then
                Exit Sub
            ElseIf overwriteAnswer = MsgBoxResult.Yes Then
                bOverWrite = True
            End If
        Else
            bOverWrite = True
        End If
        ' A chosen name without an extension also sends the user back to the dialog.
        If (bOverWrite = False) OrElse (Len(FileModule.GetFileExtWithoutDot(saveFileDialog1.FileName)) <= 0) Then
            GoTo Again1
        End If

        ' After trimming, names of four characters or fewer are dropped without a message.
        If (Len(Trim(saveFileDialog1.FileName)) > 4) Then
            strFileName = Trim(saveFileDialog1.FileName)
            If strFileName <> "" Then
                Using fsDis As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)

                    ' The format passed is the source file's extension, upper-cased and without
                    ' its dot, not the extension of the output name.
                    SaveMemoryBuffer(devicepath, fileContents, UCase(FileModule.GetFileExtWithoutDot(DeviceFileName)), False, strFileName)

                End Using
                MainMenuMessenger.IsHidden = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the selected calibration to an S-record file chosen by the user
    ''' </summary>
    Private Sub SaveCalibrationClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveGeneralCalibrationSRecord.Click, SaveSetupCalibrationSRecord.Click

        Dim CalibrationControl As DataGridView
        Dim CalibrationType As LandaVik.LorneNex.SoftwareCategory

        Dim GetFileExt As String = ""

        ' The sender's Name picks the list, the category and the extension; a click from any other
        ' control does nothing.
        If CType(sender, DevComponents.DotNetBar.ButtonX).Name = SaveGeneralCalibrationSRecord.Name Then
            CalibrationControl = GeneralCalibrationList
            CalibrationType = LandaVik.LorneNex.SoftwareCategory.SoftwareCalibration
            ' For general calibrations the extension comes from the current selection, while setup
            ' calibrations always use a fixed one.
            GetFileExt = GetSelectedCalibrationExtension()

        ElseIf CType(sender, DevComponents.DotNetBar.ButtonX).Name = SaveSetupCalibrationSRecord.Name Then
            CalibrationControl = SetupCalibrationList
            CalibrationType = LandaVik.LorneNex.SoftwareCategory.SetupCalibration
            ' Trimming dots from ".ECF" gives "ECF", matching the dot-less form returned by
            ' GetSelectedCalibrationExtension.
            GetFileExt = (".ECF").Trim(Char.Parse("."))
        Else
            Exit Sub
        End If

        Dim dispositivo As String
        Dim AlterInstructions(-1) As Instruction
        Dim index As Integer
        Dim DeviceIndex As Integer
        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub
        index = ListaDevice.SelectedRows(0).Index
        DeviceIndex = ListaDevice.Rows(index).Cells("DeviceIndexColumn").Value
        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex)("ChildrenCount")) > 0 Then Exit Sub

        Dim devicepath As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, index)
        If File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(devicepath)) = False Then Exit Sub
        dispositivo = GetSelectedFileName(CalibrationControl)
        Dim dispositivoCalibrazione As String = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl) & "\" & dispositivo)
        If DeviceGridUtilities.CheckFileExists(dispositivoCalibrazione) = False Then Exit Sub

        ' Same wait as for binaries: message 103 and exit if the calibration file stays in use
        ' beyond _waitTimeoutMs.
        Dim timer As New Stopwatch
        timer.Start()
        Do
            If timer.ElapsedMilliseconds > _waitTimeoutMs Then
                AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, New String() {dispositivoCalibrazione})
                Exit Sub
            End If
        Loop While FileModule.FileIsInUse(dispositivoCalibrazione)

        Dim FiltersString As String = LorneNex.filtroAltreCalibrazioniSxx_Save1
        If FiltersString.StartsWith("|") Then FiltersString = FiltersString.Substring(1)
        ' From here the dialog and overwrite loop matches SaveDeviceBinaryClick except for the
        ' title key and the suggested name.
        Dim FileSaveTitle As String = MenuItems.GetOpenFileMenuItem("SAVE_XCALIBRATION_TITLE", "STANDARD_SAVE")

        Dim strFileName As String
        Dim saveFileDialog1 As New SaveFileDialog
Again:

        saveFileDialog1.InitialDirectory = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
        saveFileDialog1.FileName = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(dispositivo)

        saveFileDialog1.Title = FileSaveTitle
        saveFileDialog1.DefaultExt = UCase(Replace(".S19", ".", ""))
        saveFileDialog1.Filter = FiltersString
        saveFileDialog1.RestoreDirectory = True
        saveFileDialog1.OverwritePrompt = False
        Dim previousStartupComplete As Boolean = DeviceSetupModule.IsStartupComplete
        DeviceSetupModule.IsStartupComplete = True
        If saveFileDialog1.ShowDialog(frmMDI) <> DialogResult.OK Then
            DeviceSetupModule.IsStartupComplete = previousStartupComplete
            Exit Sub
        End If
        DeviceSetupModule.IsStartupComplete = previousStartupComplete
        Dim bOverWrite As Boolean = False
        If System.IO.File.Exists(saveFileDialog1.FileName) Then
            Dim overwriteAnswer As MsgBoxResult = AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 25, New String() {vbCrLf & saveFileDialog1.FileName})
            If overwriteAnswer = MsgBoxResult.Cancel Then
                Exit Sub
            ElseIf overwriteAnswer = MsgBoxResult.Yes Then
                bOverWrite = True
            End If
        Else
            bOverWrite = True
        End If
        If (bOverWrite = False) OrElse (Len(FileModule.GetFileExtWithoutDot(saveFileDialog1.FileName)) <= 0) Then
            GoTo Again
        End If

        If (Len(Trim(saveFileDialog1.FileName)) > 4) Then
            strFileName = Trim(saveFileDialog1.FileName)
            If strFileName <> "" Then
                Dim objHybridData As HybridData = Nothing
                ' The Calibration object is built from the session state with the requested
                ' category and is closed once the save attempt ends.
                Dim InfoCalObj As Calibration = New Calibration(DeviceSetupModule.DefaultLanguage, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceSetupModule.IsExpertMode, DeviceSetupModule.DevicesXml, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.ErrorMessages) With {
                    .Requested_Calibration_Category_assignment = CalibrationType
                }
                InfoCalObj.BasicCalibrationInfo.Devicename = DeviceSetupModule.CurrentDeviceId

                InfoCalObj.BasicCalibrationInfo.TabelType = 0

                InfoCalObj.BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DeviceGridSelection.IsLoadedDeviceEncrypted
                Using objfscla As New FileSystemWatcherDisabling(frmMDI.MyFileSystemWatcher)
                    'LOAD NORMAL FILE

                    Dim InputFilebyteArray As Byte() = Nothing

                    ' The source calibration's bytes are taken from the buffer while objHBI is
                    ' still open.
                    Using objHBI As New HybridData(dispositivoCalibrazione)
                        InputFilebyteArray = objHBI.Buffer
                    End Using

                    ' On success the call fills objHybridData with the converted buffer;
                    ' GetFileExt has no dot, while the source extension from Path.GetExtension
                    ' keeps its dot.
                    If InfoCalObj.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, frmMDI, MainFormHelper.IsOnlineMode, DeviceGridSelection.LoadedDeviceId, DeviceGridSelection.CachedDataSet, DeviceGridSelection.IsLoadedDeviceEncrypted, 0, InputFilebyteArray, GetFileExt, IO.Path.GetExtension(dispositivoCalibrazione), "", objHybridData, DeviceSetupModule.KeyFieldMode, 0) = True Then


                        Dim fileConvByteArray As Byte() = objHybridData.Buffer

                        ' Arguments are positional: LoadedDeviceId arrives as dispFullpath and
                        ' GetFileExt as CalibrationFileName.
                        SaveSRecordCalibration(InfoCalObj, DeviceGridSelection.LoadedDeviceId, fileConvByteArray, CalibrationType, GetFileExt, strFileName)
                        ' The converted buffer is disposed only after the S-record has been
                        ' written.
                        If objHybridData IsNot Nothing Then
                            objHybridData.Dispose()
                            objHybridData = Nothing
                        End If
                    Else
                        ' Conversion failure shows a fixed English message rather than a numbered
                        ' localized one.
                        MsgBox("Failed To convert calibration file To binary format", MsgBoxStyle.Exclamation, "!")
                    End If

                End Using

                MainMenuMessenger.IsHidden = True
                InfoCalObj.Close()
            End If
        End If

    End Sub

    Private Sub SaveSRecordCalibration(ByVal InfoCalObj As Calibration, ByVal dispFullpath As String, ByVal DatiDispositivo As Byte(), ByVal SettingCategory As LandaVik.LorneNex.SoftwareCategory, ByVal CalibrationFileName As String, ByVal OutputFileName As String)

        Dim strNome As String = ""
        Dim strEstensione As String = ""
        Dim nome_file As String = ""

        ' Only strEstensione from this split is used below, to choose the S-record output format.
        FileModule.Split_FileName_Into_Parts(OutputFileName, nome_file, strNome, strEstensione)

        Dim indiceAssoluto As Integer = -1
        If GeneralTargetCalibrationList.CheckedIndices.Count > 0 Then
            ' With no checked target the index stays -1; otherwise the zero-based index is shifted
            ' by one, so index 2 is passed as 3.
            indiceAssoluto = IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(GeneralTargetCalibrationList) + 1
        End If
        Dim outAddress As Integer = Nothing
        Dim startAddress As ULong = Nothing
        Dim endAddress As ULong = Nothing
        Dim segmentIDX As Byte = Nothing
        Dim isEnable As Boolean = Nothing
        ' The lookup receives the data length and returns the address range, segment and enable
        ' flag through the ByRef arguments.
        If InfoCalObj.GetTabellaDiCategoriaData(False, Nothing, MainFormHelper.IsOnlineMode, dispFullpath, SettingCategory, CalibrationFileName, indiceAssoluto, outAddress, DatiDispositivo.Length, startAddress, endAddress, segmentIDX, isEnable) Then

            ' Val turns a missing or non-numeric setting into 0.
            Dim SRecordAddressSpaceSettingValue As Integer = Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "SRecordAddressSpace", "Index", False))

            ' A separate copy is kept so the value changed by SalvaBufferSRecord is persisted only
            ' after a successful save.
            Dim UpdatedSRecordAddressSpaceSettingValue As Integer = SRecordAddressSpaceSettingValue
            Dim FalseOK As Boolean = False
            Dim saveFAILMessage As String = ""

            Dim rv As MsgBoxResult
            ' The range is inclusive, so start &H1000 and end &H1FFF give 4096 bytes; a 5000-byte
            ' buffer raises message 228 with No as the default button.
            If (((endAddress - startAddress) + 1) < DatiDispositivo.Length) Then
                rv = AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 228, New String() {Str(((endAddress - startAddress) + 1)), Str(DatiDispositivo.Length)})
            Else
                rv = MsgBoxResult.Yes
            End If

            ' Only Yes, given by the user or set directly when the data fits, leads to a write.
            If rv = vbYes Then
                If (CalibrationModule.SalvaBufferSRecord(strEstensione, startAddress, endAddress, DatiDispositivo, segmentIDX, OutputFileName, SRecordAddressSpaceSettingValue, UpdatedSRecordAddressSpaceSettingValue, FalseOK, saveFAILMessage, MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, True) = True) Then
                    ' Str adds a leading space for positive numbers, which Val ignores when the
                    ' setting is read back.
                    DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "SRecordAddressSpace", "Index", Str(UpdatedSRecordAddressSpaceSettingValue), False, False)
                    Constants.DeviceHelpers.ShowSuccessToast(OutputFileName)
                Else
                    ' A failed save reports message 225 only when FalseOK is set, and otherwise
                    ' shows nothing.
                    If (FalseOK = True) Then
                        AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 225, New String() {saveFAILMessage})

                    End If
                End If
            End If
        ElseIf Not isEnable Then
            ' When the lookup fails and the category is not enabled, message 226 is shown; a
            ' failed lookup with isEnable True shows nothing.
            AppUtilities.ShowDataMessageBox(frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 226, New String() {})
        End If

    End Sub

End Class
End Namespace
