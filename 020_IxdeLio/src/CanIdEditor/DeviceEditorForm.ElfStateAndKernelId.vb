' Keeps the device editor's ELF panels, device description, byte order and kernel ID in step with
' the active device's dataset. RefreshElfState is the central pass. It reads row 0 of TabCan and
' ELFData and the device's ID variable, then decides which groups, menu items and channel toolbar
' entries show for ELF-oriented and non-ELF devices, and colours the ELF name and date boxes from
' the ELF existence check. The event handlers write user edits back into row 0 of the matching
' table, raise LogicallyDeclaredChangeFlag and call
' CalibrationImporter.UpdateChangeFlagAndRefresh. Revalidation and an ID-variable change both
' finish by calling RefreshElfState again.
Imports IxdeLio
Imports DeviceContext
Imports DeviceEditorHost
Imports DeviceEditorControlRegistry
Imports DeviceCalibration
Imports ElfSymbolValidation
Imports LandaVik.StringModule
Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule
Imports BRISATIXDbClassLibrary.CymeTix

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits Form

#Region "DESIGNER QUALITY : Variabili/Grafiche : Readable/Understandable"
#Region "DESIGNER QUALITY : Grafiche : Understandable"
    ''' <summary>
    ''' Rebuilds the ELF-related UI from the current device and can itself write to the dataset: in
    ''' ELF mode it copies the ID variable's SourceIDValue into TabCan when the two differ. It
    ''' assumes TabCan, and in ELF mode ELFData, each hold at least a row 0.
    ''' </summary>
    Public Sub RefreshElfState()
        ' The date column is collapsed to width 0 rather than only hidden, so the ELF name box
        ' takes the freed space.
        If Generico.SharedVars.extern_CheckELFDateEnable Then
            ELFDateBox.Visible = True
            GetToolTipComponent().SetToolTip(ELFDateBox, "")
            TableLayout_ELFName_ELFDate.ColumnStyles(1).Width = 130
        Else
            ELFDateBox.Visible = False
            GetToolTipComponent().SetToolTip(ELFDateBox, "")
            TableLayout_ELFName_ELFDate.ColumnStyles(1).Width = 0
        End If
        GroupDesc.Visible = Not ActiveDevice.CurrentDevice.ElfOriented
        UpdateTopRowHeight()
        '------------------------------------- DATI DEL DEVICE --------------------------------------
        Dim found As Boolean
        Dim tp As TabPage
        If Not ActiveDevice.CurrentDevice.ElfOriented Then
            DescrizioneDiTabCan.Text = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("Descrizione")
            ActiveDevice.CurrentDevice.AggiornaDescrizioneDevice(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("Descrizione"))
            ElfMainDataLayout.Visible = True
            ElfMainDataLayout2.Visible = True
            ELFValidationGroup.Visible = True
            ' The found flag is required because after a For Each that runs to the end, tp still
            ' holds the last page; removing tp without it would drop an unrelated tab.
            found = False
            tp = Nothing
            For Each tp In EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages
                If tp.Name = "TabPageCalibrationSharedAxes" Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Remove(tp)
            End If
        Else
            DescrizioneDiTabCan.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue
            ActiveDevice.CurrentDevice.AggiornaDescrizioneDevice(ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue)
            ' Only a real difference updates the stored value and marks the device changed, so
            ' reopening an unchanged device does not flag a modification; each such sync appends
            ' "TabCan Descrizione" to the modification text.
            If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("Descrizione")) <> ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue Then
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("Descrizione") = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).SourceIDValue
                'adeguato al nuovo device ed alla sua descrizione
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string &= vbCrLf & "TabCan Descrizione"
            End If
            ' In ELF mode these layouts are hidden here but made visible again by the ELF branch
            ' further down.
            ElfMainDataLayout.Visible = False
            ElfMainDataLayout2.Visible = False
            ELFValidationGroup.Visible = False
        End If
        ' checkElfDate stays at DateTime's default when no stored date is read and the ELF file
        ' does not exist; that default is what ELFExists then receives.
        Dim checkElfDate As DateTime
        Dim AddressIsOutOfBound As Boolean
        If ActiveDevice.CurrentDevice.ElfOriented Then
            ElfNameBox.Text = StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")
            Dim ELfDateString As String
            ' The stored ELFDate is used only when date checking is on and the column exists. The
            ' box shows the formatted date only for a non-empty string, so an empty string leaves
            ' the previous text.
            If Generico.SharedVars.extern_CheckELFDateEnable And ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("ELFDate") Then
                ELfDateString = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate")
                checkElfDate = GallaNor.TimeModule.GetDateFromSwedishString(ELfDateString)
                If ELfDateString <> "" Then
                    ELFDateBox.Text = Format(checkElfDate, "yyyy/MMM/dd HH:mm:ss")
                End If
            Else
                ' Without a stored date, the file's own timestamp is used for the check, but the
                ' date box is cleared.
                If System.IO.File.Exists(ActiveDevice.CurrentDevice.GetNomeCompletoELF(StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))) Then
                    checkElfDate = FileDateTime(ActiveDevice.CurrentDevice.GetNomeCompletoELF(StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")))
                End If
                ELFDateBox.Text = ""
            End If

            Dim exludedCodes() As String
            ' ELFExists reports through AddressIsOutOfBound as well as its return value. A failed
            ' check hides the exclusion and inclusion groups, turns the name orange, disables
            ' StatoELF and hides instant validation, while a red date box marks the out-of-bound
            ' case.
            If Not GallaNor.BriraLix.ELFExists(ActiveDevice.CurrentDevice.GetNomeCompletoELF(StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")), checkElfDate, AddressIsOutOfBound, Generico.SharedVars.extern_CheckELFDateEnable) Then
                ExclusionsGroup.Visible = False
                InclusionsGroup.Visible = False
                ElfNameBox.BackColor = Color.Orange
                If AddressIsOutOfBound Then
                    ELFDateBox.BackColor = Color.Red
                    exludedCodes = {ActiveDevice.CurrentDevice.GetNomeCompletoELF(StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))}
                    GetToolTipComponent().SetToolTip(ELFDateBox, "")
                Else
                    ELFDateBox.BackColor = Color.White
                    GetToolTipComponent().SetToolTip(ELFDateBox, "")
                End If
                EditorStartup.CurrentDescriptor.StatoELF.Enabled = False
                validaIstantaneo.Visible = False
            Else
                ExclusionsGroup.Visible = True
                InclusionsGroup.Visible = True
                ElfNameBox.BackColor = Color.White
                ELFDateBox.BackColor = Color.White
                GetToolTipComponent().SetToolTip(ELFDateBox, "")
                EditorStartup.CurrentDescriptor.StatoELF.Enabled = True
                validaIstantaneo.Visible = True
            End If
            ElfStringIDNameBox.Text = StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
            Dim ElfStringIDValue As String
            ElfStringIDValue = ""
            Dim ElfStringIDAddressHex As String = StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress")
            Dim ElfStringIDAddressValue As ULong
            Dim getAddressResult_StringID As Long = -1
            ' The address label is rewritten only when GetOfflineAddressFromContent succeeds;
            ' otherwise it keeps whatever it showed before. The value is printed as "0x" followed
            ' by FixedSizeAddressHex with size 4.
            If LandaVik.ECTDeviceFunctions.GetOfflineAddressFromContent(ElfStringIDAddressHex, ElfStringIDValue, ElfStringIDAddressValue, getAddressResult_StringID) Then
                If ElfStringIDAddressValue >= 0 Then
                    ElfStringIDAddress.Text = "0x" & LandaVik.StringModule.FixedSizeAddressHex(ElfStringIDAddressValue, 4)
                End If
            End If
            ElfStringIDSize.Text = "[" & StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize") & "]"
            ElfIdBox.Text = StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringValue")
            ' In ELF mode the ELF ID string value overrides the SourceIDValue description set
            ' above, so this is the description that finally shows.
            DescrizioneDiTabCan.Text = ElfIdBox.Text
            ActiveDevice.CurrentDevice.AggiornaDescrizioneDevice(ElfIdBox.Text)
            AutomaticValidationIsRequiredByUser.Checked = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("AutomaticValidation")
            AutomaticValidationIsEnabledDuringCurrentSession.Checked = Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
            ' These three columns may be absent from older ELFData tables; when a column is
            ' missing, its control is left unchanged.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("ExcludedPrefixes") Then
                ExcludedPrefixes.Text = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ExcludedPrefixes")
            End If
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("IncludedAddressRanges") Then
                IncludedAddressRanges.Text = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("IncludedAddressRanges")
            End If
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("UseIncludedAddressRanges") Then
                useIncludedAddresses.Checked = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("UseIncludedAddressRanges")
            End If
            ASAP2ToolStripMenuItem.Visible = True
            ElfMainDataLayout.Visible = True
            ElfMainDataLayout2.Visible = True
            ELFValidationGroup.Visible = True
            ' The button caption names the mode the user would switch to, looked up through
            ' VoceDiDatabaseMenu.
            ButtonElfOriented.Text = VoceDiDatabaseMenu(Generico.SharedVars, Me.Name, "BUTTON_SWITCH_TO_NOELF", Nothing)
        Else 'not ElfOriented
            validaIstantaneo.Visible = False
            ASAP2ToolStripMenuItem.Visible = False
            ElfMainDataLayout.Visible = False
            ElfMainDataLayout2.Visible = False
            ELFValidationGroup.Visible = False
            ButtonElfOriented.Text = VoceDiDatabaseMenu(Generico.SharedVars, Me.Name, "BUTTON_SWITCH_TO_ELFORIENTED", Nothing)
        End If
        If ActiveDevice.CurrentDevice.ElfOriented Then
            ControlRegistry.GetChannels().ChannelsNavigator_AddNewItem.Visible = ActiveDevice.CurrentDevice.ELFESTExists
        End If
        ControlRegistry.GetChannels().ChannelsNavigator_GestioneVariabiliELF.Visible = ActiveDevice.CurrentDevice.ElfOriented And ActiveDevice.CurrentDevice.ELFESTExists
        ControlRegistry.GetChannels().ChannelsNavigator_TSSizeChecker.Visible = Not ActiveDevice.CurrentDevice.ElfOriented
        ' Effective rule for adding channels: always allowed for non-ELF devices, and for ELF
        ' devices only when the ELF EST exists. This line decides the final visibility, after the
        ' ELF-only assignment above.
        ControlRegistry.GetChannels().ChannelsNavigator_AddNewItem.Visible = Not ActiveDevice.CurrentDevice.ElfOriented Or ActiveDevice.CurrentDevice.ELFESTExists
        ' Completing from the device and importing from A2L need both ELF mode and an existing ELF
        ' EST.
        ControlRegistry.GetChannels().ChannelsNavigator_CompleteWithDevice.Visible = ActiveDevice.CurrentDevice.ElfOriented And ActiveDevice.CurrentDevice.ELFESTExists
        ControlRegistry.GetChannels().ChannelsNavigator_ImportFromA2l.Visible = ActiveDevice.CurrentDevice.ElfOriented And ActiveDevice.CurrentDevice.ELFESTExists

        ' Toolbar items 8, 2 and 1 receive the same positional flag with opposite values per mode:
        ' 8 and 1 get True in ELF mode and 2 gets False, and the reverse for non-ELF devices.
        If Not ActiveDevice.CurrentDevice.ElfOriented Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(8, , , , , False, , , , , )
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(2, , , , , True, , , , , )
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(1, , , , , False, , , , , )
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(8, , , , , True, , , , , )
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(2, , , , , False, , , , , )
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(1, , , , , True, , , , , )
        End If
    End Sub

    ''' <summary>
    ''' Refreshes right after choosing a new ELF ID variable, so the description and ID boxes show
    ''' the new selection.
    ''' </summary>
    Private Sub CambiaVariabileID_Click(sender As Object, e As EventArgs) Handles CambiaVariabileID.Click
        CalibrationImporter.SelectElfVariable("", False)
        RefreshElfState()
    End Sub
#End Region
#Region "DESIGNER QUALITY : Variabili : Tabelle/BRISATIXDataset1 : Readable/Understandable"
    Private Sub OnAutomaticValidationChanged(sender As Object, e As EventArgs) Handles AutomaticValidationIsRequiredByUser.CheckedChanged
        ' Guarded so that a CheckedChanged fired while no device file is open does not write to
        ' the dataset.
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("AutomaticValidation") = AutomaticValidationIsRequiredByUser.Checked
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

    Private Sub OnChannelsNavigatorMoveNext(sender As Object, e As EventArgs)
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetChannels() Is Nothing Then Exit Sub
        ' While details are being shown, position changes do not reload channel details.
        If CalibrationImporter.ShowDetails Then Exit Sub
        ' Details load only when the navigator is enabled and Position is below the list count,
        ' e.g. Count 5 accepts Position 0 to 4.
        If ControlRegistry.GetChannels().ChannelsNavigator.Enabled And GetChannelsSource().List.Count >= GetChannelsSource().Position + 1 Then
            CalibrationImporter.LoadChannelDetails()
        End If
    End Sub
    Private Sub OnVirtualChannelsNavigatorMoveNext(sender As Object, e As EventArgs) Handles IdListBindingSource.PositionChanged
        ' Mono's binding sources report a position while the form is being built, before the panels exist.
        If ControlRegistry.GetVirtualChannels() Is Nothing Then Exit Sub
        If CalibrationImporter.ShowDetails Then Exit Sub
        ' Same bounds rule as the channel navigator, applied to the virtual-channel binding
        ' source.
        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.Enabled And BRISATIXVirtualChannelManagerBindingSource().List.Count >= BRISATIXVirtualChannelManagerBindingSource().Position + 1 Then
            CalibrationImporter.ShowVirtualChannelDetails()
        End If
    End Sub
    Private Sub OnByteOrderChanged(sender As Object, e As EventArgs) Handles LSBMSB.CheckedChanged
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
            ' Runs only when the checkbox disagrees with the stored MC_LSBMSB. Restoring the old
            ' value on "No" fires this handler again, but the values then match, so the prompt
            ' does not repeat.
            If CBool(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")) <> LSBMSB.Checked Then ' 26/10/2021
                ' Confirmation message 56 defaults to the second button, so pressing Enter keeps
                ' the current byte order.
                If Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 56, Nothing) = MsgBoxResult.Yes Then
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB") = LSBMSB.Checked
                    ' After the stored byte order changes, GetDevicePropertiesMACRO is called
                    ' again before the change is flagged.
                    ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                Else
                    ' On refusal both radio buttons are set back from the stored value, so the
                    ' pair stays mutually exclusive.
                    LSBMSB.Checked = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")
                    MSBLSB.Checked = Not LSBMSB.Checked
                End If
            End If
        End If
    End Sub
    Private Sub OnEditDescriptionClick(sender As Object, e As EventArgs) Handles ModificaDes.Click
        Dim messageObj() As String = {}
        Dim esc As Boolean
        Dim FacoltativaVariante As String
        ' Re-prompts until the text has no "|" character, starting from the current description;
        ' cancelling (esc) exits without changing anything.
        Do
            FacoltativaVariante = Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 23, messageObj, DescrizioneDiTabCan.Text, "", esc, False)
            If esc Then Exit Sub
        Loop While FacoltativaVariante.Contains("|")
        DescrizioneDiTabCan.Text = FacoltativaVariante
        ActiveDevice.CurrentDevice.AggiornaDescrizioneDevice(FacoltativaVariante)
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        CalibrationImporter.UpdateChangeFlagAndRefresh()
    End Sub
    Private Sub OnRevalidateClick(sender As Object, e As EventArgs) Handles validaIstantaneo.Click
        ReloadElfEst()
    End Sub
    Private Sub ReloadElfEst()
        ' Manual revalidation also turns on automatic validation for the rest of the session and
        ' mirrors that into its checkbox.
        If Not Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag Then
            Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
            AutomaticValidationIsEnabledDuringCurrentSession.Checked = Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        End If
        ' The previous ELF object is disposed before a new one replaces it, so only one instance
        ' is held in Generico.elfo.
        If Not Generico.elfo Is Nothing Then
            Generico.elfo.Dispose()
            Generico.elfo = Nothing
        End If
        Generico.elfo = New BRISATIXDbClassLibrary.ElfClass
        Dim elfPathString As String
        Dim ELF_ESTTimeDate As DateTime
        ' GetCompletoELFESTNameAndData returns the ELF EST path and fills ELF_ESTTimeDate by
        ' reference.
        elfPathString = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(ELF_ESTTimeDate)
        Dim OutOfRange As Boolean = False
        ElfValidationWorkflow.RunWithControlsDisabled(elfPathString, False, "", OutOfRange)
        ' The timestamp is converted to text implicitly; in ELF mode the RefreshElfState call that
        ' follows rewrites this box, either with the stored date or with an empty string.
        ELFDateBox.Text = ELF_ESTTimeDate
        RefreshElfState()
    End Sub

    Private Sub OnKernelIdTextChanged(sender As Object, e As EventArgs) Handles KernelIdBox.TextChanged
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
            ' Both sides go through ValTollerante_BinEsaDecSeparatori before comparing, so only a
            ' change in the converted value turns the text blue; black means it matches the stored
            ' KernelID.
            If ValTollerante_BinEsaDecSeparatori(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")) <> ValTollerante_BinEsaDecSeparatori(KernelIdBox.Text) Then
                KernelIdBox.ForeColor = Color.Blue
            Else
                KernelIdBox.ForeColor = Color.Black
            End If
            ValidateKernelId()
        End If
    End Sub
    ''' <summary>
    ''' Losing focus and pressing Enter both commit, so an edit is saved however the user leaves the
    ''' box.
    ''' </summary>
    Private Sub OnKernelIdLeave(sender As Object, e As EventArgs) Handles KernelIdBox.LostFocus
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
            CommitKernelId()
        End If
    End Sub
    Private Sub OnKernelIdKeyDown(sender As Object, e As KeyEventArgs) Handles KernelIdBox.KeyDown
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
            If e.KeyCode = Keys.Enter Then
                CommitKernelId()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves the typed kernel ID only when its converted value differs from the stored one and the
    ''' box is not red, where red blocks the write. Callers in this file check
    ''' TheDeviceDatabaseFileIsOpenAndChecked first, because CommitKernelId does no such check
    ''' itself.
    ''' </summary>
    Public Sub CommitKernelId()
        If ValTollerante_BinEsaDecSeparatori(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")) <> ValTollerante_BinEsaDecSeparatori(KernelIdBox.Text) Then 'ric. 25/2/20 num ora hex
            If KernelIdBox.BackColor <> Color.Red Then
                ' The converted value is stored, not the raw text, and device properties are
                ' recomputed from it.
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID") = ValTollerante_BinEsaDecSeparatori(KernelIdBox.Text)
                ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        End If
        ' Whether or not anything was saved, the box is reset and reloaded from the ID variable's
        ' KernelID, so a blocked entry is discarded; setting Text also fires the TextChanged
        ' handler, which recolours and validates again.
        KernelIdBox.BackColor = Color.White
        KernelIdBox.ForeColor = Color.Black
        KernelIdBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).KernelID
        ValidateKernelId()
    End Sub
#End Region
#End Region

End Class
End Namespace
