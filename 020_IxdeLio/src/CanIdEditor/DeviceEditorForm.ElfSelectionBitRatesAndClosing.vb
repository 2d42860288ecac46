' Binds a newly chosen ELF file to the current device, keeps the kernel and application bit-rate
' controls in step, and prepares the form for closing. SelectAndValidateElf gets the file from the
' current device and refuses an ELF already used by another leaf device of the same name. It
' copies the file into the device's ELF folder, loads it into a fresh ElfClass and, once the
' variable binding is accepted, updates the ELFData row. It then rewrites the device file and
' database entries and asks the other views to reload. ConfirmSaveAndPrepareClose offers a save,
' then clears the device data set, the loaded ELF and the CalibrationImporter state.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports ZalreTra
Imports DevComponents.AdvTree
Imports System.Windows.Forms.VisualStyles
Imports System.Numerics
Imports LandaVik.FileModule
Imports GallaNor
Imports GallaNor.StringModule
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.ElfClass
Imports ECTDbClassLibrary.DtbJobItem
Imports IxdeLio.Generico
Imports IxdeLio.Generico.SharedVars
Imports DeviceContext
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports DeviceEditor.Validation
Imports ElfSymbolValidation
Imports DeviceEditorHost
Imports WindowMessaging

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True once LoadElfForValidation succeeds, even when SelectElfVariable later refuses
    ''' the ELF; it returns False if no file is given, if the name is a duplicate, or if the load
    ''' fails.
    ''' </summary>
    Public Function SelectAndValidateElf(e As Boolean) As Boolean
        SelectAndValidateElf = False
        Dim FileName As String = ""
        Dim CommandLineArgs As String = ""

        ' The chosen file comes back through FileName. An empty name ends the function with False
        ' before any control or data is touched.
        ActiveDevice.CurrentDevice.DeterminaNomeFileELF(CommandLineArgs, FileName)
        If FileName = "" Then
            Exit Function
        End If

        ' Automatic validation is switched on for the session each time an ELF is selected, and
        ' the checkbox is set to mirror the shared flag.
        SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
        AutomaticValidationIsEnabledDuringCurrentSession.Checked = SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag

        Dim oldELFName As [String] = ""
        Dim NewELFName As [String] = ""
        Dim oldELFDate As [String] = ""
        Dim NewELFDate As [String] = ""

        ' Names are compared upper-cased. Row 0 of ELFData must exist. A missing or unreadable
        ' ELFDate leaves oldELFDate empty, so the new file's date counts as a change.
        oldELFName = UCase(CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFName")))
        Try
            oldELFDate = CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate"))
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try

        ' The new name is the file name without folder or extension, upper-cased: "C:\x\Motor.elf"
        ' gives "MOTOR".
        NewELFName = UCase(GetFileNameWithoutExtension_WithEmptyStringCheck(FileName))
        Try

            ' If the file date cannot be read, NewELFDate stays empty and the error is only
            ' logged.
            NewELFDate = DataFormattata(FileDateTime(FileName))

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)

        End Try
        ' Rebinding the ELF already in use, for instance a rebuilt file, skips the duplicate
        ' check.
        If oldELFName = NewELFName Then
            GoTo eldev_skipcheck
        End If

        ' Single quotes are doubled so names containing an apostrophe keep the Select expression
        ' valid. Trim removes the leading space Str adds to positive numbers. For device "ECU",
        ' ELF "MOTOR" and index 7 this gives (DeviceName = 'ECU') AND (ELFName = 'MOTOR') AND
        ' (ChildrenCount = -1) AND (ID <> 7), so the current row itself is never counted.
        Dim filterCondition As [String] = "(DeviceName = '" & Replace(ActiveDevice.CurrentDevice.NomeBaseDeviceCorrente, "'", "''") & "') AND (ELFName = '" & Replace(NewELFName, "'", "''") & "')" & " AND (ChildrenCount = " & "-1" & ") AND (ID <> " & Trim(Str(ActiveDevice.CurrentDevice.IndiceDevice)) & ")"
        If SharedVars.JalvaNoObj.deviceListDataSet.Tables("Devices").Select(filterCondition).Length > 0 Then

            Dim MessaggioDiOutput() As String = {""}
            ' Message 28 is shown for the duplicate, and the function ends with False with nothing
            ' changed.
            CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 28, MessaggioDiOutput)
            Exit Function
        End If
eldev_skipcheck:
        ' The device reads its ELF from its own ELF folder (GetNomeCompletoELF): an ELF chosen
        ' elsewhere is copied there and bound from there.
        Dim deviceElf As String = ActiveDevice.CurrentDevice.GetNomeCompletoELF(NewELFName).Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' Full paths are compared case-insensitively, so a file already in the device folder is
        ' not copied onto itself. Copy overwrites an older copy, and FileName then points at the
        ' copy for every later step.
        If Not String.Equals(IO.Path.GetFullPath(FileName), IO.Path.GetFullPath(deviceElf), StringComparison.OrdinalIgnoreCase) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(deviceElf))
            IO.File.Copy(FileName, deviceElf, True)
            FileName = deviceElf
        End If
        ' These controls stay disabled while the ELF loads and validates, and are restored at the
        ' end on both the success and the failure path.
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        ButtonElfOriented.Enabled = False
        ButtonLoadElf.Enabled = False
        CambiaVariabileID.Enabled = False
        Toolbarmain.Visible = False

        ' Any previous ElfClass is disposed before the new one is created, so only one ELF stays
        ' loaded in the form.
        If elfo IsNot Nothing Then
            elfo.Dispose()
            elfo = Nothing
        End If
        elfo = New ElfClass
        Dim ProjectKey As [String] = ""
        Dim IntegritaRispettata As Boolean = False
        Dim crc32 As Long

        ' The load uses the device's excluded prefixes, included-range setting, address ranges and
        ' array-grouping flag, so the symbols found depend on the device configuration.
        Dim ritorno As Boolean = elfo.LoadElfForValidation(SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag, FileName, ActiveDevice.CurrentDevice.GetExcludedPrefixesList, ActiveDevice.CurrentDevice.GetUseIncludedAddressRangesList, ActiveDevice.CurrentDevice.GetAddressRangesList(False), ActiveDevice.CurrentDevice.Get_ArrayGroupingFlag(ActiveDevice.CurrentDevice.DeviceDataSet), "", 0, ProjectKey, crc32)
        If ritorno Then
            AssegnaVariabileInDtb(SharedVars.MyRemotable32AgentInterfaceObj, ActiveDevice.CurrentDevice, elfo, FileName, SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
            ' ELFESTExists set here is one of the conditions for re-enabling CambiaVariabileID at
            ' the end.
            ActiveDevice.CurrentDevice.ELFESTExists = True
            If CalibrationImporter.SelectElfVariable(NewELFName, True) Then

                ' ELFData is changed only after SelectElfVariable accepts the ELF. Each change
                ' also sets LogicallyDeclaredChangeFlag, so closing offers a save even if nothing
                ' else was edited.
                If oldELFName <> NewELFName Then
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFName") = NewELFName
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
                If oldELFDate <> NewELFDate Then
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate") = DataFormattata(FileDateTime(FileName))
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If

                ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()

                ' IntegritaRispettata is passed in here and again in the second run below.
                ElfValidationWorkflow.RunWithControlsDisabled(FileName, False, "", IntegritaRispettata)

                ActiveDevice.CurrentDevice.NomeDesAttivo = ""
                'senza queste chiamate non aggiorna la discrepanza sull'header
                CalibrationImporter.RefreshDiscrepancyState()
                ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannels(True, True)

                ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()

                CalibrationValidationUi.UpdateValidationTabIcons()

                ' This second validation runs after the channel contents and the stored validation
                ' states have been refreshed.
                ElfValidationWorkflow.RunWithControlsDisabled(FileName, False, "", IntegritaRispettata)
                ' The device file and database are written only when the ELF name or date differs
                ' from what was stored before.
                If oldELFName <> NewELFName Or oldELFDate <> NewELFDate Then
                    SharedVars.JalvaNoObj.SetDtbDescription(SharedVars.MyRemotableDatabaseManagementInterfaceObj, ActiveDevice.CurrentDevice.IndiceDevice, ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue)
                    SharedVars.JalvaNoObj.SetDtbElfEstName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, ActiveDevice.CurrentDevice.IndiceDevice, NewELFName)
                    DescrizioneDiTabCan.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue
                    ActiveDevice.CurrentDevice.AggiornaDescrizioneDevice(ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue)
                    SharedVars.JalvaNoObj.SetDtbDescription(SharedVars.MyRemotableDatabaseManagementInterfaceObj, ActiveDevice.CurrentDevice.IndiceDevice, ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue)

                    Dim isEncrypted As Boolean = False
                    Dim NewPassword As Boolean = False
                    ' The current encryption state is read first so the rewrite below keeps the
                    ' device encrypted or plain as it was.
                    SharedVars.JalvaNoObj.GetDevice_IsEncrypted(ActiveDevice.CurrentDevice.IndiceDevice, isEncrypted, NewPassword)

                    SharedVars.JalvaNoObj.MyWrite_DEVICE_MACRO_DIRECT(SharedVars.MyRemotableDatabaseManagementInterfaceObj, ActiveDevice.CurrentDevice.DeviceDataSet, SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice), isEncrypted, False, "", False, "", False, False)

                    Dim DeviceDataTableLocal As DataTable
                    ' After the device list is reloaded from file, row positions can change, so
                    ' the loop below finds the device again.
                    DeviceDataTableLocal = SharedVars.JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, WindowMessageStateModule.GetWindowCaption(), False, False, True)

                    ' The match needs the upper-cased DeviceName, the new ELF name and a negative
                    ' ChildrenCount. Its row position becomes IndiceDevice and the full path is
                    ' rebuilt from it. If no row matches, the old index is kept.
                    For i As Integer = 0 To SharedVars.JalvaNoObj.deviceListDataSet.Tables("Devices").Rows.Count - 1
                        If UCase(CStr(SharedVars.JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(i)("DeviceName"))) = ActiveDevice.CurrentDevice.NomeBaseDeviceCorrente Then
                            If UCase(CStr(SharedVars.JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(i)("ELFName"))) = NewELFName Then
                                If CInt(SharedVars.JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) < 0 Then

                                    ActiveDevice.CurrentDevice.IndiceDevice = i
                                    ActiveDevice.CurrentDevice.FullPathDeviceNameWithOrWithoutMultiDeviceId = SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(i)

                                    Exit For

                                End If
                            End If
                        End If
                    Next
                    ' The file was just written, so pending changes are accepted and the flag
                    ' cleared; closing then does not prompt again for this change.
                    ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = False

                    ' Called with the index found by the loop above.
                    ResetMainDeviceAndNotify(SharedVars.MyRemotableDatabaseManagementInterfaceObj, ActiveDevice.CurrentDevice.IndiceDevice)

                    ' The display, calibration, memory and oscilloscope views are asked to reload
                    ' because the device file has changed.
                    ECTDeviceChangeNotification.ReloadRequest_To_Display()
                    ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
                    ECTDeviceChangeNotification.ReloadRequest_To_Memory()
                    ECTDeviceChangeNotification.ReloadRequest_To_Oscilloscope()

                End If

                RefreshElfState()
                ' the Descriptors tab's commands follow the ELF now bound (Import from A2L, Add)
                CalibrationImporter.UpdateDescriptorButtons()
                CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If

            SelectAndValidateElf = True
        End If

        Me.Enabled = True
        Me.Cursor = Cursors.Default


        ButtonElfOriented.Enabled = ControlRegistry.AbilitaRibbonBar
        ButtonLoadElf.Enabled = ControlRegistry.AbilitaRibbonBar
        ' CambiaVariabileID also needs a loaded ELF, so it stays disabled after a failed load.
        CambiaVariabileID.Enabled = ControlRegistry.AbilitaRibbonBar And ActiveDevice.CurrentDevice.ELFESTExists And Not (elfo Is Nothing)
        Toolbarmain.Visible = True

    End Function

    ''' <summary>
    ''' The reset request goes out only when ResetMainDevice reports success for device index m on
    ''' the given interface.
    ''' </summary>
    Public Sub ResetMainDeviceAndNotify(e As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, m As Int32)
        If SharedVars.JalvaNoObj.ResetMainDevice(e, m) Then
            EvneZa.Reset_Main_Device_Request(5)
        End If

    End Sub


    Private Sub OnSaveMenuItemClick(sender As Object, e As EventArgs) Handles salvaToolStripMenuItem.Click

        CalibrationImporter.SaveDeviceDatabase()

    End Sub

    ''' <summary>
    ''' Each bit-rate box handles both TextChanged and SelectedIndexChanged, so typed values and
    ''' list picks sync the same way. HighlightDifferingRates runs after the sync so it compares the
    ''' updated values.
    ''' </summary>
    Private Sub BitRate_Kernel_TextChanged(sender As Object, e As EventArgs) Handles BitRate_Kernel.TextChanged

        SyncKernelBitRates()
        HighlightDifferingRates()

    End Sub

    Private Sub BitRate_Kernel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BitRate_Kernel.SelectedIndexChanged

        SyncKernelBitRates()
        HighlightDifferingRates()

    End Sub

    Private Sub DataBitRate_Kernel_TextChanged(sender As Object, e As EventArgs) Handles DataBitRate_Kernel.TextChanged

        SyncKernelDataBitRate()
        HighlightDifferingRates()

    End Sub

    Private Sub DataBitRate_Kernel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DataBitRate_Kernel.SelectedIndexChanged

        SyncKernelDataBitRate()
        HighlightDifferingRates()

    End Sub

    ''' <summary>
    ''' The application-side boxes follow the same pattern as the kernel ones, using
    ''' ApplyLineBitRates and ApplyDataBitRate.
    ''' </summary>
    Private Sub BitRate_App_TextChanged(sender As Object, e As EventArgs) Handles BitRate_App.TextChanged

        ApplyLineBitRates()
        HighlightDifferingRates()

    End Sub

    Private Sub BitRate_App_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BitRate_App.SelectedIndexChanged

        ApplyLineBitRates()
        HighlightDifferingRates()

    End Sub

    Private Sub DataBitRate_App_TextChanged(sender As Object, e As EventArgs) Handles DataBitRate_App.TextChanged

        ApplyDataBitRate()
        HighlightDifferingRates()

    End Sub

    Private Sub DataBitRate_App_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DataBitRate_App.SelectedIndexChanged

        ApplyDataBitRate()
        HighlightDifferingRates()

    End Sub


    ''' <summary>
    ''' The exit code is set before Close so it is already in place when the closing code reads it.
    ''' </summary>
    Private Sub OnExitButtonClick(sender As Object, e As EventArgs) Handles BackToDeviceList.Click

        EditorStartup.ExitCodeAfterClosing = IxdeLioExitCode.Ok
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns False only when the user cancels the save prompt. Either pending DataSet changes or
    ''' LogicallyDeclaredChangeFlag triggers the prompt.
    ''' </summary>
    Public Function ConfirmSaveAndPrepareClose() As Boolean
        If ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True Then
            If CalibrationImporter.SaveDevicesOnXmlAndOrDataBaseAndSave() = MsgBoxResult.Cancel Then
                Return False
            End If

        End If

        ' The debug message carries the tick count in seconds.
        SendDebugMessage(3, "SAVESC0" & Str(My.Computer.Clock.TickCount / 1000))
        CalibrationImporter.IsValidated = True

        ' Changes are accepted before Dispose, so the data set no longer reports HasChanges.
        ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
        ActiveDevice.CurrentDevice.DeviceDataSet.Dispose()


        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = False
        ' Channels are marked unbound, and the importer's init flags and views are reset so the
        ' next device starts from a clean state.
        ControlRegistry.EditorFlagChannelsBound = False

        CalibrationImporter.ResetInitFlags()
        CalibrationImporter.RefreshAllNavigators()
        CalibrationImporter.ResetScalingsBound()
        CalibrationImporter.RefreshScalings()
        CalibrationImporter.RefreshIncrements()
        CalibrationImporter.RefreshValueList()
        CalibrationImporter.RefreshMemoryMap()

        ' The loaded ELF is released last, after the views that may read it have been refreshed.
        If elfo IsNot Nothing Then
            elfo.Dispose()
            elfo = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Only the channel, virtual-channel and calibration tabs get their column layout applied and
    ''' their property bar refreshed; the ELF and Groups tabs do nothing.
    ''' </summary>
    Private Sub OnMainTabSelectedChanged(sender As Object, e As EventArgs) Handles MainTabs.SelectedIndexChanged

        Dim local_indice As String = CType(sender, System.Windows.Forms.TabControl).SelectedTab.Name

        Select Case local_indice

            Case "TabPageELF"

            Case "TabPageChannels"

                CalibrationImporter.ApplyColumnLayout(ControlRegistry.GetChannels().CHANNELS_ALL, Me)

                ControlRegistry.GetChannels().ChannelsBar.PropertyControlRefresh()

            Case "TabPageVirtualChannels"

                CalibrationImporter.ApplyColumnLayout(ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_ALL, Me)

                ControlRegistry.GetVirtualChannels().VirtualChannelsBar.PropertyControlRefresh()

            Case "TabPageCalibrations"

                CalibrationImporter.ApplyColumnLayout(ControlRegistry.GetValues().VALUES_ALL, Me)

                ControlRegistry.GetValues().ValuesBar.PropertyControlRefresh()

            Case "TabPageGroups"


        End Select

    End Sub


    Public Sub UpdateTopRowHeight()


        ' In VB, CInt(True) is -1. When ElfOriented is False, Not gives True, -1 * 60 = -60, and
        ' Abs makes 60. When ElfOriented is True the product is 0, which hides the top row.
        ContenitorePrimaPagina.RowStyles().Item(0).Height = Math.Abs(CInt(Not ActiveDevice.CurrentDevice.ElfOriented) * 60)

    End Sub


End Class
End Namespace
