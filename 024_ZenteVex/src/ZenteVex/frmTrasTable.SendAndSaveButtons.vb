' Handles the buttons that save a calibration file to disk and those that send calibrations or
' firmware to the device, and fills file lists from data tables. Every click handler first asks
' whether to resume communication, and a Cancel answer stops it. The send handlers reset
' authorization, switch buttons off according to authorization bits, and then run the transfer
' inside nested Using scopes built on this control and the main form's file system watcher. The
' save path picks a grid and category from the sender's name and waits for the file to be free. It
' then converts the file through a Calibration object, writes the bytes and may also produce an
' S-record output.
Imports System.ComponentModel
Imports TalvaLor
Imports VallaLin
Imports ECTDbClassLibrary

Imports GallaNor
Imports System.ComponentModel.Design
Imports LandaVik


Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shared by both save buttons. The sender must be a ButtonX, because its Name (not the object
    ''' reference) is cast and compared to choose the grid, the category and the extension.
    ''' </summary>
    Private Sub OnSaveCalibrationClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveGeneralCalibrationNK.Click, SaveSetupCalibrationNK.Click
        GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - save calibration command - start")
        Dim category As LandaVik.LorneNex.SoftwareCategory
        Dim extension As String = ""
        GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - command name: " & CType(sender, DevComponents.DotNetBar.ButtonX).Name)
        Dim grid As DataGridView
        If CType(sender, DevComponents.DotNetBar.ButtonX).Name = SaveGeneralCalibrationNK.Name Then
            grid = Me.GeneralCalibrationList
            category = LandaVik.LorneNex.SoftwareCategory.Calibration_Exchangeable_Datas
            extension = GetSelectedCalibrationExtension()
        ElseIf CType(sender, DevComponents.DotNetBar.ButtonX).Name = SaveSetupCalibrationNK.Name Then
            grid = Me.SetupCalibrationList
            category = LandaVik.LorneNex.SoftwareCategory.Setup_Data
            extension = ".ECF".Trim("."c)
        Else
            ' Any other sender leaves after only the start and name messages have been logged.
            Exit Sub
        End If
        GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - calibration extension: " & extension)
        ' Only a Cancel result aborts; any other answer from the prompt lets the save go on.
        If Not EcuInterfaceControl.MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - communication on")
            ' Device data is reloaded before the grid's file name is read and before CachedDataSet
            ' is used for the conversion and the MemoryMap lookup.
            LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)
            GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - transmission device: ")
            Dim fileName As String = Me.GetSelectedFileName(grid)
            ' The folder comes from the tag of the active row in TreeDirectoryControl, is joined
            ' to the file name with a backslash, and the whole path then goes through
            ' UnescapeBackslashes.
            Dim filePath As String = UiHelpers.AppUtilities.UnescapeBackslashes(UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl) & "\" & fileName)
            GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - calibration file: " & filePath)
            If DeviceGridHelpers.DeviceGridUtilities.CheckFileExists(filePath) Then
                GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - File exists")
                ' The loop polls FileIsInUse with no pause between checks. The timeout is tested
                ' before the in-use test, so a file that is free on the first poll passes at once.
                Dim filelock_timespent As New Stopwatch
                filelock_timespent.Start()
                Do While True
                    If filelock_timespent.ElapsedMilliseconds > _waitTimeoutMs Then
                        ' On timeout, message 103 is shown with the path and the whole save is
                        ' abandoned, before any Calibration object is created.
                        UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, New String() {filePath})
                        Exit Sub
                    End If
                    If Not LandaVik.FileModule.FileIsInUse(filePath) Then Exit Do
                Loop

                ' The target index is read from GeneralTargetCalibrationList for both buttons. A
                ' negative value skips the conversion and the write, and only the end message is
                ' logged.
                Dim targetIndex As Integer = IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(Me.GeneralTargetCalibrationList)
                GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - target ECU calibration index: " & targetIndex.ToString)
                If targetIndex >= 0 Then
                    Dim calibrationBytes() As Byte = {}
                    Dim outputFilePath As String = ""
                    ' The Calibration object is built on the communication object of the first
                    ' server node, ServerNodes(0).
                    Dim calibrationObject As New TalvaLor.Calibration(AppSession.DeviceSetupModule.DefaultLanguage, AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj, AppSession.DeviceSetupModule.IsExpertMode, AppSession.DeviceSetupModule.DevicesXml, AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.Remotable32Agent, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.ErrorMessages)
                    calibrationObject.Requested_Calibration_Category_assignment = category
                    GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - calibration object created")
                    calibrationObject.BasicCalibrationInfo.Devicename = AppSession.DeviceSetupModule.CurrentDeviceId
                    calibrationObject.BasicCalibrationInfo.TabelType = 0
                    calibrationObject.BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DeviceTools.DeviceGridSelection.IsLoadedDeviceEncrypted
                    Dim conversion_temp_file_container As GallaNor.HybridData = Nothing
                    Dim burning_file_content() As Byte = Nothing
                    ' The whole file is read into a byte array, and the container is disposed at
                    ' once, so only the array goes on into the conversion.
                    Using burning_file_container As New GallaNor.HybridData(filePath)
                        burning_file_content = burning_file_container.Buffer
                    End Using
                    If calibrationObject.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, My.Forms.frmMDI, EcuInterfaceControl.MainFormHelper.IsOnlineMode, DeviceTools.DeviceGridSelection.LoadedDeviceId, DeviceTools.DeviceGridSelection.CachedDataSet, DeviceTools.DeviceGridSelection.IsLoadedDeviceEncrypted, targetIndex, burning_file_content, extension, System.IO.Path.GetExtension(filePath), "", conversion_temp_file_container, AppSession.DeviceSetupModule.KeyFieldMode, 0) Then
                        GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - binary file created")
                        Dim outputMessages As New List(Of String)
                        Dim resultFlag As Boolean
                        Using watcherDisabling As New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                            GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - file system watcher disabled")
                            ' Only a return value of 0 leads to the write; any other value leaves
                            ' the block with no message.
                            If Constants.DeviceHelpers.ProgrammingContext.Gestione_frmTrasTable_SAVE_MAP_NK(My.Forms.frmMDI, 0, DeviceTools.DeviceGridSelection.CachedDataSet, DeviceTools.DeviceGridSelection.IsLoadedDeviceEncrypted, DeviceTools.DeviceGridSelection.LoadedDeviceId, conversion_temp_file_container, category, targetIndex, calibrationBytes, outputFilePath, resultFlag, outputMessages, AppSession.DeviceSetupModule.CrpOutputEnabled, False) = 0 Then
                                Try
                                    ' WriteAllBytes replaces an existing file. Any exception from
                                    ' here down to the S-record call is caught below, and the
                                    ' watcher scope still closes.
                                    IO.File.WriteAllBytes(outputFilePath, calibrationBytes)
                                    Constants.DeviceHelpers.ShowSuccessToast(outputFilePath)
                                    GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - file successfully saved")
                                    ' The extension is taken from the grid's file name, not from
                                    ' the output path: "map.bin" gives ".bin", which becomes
                                    ' "BIN". A name with no extension leaves "", so the filter
                                    ' looks for an ID of ''.
                                    Dim Bin_extension As String = System.IO.Path.GetExtension(fileName)
                                    If Bin_extension.Length > 1 Then
                                        Bin_extension = Bin_extension.Substring(1, Bin_extension.Length - 1).ToUpper
                                    End If
                                    ' Single quotes in the extension are doubled so the Select
                                    ' filter stays a valid string literal. Only the first matching
                                    ' MemoryMap row is used below.
                                    Dim mem_map_row() As DataRow = DeviceTools.DeviceGridSelection.CachedDataSet.Tables("MemoryMap").Select("ID='" & Bin_extension.Replace("'", "''") & "'")
                                    If mem_map_row.Length > 0 Then
                                        ' S-record output needs all four columns present, three of
                                        ' them non-empty, and SRecordAutoGen true. SRecordAutoGen
                                        ' is read only once the three are set, and an empty one
                                        ' counts as false.
                                        If mem_map_row(0).Table.Columns.Contains("SRecordStartAddress") And mem_map_row(0).Table.Columns.Contains("SRecordMaxSize") And mem_map_row(0).Table.Columns.Contains("SRecordFill") And mem_map_row(0).Table.Columns.Contains("SRecordAutoGen") Then
                                            ' And does not short-circuit, so all three
                                            ' Convert.ToString calls run; Convert.ToString of
                                            ' DBNull returns "", so a null in any of the three
                                            ' counts as empty.
                                            If Convert.ToString(mem_map_row(0).Item("SRecordStartAddress")) <> "" And Convert.ToString(mem_map_row(0).Item("SRecordMaxSize")) <> "" And Convert.ToString(mem_map_row(0).Item("SRecordFill")) <> "" AndAlso Not IsDBNull(mem_map_row(0).Item("SRecordAutoGen")) AndAlso CBool(mem_map_row(0).Item("SRecordAutoGen")) Then
                                                ConvertToSRecord(outputFilePath, IO.Path.GetExtension(fileName).Replace(".", ""))
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Failures from the write, the toast, the lookup or the
                                    ' S-record step all end up here as a single message box.
                                    MsgBox("Failed to save calibration file: " & ex.Message, vbExclamation, "!")

                                End Try
                            End If
                        End Using
                        GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - file system watcher enabled")
                        MainMenuMessaging.MainMenuMessenger.IsHidden = True
                    Else
                        MsgBox("Failed to convert calibration file to binary format", vbExclamation, "!")
                    End If
                    ' Close and the temp container cleanup run after both the success and the
                    ' failure branch, but only when the target index was valid.
                    calibrationObject.Close()
                    GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - deleting temporary files ...")
                    If conversion_temp_file_container IsNot Nothing Then
                        conversion_temp_file_container.Dispose()
                        conversion_temp_file_container = Nothing
                    End If
                    GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - temporary files deleted")
                End If
                GallaNor.MessageModule.SendDebugMessage(6, "frmTrasTable - save calibration command - end")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other send buttons, this one resets no authorization, checks no bits and does not
    ''' reload device data before sending with False.
    ''' </summary>
    Private Sub OnTransmitWithoutFirmwareClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrasmettiBinario.Click
        If Not EcuInterfaceControl.MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            Using controlsDisabled As New ControlDisabling(Me, GetRefreshTimer())
                Using watcherDisabled As New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    AppStartup.MainFormState.DisableMainForm()
                    SendCalibrationToDevice(False)
                    AppStartup.MainFormState.EnableMainForm()
                End Using
            End Using
        End If
    End Sub

    Private Sub OnSendFirmwareClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrasmettiFirmware.Click

        If Not EcuInterfaceControl.MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            AppStartup.MainFormState.ResetAuthorization()
            ' ANDing with the bit can only switch a button off, never back on. Both transmit
            ' buttons are updated here, whichever one was clicked.
            Me.TrasmettiFirmware.Enabled = Me.TrasmettiFirmware.Enabled And Authorization.AuthorizationBits.FeaturePrinting
            Me.TrasmettiEntrambi.Enabled = Me.TrasmettiEntrambi.Enabled And Authorization.AuthorizationBits.FeaturePrinting And Authorization.AuthorizationBits.FeatureExport
            If Authorization.AuthorizationBits.FeaturePrinting = False Then
                ' The failure message appears only when the interface is connected or the device
                ' is in the application line; otherwise the click does nothing visible.
                If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or EcuInterfaceControl.MainFormHelper.IsDeviceInApplicationLine(AppSession.DeviceSetupModule.CurrentDeviceId) Then
                    DeviceGridHelpers.DeviceGridUtilities.ShowAuthorizationFailure(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, New String() {"Send Firmware"})
                End If
            Else
                Using controlsDisabled As New ControlDisabling(Me, GetRefreshTimer())
                    Using watcherDisabled As New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                        ' The main form is disabled, device data is reloaded, the send runs with
                        ' False, and the main form is enabled again, all inside both Using scopes.
                        AppStartup.MainFormState.DisableMainForm()
                        LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)
                        SendCalibrationToDevice(False)
                        AppStartup.MainFormState.EnableMainForm()
                    End Using
                End Using
            End If
        End If
    End Sub

    Private Sub OnSendFirmwareAndCalibrationClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrasmettiEntrambi.Click
        If Not EcuInterfaceControl.MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            AppStartup.MainFormState.ResetAuthorization()
            Me.TrasmettiFirmware.Enabled = Me.TrasmettiFirmware.Enabled And Authorization.AuthorizationBits.FeaturePrinting
            Me.TrasmettiEntrambi.Enabled = Me.TrasmettiEntrambi.Enabled And Authorization.AuthorizationBits.FeaturePrinting And Authorization.AuthorizationBits.FeatureExport
            ' Sending firmware and calibration together needs both FeaturePrinting and
            ' FeatureExport; either one false blocks it.
            If (Authorization.AuthorizationBits.FeaturePrinting = False) Or (Authorization.AuthorizationBits.FeatureExport = False) Then
                If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or EcuInterfaceControl.MainFormHelper.IsDeviceInApplicationLine(AppSession.DeviceSetupModule.CurrentDeviceId) Then
                    DeviceGridHelpers.DeviceGridUtilities.ShowAuthorizationFailure(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, New String() {"Send Firmware + Calibration"})
                End If
            Else
                Using controlsDisabled As New ControlDisabling(Me, GetRefreshTimer())
                    Using watcherDisabled As New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                        AppStartup.MainFormState.DisableMainForm()
                        LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)
                        ' Same sequence as the firmware-only button, but the send is passed True.
                        SendCalibrationToDevice(True)
                        AppStartup.MainFormState.EnableMainForm()
                    End Using
                End Using
            End If
        End If
    End Sub

    Private Sub OnSendCalibrationClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendGeneralCalibration.Click, SendSetupCalibration.Click
        SendCalibration_Code(sender)
    End Sub
    ''' <summary>
    ''' Also callable directly with a sender, which must be a ButtonX whose Name matches one of the
    ''' two send buttons; any other name returns without prompting.
    ''' </summary>
    Sub SendCalibration_Code(sender As Object)
        Dim grid As DataGridView
        If CType(sender, DevComponents.DotNetBar.ButtonX).Name = Me.SendGeneralCalibration.Name Then
            grid = Me.GeneralCalibrationList
        ElseIf CType(sender, DevComponents.DotNetBar.ButtonX).Name = Me.SendSetupCalibration.Name Then
            grid = Me.SetupCalibrationList
        Else
            Exit Sub
        End If
        If Not EcuInterfaceControl.MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            AppStartup.MainFormState.ResetAuthorization()

            If CType(sender, DevComponents.DotNetBar.ButtonX).Name = Me.SendGeneralCalibration.Name Then
                ' For the main calibration button, the required bit depends on the active
                ' category: Calibration_Exchangeable_Datas needs FeatureExport, and any other
                ' category needs FeatureReports.
                If DeviceGridHelpers.DeviceGridUtilities.ActiveCategory = LandaVik.LorneNex.SoftwareCategory.Calibration_Exchangeable_Datas Then
                    Me.SendGeneralCalibration.Enabled = Me.SendGeneralCalibration.Enabled And Authorization.AuthorizationBits.FeatureExport
                    If Authorization.AuthorizationBits.FeatureExport = False Then
                        If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or EcuInterfaceControl.MainFormHelper.IsDeviceInApplicationLine(AppSession.DeviceSetupModule.CurrentDeviceId) Then
                            DeviceGridHelpers.DeviceGridUtilities.ShowAuthorizationFailure(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, New String() {"Send Main Calibration"})
                        End If
                        ' Each denied case exits here, so the Using scopes below are never entered
                        ' and the main form is not disabled.
                        Exit Sub
                    End If
                Else
                    Me.SendGeneralCalibration.Enabled = Me.SendGeneralCalibration.Enabled And Authorization.AuthorizationBits.FeatureReports
                    If Authorization.AuthorizationBits.FeatureReports = False Then
                        If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or EcuInterfaceControl.MainFormHelper.IsDeviceInApplicationLine(AppSession.DeviceSetupModule.CurrentDeviceId) Then
                            DeviceGridHelpers.DeviceGridUtilities.ShowAuthorizationFailure(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, New String() {"Send Learn Calibration"})
                        End If
                        Exit Sub
                    End If
                End If
            ElseIf CType(sender, DevComponents.DotNetBar.ButtonX).Name = Me.SendSetupCalibration.Name Then
                ' The setup button needs FeatureImport, whatever the active category is.
                Me.SendSetupCalibration.Enabled = Me.SendSetupCalibration.Enabled And Authorization.AuthorizationBits.FeatureImport
                If Authorization.AuthorizationBits.FeatureImport = False Then
                    If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or EcuInterfaceControl.MainFormHelper.IsDeviceInApplicationLine(AppSession.DeviceSetupModule.CurrentDeviceId) Then
                        DeviceGridHelpers.DeviceGridUtilities.ShowAuthorizationFailure(MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, New String() {"Send Setup Calibration"})
                    End If
                    Exit Sub
                End If
            End If
            Using controlsDisabled As New ControlDisabling(Me, GetRefreshTimer())
                Using watcherDisabled As New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    AppStartup.MainFormState.DisableMainForm()
                    LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)
                    ' Converts and sends from the grid chosen at the top, after device data has
                    ' been reloaded.
                    ConvertAndSendCalibration(grid)
                    AppStartup.MainFormState.EnableMainForm()
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless enabled is True. Each row's ID is upper-cased and trimmed of spaces,
    ''' e.g. " cal1 " becomes "CAL1", and rows whose ID is in excludedIds are skipped.
    ''' </summary>
    Private Sub AddCalibrationRows(ByVal path As String, ByVal flag As Boolean, ByVal source As DataSet, ByVal grid As DataGridView, ByVal tableName As String, ByVal excludedIds As List(Of String), ByVal enabled As Boolean, ByVal onlyToDevice As Boolean, ByVal firstOption As Boolean, ByVal secondOption As Boolean)
        If enabled Then
            Dim table As DataTable = source.Tables(tableName)
            If (table.Rows.Count > 0) Then
                For rowIndex = 0 To table.Rows.Count - 1
                    Dim id As String = LTrim(RTrim(UCase(CStr(table.Rows.Item(rowIndex).Item("ID")))))
                    ' The match is case-sensitive on the list side: id is already upper case, so
                    ' excludedIds must hold upper-case IDs for any of them to match.
                    If excludedIds.Contains(UCase(id)) = False Then
                        Dim addRow As Boolean = False
                        If onlyToDevice Then
                            ' CInt followed by an implicit Boolean conversion: any nonzero
                            ' ToDeviceVia value, e.g. 2, adds the row, and 0 skips it.
                            If CInt(table.Rows.Item(rowIndex).Item("ToDeviceVia")) Then
                                addRow = True
                            End If
                        Else
                            addRow = True
                        End If
                        If addRow Then
                            ' Path, flag, grid and both options are forwarded unchanged, together
                            ' with the normalized ID.
                            FillFileList(path, flag, id, grid, firstOption, secondOption)
                        End If
                    End If
                Next
            End If
        End If
    End Sub


End Class
End Namespace
