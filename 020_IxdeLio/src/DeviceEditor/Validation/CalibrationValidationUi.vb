' Keeps the device editor's validation indicators in step with the active device's validation
' state. It clears and sets tab page icons, fills the descriptor grid with a status image for each
' descriptor, and refreshes the address-range, unreferenced-variable and size warnings for the
' selected calibration type. ValidateElfAndDatabase runs the validation: it makes sure
' Generico.elfo holds a loaded ELF, validates one table or every table with a FactoryName column,
' and writes error codes into ValidationErrors. UpdateValidationTabIcons reads those codes through
' IndiceValidationResultInBaseAnome together with the per-table result flags, recomputes the
' overall state and sets the status image. All state is shared through ActiveDevice.CurrentDevice,
' EditorStartup.CurrentDescriptor, ControlRegistry.GetTypes() and Generico.elfo.
Imports ECTDbClassLibrary
Imports LandaVik
Imports IxneLor
Imports GallaNor
Imports IxdeLio
Imports DeviceContext
Imports DeviceEditorHost
Imports DeviceEditorControlRegistry
Imports DeviceCalibration


Namespace DeviceEditor.Validation
Module CalibrationValidationUi
    ''' <summary>
    ''' Maps the stored ValidationErrors code for one table onto its tab's ImageIndex. Codes 1 and 2
    ''' are copied unchanged. Code 0 defers to isValid, where True gives 2 (ok) and False gives 1
    ''' (error). Any other code leaves the current icon as it is. For example, code 0 with isValid
    ''' False sets ImageIndex 1.
    ''' </summary>
    Sub SetTabPageIcon(ByVal validationIndex As Integer, ByVal tabPage As TabPage, ByVal isValid As Boolean)
        ' validationIndex must be the slot returned by IndiceValidationResultInBaseAnome for the
        ' tab's table, since ValidationErrors is indexed by that slot and not by the tab.
        Select Case ActiveDevice.CurrentDevice.ValidationErrors(validationIndex)
            Case 1
                tabPage.ImageIndex = 1
            Case 2
                tabPage.ImageIndex = 2
            ' Only code 0 lets the caller's per-table result flag decide the icon; codes 1 and 2
            ' override that flag.
            Case 0
                If isValid Then
                    tabPage.ImageIndex = 2
                Else
                    tabPage.ImageIndex = 1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Resets icons to -1, which is no image in a TabControl's ImageList. A tab is reset only if
    ''' its table exists in DeviceDataSet, so a tab whose table is missing keeps its old icon. The
    ''' Calibrations tab and the StatoELF image are cleared every time, whatever tables exist.
    ''' </summary>
    Sub ClearCalibrationTabIcons()
        For Each dtb As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            'azzera lo stato delle tabelle e della cartella 
            Select Case dtb.TableName
                Case "Channels"
                    ' The Channels tab lives on MainTabs, while every calibration object tab lives
                    ' on TabCalibrationsObjects.
                    EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels").ImageIndex = -1
                Case "CalibrationTypes"
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationTypes").ImageIndex = -1
                Case "CalibrationLimits"
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationLimits").ImageIndex = -1
                Case "CalibrationValues"
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues").ImageIndex = -1
                Case "CalibrationCurves"
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves").ImageIndex = -1
                Case "CalibrationSharedAxes"
                    ' Looking up a TabPages key that is not in the collection returns Nothing. The
                    ' shared-axes tab is the only one checked first, so it may be absent; the
                    ' other tabs must exist or the ImageIndex assignment throws.
                    If EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") IsNot Nothing Then
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes").ImageIndex = -1
                    End If
                Case "CalibrationMaps"
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps").ImageIndex = -1
                Case "CalibrationCuboids"
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids").ImageIndex = -1

            End Select
        Next

        ' Reset unconditionally, because this tab summarises all the calibration tables rather
        ' than mirroring one table.
        EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations").ImageIndex = -1
        ' UpdateValidationTabIcons sets this image again after recomputing the overall result.
        EditorStartup.CurrentDescriptor.StatoELF.Image = Nothing
    End Sub

    ''' <summary>
    ''' For each table in DeviceDataSet, looks up its ValidationErrors slot and sets the matching
    ''' tab icon. Afterwards it refreshes the CalibrationTypes icon from the range errors,
    ''' recomputes the aggregate state, and only then reads Calibrations_ValidationResult and
    ''' OverallValidationResult. That order matters: reading the aggregate flags before
    ''' RicalcolaStatoComplessivoDelleValidazioni would show the previous state.
    ''' </summary>
    Sub UpdateValidationTabIcons()


        For Each dtb As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables


            ' The slot is looked up for every table, including tables that none of the cases below
            ' handle.
            Dim indice_in_base_anome As Integer = ActiveDevice.CurrentDevice.IndiceValidationResultInBaseAnome(dtb.TableName)
            Select Case dtb.TableName
                Case "Channels"
                    ' Uses the same mapping as SetTabPageIcon, written out inline for the Channels
                    ' tab on MainTabs.
                    Select Case ActiveDevice.CurrentDevice.ValidationErrors(indice_in_base_anome)
                        Case 1
                            EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels").ImageIndex = 1
                        Case 2
                            EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels").ImageIndex = 2
                        Case 0
                            If ActiveDevice.CurrentDevice.ChannelsValidationResult Then
                                'ok
                                EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels").ImageIndex = 2
                            Else
                                'errore
                                EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels").ImageIndex = 1
                            End If
                    End Select
                Case "CalibrationTypes"
                    SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationTypes"), ActiveDevice.CurrentDevice.Calibrations_Types_ValidationResult)
                Case "CalibrationLimits"
                    SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationLimits"), ActiveDevice.CurrentDevice.Calibrations_Limits_ValidationResult)
                Case "CalibrationValues"
                    SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues"), ActiveDevice.CurrentDevice.Calibrations_Values_ValidationResult)
                Case "CalibrationCurves"
                    SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves"), ActiveDevice.CurrentDevice.Calibrations_Curves_ValidationResult)
                Case "CalibrationSharedAxes"
                    ' Same presence guard as in ClearCalibrationTabIcons, because the shared-axes
                    ' tab may be missing from the collection.
                    If EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") IsNot Nothing Then
                        SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes"), ActiveDevice.CurrentDevice.Calibrations_SharedAxes_ValidationResult)
                    End If
                Case "CalibrationMaps"
                    SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps"), ActiveDevice.CurrentDevice.Calibrations_Maps_ValidationResult)
                Case "CalibrationCuboids"
                    SetTabPageIcon(indice_in_base_anome, EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids"), ActiveDevice.CurrentDevice.Calibrations_Cuboids_ValidationResult)

            End Select
        Next

        ' Called after the loop so that it can override the CalibrationTypes icon set just above,
        ' when that table's code is 2 but the selected row has an address-range error.
        UpdateCalibrationTypesTabIcon()
        ' Must run before the two aggregate flags below are read.
        ActiveDevice.CurrentDevice.RicalcolaStatoComplessivoDelleValidazioni()
        ' The Calibrations tab uses the same icon convention as the other tabs: 2 when it passes,
        ' 1 otherwise.
        If ActiveDevice.CurrentDevice.Calibrations_ValidationResult Then
            EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations").ImageIndex = 2
        Else
            EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations").ImageIndex = 1
        End If

        ' The status strip image shows ExclamationMark when the overall validation fails and Good
        ' when it passes.
        If Not ActiveDevice.CurrentDevice.OverallValidationResult Then
            EditorStartup.CurrentDescriptor.StatoELF.Image = My.Resources.Resources.ExclamationMark
        Else
            EditorStartup.CurrentDescriptor.StatoELF.Image = My.Resources.Resources.Good
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the Descriptors grid with one row per CalibrationTypes row, holding the ID and a
    ''' Good or ExclamationMark image from StatoValidazioneDescrittore. The SelectionChanged handler
    ''' is detached during the rebuild so that clearing, adding and selecting rows does not fire
    ''' Descriptors_SelectionChanged, and it is reattached at the end.
    ''' </summary>
    Sub RefreshDescriptorsGrid()
        'clear calibration types main table
        For Each c_column As DataGridViewColumn In ControlRegistry.GetTypes().Descriptors.Columns
            ' With sorting turned off, grid row i stays the i-th CalibrationTypes row added below.
            ' The reselection by BindingSource.Position near the end depends on that order.
            c_column.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        ' Must come before Rows.Clear and the row adds below, because each of those can raise
        ' SelectionChanged.
        RemoveHandler ControlRegistry.GetTypes().Descriptors.SelectionChanged, AddressOf ControlRegistry.GetTypes().Descriptors_SelectionChanged
        ControlRegistry.GetTypes().Descriptors.Rows.Clear()
        ' Header texts are fetched again through VoceDiDatabaseMenu on every refresh rather than
        ' once.
        ControlRegistry.GetTypes().Descriptors.Columns(0).HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_CALIBTYPEID", Nothing)
        ControlRegistry.GetTypes().Descriptors.Columns(1).HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_DESCRIPTORVALIDATIONSTATUS_STATUS", Nothing)
        ' If the CalibrationTypes table is missing or has no rows, the grid is left empty with
        ' only its headers set.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows.Count > 0 Then
                For Each _DTR As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows

                    ' Rows.Add with a count of 1 adds a single empty row and returns its index,
                    ' which is used to address the new cells.
                    Dim nrow As Integer = ControlRegistry.GetTypes().Descriptors.Rows.Add(1)
                    ControlRegistry.GetTypes().Descriptors.Rows(nrow).Cells(0).Value = CType(_DTR("ID"), String)
                    If ActiveDevice.CurrentDevice.StatoValidazioneDescrittore(CType(_DTR("ID"), String)) Then
                        ' The second column must be an image column, or the DirectCast to
                        ' DataGridViewImageCell throws.
                        DirectCast(ControlRegistry.GetTypes().Descriptors.Rows(nrow).Cells(1), DataGridViewImageCell).Value = My.Resources.Resources.Good
                    Else
                        DirectCast(ControlRegistry.GetTypes().Descriptors.Rows(nrow).Cells(1), DataGridViewImageCell).Value = My.Resources.Resources.ExclamationMark
                    End If
                Next
            End If
        End If

        ' Clears any selection left by adding rows, so that the only selected row is the one
        ' chosen from the navigator below.
        Call ControlRegistry.GetTypes().Descriptors.ClearSelection()

        ' BindingSource.Position is -1 when there is no current item, and in that case nothing is
        ' selected.
        If Not ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position < 0 Then
            ' If Position is past the last grid row, the row indexer throws and the empty Catch
            ' leaves the grid with no selection.
            Try
                ControlRegistry.GetTypes().Descriptors.Rows(ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position).Selected = True
            Catch ex As Exception
            End Try
        End If
        ' Reattached only after the selection is set, so the handler does not see the rebuild.
        AddHandler ControlRegistry.GetTypes().Descriptors.SelectionChanged, AddressOf ControlRegistry.GetTypes().Descriptors_SelectionChanged

    End Sub

    ''' <summary>
    ''' Refreshes the types panel for the navigator's current calibration type: the address-range
    ''' error label, the unreferenced-ELF-variable warning and the size calculator button. It does
    ''' nothing if the panel is Nothing or disabled, or if the BindingSource is empty. It finishes
    ''' by refreshing the CalibrationTypes tab icon.
    ''' </summary>
    Sub UpdateSelectedTypeDetails()
        If ControlRegistry.GetTypes() IsNot Nothing Then
            If (ControlRegistry.GetTypes().Enabled) Then
                If ControlRegistry.GetTypes().TypesNavigator.BindingSource.Count > 0 Then
                    Dim selectedrow As Integer
                    ' This position is also used as the row index passed to ErroreDiRange, so the
                    ' navigator order and the device's row order must match.
                    selectedrow = ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position

                    Dim _calibration_DTRV As DataRowView = CType(ControlRegistry.GetTypes().TypesNavigator.BindingSource.Current, DataRowView)
                    Dim _calibration_DTR As DataRow = _calibration_DTRV.Row

                    ' The displayed range is Address to Address + Size - 1. For example, Address
                    ' 0x1000 and Size 0x20 give "0x1000" and "0x101F".
                    Dim address_str As String = "0x" & Hex(CLng(ValTollerante_BinEsaDecSeparatori(_calibration_DTR("Address"))))
                    Dim last_address_str As String = "0x" & Hex(CLng(ValTollerante_BinEsaDecSeparatori(_calibration_DTR("Address"))) + CLng(ValTollerante_BinEsaDecSeparatori(_calibration_DTR("Size"))) - 1)

                    'device range check
                    Dim range_check_ok As Boolean = False
                    ' The flag becomes True if ErroreDiRange is True for any index from 0 to 6 on
                    ' this row. A True value shows the error label, despite the flag's name.
                    For el1 As Integer = 0 To 6
                        range_check_ok = range_check_ok Or ActiveDevice.CurrentDevice.ErroreDiRange(el1, selectedrow)
                    Next
                    If range_check_ok Then
                        Dim messaggiodirange As String = ""
                        ' With a positive Size, message MSG1001 gets four arguments: the type's
                        ' own range and the range from GetCalibrationAddressRange. A Size of zero
                        ' or less uses MSG1003 with no arguments.
                        If CLng(ValTollerante_BinEsaDecSeparatori(_calibration_DTR("Size"))) > 0 Then
                            Dim myaddress_val As Long
                            Dim myaddress_end_val As Long
                            Dim malign2_flag As Boolean


                            ' Fills the start, the end and an alignment flag through ByRef
                            ' parameters. Only the start and end are used in the message.
                            CalibrationImporter.GetCalibrationAddressRange(CStr(_calibration_DTR("ID")), myaddress_val, myaddress_end_val, malign2_flag)

                            Dim mst_add As String = "0x" & Hex(myaddress_val)
                            Dim mend_add As String = "0x" & Hex(myaddress_end_val)

                            messaggiodirange = VoceDiDatabaseMenu(Generico.SharedVars, "MsgBox", "MSG1001", New String() {address_str, last_address_str, mst_add, mend_add})
                        Else
                            messaggiodirange = VoceDiDatabaseMenu(Generico.SharedVars, "MsgBox", "MSG1003", New String() {})
                        End If

                        ' The label is shown only while a range error exists, and it is emptied
                        ' and hidden otherwise.
                        ControlRegistry.GetTypes().AddressRangeError.Text = messaggiodirange
                        ControlRegistry.GetTypes().AddressRangeError.Visible = True
                    Else
                        ControlRegistry.GetTypes().AddressRangeError.Text = ""
                        ControlRegistry.GetTypes().AddressRangeError.Visible = False
                    End If

                    'elf checks, questi campi sono tutti disabilitati quando non ho caricato un elf ed è abilitata la validazione automatica
                    'elf check 
                    'controlla sua lista vars unreferenced. Controlla solo gli elementi che hanno l'indirizzo nel range attuale del calibration type in corso
                    ControlRegistry.GetTypes().UnreferencedVariablesLayout.ColumnStyles(1).Width = 0
                    'svuota la label
                    ControlRegistry.GetTypes().UnreferencedItemsWarning.Text = ""
                    'disabilita la label
                    ControlRegistry.GetTypes().UnreferencedItemsWarning.Visible = False
                    ' The warning was just reset to a zero-width column and a hidden label, so it
                    ' reappears only when the scan below finds an overlapping variable that is not
                    ' among the calibration names.
                    If ActiveDevice.CurrentDevice.ElfOriented Then
                        ' Recomputes the type's range numerically, using the same Address + Size -
                        ' 1 rule as the strings above.
                        Dim myaddress_val As Int64 = CLng(ValTollerante_BinEsaDecSeparatori(_calibration_DTR("Address")))
                        Dim myaddress_end_val As Int64 = myaddress_val + CLng(ValTollerante_BinEsaDecSeparatori(_calibration_DTR("Size"))) - 1
                        ' True only when Size is greater than 1. For example, Size 1 gives end
                        ' equal to start, and the ELF scan is skipped.
                        If myaddress_end_val > myaddress_val Then
                            If Not Generico.elfo Is Nothing Then

                                Dim maelfdate As DateTime
                                ' Returns the ELF path, and through the ByRef argument its date,
                                ' for the ELFExists check below.
                                Dim maelfpath As String = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(maelfdate)
                                ' When the ELF is not yet loaded, it is loaded from the file only
                                ' if ELFExists passes, and the extern_CheckELFDateEnable setting
                                ' decides whether the date is checked. After a successful load,
                                ' variables are assigned into the device data and the change flag
                                ' is refreshed.
                                If Not Generico.elfo.ElfIsLoaded Then
                                    Dim mystrmsgdll As String = ""
                                    Dim maelfdatechanged As Boolean
                                    If ELFExists(maelfpath, maelfdate, maelfdatechanged, Generico.SharedVars.extern_CheckELFDateEnable) Then
                                        Dim t00 As Long = My.Computer.Clock.TickCount
                                        'carica elf da rilocare dal file
                                        Dim t1 As Long
                                        ' Passes an empty name and mode 0 for the variable to
                                        ' locate, where ValidateElfAndDatabase passes its caller's
                                        ' values.
                                        If Generico.elfo.LoadElfForValidation(Generico.SharedVars.MyRemotable32AgentInterfaceObj, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag, maelfpath, ActiveDevice.CurrentDevice.GetExcludedPrefixesList(), ActiveDevice.CurrentDevice.GetUseIncludedAddressRangesList(), ActiveDevice.CurrentDevice.GetAddressRangesList(), ActiveDevice.CurrentDevice.Get_ArrayGroupingFlag(ActiveDevice.CurrentDevice.DeviceDataSet), "", 0, mystrmsgdll, t1) Then
                                            AssegnaVariabileInDtb(Generico.SharedVars.MyRemotable32AgentInterfaceObj, ActiveDevice.CurrentDevice, Generico.elfo, maelfpath, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
                                            CalibrationImporter.UpdateChangeFlagAndRefresh()
                                        End If
                                    End If
                                End If

                                ' Tested separately rather than in an Else branch, so that an ELF
                                ' loaded just above is scanned in the same call.
                                If Generico.elfo.ElfIsLoaded Then
                                    'controlla sua lista vars unreferenced
                                    Dim varlist As New List(Of String)
                                    ' varlist receives the calibration names. An overlapping ELF
                                    ' variable whose name is not in this list triggers the
                                    ' warning.
                                    Call CalibrationImporter.LoadAllCalibrationNames(varlist, True)
                                    For iel2 As Integer = 0 To UBound(Generico.elfo.ListaVariabiliElfOriginaleCompatta)
                                        ' Only variables for which Int01ToBool(flagStatic) is
                                        ' False are compared.
                                        If Int01ToBool(Generico.elfo.ListaVariabiliElfOriginaleCompatta(iel2).oggettobase.DaDll.flagStatic) = False Then

                                            'compara address
                                            Dim myaddr_ini_var As UInteger = Generico.elfo.ListaVariabiliElfOriginaleCompatta(iel2).oggettobase.DaDll.Address
                                            Dim myaddr_end_var As UInteger = 0
                                            ' The end address is computed as a Long, start +
                                            ' byteSize - 1. If the result falls below the start,
                                            ' the end is clamped to the start. For example, start
                                            ' 0x2000 with byteSize 0 gives 0x1FFF, so the end
                                            ' becomes 0x2000.
                                            Dim mylastaddress As Long = myaddr_ini_var + Generico.elfo.ListaVariabiliElfOriginaleCompatta(iel2).oggettobase.DaDll.byteSize - 1
                                            If mylastaddress < myaddr_ini_var Then
                                                myaddr_end_var = myaddr_ini_var
                                            Else
                                                myaddr_end_var = mylastaddress
                                            End If
                                            ' A variable matches when its first or its last
                                            ' address lies inside the type's range. For example,
                                            ' with range 0x1000–0x101F, a variable at 0x1010 of
                                            ' size 0x40 matches because its start is inside.
                                            If ((myaddr_ini_var >= myaddress_val) And (myaddr_ini_var <= myaddress_end_val)) Or ((myaddr_end_var >= myaddress_val) And (myaddr_end_var <= myaddress_end_val)) Then

                                                ' make sure variables are not excluded from variable lists
                                                Dim ELFVARNAME As String = CalibrationImporter.StripBracketedText(Generico.elfo.ListaVariabiliElfOriginaleCompatta(iel2).oggettobase.DaDll.Name)
                                                If Not varlist.Contains(ELFVARNAME) Then
                                                    'la memoria sovrapposta alla tabelleè definita anche in un'altra variabile
                                                    'indica la presenza dell'elemento senza riferimento ad una tabella scaricata del dispositvo.

                                                    Dim mymsg As String = ""
                                                    ' The message is formatted with the calibration
                                                    ' type's range, not the variable's own addresses.
                                                    mymsg = VoceDiDatabaseMenu(Generico.SharedVars, "MsgBox", "MSG1002", New String() {address_str, last_address_str})

                                                    ' Widening the column to 120 makes room for the
                                                    ' label. Exit For stops at the first match, so at
                                                    ' most one warning is produced for each refresh.
                                                    ControlRegistry.GetTypes().UnreferencedVariablesLayout.ColumnStyles(1).Width = 120
                                                    'scrive nella label
                                                    ControlRegistry.GetTypes().UnreferencedItemsWarning.Text = mymsg
                                                    'abilita la label
                                                    ControlRegistry.GetTypes().UnreferencedItemsWarning.Visible = True
                                                    Exit For

                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    'tabella che contiene variabile che punta ad una tabella di misura ed è contenuta nella tabella valori delle calibrazioni della Cv2.  In questo caso non faccio il check.
                    Dim mysuggestedsize As Long = 0
                    ' CalibrationSizeDoesNotFit returns the suggested size through a ByRef
                    ' argument. When it returns True, the button turns red and shows that size.
                    ' The size is in HEX_From_Dec form with a "0x" prefix when TYPE_MAXSIZE's text
                    ' starts with "0x", and in decimal otherwise. For example, a max-size text of
                    ' "1024" and a suggestion of 256 give "(256)".
                    If CalibrationImporter.CalibrationSizeDoesNotFit(_calibration_DTR, mysuggestedsize) Then
                        ControlRegistry.GetTypes().CalibrationSizeCalculator.BackColor = Color.Red
                        Dim myspcccstring As String = mysuggestedsize.ToString
                        If ControlRegistry.GetTypes().TYPE_MAXSIZE.Text.StartsWith("0x") Then
                            myspcccstring = "0x" & HEX_From_Dec(mysuggestedsize)
                        End If
                        ControlRegistry.GetTypes().CalibrationSizeCalculator.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_RECALCULATEMAXCALIBRATIONSIZE", Nothing) & " (" & myspcccstring & ")"
                        ControlRegistry.GetTypes().LabelCalibrationSizeCalculator.Visible = True
                        ControlRegistry.GetTypes().CalibrationSizeCalculator.Visible = True
                    Else
                        ' When the size fits, the button text is reset and both the button and its
                        ' label are hidden.
                        ControlRegistry.GetTypes().CalibrationSizeCalculator.BackColor = Color.Transparent
                        ControlRegistry.GetTypes().CalibrationSizeCalculator.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_RECALCULATEMAXCALIBRATIONSIZE", Nothing)
                        ControlRegistry.GetTypes().LabelCalibrationSizeCalculator.Visible = False
                        ControlRegistry.GetTypes().CalibrationSizeCalculator.Visible = False
                    End If

                    ' Runs last so that the CalibrationTypes tab icon reflects the same range
                    ' errors that were just shown in the label.
                    UpdateCalibrationTypesTabIcon()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts only when the CalibrationTypes code in ValidationErrors is 2; any other code returns
    ''' and leaves the icon unchanged. It then sets the icon to 1 if any ErroreDiRange(0..6) is True
    ''' for the navigator's current row, and to 2 otherwise. With no current row (Position below 0),
    ''' the icon is not touched.
    ''' </summary>
    Sub UpdateCalibrationTypesTabIcon()
        Dim mystatobefore As Byte
        mystatobefore = ActiveDevice.CurrentDevice.ValidationErrors(ActiveDevice.CurrentDevice.IndiceValidationResultInBaseAnome("CalibrationTypes"))
        If mystatobefore <> 2 Then
            Exit Sub
        End If

        ' stato validazione caratteristiche generali taratura
        ' deve dare errore se ci sono range non validi di indirizzi
        Dim selectedrow As Integer
        ' Unlike UpdateSelectedTypeDetails, GetTypes() is used here without a Nothing check, so
        ' callers need the types panel to exist.
        selectedrow = ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position
        If selectedrow >= 0 Then

            'device range check
            Dim range_check_ok As Boolean = False
            For el1 As Integer = 0 To 6
                range_check_ok = range_check_ok Or ActiveDevice.CurrentDevice.ErroreDiRange(el1, selectedrow)
            Next
            If range_check_ok Then
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationTypes").ImageIndex = 1
            Else
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationTypes").ImageIndex = 2
            End If
        End If
    End Sub

    ''' <summary>
    ''' First makes sure Generico.elfo holds a loaded ELF: an ELF already read is reused, otherwise
    ''' it is loaded and its variables are assigned. It then builds the descriptor address map and
    ''' validates either the named table, or, when tableName is empty, CalibrationTypes followed by
    ''' every table with a FactoryName column. It returns True only when the ELF is loaded and every
    ''' ValidateDB and range examination whose result is checked passes. If the load fails, no table
    ''' is validated and False is returned.
    ''' </summary>
    Function ValidateElfAndDatabase(ByVal elfPath As String, ByVal variableToLocate As String, ByVal locateMode As Integer, ByRef locatedVariable As String, ByRef locatedAddress As Long, ByVal tableName As String) As Boolean
        Dim elfLoaded As Boolean = False
        Dim validationResult As Boolean = False
        Dim elfAlreadyRead As Boolean = False
        If Not Generico.elfo Is Nothing Then
            If Generico.elfo.MyElfoLetto Then
                elfAlreadyRead = True
            End If
        End If
        ' When the ELF is already read, the locate outputs come from values stored in elfo by the
        ' earlier load. variableToLocate and locateMode are then not used, and
        ' AssegnaVariabileInDtb is not run again.
        If elfAlreadyRead Then
            'in questo caso il programma deve lanciare solo la funzione di validazione del database
            elfLoaded = True
            locatedVariable = Generico.elfo.MyVarDaIndividuare
            locatedAddress = Generico.elfo.MyAddressOfVarDaIndividuare
        Else
            'in questo caso deve caricare il file ELF e lanciare la funzione di validazione 
            If Generico.elfo Is Nothing Then
                Generico.elfo = New ElfClass
            End If
            Dim t00 As Long = My.Computer.Clock.TickCount
            elfLoaded = Generico.elfo.LoadElfForValidation(Generico.SharedVars.MyRemotable32AgentInterfaceObj, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag, elfPath, ActiveDevice.CurrentDevice.GetExcludedPrefixesList, ActiveDevice.CurrentDevice.GetUseIncludedAddressRangesList, ActiveDevice.CurrentDevice.GetAddressRangesList, ActiveDevice.CurrentDevice.Get_ArrayGroupingFlag(ActiveDevice.CurrentDevice.DeviceDataSet), variableToLocate, locateMode, locatedVariable, locatedAddress)

            If elfLoaded Then
                ' Variables are assigned into the device data only after a successful load.
                AssegnaVariabileInDtb(Generico.SharedVars.MyRemotable32AgentInterfaceObj, ActiveDevice.CurrentDevice, Generico.elfo, elfPath, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
            End If
        End If

        ' The address map is built from the descriptors before any table is validated.
        Dim myaddressmap As New List(Of ECTDevice.Range_Type)

        ActiveDevice.CurrentDevice.CreaMappaIndirizziDescrittori(myaddressmap)
        If elfLoaded Then
            validationResult = True

            ' A non-empty tableName restricts validation to that single table.
            If Not tableName = "" Then

                ' ValidateDB runs before the range examination. When ValidateDB fails,
                ' EsaminaRangeIndirizzi still runs but its result is not checked. When ValidateDB
                ' passes, a failed range examination sets this table's ValidationErrors code to 1.
                If Not ValidateDB(ActiveDevice.CurrentDevice, Generico.elfo, tableName, True) Then
                    validationResult = False
                    ActiveDevice.CurrentDevice.EsaminaRangeIndirizzi(tableName, myaddressmap)
                Else
                    If Not ActiveDevice.CurrentDevice.EsaminaRangeIndirizzi(tableName, myaddressmap) Then
                        validationResult = False
                        With ActiveDevice.CurrentDevice
                            Dim indice_in_base_anome As Integer
                            indice_in_base_anome = .IndiceValidationResultInBaseAnome(tableName)
                            'imposta in errore la tabella 
                            .ValidationErrors(indice_in_base_anome) = 1
                        End With
                    End If
                End If

                ' The single-table path ends with the same steps as the whole-database path:
                ' ModificaOffset on the table, then refreshing the stored validation states, then
                ' re-examining channels and virtual channels.
                ActiveDevice.CurrentDevice.ModificaOffset(tableName)
                ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()
                RiesameCanaliECanaliVirrtualiDopoValidazione(ActiveDevice.CurrentDevice, True, True)
            Else
                ' la validazione fa riferimento all'intero database, ma prima mi assicuro che ci sia CalibrationTypes

                Dim CalibrationTypesDataTable As DataTable
                ' CalibrationTypes is validated first. The address map is rebuilt after its
                ' ValidateDB and ModificaOffset, so the tables below are examined against a map
                ' built after that step. Without the table, the initial map is kept.
                If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
                    CalibrationTypesDataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes")
                    If Not ValidateDB(ActiveDevice.CurrentDevice, Generico.elfo, CalibrationTypesDataTable.TableName, True) Then
                        validationResult = False
                    End If
                    ActiveDevice.CurrentDevice.ModificaOffset(CalibrationTypesDataTable.TableName)

                    myaddressmap = New List(Of ECTDevice.Range_Type)
                    ActiveDevice.CurrentDevice.CreaMappaIndirizziDescrittori(myaddressmap)
                End If

                ' Only tables that have a FactoryName column are validated in this loop.
                For Each dtbl As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
                    If dtbl.Columns.Contains("FactoryName") Then
                        If Not ValidateDB(ActiveDevice.CurrentDevice, Generico.elfo, dtbl.TableName, True) Then
                            validationResult = False
                            ActiveDevice.CurrentDevice.EsaminaRangeIndirizzi(dtbl.TableName, myaddressmap)
                        Else
                            ' Here a range failure sets both this table's code and
                            ' CalibrationTypes' code to 1, whereas the single-table path marks
                            ' only the table itself.
                            If Not ActiveDevice.CurrentDevice.EsaminaRangeIndirizzi(dtbl.TableName, myaddressmap) Then
                                validationResult = False
                                With ActiveDevice.CurrentDevice
                                    Dim indice_in_base_anome As Integer
                                    indice_in_base_anome = .IndiceValidationResultInBaseAnome(dtbl.TableName)
                                    'imposta in errore la tabella 
                                    .ValidationErrors(indice_in_base_anome) = 1
                                    indice_in_base_anome = .IndiceValidationResultInBaseAnome("CalibrationTypes")
                                    'imposta in errore la tabella calibration type
                                    .ValidationErrors(indice_in_base_anome) = 1
                                End With
                            End If
                        End If
                        ' ModificaOffset runs for every table in this loop, whether or not its
                        ' validation passed.
                        ActiveDevice.CurrentDevice.ModificaOffset(dtbl.TableName)
                    End If
                Next

                Dim t10 As Long = My.Computer.Clock.TickCount

                ' The stored validation states and the channels are refreshed once, after all
                ' tables have been processed.
                ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()
                RiesameCanaliECanaliVirrtualiDopoValidazione(ActiveDevice.CurrentDevice, True, True)


            End If
        End If
        ' Stays False when the ELF could not be loaded, and otherwise turns False on any checked
        ' failure above.
        Return validationResult
    End Function

End Module
End Namespace
