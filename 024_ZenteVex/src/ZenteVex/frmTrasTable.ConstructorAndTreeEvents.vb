' Defines the device-and-calibration transfer panel. It sets up the grids, reacts to changes in
' the device tree, converts a chosen calibration file into binary and programs it into the
' selected device, and saves its state when it closes. A selection change loads the device data,
' refills the destination calibrations from the MemoryMap table and then refreshes the calibration
' lists and transfer controls. While a tree node collapses, _isCalibrating and the disabled
' control make OnSelectionChanged ignore the selection changes this raises. ChiusuraControllo
' saves the selections and releases the database before raising CloseMe.
Imports LandaVik
Imports GallaNor
Imports TalvaLor
Imports AppSession
Imports DeviceTools
Imports DeviceGridHelpers
Imports UiHelpers
Imports Constants
Imports EctClientSupport
Imports EcuInterfaceControl
Imports MenuData
Imports Authorization
Imports MainMenuMessaging

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits UserControl

    Private _isInitialized As Boolean = True
    ''' <summary>
    ''' OnSelectionChanged clears the descriptions and ids together on each device change;
    ''' _calibrationIndexes is not cleared there.
    ''' </summary>
    Private _calibrationDescriptions As New List(Of String)
    Private _calibrationIds As New List(Of String)
    Private _calibrationIndexes As New List(Of Integer)
    ''' <summary>
    ''' This is how long ConvertAndSendCalibration waits for the calibration file to stop being in
    ''' use. Past 5000 ms it shows message 103 and gives up.
    ''' </summary>
    Private _waitTimeoutMs As Integer = 5000

    Public Sub New()
        GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - start")
        'This call is required by the Component Designer.
        InitializeComponent()

        ' The active row tag of this directory tree is later used as the folder that holds the
        ' calibration files.
        AppUtilities.AddDriveRows(TreeDirectoryControl)
        ' All four grids use the same row height from DeviceSetupModule.
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
        ListaBin.RowTemplate.Height = DeviceSetupModule.RowHeight
        GeneralCalibrationList.RowTemplate.Height = DeviceSetupModule.RowHeight
        SetupCalibrationList.RowTemplate.Height = DeviceSetupModule.RowHeight
    End Sub

#Region "Memory Map"

    ''' <summary>
    ''' When TransmitPageMode is 0 nothing is refreshed; otherwise the destination calibrations are
    ''' rebuilt for the active category.
    ''' </summary>
    Private Sub RefreshMemoryMap()
        Dim index As Integer = DeviceGridUtilities.TransmitPageMode
        If index <> 0 Then
            ' The returned extension is discarded here.
            Call GetSelectedCalibrationExtension()
            ' The array starts empty (upper bound -1). It is passed to the next call and then
            ' handed to PopulateTargetCalibrations.
            Dim myrow(-1) As DataRow
            Call DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(DeviceGridSelection.CachedDataSet.Tables("MemoryMap"), DeviceGridUtilities.ActiveCategory, "", myrow, Nothing)
            Call PopulateTargetCalibrations(myrow)
        End If
    End Sub

#End Region

#Region "Calibration List"

    ''' <summary>
    ''' grd is the general or the setup calibration grid. The work happens only when every nested
    ''' check passes; if any check fails, the method returns without a message.
    ''' </summary>
    Private Sub ConvertAndSendCalibration(ByVal grd As DataGridView)
        Dim ErrMessage As Boolean
        Dim FileFromBigToBinary As Boolean
        Dim DeviceCalibrationFileName As String
        Dim ImageFilecalibration2Download As String
        Dim indice As Integer
        Dim myInstructions(-1) As TalvaLor.Programming.Instruction

        If ListaDevice.SelectedRows.Count <> 0 Then
            ' Only the first selected device row is used.
            indice = ListaDevice.SelectedRows(0).Index
            Dim UniqueID As Integer = ListaDevice.Rows(indice).Cells("DeviceIndexColumn").Value
            ' The Devices row is looked up by the DeviceIndexColumn value, not by the grid index.
            ' Only devices whose ChildrenCount is zero or less go on.
            If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(UniqueID)("ChildrenCount")) <= 0 Then
                Dim DeviceCalibrationFile As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, indice)
                ' Existence is checked on the path with the multi-device suffix removed. The full
                ' path with its suffix is what goes to the verification and programming calls.
                If DeviceGridUtilities.CheckFileExists(ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceCalibrationFile)) Then
                    DeviceCalibrationFileName = GetSelectedFileName(grd)
                    ' The file path is the active folder tag joined to the file name selected in
                    ' grd, with backslashes unescaped.
                    ImageFilecalibration2Download = AppUtilities.UnescapeBackslashes(AppUtilities.FindActiveRowTag(TreeDirectoryControl) & "\" & DeviceCalibrationFileName)
                    If DeviceGridUtilities.CheckFileExists(ImageFilecalibration2Download) Then
                        Dim BufferFromFile As Byte() = Nothing
                        Dim ResultOfCalibrationChecking As Boolean = False
                        Dim myTimer As Stopwatch
                        Dim CalibrationTypeWhereIToWantToListen As Integer
                        Dim mySoftwareCategory As LorneNex.SoftwareCategory
                        Dim myCalibrationType As String
                        Dim tmpCalibrationExportFileName As String
                        Dim myKeyValues As CommonModuleAC.KeyValue()
                        Dim CalibrationFile As Calibration
                        Dim TmpCurrentModifiedInFileLCD As HybridData

                        ' The Using block disposes the HybridData, but BufferFromFile keeps its
                        ' Buffer for the conversion below. The file is also checked against the
                        ' device's calibration XML here.
                        Using myHybridData As New HybridData(ImageFilecalibration2Download)
                            BufferFromFile = myHybridData.Buffer
                            ResultOfCalibrationChecking = VerificaCalibrazioneXMLConDevice(myHybridData.Buffer, ImageFilecalibration2Download, DeviceCalibrationFile)
                        End Using

                        If ResultOfCalibrationChecking Then

                            'Aspetto finché il file è in uso
                            myTimer = New Stopwatch
                            myTimer.Start()

                            ' The loop polls FileIsInUse without pausing. Because the timeout test
                            ' comes first in the body, the timer is checked before each poll. A
                            ' file held for 6 s shows message 103 after about 5000 ms and the
                            ' method returns.
                            Do
                                If myTimer.ElapsedMilliseconds > _waitTimeoutMs Then
                                    Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, New String() {ImageFilecalibration2Download})
                                    Exit Sub
                                End If
                            Loop While FileModule.FileIsInUse(ImageFilecalibration2Download)

                            myCalibrationType = ""

                            ' For the general grid, the destination index comes from
                            ' GeneralTargetCalibrationList, and a negative index means none is
                            ' selected, so the method stops. The setup grid always uses index 0,
                            ' the Setup category and type "ECF".
                            If grd.Name = GeneralCalibrationList.Name Then
                                CalibrationTypeWhereIToWantToListen = IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(GeneralTargetCalibrationList)
                                If CalibrationTypeWhereIToWantToListen < 0 Then Exit Sub

                                mySoftwareCategory = DeviceGridUtilities.ActiveCategory
                                myCalibrationType = GetSelectedCalibrationExtension()
                            Else
                                CalibrationTypeWhereIToWantToListen = 0
                                mySoftwareCategory = LorneNex.SoftwareCategory.Setup
                                myCalibrationType = ".ECF".Trim("."c)
                            End If

                            Call DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Server_CheckCodiceInterfacciaCan(AuthorizationBits.ConnectionState, 0, 0)
                            tmpCalibrationExportFileName = ""
                            myKeyValues = New CommonModuleAC.KeyValue() {}
                            ' The password helpers take the index one-based: destination index 2
                            ' is passed as 3, here and again after programming.
                            Call GallaNor.ProcessAndWindowModule.CalibrationPasswordNeedsToBeCleared(mySoftwareCategory, CalibrationTypeWhereIToWantToListen + 1)

                            ' The Calibration object is built from module-wide session settings
                            ' and is closed after the conversion attempt, whether or not it
                            ' succeeds.
                            CalibrationFile = New Calibration(DeviceSetupModule.DefaultLanguage, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceSetupModule.IsExpertMode, DeviceSetupModule.DevicesXml, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DeviceHelpers.ErrorMessages)

                            CalibrationFile.Requested_Calibration_Category_assignment = mySoftwareCategory

                            CalibrationFile.BasicCalibrationInfo.Devicename = DeviceSetupModule.CurrentDeviceId

                            CalibrationFile.BasicCalibrationInfo.TabelType = 0
                            CalibrationFile.BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DeviceGridSelection.IsLoadedDeviceEncrypted
                            TmpCurrentModifiedInFileLCD = Nothing

                            ' The conversion receives the buffer read above, the destination index
                            ' and type, and the source file's own extension. It may fill
                            ' TmpCurrentModifiedInFileLCD.
                            If CalibrationFile.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, My.Forms.frmMDI, MainFormHelper.IsOnlineMode, DeviceGridSelection.LoadedDeviceId, DeviceGridSelection.CachedDataSet, DeviceGridSelection.IsLoadedDeviceEncrypted, CalibrationTypeWhereIToWantToListen, BufferFromFile, myCalibrationType, System.IO.Path.GetExtension(ImageFilecalibration2Download), "", TmpCurrentModifiedInFileLCD, DeviceSetupModule.KeyFieldMode, 0) Then
                                ' Only a result of 0 leads to the ErrMessage check. Message 40
                                ' then gets both forms of FileFromBigToBinary as strings, for
                                ' example "True" and "False".
                                If DeviceGridSelection.RunOmniProgram(My.Forms.frmMDI, False, "", "", 0, "", 0, TmpCurrentModifiedInFileLCD, ImageFilecalibration2Download, mySoftwareCategory, CalibrationTypeWhereIToWantToListen, DeviceCalibrationFile, "", myInstructions, myKeyValues, 1, tmpCalibrationExportFileName, "0", ErrMessage, FileFromBigToBinary) = 0 Then
                                    If ErrMessage Then
                                        Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 40, New String() {CStr(Not FileFromBigToBinary), CStr(FileFromBigToBinary)})
                                    End If
                                End If
                                ' This runs after every successful conversion, whatever the
                                ' programming result was.
                                Call LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(mySoftwareCategory, CalibrationTypeWhereIToWantToListen + 1, MainMenuMessenger.GetProgrammerWindowName())
                            Else
                                MsgBox("Failed To convert calibration file To binary format", MsgBoxStyle.Exclamation, "!")
                            End If

                            CalibrationFile.Close()

                            ' The converted data is disposed only when the conversion produced it.
                            If Not TmpCurrentModifiedInFileLCD Is Nothing Then
                                TmpCurrentModifiedInFileLCD.Dispose()
                                TmpCurrentModifiedInFileLCD = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Load"

    ''' <summary>
    ''' The first info item is shown only when the device has no children, the consistency check is
    ''' 1 and no session is active. Exceptions from setting its visibility are swallowed.
    ''' </summary>
    Private Sub UpdateInfoVisibility(ByVal sender As Object, ByVal e As System.EventArgs)
        Call DeviceGridUtilities.CheckF5Pressed()
        Call DeviceSetupModule.AdjustBlinkInterval(GetRefreshTimer())

        If info.Items.Count > 0 Then
            ' And, not AndAlso, so all three conditions are evaluated every time.
            If _deviceHasNoChildren And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then
                Try
                    info.Items(0).Visible = True
                Catch
                End Try

                Call MainFormHelper.UpdateDeviceStatusItem(info, DeviceSetupModule.CurrentDeviceId)
            Else
                Try
                    info.Items(0).Visible = False
                Catch
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Tree View Rewriting"

    ''' <summary>
    ''' This undoes OnTreeCollapsing once the node has collapsed, letting selection changes load
    ''' devices again.
    ''' </summary>
    Private Sub OnTreeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        _isCalibrating = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Setting _isCalibrating and disabling the control stops OnSelectionChanged from reloading
    ''' during the collapse. A disabled control also makes ChiusuraControllo return early.
    ''' </summary>
    Private Sub OnTreeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        _isCalibrating = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

#Region "Device Tree View Changed"

    Private Sub OnSelectionChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles ListaDevice.SelectionChanged
        If Not _isLoadingSelection AndAlso Not DeviceSetupModule.IsCompact AndAlso Not _isCalibrating Then

            ' With Or, all three tests run. Any one of them being true ends the handler before a
            ' row is read.
            If Not ListaDevice.Enabled Or DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Or ListaDevice.SelectedRows.Count = 0 Then Exit Sub

            Dim indice As Integer = ListaDevice.SelectedRows(0).Index
            Dim tmpDeviceFilePath As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, indice)

            ' The device data is loaded first, so the MemoryMap check below sees the cached data
            ' set of the new device.
            Call LoadDeviceData(tmpDeviceFilePath)
            Call GeneralTargetCalibrationList.Items.Clear()
            _calibrationDescriptions.Clear()
            _calibrationIds.Clear()

            ' Destination calibrations are refilled only when the cached data set holds a
            ' MemoryMap table, before the lists: the custom maps' extension is the chosen one's.
            If DeviceGridSelection.CachedDataSet.Tables.Contains("MemoryMap") Then
                Dim myrow(-1) As DataRow
                Call DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(DeviceGridSelection.CachedDataSet.Tables("MemoryMap"), DeviceGridUtilities.ActiveCategory, "", myrow, Nothing)
                Call PopulateTargetCalibrations(myrow)
            End If

            ' The transfer controls are refreshed again after the lists are refilled, so they
            ' reflect the new lists.
            Call RefreshTransferControls(True)
            Call RefreshCalibrationLists(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
            Call RefreshTransferControls(True)

            Call ClientHelpers.ForceFocusTreeGridView(ListaDevice)
            Call DeviceGridUtilities.AttachDeviceGrid(ListaDevice)
        End If
    End Sub

#End Region

#End Region

#Region "Chiusura"

    ''' <summary>
    ''' The file watcher, address field and directory tree are disabled before any other step. If
    ''' the control is disabled, as during a node collapse, it only sets ClientHelpers.IsBusy and
    ''' returns: nothing is saved and CloseMe is not raised.
    ''' </summary>
    Sub ChiusuraControllo()

        My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        indirizzo.Enabled = False
        TreeDirectoryControl.Enabled = False

        If Me.Enabled = False Then
            ClientHelpers.IsBusy = True
            Exit Sub
        End If

        ListaDevice.Enabled = False
        GetRefreshTimer().Enabled = False

        Dim A As Integer = 0

        ' Settings are saved under "Device" for each selected device row, keyed by the row's
        ' unique id.
        For Each myRow As DataGridViewRow In ListaDevice.SelectedRows
            Dim i As Integer = myRow.Index
            Dim UniqueID As Integer = ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value
            Dim DeviceFileFullPath As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, i)
            Call DeviceHelpers.SaveDeviceSettingsFromFile(WorkingFolder, "Device", DeviceFileFullPath, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(UniqueID))
            A += 1
        Next

        ' Each of the three saves has its own Try, so one failure does not stop the others. An
        ' empty Tag skips that save.
        Try
            If CStr(ListaBin.Tag) <> "" Then Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "ListaBinSelectedName", CStr(ListaBin.Tag), False, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            If CStr(GeneralCalibrationList.Tag) <> "" Then Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "ListaTabSelectedName", CStr(GeneralCalibrationList.Tag), False, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            If CStr(SetupCalibrationList.Tag) <> "" Then Call DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, WorkingFolder, "ListaSetupTabSelectedName", CStr(SetupCalibrationList.Tag), False, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' The database is released before the toolstrip is re-enabled and CloseMe is raised.
        Call ReleaseDatabase()

        If My.Forms.frmMDI.MainToolStripDev.Enabled = False Then My.Forms.frmMDI.MainToolStripDev.Enabled = True

        RaiseEvent CloseMe()
    End Sub

#End Region

    ''' <summary>
    ''' This is wired to ListaDevice.MouseUp and forwards the event to the shared grid handler.
    ''' </summary>
    Private Sub OnListMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp
        Call DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub

End Class
End Namespace
