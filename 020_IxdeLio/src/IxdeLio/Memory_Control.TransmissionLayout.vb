' Switches the memory-area editor's layout between software categories and transmission types, and
' handles changes of the mode combo box. A mode change goes from
' OnModeComboBoxSelectedIndexChanged into ModeComboBox_SelectedIndexChanged_Code. That method may
' ask the user for an extension, writes the new CalibrationType into the current MemoryMap row,
' reloads the grid and record values, and then calls ApplySoftwareCategoryLayout followed by
' AdjustParametersBasedOnTransmissionType. The first sets which tabs and checkboxes are shown for
' each category. The second shows the flashing panels for the transmission type that
' ConversionCodes maps from ToDeviceViaComboBox, then checks the external application path. Both
' layout methods stop early when there are no memory areas, and the mode handler is detached
' whenever the code itself resets the combo box.
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.LorneNex
Imports IxneLor.FormAndControlModule
Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Refreshes the importer's change flag, then updates the validated column; it is called after
    ''' a mode change has rebuilt the grid data.
    ''' </summary>
    Private Sub ResetMemoryAreaState()
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        UpdateValidatedColumn()
    End Sub
    ''' <summary>
    ''' Sets tab and checkbox visibility for a category code e;
    ''' ModeComboBox_SelectedIndexChanged_Code passes the selected SoftwareCategory here, so e is
    ''' the combo index. Cases 2 and 4 give the same layout, and case 3 differs from them only by
    ''' showing XA_ResetECUAddress and LabelReset.
    ''' </summary>
    Private Sub ApplySoftwareCategoryLayout(ByVal e As Integer)
        ' With no memory areas the whole tab container is hidden and the rest is skipped, so no
        ' tab or checkbox state is set for an empty map.
        TabControl_Main_Container.Visible = _memoryAreaManager.MemoryAreaCount > 0
        If _memoryAreaManager.MemoryAreaCount = 0 Then Exit Sub
        Select Case e
            ' -1 means nothing is selected: the three tabs are hidden while every other control
            ' keeps its previous state.
            Case -1
                SetTabVisible(Tab_CalibrationEditing, False)
                SetTabVisible(Tab_MainCalibrationParameters, False)
                SetTabVisible(Tab_Flashing, False)
            ' Only category 1 shows Tab_MainCalibrationParameters and
            ' MainCalibrationParametersGroup.
            Case 1
                SetTabVisible(Tab_CalibrationEditing, True)
                SetTabVisible(Tab_MainCalibrationParameters, True)
                SetTabVisible(Tab_Flashing, True)
                MainCalibrationParametersGroup.Visible = True
                BinaryBox.Visible = True
                ReadableByApplicationCheck.Visible = True
                EditableBox.Visible = True
                ReadOnlyBox.Visible = True
                ' The read-only box and the mode combo follow the Abilita_RefreshMappa flag, while
                ' ID_Extension stays read-only and disabled in every numbered case.
                ReadOnlyBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
                XA_ResetECUAddress.Visible = False
                LabelReset.Visible = False
                ID_Extension.ReadOnly = True
                ID_Extension.Enabled = False
                ModeComboBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
            Case 3
                SetTabVisible(Tab_CalibrationEditing, True)
                SetTabVisible(Tab_MainCalibrationParameters, False)
                SetTabVisible(Tab_Flashing, True)
                MainCalibrationParametersGroup.Visible = False
                BinaryBox.Visible = True
                ReadableByApplicationCheck.Visible = True
                EditableBox.Visible = True
                ReadOnlyBox.Visible = True
                ReadOnlyBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
                XA_ResetECUAddress.Visible = True
                LabelReset.Visible = True
                ID_Extension.ReadOnly = True
                ID_Extension.Enabled = False
                ModeComboBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
            Case 2
                SetTabVisible(Tab_CalibrationEditing, True)
                SetTabVisible(Tab_MainCalibrationParameters, False)
                SetTabVisible(Tab_Flashing, True)
                MainCalibrationParametersGroup.Visible = False
                BinaryBox.Visible = True
                ReadableByApplicationCheck.Visible = True
                EditableBox.Visible = True
                ReadOnlyBox.Visible = True
                ReadOnlyBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
                XA_ResetECUAddress.Visible = False
                LabelReset.Visible = False
                ID_Extension.ReadOnly = True
                ID_Extension.Enabled = False
                ModeComboBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
            Case 4
                SetTabVisible(Tab_CalibrationEditing, True)
                SetTabVisible(Tab_MainCalibrationParameters, False)
                SetTabVisible(Tab_Flashing, True)
                MainCalibrationParametersGroup.Visible = False
                BinaryBox.Visible = True
                ReadableByApplicationCheck.Visible = True
                EditableBox.Visible = True
                ReadOnlyBox.Visible = True
                ReadOnlyBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
                XA_ResetECUAddress.Visible = False
                LabelReset.Visible = False
                ID_Extension.ReadOnly = True
                ID_Extension.Enabled = False
                ModeComboBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
            ' Any other value, 0 included, shows the flashing tab but not the other two, hides the
            ' category checkboxes, and unlike the numbered cases lets ID_Extension be enabled when
            ' Abilita_RefreshMappa is set.
            Case Else
                SetTabVisible(Tab_CalibrationEditing, False)
                SetTabVisible(Tab_MainCalibrationParameters, False)
                SetTabVisible(Tab_Flashing, True)
                MainCalibrationParametersGroup.Visible = False
                BinaryBox.Visible = False
                ReadableByApplicationCheck.Visible = False
                EditableBox.Visible = False
                ReadOnlyBox.Visible = False
                ReadOnlyBox.Enabled = False
                EditableBox.Visible = False
                XA_ResetECUAddress.Visible = False
                LabelReset.Visible = False
                ID_Extension.ReadOnly = True
                ID_Extension.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
                ModeComboBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
        End Select
        ' Both checkboxes are enabled only when a mode above index 0 is selected and
        ' Abilita_RefreshMappa is set; And evaluates both operands. Any exception is printed
        ' through SuperDebugPrintError rather than stopping the layout.
        Try
            ReadableByApplicationCheck.Enabled = ((ModeComboBox.SelectedIndex > 0) And DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa)
            EditableBox.Enabled = ((ModeComboBox.SelectedIndex > 0) And DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa)
        Catch ex As System.Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the DotNetBar tab item's Visible property to m.
    ''' </summary>
    Private Sub SetTabVisible(ByVal e As DevComponents.DotNetBar.TabItem, ByVal m As Boolean)
        If m = True Then
            e.Visible = True
        Else
            e.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the flashing panels that match the transmission type selected in ToDeviceViaComboBox,
    ''' plus the S-record tab and the S19 option. CalibrationType only decides, together with
    ''' ReadableByApplicationCheck, whether the calibration editing tab is shown.
    ''' </summary>
    Public Sub AdjustParametersBasedOnTransmissionType(ByVal CalibrationType As Integer)
        ' A validated calibration keeps its layout untouched; nothing below runs.
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
        If _memoryAreaManager.MemoryAreaCount = 0 Then
            TabControl_Main_Container.Visible = False
            Exit Sub
        End If
        ' Without a transmission selection the method stops before touching the flashing layout or
        ' validating the external application path.
        If ToDeviceViaComboBox.SelectedIndex < 0 Then Exit Sub
        'Abilitazione Apertura Pagine
        SetTabVisible(Tab_CalibrationEditing, DeviceCalibration.CalibrationImporter.IsKnownMode(CalibrationType) And ReadableByApplicationCheck.Checked)
        'Abilitazione Layout Flashing
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Visible = False
        ' Both external-application layouts start hidden and are shown again only by transmission
        ' types 2 and 4.
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Visible = False
        Dim index As Short
        ' ConversionCodes turns the combo position into a transmission type; a negative result
        ' hides all three panels and collapses their rows of the flashing layout to 0.
        Dim TransmissionType As Integer = DeviceCalibration.CalibrationImporter.ConversionCodes(ToDeviceViaComboBox.SelectedIndex)
        If TransmissionType < 0 Then
            TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = False
            TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 0
            TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
            TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 0
            TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
            TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 0
        Else
            ' The numeric type is copied into ToDeviceViaBox; type 2, for example, shows as "2".
            index = CShort(TransmissionType)
            ToDeviceViaBox.Text = CStr(index)
            ' Each case shows at most one of the new-kernel, old-kernel and application panels,
            ' sets its row height to 100 and collapses the other rows to 0. Types above 5 match no
            ' case and leave the panels as they were.
            Select Case TransmissionType
                Case 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 100
                    ' For type 0 the flashing tab is shown only when the mode combo index is 1 to
                    ' 4, so index 0 or no selection hides it.
                    Select Case ModeComboBox.SelectedIndex
                        Case 1, 2, 3, 4
                            SetTabVisible(Tab_Flashing, True)
                        Case Else
                            SetTabVisible(Tab_Flashing, False)
                    End Select
                ' Type 1 uses the old-kernel panel and shows the flashing tab.
                Case 1
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 100
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 0
                    SetTabVisible(Tab_Flashing, True)
                ' Type 2 shows the new-kernel panel with the flash-code layout and only its
                ' standard row, at height 40. Columns 2 and 3 of the parameters layout are
                ' collapsed to width 0.
                Case 2
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 0
                    NK_FlashCode_layout.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Visible = True

                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles(2).Width = 0 ' nascondo
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles(3).Width = 0
                    ' These tooltips use the _HDR text keys, while type 4 uses the plain keys and
                    ' also sets the tooltip for the positive-return-values field.
                    _toolTip.SetToolTip(ExternalApplicationFileName, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONFILENAME_HDR", Nothing))
                    _toolTip.SetToolTip(ExternalApplicationParameters, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONPARAMETERS_HDR", Nothing))


                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles(0).Height = 40  'STANDARD
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles(1).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles(2).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 100
                    SetTabVisible(Tab_Flashing, True)
                ' Types 3 and 5 hide every flashing panel and the flashing tab itself.
                Case 3
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 0
                    SetTabVisible(Tab_Flashing, False)
                ' Type 4 reuses the new-kernel panel without the flash-code layout. The standard
                ' row is collapsed, rows 1 and 2 get height 25 each, parameter columns 2 and 3 are
                ' widened to 300 and 20, and the panel is docked to fill.
                Case 4
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles(2).Width = 300 ' visualizzo
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles(3).Width = 20
                    _toolTip.SetToolTip(ExternalApplicationFileName, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONFILENAME", Nothing))
                    _toolTip.SetToolTip(ExternalApplicationParameters, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONPARAMETERS", Nothing))
                    _toolTip.SetToolTip(ExternalApplicationPositiveReturnValues, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONPOSITIVERETURNVALUES", Nothing))
                    NK_FlashCode_layout.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles(0).Height = 0 ' 'STANDARD = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles(1).Height = 25 'OBBLIGA
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles(2).Height = 25 'PARAMETRI
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Dock = DockStyle.Fill
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = True
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 100
                    SetTabVisible(Tab_Flashing, True)
                Case 5
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(2).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(1).Height = 0
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = False
                    TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles(0).Height = 0
                    SetTabVisible(Tab_Flashing, False)
            End Select
        End If
        'Visibilità tab S19
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            ' For ELF-oriented devices the S-record tab appears only when memory areas exist; for
            ' other devices it is hidden here.
            Tab_SRecord.Visible = (_memoryAreaManager.MemoryAreaCount > 0)
        Else
            SetTabVisible(Tab_SRecord, False)
        End If
        ' The S19 copy option is shown only for transmission type 2; a negative type or any other
        ' type hides it.
        If ToDeviceViaComboBox.SelectedIndex >= 0 Then
            Dim tt As Integer = DeviceCalibration.CalibrationImporter.ConversionCodes(ToDeviceViaComboBox.SelectedIndex)
            If tt < 0 Then
                AutomaticallyCreateS19CopyOfHdrCptFile.Visible = False
            Else
                Select Case tt
                    Case 2
                        AutomaticallyCreateS19CopyOfHdrCptFile.Visible = True
                    Case Else
                        AutomaticallyCreateS19CopyOfHdrCptFile.Visible = False
                End Select
            End If
        End If
        ' Editing of the three external-application fields follows Abilita_RefreshMappa whatever
        ' the transmission type. The path is then checked so the file-name box colour matches the
        ' current selection.
        ExternalApplicationFileName.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
        ExternalApplicationParameters.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
        ExternalApplicationPositiveReturnValues.Enabled = DeviceEditorControlRegistry.ControlRegistry.Abilita_RefreshMappa
        ValidateExternalApplicationPath()
    End Sub
    'end AdjustParametersBasedOnTransmissionType
    Private Sub ValidateExternalApplicationPath()
        ' ris starts False and is passed to VerificaCorrettezzaApplicazioneEsterna as its result
        ' argument. With no selection or a negative type no check runs, and the box turns red.
        Dim ris As Boolean = False
        Dim TransmissionType As Integer = -1
        If ToDeviceViaComboBox.SelectedIndex >= 0 Then TransmissionType = DeviceCalibration.CalibrationImporter.ConversionCodes(ToDeviceViaComboBox.SelectedIndex)
        If TransmissionType >= 0 Then MemoryAreaClass.VerificaCorrettezzaApplicazioneEsterna(ExternalApplicationFileName.Text, TransmissionType, ris)

        ' White marks a path accepted for the current type; red marks anything else, including a
        ' missing selection.
        If ris Then
            ExternalApplicationFileName.BackColor = Color.White
        Else
            ExternalApplicationFileName.BackColor = Color.Red
        End If
    End Sub
    'end ValidateExternalApplicationPath
    '
    Private Sub OnModeComboBoxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Changes are ignored until the device database is open and checked, and also while the
        ' calibration is validated.
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
        ' The combo index is cast straight to SoftwareCategory, so item positions must match the
        ' enum values; no selection gives -1.
        Dim softwareTypeComboIndex As LandaVik.LorneNex.SoftwareCategory = CType(ModeComboBox.SelectedIndex, LandaVik.LorneNex.SoftwareCategory)
        ModeComboBox_SelectedIndexChanged_Code(softwareTypeComboIndex)
    End Sub
    ''' <summary>
    ''' Applies a new software category to the current memory-area record. A change to
    ''' ParameterByPercentage or BinaryFile first needs an extension from the user. Cancelling or
    ''' rejecting it restores the previous category in the combo box and exits without writing
    ''' anything.
    ''' </summary>
    Public Sub ModeComboBox_SelectedIndexChanged_Code(ByVal softwareTypeComboIndex As LandaVik.LorneNex.SoftwareCategory)
        ' The record's stored CalibrationType is both the category to compare against and the one
        ' restored on cancel.
        Dim MemRow As DataRow = _memoryAreaManager.GetCurrentMemoryAreaRecord()
        Dim currentCategory As LandaVik.LorneNex.SoftwareCategory = CType(CInt(MemRow("CalibrationType")), LandaVik.LorneNex.SoftwareCategory)
        Dim calibrationName As String = CStr(MemRow("ID"))
        Dim extensionValue As String
        Dim PreString As String
        Dim FlagAnnullamento As Boolean
        If softwareTypeComboIndex <> currentCategory Then
            Select Case softwareTypeComboIndex
                Case SoftwareCategory.ParameterByPercentage

                    extensionValue = ""
                    ' PromptForNewExtension returns True only when the user picked a row; the
                    ' chosen extension is put into ID_Extension and bound back into the current
                    ' MemoryMap row.
                    If PromptForNewExtension(extensionValue) Then
                        ID_Extension.Text = extensionValue
                        DeviceCalibration.CalibrationImporter.BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(_currentRowIndex), ID_Extension, False, "", False, False)
                    Else
                        ' The handler is detached while the old index is restored, so resetting
                        ' the combo does not re-enter this method, and it is attached again before
                        ' leaving.
                        RemoveHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                        ModeComboBox.SelectedIndex = currentCategory
                        AddHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                        Exit Sub
                    End If
                Case SoftwareCategory.BinaryFile

                    Dim prmList(-1) As String
                    ' The input box is seeded with the record's ID and given a set of letters and
                    ' digits; FlagAnnullamento comes back True when the user cancels, which
                    ' reverts the combo in the same detached way.
                    PreString = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 36, prmList, calibrationName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890", FlagAnnullamento, False)
                    If FlagAnnullamento Then
                        RemoveHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                        ModeComboBox.SelectedIndex = currentCategory
                        AddHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                        Exit Sub
                    Else
                        ' An empty answer reverts like a cancel. A non-empty one is rejected when
                        ' TestExtensionAlreadyInUse reports it taken, and the
                        ' MEMORYMAP_BIN_EXTENSION_ALREADY_USED message is shown with the extension
                        ' as its parameter.
                        If PreString <> "" Then
                            If DeviceCalibration.CalibrationImporter.TestExtensionAlreadyInUse("", PreString) Then
                                ReDim prmList(0)
                                prmList(0) = PreString
                                Dim MessaggioAlert As String = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "MEMORYMAP_BIN_EXTENSION_ALREADY_USED", prmList)
                                AlertOk(Me, MessaggioAlert)
                                RemoveHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                                ModeComboBox.SelectedIndex = currentCategory
                                AddHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                                Exit Sub
                            Else
                                ID_Extension.Text = PreString
                                DeviceCalibration.CalibrationImporter.BindTextBoxValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows(_currentRowIndex), ID_Extension, False, "", False, False)
                            End If
                        Else
                            RemoveHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                            ModeComboBox.SelectedIndex = currentCategory
                            AddHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged
                            Exit Sub
                        End If
                    End If
            End Select
        End If
        ' Only a real selection is written; the -1 of an empty combo never reaches the record.
        If softwareTypeComboIndex >= 0 And softwareTypeComboIndex <> currentCategory Then
            WriteCalibrationTypeToRecord(MemRow, softwareTypeComboIndex)
        End If
        ' Or evaluates all three operands, so both device checks run on every call, even when the
        ' category changed. The reload happens if the category changed or if either check returns
        ' False.
        If softwareTypeComboIndex <> currentCategory Or Not DeviceContext.ActiveDevice.CurrentDevice.CheckIfCalibrationExtensionMatchesTheCalibrationTypeAndIfItDoesNotSetItToPredefinedValuesInDb(MemRow) Or Not DeviceContext.ActiveDevice.CurrentDevice.IfMemoryAreaIsIsNotACalibrationAndCheckAndResetCalibrationOnlyParameters(MemRow) Then
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            ' ApplicationCode areas are forced read-only; every other category clears the box.
            If softwareTypeComboIndex = SoftwareCategory.ApplicationCode Then
                ReadOnlyBox.Checked = True
            Else
                ReadOnlyBox.Checked = False
            End If
            ' Order: rebuild the grid data, refresh the change state and validated column, then
            ' call LeggiValoriRecordMemoryMap for the record values.
            InitializeMemoryMapControlDataAndMainGrid(False)
            ResetMemoryAreaState()
            LeggiValoriRecordMemoryMap()
        End If
        ' Both layouts are refreshed on every call, even when nothing changed, with the category
        ' passed as their integer case selector.
        ApplySoftwareCategoryLayout(softwareTypeComboIndex)
        AdjustParametersBasedOnTransmissionType(softwareTypeComboIndex)
    End Sub
    'end ModeComboBox_SelectedIndexChanged_Code
    '
    Private Sub WriteCalibrationTypeToRecord(ByVal rr As DataRow, ByVal new_calibrationType As LandaVik.LorneNex.SoftwareCategory)
        Dim dummyColor As Color = Color.White
        Dim loc_flagInitialSetting As Boolean = True
        DeviceCalibration.CalibrationImporter.SaveTextValue(rr, "CalibrationType", CStr(new_calibrationType), True, dummyColor, loc_flagInitialSetting, False, False)
    End Sub
    'end WriteCalibrationTypeToRecord
    '
    Private Function PromptForNewExtension(ByRef newExtension As String) As Boolean
        ' newExtension is cleared first, so a cancelled dialog returns an empty string along with
        ' False.
        newExtension = ""
        ' Each map entry later becomes one list row pairing an extension with its descriptor ID.
        Dim extensionMap As Dictionary(Of String, String) = BuildCalibrationExtensionMap()
        Dim listForm As New IxneLor.FrmListaStringhePlain()
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, listForm, "frmListaStringhePlain", True)
        listForm.InizializzaRicerca(VoceDiDatabaseMenu(SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
        listForm.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_DESCRIPTOR_EXTENSION", Nothing)
        ' Single selection with a cancel button; My_Record stays Nothing unless the user picks a
        ' row, and that decides the return value.
        listForm.My_CancelVisibility = True
        listForm.My_MultiSelectFlag = False
        listForm.My_RecordsCount = 0
        listForm.My_Record = Nothing
        listForm.My_List = New DataTable()
        listForm.My_Rowfilter = ""
        listForm.My_List.Columns.Add(AggiungiCampo("Extension", 10, Nothing))
        listForm.My_List.Columns.Add(AggiungiCampo("DescriptorID", 10, Nothing))
        Dim previousDialogState As Boolean
        For Each pair As KeyValuePair(Of String, String) In extensionMap
            Dim newRow As DataRow = listForm.My_List.NewRow()
            newRow("Extension") = pair.Key
            newRow("DescriptorID") = pair.Value
            listForm.My_List.Rows.Add(newRow)
        Next
        listForm.My_ColumnNameToSort = "Extension"
        ' A 2 by 2 array: each row holds a column name and its localized header.
        listForm.My_ColumnNamesToShowInTheVariableList = New String(1, 1) {}
        listForm.My_ColumnNamesToShowInTheVariableList(0, 0) = "Extension"
        listForm.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "EXTENSION_DECLARED_IN_DESCRIPTOR", Nothing)
        listForm.My_ColumnNamesToShowInTheVariableList(1, 0) = "DescriptorID"
        listForm.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "DESCRIPTOR_ID", Nothing)
        listForm.CaricaValori()
        ' The global dialog flag is raised for the modal dialog and then restored to its earlier
        ' value rather than cleared, so an outer dialog that had set it keeps it set.
        previousDialogState = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        listForm.ShowDialog(SharedVars.CurrentForm)
        SharedVars.extern_DialogIsActive = previousDialogState
        ' Only the first selected record is read, and the form is disposed on both paths.
        If listForm.My_Record IsNot Nothing Then
            newExtension = CStr(listForm.My_Record(0)("Extension"))
            listForm.Dispose()
            Return True
        Else
            listForm.Dispose()
            Return False
        End If
    End Function
    'end PromptForNewExtension

End Class
End Namespace
