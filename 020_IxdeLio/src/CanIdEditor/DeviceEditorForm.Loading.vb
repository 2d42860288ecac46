' Startup sequence of the device editor form, run from its Load event. A device index set outside
' the form selects one of two modes. In edit mode the device database is opened, checked, shown in
' the CAN id fields and calibration views, and passed through ELF validation. In export mode the
' device is opened, written as XML in code page 1252, and the process exits without showing the
' editor. Each failure path sets an exit code on EditorStartup and ends the process with
' Environment.Exit, so the later steps can assume ActiveDevice.CurrentDevice is loaded and valid.
Imports System.IO
Imports BRISATIXDbClassLibrary.IxdeLioSharedEnumsModule
Imports System.Data
Imports BRISATIXDbClassLibrary
Imports LandaVik.StringModule
Imports AlreTec

Imports LandaVik

Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule

Imports BRISATIXDbClassLibrary.ZenbeDor
Imports GallaNor.CommonModuleAC

Imports IxdeLio.Generico
Imports DeviceEditorHost
Imports Startup
Imports DeviceCalibration
Imports DeviceEditor.Validation
Imports Helpers
Imports DeviceEditorControlRegistry
Imports DeviceContext
Imports ElfSymbolValidation

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles Form.Load: runs every startup step in a fixed order, and any step that fails ends
    ''' the whole process instead of returning.
    ''' </summary>
    Private Sub HandleFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim fixedErrorsTitle As String
        ' The form is registered as the current descriptor before InitializeApplication and
        ' InitializeForm run.
        EditorStartup.CurrentDescriptor = Me
        StartupModule.InitializeApplication()
        Me.Icon = My.Resources.memory
        ' WinForms double buffering, with all painting done in WM_PAINT, to reduce flicker while
        ' the many controls are populated.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)

        ' Passed by reference to AskSaveAfterCorrection; if it comes back True, the checksum check
        ' near the end of load is skipped.
        Dim DidntLoadOk As Boolean = False

        UpdateCanIsoHandledFlag()

        EditorStartup.InitializeForm(Me)

        ResetSessionFlags()

        ConfigureMenusAndTooltips()

        TestButton.Visible = CheckDev()

        Dim DeviceDB_PhysicalPath As String
        Dim filePath As String
        'Leggiamo argomenti comando

        If extern_shared_DeviceIndex_To_Load > -1 Then
            ' OpenDeviceByIndex has already set EditorStartup.ExitCode on failure, so the exit
            ' reports the specific reason.
            If Not OpenDeviceByIndex(extern_shared_DeviceIndex_To_Load) Then
                Environment.Exit(EditorStartup.ExitCode)
                End
            End If
        ElseIf extern_shared_DeviceIndex_To_Export1252 > -1 Then
            If Not OpenDeviceByIndex(extern_shared_DeviceIndex_To_Export1252) Then
                Environment.Exit(EditorStartup.ExitCode)
                End
            End If

            ' Export target is the device's full ELF-form path with any multi-device suffix
            ' removed.
            filePath = BRISATIXDeviceFunctions.CleanMultiDeviceSuffix(SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(extern_shared_DeviceIndex_To_Export1252))

            ' When SaveXmlFile returns False, the process exits with Ok and nothing is written.
            If SaveXmlFile(filePath) Then

                Try

                    Dim XMLClassObj As New XMLClass
                    Dim ChecksumHasBeenFixedAtSaveTime As Boolean = False
                    Dim ExceptionOnReadBackMessage As String = ""
                    Dim ExceptionIsReadBack As Boolean = False
                    Dim FatalExceptionWhileWriting As Boolean = False
                    ' Writes the device DataSet using Windows code page 1252; the ByRef flags
                    ' receive extra results from the writer but are not read afterwards.
                    If XMLClassObj.Write_DATABASE_AS_XML_TO_FILESYSTEM_With_Encoding(filePath, ActiveDevice.CurrentDevice.DeviceDataSet, 1252, False, "", ChecksumHasBeenFixedAtSaveTime, ExceptionOnReadBackMessage, ExceptionIsReadBack, FatalExceptionWhileWriting) Then

                        Dim stArr As String() = {System.IO.Path.GetFileName(filePath), filePath}
                        CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, vbOKOnly, 240, stArr)
                        EditorStartup.ExitCode = IxdeLioExitCode.Ok
                        Environment.Exit(EditorStartup.ExitCode)

                    Else
                        Dim stArr As String() = {System.IO.Path.GetFileName(filePath), filePath}
                        CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, vbOKOnly, 241, stArr)
                        EditorStartup.ExitCode = IxdeLioExitCode.ImpossibleToEncodeFile
                        Environment.Exit(EditorStartup.ExitCode)
                    End If
                Catch ex As Exception
                    ' An exception gets the same message and exit code as a write that returns
                    ' False, plus a debug log of its text.
                    SuperDebugPrintError(ex.Message)

                    Dim stArr As String() = {System.IO.Path.GetFileName(filePath), filePath}
                    CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, vbOKOnly, 241, stArr)
                    EditorStartup.ExitCode = IxdeLioExitCode.ImpossibleToEncodeFile
                    Environment.Exit(EditorStartup.ExitCode)

                End Try

            Else
                EditorStartup.ExitCode = IxdeLioExitCode.Ok
                Environment.Exit(EditorStartup.ExitCode)
            End If

            Environment.Exit(EditorStartup.ExitCode)
            End
        Else
            EditorStartup.ExitCode = IxdeLioExitCode.ImpossibleToLaunchDeviceEditor
            Environment.Exit(EditorStartup.ExitCode)
            End
        End If

        ' Runs only in edit mode, because every export and failure path above has already exited.
        LoadDatabaseContent()

        UpdateWindowTitle()

        PopulateCanIdFields()

        ' Calibration views are reset and then refilled in this order: calibrations, channels,
        ' signals and virtual channels, then the info tab, CAN id list and collapsed translation
        ' state.
        CalibrationImporter.ResetCalibrationViews()
        CalibrationImporter.RefreshCalibrations()
        CalibrationImporter.RefreshChannels()
        CalibrationImporter.RefreshSignals()
        CalibrationImporter.RefreshVirtualChannels()
        CalibrationImporter.InitializeCalibration()
        CalibrationImporter.AddDeviceInfoTab()
        CalibrationImporter.LoadCanIdList()
        CalibrationImporter.LoadTranslationsCollapsedState()


        AddHandler TranslationDisabled.CheckedChanged, AddressOf OnTranslationDisabledCheckedChanged


        ' Called again after validation and the checksum check, so ELF-dependent controls reflect
        ' the final state.
        RefreshElfState()


        ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = True


        filePath = Determina_titolo_filedialog(SharedVars, "OPEN_ELF_TITLE", "STANDARD_OPEN")
        DeviceDB_PhysicalPath = filePath
        fixedErrorsTitle = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_FIXED_ERRORS")


        ' Only ELF-oriented devices are validated here; other devices only get the save prompt if
        ' data changed during loading.
        If ActiveDevice.CurrentDevice.ElfOriented Then
            If SharedVars.extern_CheckELFDateEnable Then
                If ActiveDevice.CurrentDevice.SameElfNameButOlder Then
                    Dim d_str(0) As String
                    d_str(0) = ActiveDevice.CurrentDevice.GetNomeCompletoELF(StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows.Item(0), "ELFName"))
                    CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, vbOKOnly, 64, d_str)
                End If
            End If
            ' Three paths: ELFEST present and validation accepted, ELFEST present and validation
            ' declined, or no ELFEST. Each path ends by offering to save if the DataSet has
            ' changes or the logical change flag is set.
            If ActiveDevice.CurrentDevice.ELFESTExists Then
                Dim result As MsgBoxResult
                ' When the ELFData row's AutomaticValidation is set, the question is skipped and
                ' treated as Yes. This needs ELFData to have at least one row.
                If Not CBool(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows.Item(0).Item("AutomaticValidation")) Then

                    Dim ELFstArr As String() = {""}
                    result = CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu,
                                              SharedVars.Extern_LinguaSel, vbYesNo, 20, ELFstArr)


                Else
                    result = MsgBoxResult.Yes
                End If

                If result = MsgBoxResult.Yes Then

                    'Validazione automatica
                    Dim ElfEstData As Date
                    Dim ELFESTcompletoName As String = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(ElfEstData)
                    Dim DataChangedFlag As Boolean
                    Dim DescrizioniChangedFlag As Boolean = False

                    DataChangedFlag = ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag
                    DescrizioniChangedFlag = ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag

                    Dim haverificata As Boolean = False
                    ElfValidationWorkflow.RunWithControlsDisabled(ELFESTcompletoName, False, "", haverificata)


                    ' Data that was unchanged before validation but changed after it means
                    ' validation itself altered the content. In that case the user is told, and
                    ' ModificaInizialeContenuto is set.
                    If Not DescrizioniChangedFlag And (ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag) Then
                        Dim TAGStArr As String() = {}
                        CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu,
                                            SharedVars.Extern_LinguaSel, vbOKOnly, 43, TAGStArr)
                        ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                    End If

                    If ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Then

                        AskSaveAfterCorrection(DidntLoadOk)

                    End If

                    CalibrationValidationUi.UpdateValidationTabIcons()


                Else
                    ' Declining validation turns automatic validation off for this session only;
                    ' the stored AutomaticValidation value is left as it is.
                    SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = False
                    ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()

                    CalibrationValidationUi.UpdateValidationTabIcons()

                    If ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Then

                        AskSaveAfterCorrection(DidntLoadOk)

                    End If

                End If
            Else

                ' Without an ELFEST file, validation cannot run. A message is shown only when the
                ' database asks for automatic validation.
                SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = False
                If CBool(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows.Item(0).Item("AutomaticValidation")) Then
                    Dim ELFstArr As String() = {""}
                    CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu,
                                        SharedVars.Extern_LinguaSel, vbOKOnly, 32, ELFstArr)

                End If


                ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()

                CalibrationValidationUi.UpdateValidationTabIcons()

                If ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Then

                    AskSaveAfterCorrection(DidntLoadOk)

                End If
            End If


            ' The first checkbox shows the value stored in the database, and the second shows
            ' whether validation actually ran this session.
            AutomaticValidationIsRequiredByUser.Checked = CBool(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows.Item(0).Item("AutomaticValidation"))

            AutomaticValidationIsEnabledDuringCurrentSession.Checked = SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        Else

            If ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Then
                AskSaveAfterCorrection(DidntLoadOk)

            End If


        End If

        ' The checksum is checked only when the save prompt did not report a load failure; a
        ' failed check ends the process with WrongChecksum.
        If Not DidntLoadOk Then
            If Not ActiveDevice.CurrentDevice.ChecksumIsOkOrItHasBeenFixedBySavingDatabaseOrUserDecidedToContinueAnyway(True) Then
                Environment.Exit(IxdeLioExitCode.WrongChecksum)
                End
            End If
        End If


        CalibrationImporter.UpdateDescriptorButtons()

        CalibrationImporter.CheckExpertModeAccess()

        UpdateTranslationVisibility()



        RefreshElfState()






        CalibrationImporter.UpdateAsap2MenuEnabled()
        CalibrationImporter.UpdateChangeFlagAndRefresh()


        HTMLToolStripMenuItem.Visible = True
        ' Final busy state after load; the SetBusy(False) calls in the earlier helpers are
        ' overridden here.
        SetBusy(True)

        ReloadFormPositionSizeState(Me)


        Me.Icon = My.Resources.memory
        ' Main timer ticks every 500 ms from here on, alongside a stopwatch started at the same
        ' point.
        GetMainTimer().Interval = 500
        GetMainTimer().Enabled = True
        _elapsedTimer = New Stopwatch()
        _elapsedTimer.Start()


    End Sub

    ''' <summary>
    ''' Always clears MiscHelpers.IsEnabled first, so it is True only when the agent reports CAN ISO
    ''' FD as handled.
    ''' </summary>
    Private Sub UpdateCanIsoHandledFlag()


        MiscHelpers.IsEnabled = False
        If SharedVars.MyRemotable32AgentInterfaceObj.CANISOFD_Is_Handled() Then
            MiscHelpers.IsEnabled = True
        End If

    End Sub
    ''' <summary>
    ''' Shared wrapper, so every validation path prompts the same way. DidntLoadOk1 is passed
    ''' through by reference and may be set by the callee.
    ''' </summary>
    Private Shared Sub AskSaveAfterCorrection(ByRef DidntLoadOk1 As Boolean)
        BRISATIXDbClassLibrary.ZenbeDor.ChiediSeVuoleSalvareDopoCorrezione(SharedVars, ActiveDevice.CurrentDevice, IxdeLio.Generico.elfo, True, DidntLoadOk1)
    End Sub
    ''' <summary>
    ''' Must run after OpenDeviceByIndex succeeds. The ID lists for limits and calibration variables
    ''' are captured into BackupData before validations are reset and the database content is
    ''' verified.
    ''' </summary>
    Private Shared Sub LoadDatabaseContent()


        ControlRegistry.BackupData = ActiveDevice.CurrentDevice.CreateListsOfIDSForLimitsAndCalibrationVariables()

        ActiveDevice.CurrentDevice.AzzeraValidazioni()

        ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()

        CalibrationImporter.CheckElfFileStatus()


        ' Content verification can change the DataSet. Those changes are what HasChanges later
        ' detects to trigger the save prompt.
        ActiveDevice.CurrentDevice.Data_VerificaContenutoDb(True)


        CalibrationImporter.PrepareCalibrationData()

        CalibrationImporter.RegisterMenuFields()

    End Sub
    ''' <summary>
    ''' Appends to the existing form text, so each call adds the DataSet name again.
    ''' </summary>
    Private Sub UpdateWindowTitle()
        ' Set the title bar of the form.
        Me.Text += " " + ActiveDevice.CurrentDevice.DeviceDataSet.DataSetName
        ' The virtual channels tab is removed when the device DataSet has no VirtualChannels
        ' table.
        If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") Then MainTabs.TabPages.RemoveByKey("TabPageVirtualChannels")

        UpdateControlsEnabledState()

    End Sub
    ''' <summary>
    ''' Runs before any device is opened, so it only sets up shared images, initial menu states and
    ''' tooltip handlers.
    ''' </summary>
    Private Sub ConfigureMenusAndTooltips()
        Dim menuArgs() As String = {}
        CalibrationImporter.LanguageCode = VoceDiDatabaseMenu(SharedVars, "ToolTip", "LIKEOPERATOR", menuArgs)

        LoadStatusImages()


        ' The main tabs and the calibration object tabs share one image list, so status icons use
        ' the same indices in both.
        MainTabs.ImageList = _iconList
        TabCalibrationsObjects.ImageList = _iconList

        ExpertMode.Image = My.Resources.glasses_disable_16

        salvaToolStripMenuItem.Visible = True

        ' Save and instant validation start disabled until later steps enable them.
        salvaToolStripMenuItem.Enabled = False
        validaIstantaneo.Enabled = False

        BackToDeviceList.Visible = True
        BackToDeviceList.Enabled = True

        SetBusy(False)
        SetupToolTips()


        ' Only these two controls get the hover tooltip handlers.
        AddHandler ProtocolTypeBox.MouseEnter, AddressOf ShowFieldToolTip
        AddHandler ProtocolTypeBox.MouseLeave, AddressOf HideFieldToolTip

        AddHandler CanIDBaseToEcu_App.MouseEnter, AddressOf ShowFieldToolTip
        AddHandler CanIDBaseToEcu_App.MouseLeave, AddressOf HideFieldToolTip


    End Sub
    ''' <summary>
    ''' Creates the device object for the index and returns True only if it loaded and passed the
    ''' device validity check. The checks run in order: encrypted database (the devices XML is saved
    ''' and the device disposed, exit code DeviceDbNotEncrypted), not loaded (Ukno), then not a
    ''' valid device (DatabaseIntegrityCheckFailed).
    ''' </summary>
    Private Function OpenDeviceByIndex(ByVal deviceIndex As Integer) As Boolean

        Dim idx As Integer = deviceIndex
        Dim deviceFlag As Boolean = False
        ActiveDevice.CurrentDevice = New BRISATIXDevice(SharedVars, deviceFlag, idx)
        If ActiveDevice.CurrentDevice.DatabaseIsEncrypted Then

            SharedVars.JalvaNoObj.SaveDevicesXML(SharedVars.MyRemotableDatabaseManagementInterfaceObj)

            ActiveDevice.CurrentDevice.Dispose()

            EditorStartup.ExitCode = IxdeLioExitCode.DeviceDbNotEncrypted
            Return False
        End If
        If Not ActiveDevice.CurrentDevice.Loaded Then

            EditorStartup.ExitCode = IxdeLioExitCode.Ukno
            Return False
        End If

        If ActiveDevice.CurrentDevice.TheCurrentLoadedDbDataSetIsAValidDevice = True Then


            ' Structure check runs only for a valid device, with the agent interface and the last
            ' language index.
            ActiveDevice.CurrentDevice.CheckDeviceDatabaseStructure(SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.extern_UltimoIndicelingua)

            Return True
        End If


        EditorStartup.ExitCode = IxdeLioExitCode.DatabaseIntegrityCheckFailed
        Return False

    End Function
    ''' <summary>
    ''' Session defaults: automatic validation starts enabled, and the ELF validation paths may
    ''' clear it during load.
    ''' </summary>
    Private Sub ResetSessionFlags()
        SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True

        _isInitialized = False
        CalibrationImporter.IsValidated = False


        ControlRegistry.EditorFlagUpdatingRows = False
        ControlRegistry.CanBusGroupFlag = False
    End Sub
    Private Sub PopulateCanIdFields()

        Dim ECu_Application_IDEFI As Integer = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Application_IDEFI
        ' Shows the ECU application CAN id in decimal and hex. For example, 1792 becomes "1792
        ' (0x700)": Str adds a leading space for a positive number, and Trim removes it.
        CanAdrBox.Text = Trim(Str(ECu_Application_IDEFI)) + " (0x" + Hex(ECu_Application_IDEFI) + ")"
        CanIDBaseToPC_App.Text = CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.BaseToPcApp)
        CanIDBaseToPC_Kernel.Text = CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.BaseToPcKernel)
        CanIDBaseToEcu_App.Text = CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.BaseToEcuApp)
        CanIDBaseToEcu_Kernel.Text = CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.BaseToEcuKernel)

        ' The four CAN id checks run after all four text boxes are filled, so checks that compare
        ' fields see final values.
        ValidateCanIdFields(False)

        ValidateCanIds(False)

        ValidatePcCanId(False)

        ValidateEcuCanId(False)

        RefreshCanIdColors()

        RefreshKernelFields()

        LoadLineSettings()


        ' Reads byte order from the first Microchip row. MSBLSB is set to its opposite so that
        ' exactly one of the pair is checked.
        LSBMSB.Checked = CBool(CType(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Microchip").Rows.Item(0), DataRow).Item("MC_LSBMSB"))
        MSBLSB.Checked = Not LSBMSB.Checked
        SetBusy(False)
    End Sub

End Class
End Namespace
