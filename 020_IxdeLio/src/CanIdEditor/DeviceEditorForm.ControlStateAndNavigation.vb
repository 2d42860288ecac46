' Keeps the device editor's controls in step with the loaded device and moves calibration data
' into the panels as the user navigates. UpdateControlsEnabledState turns edit controls on or off
' from ControlRegistry.EditModeEnabled, and hides the expert and save entries for encrypted
' devices. The calibration navigation handlers fire when a binding-source position changes, and
' each loads the current record into its own panel. The special-functions handler rebuilds the ELF
' object and refreshes every calibration list. The kernel combo adds or removes the
' PrgProgrammerHeader table in the device dataset, and the line combos refresh CAN FD visibility
' and line highlighting.
Imports System.Collections.Generic
Imports RemoteDeviceManagementInterface
Imports ECTDbClassLibrary
Imports System.Windows.Forms
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports LandaVik
Imports LandaVik.VersionModule
Imports GallaNor
Imports IxneLor
Imports Remotable32AgentInterface
Imports LightningChart.Drivers
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports ElfSymbolValidation

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies one rule to the form: nearly every editing control is enabled exactly when
    ''' ControlRegistry.EditModeEnabled is set. A few controls carry extra conditions on top of it.
    ''' Calling this again after the edit mode or the device changes is safe, because it only
    ''' assigns properties.
    ''' </summary>
    Public Sub UpdateControlsEnabledState()

        'verifico se il file device aperto è un device normale o con encryption

        Dim IsEncrypted As Boolean = False
        Dim MinimumExtendedEncryptionLookasideBits As Boolean = False
        ' Both flags start False and are passed in to be filled for the current device index. Only
        ' IsEncrypted decides what follows.
        IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_IsEncrypted(ActiveDevice.CurrentDevice.IndiceDevice, IsEncrypted, MinimumExtendedEncryptionLookasideBits)

        ' An encrypted device hides Expert mode and the save menu item. Every other device shows
        ' them again, so switching between devices restores them.
        If IsEncrypted = True Then

            ExpertMode.Visible = False
            salvaToolStripMenuItem.Visible = False

        Else

            ExpertMode.Visible = True
            salvaToolStripMenuItem.Visible = True

        End If

        ModificaDes.Enabled = ControlRegistry.EditModeEnabled


        BitRate_App.Enabled = ControlRegistry.EditModeEnabled
        DataBitRate_App.Enabled = ControlRegistry.EditModeEnabled
        CanIDBaseToEcu_App.Enabled = ControlRegistry.EditModeEnabled
        CanIDBaseToPC_App.Enabled = ControlRegistry.EditModeEnabled


        BitRate_Kernel.Enabled = ControlRegistry.EditModeEnabled
        DataBitRate_Kernel.Enabled = ControlRegistry.EditModeEnabled
        CanIDBaseToEcu_Kernel.Enabled = ControlRegistry.EditModeEnabled
        CanIDBaseToPC_Kernel.Enabled = ControlRegistry.EditModeEnabled

        IDListLayout.Enabled = ControlRegistry.EditModeEnabled
        ConfirmButton.Enabled = ControlRegistry.EditModeEnabled
        KernelIdBox.Enabled = ControlRegistry.EditModeEnabled
        ProtocolTypeBox.Enabled = ControlRegistry.EditModeEnabled
        FrameDelayBox.Enabled = ControlRegistry.EditModeEnabled
        EcuInfoBox.Enabled = ControlRegistry.EditModeEnabled
        MSBLSB.Enabled = ControlRegistry.EditModeEnabled
        LSBMSB.Enabled = ControlRegistry.EditModeEnabled
        ButtonElfOriented.Enabled = ControlRegistry.EditModeEnabled
        ButtonLoadElf.Enabled = ControlRegistry.EditModeEnabled
        ' Renaming the variable ID also needs an ELFEST for the device and a loaded ELF object.
        ' Without both it stays disabled even in edit mode.
        CambiaVariabileID.Enabled = ControlRegistry.EditModeEnabled And (ActiveDevice.CurrentDevice.ELFESTExists And IxdeLio.Generico.elfo IsNot Nothing)


        useIncludedAddresses.Enabled = ControlRegistry.EditModeEnabled

        ExcludedPrefixes.Enabled = ControlRegistry.EditModeEnabled

        AutomaticValidationIsRequiredByUser.Enabled = ControlRegistry.EditModeEnabled

        AutomaticValidationIsEnabledDuringCurrentSession.Enabled = ControlRegistry.EditModeEnabled


        ' The special-functions menu is hidden, not just disabled, outside edit mode.
        SpecialFunctionToolStripMenuItem.Visible = ControlRegistry.EditModeEnabled

        ' The Line combos can be edited only when the device database evolution version passes
        ' VersioneMaggioreOUguale_Main against 4.12.0.0. Otherwise they stay disabled in every
        ' mode.
        Dim DeviceDatabaseEvolutionVersion As LandaVik.VersionModule.ECTVersion = BriraLix.DeviceDatabaseEvolutionVersion()
        Dim Version4_12_0000 As New LandaVik.VersionModule.ECTVersion With {.Major = 4, .Minor = 12, .Build = 0, .Revision = 0}
        If LandaVik.VersionModule.VersioneMaggioreOUguale_Main(DeviceDatabaseEvolutionVersion, Version4_12_0000) Then
            Line_App.Enabled = ControlRegistry.EditModeEnabled
            Line_Kernel.Enabled = ControlRegistry.EditModeEnabled
        Else
            Line_App.Enabled = False
            Line_Kernel.Enabled = False
        End If

        CANFRAMEFORMATLIST_APP.Enabled = ControlRegistry.EditModeEnabled
        CANFRAMEFORMATLIST_KER.Enabled = ControlRegistry.EditModeEnabled

        ' The types panel may not exist yet, so it is checked for Nothing before its fields are
        ' touched.
        If ControlRegistry.GetTypes() IsNot Nothing Then
            ControlRegistry.GetTypes().TYPE_ADDRESS.Enabled = ControlRegistry.EditModeEnabled
            ControlRegistry.GetTypes().TYPE_VARIABLENAME.Enabled = ControlRegistry.EditModeEnabled
            ControlRegistry.GetTypes().TYPE_MAXSIZE.Enabled = ControlRegistry.EditModeEnabled
            ControlRegistry.GetTypes().CalibrationSizeCalculator.Enabled = ControlRegistry.EditModeEnabled
        End If

        ' Only the first child control of each tab is toggled, so each tab is expected to hold at
        ' least one control whenever it exists.
        If EditorStartup.CurrentDescriptor.DeviceTab IsNot Nothing Then EditorStartup.CurrentDescriptor.DeviceTab.Controls(0).Enabled = ControlRegistry.EditModeEnabled
        If EditorStartup.CurrentDescriptor.ScriptTab IsNot Nothing Then EditorStartup.CurrentDescriptor.ScriptTab.Controls(0).Enabled = ControlRegistry.EditModeEnabled

    End Sub

    ''' <summary>
    ''' Loads the record at the new position into the values panel. It does nothing while import
    ''' details are being shown, or while the navigator is disabled.
    ''' </summary>
    Private Sub OnCalibrationValueNavigation(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetValues() Is Nothing Then Exit Sub

        If CalibrationImporter.ShowDetails = True Then Exit Sub

        ' Both conditions use And, so they are both evaluated. The position test passes while
        ' Position is below Count: with 3 rows, position 2 loads and position 3 does not.
        If ControlRegistry.GetValues().Values_Navigator.Enabled = True And GetValuesSource().List.Count >= GetValuesSource().Position + 1 Then

            ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()


        End If


    End Sub


    ''' <summary>
    ''' Does the same for the curves panel, using the curves binding source and the curves
    ''' navigator.
    ''' </summary>
    Private Sub OnCalibrationArrayNavigation(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetCurvesMain() Is Nothing Then Exit Sub

        If CalibrationImporter.ShowDetails = True Then Exit Sub


        If ControlRegistry.GetCurvesMain().MyNavigator.Enabled = True And GetCurvesSource().List.Count >= GetCurvesSource().Position + 1 Then

            ControlRegistry.GetCurvesMain().LoadDataOfCurrentCalibrationArrayRecord()

        End If


    End Sub

    ''' <summary>
    ''' Does the same for the maps panel. It reuses the array-record loader of the maps main panel.
    ''' </summary>
    Private Sub OnCalibrationMapNavigation(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetMapsMain() Is Nothing Then Exit Sub

        If CalibrationImporter.ShowDetails = True Then Exit Sub

        If ControlRegistry.GetMapsMain().MyNavigator.Enabled = True And GetMapsSource().List.Count >= GetMapsSource().Position + 1 Then

            ControlRegistry.GetMapsMain().LoadDataOfCurrentCalibrationArrayRecord()

        End If

    End Sub


    ''' <summary>
    ''' Does the same for the cuboids panel, with its own binding source and navigator.
    ''' </summary>
    Private Sub OnCalibrationCuboidNavigation(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetCuboidsMain() Is Nothing Then Exit Sub

        If CalibrationImporter.ShowDetails = True Then Exit Sub


        If ControlRegistry.GetCuboidsMain().MyNavigator.Enabled = True And GetCuboidsSource().List.Count >= GetCuboidsSource().Position + 1 Then

            ControlRegistry.GetCuboidsMain().LoadDataOfCurrentCalibrationArrayRecord()

        End If

    End Sub


    ''' <summary>
    ''' This is the only navigation handler wired here with Handles. It reacts to
    ''' CalibrationBindingSource and drives the shared-axes panel.
    ''' </summary>
    Private Sub OnCalibrationSharedAxisNavigation(ByVal sender As Object, ByVal e As System.EventArgs) Handles CalibrationBindingSource.PositionChanged
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetSharedAxesMain() Is Nothing Then Exit Sub

        If CalibrationImporter.ShowDetails = True Then Exit Sub


        If ControlRegistry.GetSharedAxesMain().MyNavigator.Enabled = True And GetCalibrationBindingSource().List.Count >= GetCalibrationBindingSource().Position + 1 Then

            ControlRegistry.GetSharedAxesMain().LoadDataOfCurrentCalibrationArrayRecord()

        End If


    End Sub

    ''' <summary>
    ''' After the modal special-functions dialog closes, the device may have changed, so the ELF
    ''' data and every calibration view are rebuilt from the dataset.
    ''' </summary>
    Private Sub OnSpecialFunctionsClicked(ByVal sender As Object, ByVal e As EventArgs) Handles SpecialFunctionToolStripMenuItem.Click

        My.Forms.FrmSpecialFunctions.ShowDialog(IxdeLio.Generico.SharedVars.CurrentForm)

        CalibrationImporter.UpdateChangeFlagAndRefresh()

        Dim DATAINIZIOSESSIONE As DateTime

        ' The ELF is reloaded only for ELF-oriented devices. Others go straight to the table
        ' refresh.
        If ActiveDevice.CurrentDevice.ElfOriented Then

            ' DATAINIZIOSESSIONE is declared but not assigned here before it is passed to this
            ' call.
            Dim DescbufMsg As String = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(DATAINIZIOSESSIONE)

            ' The previous ELF object is disposed and cleared before a new ElfClass is made, so
            ' the old instance is not left referenced.
            If IxdeLio.Generico.elfo IsNot Nothing Then
                IxdeLio.Generico.elfo.Dispose()
                IxdeLio.Generico.elfo = Nothing
            End If

            IxdeLio.Generico.elfo = New ElfClass


            Dim esita2 As Boolean = False


            ' Validation runs against the ELFEST data with the form controls disabled. Its outcome
            ' flag esita2 is not read afterwards.
            ElfValidationWorkflow.RunWithControlsDisabled(DescbufMsg, False, "", esita2)

        End If

        ' The multiple-ID table is checked before the CAN ID list is reloaded, so the list is
        ' built from the checked table.
        ActiveDevice.CurrentDevice.CheckTabellaIdMultipli()

        CalibrationImporter.LoadCanIdList()

        CalibrationImporter.RefreshChannelsGroups()

        CalibrationImporter.RefreshCalibrationValues()

        ' Each array-style panel is refreshed from its own dataset table: curves, maps, cuboids
        ' and shared axes.
        CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetCurvesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"))
        CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetMapsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"))
        CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetCuboidsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"))
        CalibrationImporter.RefreshArrayGroups(ControlRegistry.GetSharedAxesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"))

        ' Validations are initialized last, after every list and group has been reloaded.
        CalibrationImporter.InitializeValidations()

    End Sub


    ''' <summary>
    ''' Reacts to the kernel combo only once the device database is open and checked. Index 0 with
    ''' NewKernel True offers to remove PrgProgrammerHeader. Index 1 with NewKernel False offers to
    ''' create it.
    ''' </summary>
    Private Sub OnKernelComboSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles KernelCombo.SelectedIndexChanged

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then

            If KernelCombo.SelectedIndex = 0 And ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).NewKernel = True Then

                If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("PrgProgrammerHeader") Then


                    ' Asks with message 7, with No as the default button. Only Yes removes the
                    ' table.
                    If CymeTix.Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 7, Nothing) = vbYes Then


                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Remove("PrgProgrammerHeader")

                        ' The device properties are read again before the kernel fields refresh,
                        ' so the fields show the dataset without the header table.
                        ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO() 'per rileggere le proprietà del device aggiornate


                        RefreshKernelFields()

                        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                        CalibrationImporter.UpdateChangeFlagAndRefresh()

                    Else

                        ' Declining puts the combo back to index 1. That raises this handler
                        ' again, but with NewKernel still True the ElseIf branch does not match,
                        ' so no second prompt appears.
                        KernelCombo.SelectedIndex = 1

                    End If


                End If

            ElseIf KernelCombo.SelectedIndex = 1 And ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).NewKernel = False Then


                ' Creates the table only if it is absent, so a duplicate table is never added.
                If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("PrgProgrammerHeader") = False Then

                    Dim ris As MsgBoxResult = vbYes
                    ' Asks with message 6 only when the combo is enabled. When it is disabled the
                    ' answer stays Yes and the table is created without asking.
                    If KernelCombo.Enabled = True Then ris = CymeTix.Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 6, Nothing)
                    If ris = vbYes Then

                        ' Builds a one-row PrgProgrammerHeader table whose columns default to 0 or
                        ' an empty string. Any value not set below keeps that default.
                        Dim MyPrgProgrammerHeaderTable As New DataTable("PrgProgrammerHeader")

                        Dim PhysicalLayerColumn As New DataColumn("PhysicalLayer", System.Type.GetType("System.Byte"))
                        PhysicalLayerColumn.DefaultValue = 0

                        MyPrgProgrammerHeaderTable.Columns.Add(PhysicalLayerColumn)


                        Dim FrameDelay As New DataColumn("FrameDelay", System.Type.GetType("System.UInt16"))
                        FrameDelay.DefaultValue = 0
                        MyPrgProgrammerHeaderTable.Columns.Add(FrameDelay)

                        Dim KernelID As New DataColumn("KernelID", System.Type.GetType("System.Int32"))
                        KernelID.DefaultValue = 0
                        MyPrgProgrammerHeaderTable.Columns.Add(KernelID)



                        Dim EcuInfoColumn As New DataColumn("EcuInfo", System.Type.GetType("System.String"))
                        EcuInfoColumn.DefaultValue = String.Empty
                        MyPrgProgrammerHeaderTable.Columns.Add(EcuInfoColumn)


                        MyPrgProgrammerHeaderTable.Rows.Add()

                        ' Get MemoryMap EcuInfo

                        Dim CurrentValue As String = ""
                        ' EcuInfo is copied from the first MemoryMap row that has a non-empty
                        ' EcuInfo. With no such row or column it stays empty.
                        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("MemoryMap") Then
                            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
                                For Each RiG As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows
                                    Dim SingleValue As String = LandaVik.StringModule.StringaNonNull(RiG, "EcuInfo")
                                    If SingleValue <> "" Then
                                        CurrentValue = SingleValue
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        ' Set EcuInfo

                        MyPrgProgrammerHeaderTable.Rows(0)("EcuInfo") = CurrentValue

                        ' Set Kernel ID

                        Dim intKernelId As Integer = CInt(LandaVik.StringModule.ValEsa(CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Kernel)) - 80)

                        ' The kernel CAN ID value minus 80 is stored only when it lies strictly
                        ' between 0 and 255. For example, 85 gives 5, which is stored; 80 gives 0,
                        ' so KernelID keeps its default 0.
                        If intKernelId > 0 And intKernelId < 256 Then
                            MyPrgProgrammerHeaderTable.Rows(0)("KernelID") = intKernelId
                        End If

                        'Aggiungo la tabella al dataset del device

                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Add(MyPrgProgrammerHeaderTable)

                        ' The device properties are read again after the table is added, so
                        ' RefreshKernelFields sees the new header. The change flag is then set so
                        ' the edit counts as unsaved.
                        ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO() 'per rileggere le proprietà del device aggiornate

                        RefreshKernelFields()

                        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                        CalibrationImporter.UpdateChangeFlagAndRefresh()

                    Else

                        ' Declining returns the combo to index 0. The re-raised event does not
                        ' prompt again, because the first branch needs NewKernel True.
                        KernelCombo.SelectedIndex = 0

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Line_App handles SelectedIndexChanged and TextChanged with the same three steps, so a picked
    ''' item and edited text both refresh the view.
    ''' </summary>
    Private Sub OnLineAppSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Line_App.SelectedIndexChanged
        UpdateCanFdVisibility()
        Me.HighlightDifferingLines()
        ' The ELVENO ID layout is hidden only when Line_App is at index 1.
        TableLayout_ID_ELVENO.Visible = (Line_App.SelectedIndex <> 1)
    End Sub

    Private Sub OnLineAppSelectionCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles Line_App.TextChanged
        UpdateCanFdVisibility()
        Me.HighlightDifferingLines()
        TableLayout_ID_ELVENO.Visible = (Line_App.SelectedIndex <> 1)
    End Sub

    ''' <summary>
    ''' The kernel line runs the same refresh on both index and text changes, and it has no layout
    ''' to toggle.
    ''' </summary>
    Private Sub Line_Kernel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Line_Kernel.SelectedIndexChanged
        UpdateKernelLineSettings()
        Me.HighlightDifferingLines()
    End Sub

    Private Sub OnLineKernelTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Line_Kernel.TextChanged
        UpdateKernelLineSettings()
        Me.HighlightDifferingLines()
    End Sub


End Class
End Namespace
