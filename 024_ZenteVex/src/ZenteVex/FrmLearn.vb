' Lists the devices that support learning in a grid and, for the selected leaf device, reads its
' file to offer reset types and position types whose address columns are filled in MemoryMap.
' Load2 builds the grid, restores the saved selection and fills the combos, and each later
' selection change refills them through AggiornaControlli. The three buttons resolve an address,
' write a command code to it, pause, read the value back and show a success or failure message.
' The tipiDiResetId and campiRegolazione arrays run parallel to the combo items and turn a chosen
' index into an address column. ChiusuraControllo saves the selection, stops the timer and raises
' CloseMe.
Imports AppSession
Imports MenuData
Imports DeviceGridHelpers
Imports UiHelpers
Imports EcuInterfaceControl
Imports Authorization
Imports Constants
Imports DeviceTools
Imports DeviceAuthentication
Imports MainMenuMessaging
Imports AppStartup
Imports CalibrationUtilities
Imports IxneLor
Imports GallaNor
Imports LandaVik
Imports ECTDbListClassLibrary
Imports TalvaLor

Namespace ZenteVex
Public Class FrmLearn
    ''' <summary>
    ''' Page key derived from the menu name in Load2. Salva_settaggi_learn and Carica_settaggi_learn
    ''' store and look up the selected device under it, so Load2 must run before either of them.
    ''' </summary>
    Dim id_frame As String
    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo, after the settings are saved and the selection
    ''' handler is removed.
    ''' </summary>
    Event CloseMe()

    ''' <summary>
    ''' Set in AggiornaControlli and read on every MyTimer tick to decide whether the status item is
    ''' shown. It goes back to False whenever nothing, a blank row or a parent row is selected.
    ''' </summary>
    Dim isLeafDevice As Boolean ' vero se il device selezionato non ha figli
    ''' <summary>
    ''' Parallel to the TipoDiReset items: entry i holds the reset ID of item i, which CMD1_Click
    ''' turns into the column XA_&lt;ID&gt;Address. The array only grows, so entries past the
    ''' current item count can be left over from an earlier device, but they are never indexed.
    ''' </summary>
    Dim tipiDiResetId() As String
    ''' <summary>
    ''' Parallel to the TipoDiRegolazione items, but holding the full address column name, such as
    ''' XA_ThrottlePositionLearnAddress, which the min and max routines receive unchanged.
    ''' </summary>
    Dim campiRegolazione() As String

    ''' <summary>
    ''' Entry point for showing the form. The order matters: the device list must be filled before
    ''' the saved device can be reselected, and both must happen before the combos are built from
    ''' that selection.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)

        id_frame = AppUtilities.ConvertMenuNameToPage(id_menu)
        Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)
        My.Forms.frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)


        'inizializzo l'array che mi serve a memorizzare il nome della variabile in rom su db che mi servirà a capire 
        'poi se cambio , che tipo di reset ho deciso di inviare per quella tabella

        ReDim tipiDiResetId(0)
        ReDim campiRegolazione(0)

        ' Both arrays were reset to one element above, so each opening starts with fresh lookups.
        ' The tab list stays empty until a leaf device fills it again.
        ListaDestTab.Items.Clear()

        AGGIORNA_LISTA_DIR_learn()
        Carica_settaggi_learn()

        AggiornaControlli()
        Me.Show()



        ' The handler is attached only after the list is loaded and the saved device is
        ' reselected, so those selection changes do not reach AggiornaControlli, which was called
        ' once explicitly above. ChiusuraControllo removes the handler again.
        AddHandler ListaDevice.SelectionChanged, AddressOf ListaDevice_SelectionChanged

        ' abilitazione timer per riemissione dei messaggi d'errore sulla status bar
        MyTimer.Enabled = True

    End Sub

    Private Sub ListaDevice_SelectionChanged(sender As Object, e As EventArgs)
        'ROUTINE CHE AGISCE AL CAMBIO DI SELEZIONE
        AggiornaControlli()
    End Sub

    ''' <summary>
    ''' Rebuilds both combos and the control states for the selected row. LearnDevicePath is cleared
    ''' when nothing is selected, the value cell is blank or the row has children. Only a leaf
    ''' device has its file read.
    ''' </summary>
    Private Sub AggiornaControlli()
        ' Clearing the combos first means every early exit below leaves them empty: no selection,
        ' a blank value cell, a parent row or an unreadable file. Empty combos disable the buttons
        ' in the blocks at the end.
        TipoDiReset.Items.Clear()
        TipoDiRegolazione.Items.Clear()
        isLeafDevice = False

        Dim isLocked As Boolean

        If ListaDevice.SelectedRows.Count = 0 Then
            DeviceSetupModule.LearnDevicePath = ""
        ElseIf Trim(CStr(ListaDevice.SelectedRows(0).Cells("ValueColumn").Value)) = "" Then
            DeviceSetupModule.LearnDevicePath = ""
        Else
            'La directory selezionata = al DeviceFileFullPath del device su windows
            Dim DeviceIndex = CInt(ListaDevice.Rows(ListaDevice.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)
            ' ChildrenCount comes from the Devices table of the device list. That table is indexed
            ' by the row's DeviceIndexColumn value, not by the grid row index.
            Dim ChildrenCount = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount"))
            ' Zero and negative counts both mean a leaf.
            isLeafDevice = ChildrenCount <= 0

            If ChildrenCount > 0 Then
                DeviceSetupModule.LearnDevicePath = ""
            Else
                ' LearnDevicePath keeps any multi-device ID. It is cleared in every branch that
                ' does not reach a leaf device.
                DeviceSetupModule.LearnDevicePath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

                Dim DataSet As New DataSet
                Dim signatureExists As Boolean = False
                Dim signatureIsOk As Boolean = False
                Dim signatureValue As String = ""
                Dim dbIsEncrypted As Boolean = False
                Dim isPasswordProtected As Boolean = False

                ' The multi-device suffix is removed only for the file read. If the read fails,
                ' the combos stay empty and the controls below end up disabled.
                If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceSetupModule.LearnDevicePath), isLocked,
                    signatureExists, signatureIsOk, signatureValue, False,
                    dbIsEncrypted, isPasswordProtected, False, True) Then

                    Dim deviceKey As String = ""
                    ' deviceKey is filled here, but this view does not use it further, while the
                    ' learn routines pass it to every communication call.
                    DeviceCalibrationBridge.ReadDeviceProperties(DataSet, dbIsEncrypted, DeviceSetupModule.LearnDevicePath, deviceKey)

                    ' Each MemoryMap row with LearnEnable true counts as one tab. The reset and
                    ' position loaders look only at the first of them, while Reset_Learn takes the
                    ' row at the selected tab index.
                    Dim dataSetRows() As DataRow = DataSet.Tables("MemoryMap").Select("LearnEnable = True")

                    'begin vedo se permettere di selezionare piu tabs
                    ListaDestTab.Items.Clear()
                    Dim countElementiAggiunti As Short
                    For countElementiAggiunti = 0 To dataSetRows.Length - 1
                        ' Tab entries are numbered from 1, so two learn-enabled rows give entries
                        ' for 1 and 2. ListaDestTab.SelectedIndex stays the zero-based index used
                        ' to pick the row and the command offset.
                        ListaDestTab.Items.Add(Str(countElementiAggiunti + 1))
                    Next
                    ' With no learn-enabled rows the list stays empty and nothing is selected.
                    If ListaDestTab.Items.Count > 0 Then
                        ListaDestTab.SelectedIndex = 0
                        ListaDestTab.Text = "1"
                    End If
                    'end vedo se permettere di selezionare piu tabs

                    CaricaTipiDiResetLearnDisponibili(TipoDiReset, dataSetRows)
                    CaricaTipiDiRegolazioneMinimoMassimoDisponibili(TipoDiRegolazione, dataSetRows)
                End If
                DataSet.Dispose()
            End If
        End If

        ' disabilito selezione del tipo di reset, il campo con le tab disponibili e il bottone comand 1
        If TipoDiReset.Items.Count = 0 Then

            ' With no reset types there is nothing for CMD1 to send, so the tab selector is
            ' disabled along with it.
            TipoDiReset.Enabled = False
            ListaDestTab.Enabled = False
            CMD1.Enabled = False

        Else
            TipoDiReset.Enabled = True
            ListaDestTab.Enabled = True
            CMD1.Enabled = True

            ' A single learn-enabled row needs no choice, so the tab selector and its caption are
            ' hidden while the selector stays enabled at index 0.
            If ListaDestTab.Items.Count = 1 Then

                ListaDestTab.Visible = False
                _Testo_3.Visible = False
            Else
                ListaDestTab.Visible = True
                _Testo_3.Visible = True
            End If

        End If

        ' disabilito selezione tipo di regolazione, i pulsanti e i relativi testi
        If TipoDiRegolazione.Items.Count = 0 Then

            ' Without a position type there is no address column to pass to the min and max
            ' routines, so all their controls are disabled.
            TipoDiRegolazione.Enabled = False
            MinCommand.Enabled = False
            MinLabel_1.Enabled = False

            MinSetAndConfirm.Enabled = False

            MaxCommand.Enabled = False
            MaxLabel_2.Enabled = False
            MaxSetAndConfirm.Enabled = False

        Else
            TipoDiRegolazione.Enabled = True
            MinCommand.Enabled = True
            MinLabel_1.Enabled = True

            MinSetAndConfirm.Enabled = True

            MaxCommand.Enabled = True
            MaxLabel_2.Enabled = True
            MaxSetAndConfirm.Enabled = True
        End If
    End Sub

    'in ctrl dovrà esserci il combobox da riempire con i tipi di reset (o di regolazione) disponibili
    'in righe dovrà esserci il data row relativo al db rom selezionato

    Public Sub CaricaTipiDiResetLearnDisponibili(ByRef ctrl As ComboBox, ByRef righe() As DataRow)
        ' Walks the frmLearn rows of the menu data and keeps IDs containing Reset. It adds the
        ' localized label when MemoryMap has the column XA_<ID>Address with a non-empty value in
        ' the first learn-enabled row. For example, the ID ResetKnockLearn needs
        ' XA_ResetKnockLearnAddress. The plain ID Reset also contains Reset and is offered under
        ' its own label when its address is set.
        Dim ID_tipoDiReset As String
        Dim Row As DataRow

        ctrl.Items.Clear()
        ' With no learn-enabled rows righe(0) does not exist, so the loop is skipped and the combo
        ' stays empty.
        If righe.Length > 0 Then
            For Each Row In MenuItems.MainMenuData.Tables("frmLearn").Rows
                ID_tipoDiReset = CStr(Row("ID"))

                ' InStr returns a position counted from 1, so any ID that contains Reset anywhere
                ' passes.
                If InStr(ID_tipoDiReset, "Reset") > 0 Then
                    Dim esisteCampoAddressLocale As Boolean
                    esisteCampoAddressLocale = righe(0).Table.Columns.Contains("XA_" & ID_tipoDiReset & "Address")

                    Dim testoAddressDeveEstereDiversoDiNullo As Boolean

                    If esisteCampoAddressLocale Then
                        testoAddressDeveEstereDiversoDiNullo = CStr(righe(0)("XA_" & ID_tipoDiReset & "Address")) <> ""
                    End If
                    ' The column check comes first because reading a missing column would fail.
                    ' The second flag stays False when the column is absent.
                    If esisteCampoAddressLocale And testoAddressDeveEstereDiversoDiNullo Then

                        ctrl.Items.Add(CStr(Row(DeviceSetupModule.LanguageCode)))
                        'aggiunto a combobox tipo di reset..fine
                        If UBound(tipiDiResetId) < ctrl.Items.Count - 1 Then
                            ' Grows the array just enough to hold the new item's index, which
                            ' keeps the earlier entries aligned with the combo items.
                            ReDim Preserve tipiDiResetId(ctrl.Items.Count - 1)
                        End If
                        ' The ID is stored without the XA_ prefix and the Address suffix, and
                        ' CMD1_Click adds them back.
                        tipiDiResetId(ctrl.Items.Count - 1) = ID_tipoDiReset
                    Else
                        'il reset fuel learn, se manca il suo indirizzo, usa il reset generico
                        If ID_tipoDiReset = "ResetFuelLearn" Then
                            ' The fallback keeps the fuel learn label but records the ID Reset.
                            ' CMD1 therefore later calls Reset_Learn with XA_ResetAddress, and the
                            ' generic path is used instead of the numbered fuel command: the
                            ' packed S/R code and the reply text check.
                            ID_tipoDiReset = "Reset"
                            If righe(0).Table.Columns.Contains("XA_" & ID_tipoDiReset & "Address") AndAlso CStr(righe(0)("XA_" & ID_tipoDiReset & "Address")) <> "" Then

                                ctrl.Items.Add(CStr(Row(DeviceSetupModule.LanguageCode)))
                                'aggiunto a combobox tipo di reset..fine
                                If UBound(tipiDiResetId) < ctrl.Items.Count - 1 Then
                                    ReDim Preserve tipiDiResetId(ctrl.Items.Count - 1)
                                End If
                                tipiDiResetId(ctrl.Items.Count - 1) = ID_tipoDiReset
                            End If
                        End If
                    End If
                End If
            Next
        End If

        If ctrl.Items.Count > 0 Then
            ' Selecting item 0 means that, once the combo has items, CMD1_Click always has an
            ' index to look up.
            ctrl.SelectedIndex = 0
            ctrl.Text = ctrl.Items.Item(0).ToString
        End If

    End Sub

    ''' <summary>
    ''' Same scan as the reset loader, but it keeps IDs that contain Position and stores the whole
    ''' column name. For example, an ID of ExhaustValvePosition maps to
    ''' XA_ExhaustValvePositionAddress, which the min routine sends as code 20 and the max routine
    ''' as 21.
    ''' </summary>
    Public Sub CaricaTipiDiRegolazioneMinimoMassimoDisponibili(ByRef ctrl As ComboBox, ByRef righe() As DataRow)
        Dim ID_tipoRegolazione As String
        Dim Row As DataRow


        ctrl.Items.Clear()
        If righe.Length > 0 Then


            For Each Row In MenuItems.MainMenuData.Tables("frmLearn").Rows
                ID_tipoRegolazione = CStr(Row("ID"))

                'controlla se si tratta di una posizione (es Throttle, Exhaust, PowerChamber)
                'e il valore dell'address è diverso dal testo vuoto
                If InStr(ID_tipoRegolazione, "Position") > 0 Then
                    ' AndAlso matters here: the cell is read only after the column is known to
                    ' exist.
                    If righe(0).Table.Columns.Contains("XA_" & ID_tipoRegolazione & "Address") AndAlso CStr(righe(0)("XA_" & ID_tipoRegolazione & "Address")) <> "" Then


                        ctrl.Items.Add(CStr(Row(DeviceSetupModule.LanguageCode)))

                        If UBound(campiRegolazione) < ctrl.Items.Count - 1 Then
                            ReDim Preserve campiRegolazione(ctrl.Items.Count - 1)
                        End If
                        ' Unlike the reset IDs, the full column name is stored, ready to be passed
                        ' to the min and max routines.
                        campiRegolazione(ctrl.Items.Count - 1) = "XA_" & ID_tipoRegolazione & "Address"
                    End If
                End If
            Next

        End If

        If ctrl.Items.Count > 0 Then
            ' Setting SelectedIndex raises TipoDiRegolazione_SelectedIndexChanged, which enables
            ' the min and max controls. AggiornaControlli then sets their final state from the
            ' item count.
            ctrl.SelectedIndex = 0
            ctrl.Text = ctrl.Items.Item(0).ToString
        End If


    End Sub

    ''' <summary>
    ''' Re-enables the min and max controls on each choice. It also runs during loading, when the
    ''' loader selects item 0.
    ''' </summary>
    Private Sub TipoDiRegolazione_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TipoDiRegolazione.SelectedIndexChanged
        'routine che viene invocata al cambio di selezione del tipo di regolazione 
        MinLabel_1.Enabled = True
        MinSetAndConfirm.Enabled = True
        MinCommand.Enabled = True

        MaxLabel_2.Enabled = True
        MaxSetAndConfirm.Enabled = True
        MaxCommand.Enabled = True
    End Sub

    ''' <summary>
    ''' Tear-down sequence. MyFileSystemWatcher stops raising events and is not turned back on here.
    ''' The selection is saved while the grid still holds it, and CloseMe is raised last, after the
    ''' form is detached from ListaDevice events.
    ''' </summary>
    Public Sub ChiusuraControllo()
        My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        Salva_settaggi_learn()

        MyTimer.Enabled = False ' disabilitazione timer in chiusura per riemissione dei messaggi d'errore sulla status bar

        ' riabilitazione voci di menu
        If My.Forms.frmMDI.MainToolStripDev.Enabled Then
        Else
            ' The device menu strip is enabled only if it was disabled; an enabled strip is left
            ' as it is.
            My.Forms.frmMDI.MainToolStripDev.Enabled = True
        End If

        ' rimuove le gestioni on-the-fly
        RemoveHandler ListaDevice.SelectionChanged, AddressOf ListaDevice_SelectionChanged

        RaiseEvent CloseMe()

    End Sub

    ''' <summary>
    ''' Clears the stored Device entry for this page first, so with no selection nothing is kept and
    ''' the next Carica_settaggi_learn finds no device to reselect. Otherwise it stores the selected
    ''' device's file path, with the multi-device ID when required, and its unique ID from the
    ''' Devices table.
    ''' </summary>
    Public Sub Salva_settaggi_learn()
        DeviceGridSelection.ClearDeviceSettings(id_frame, "Device")
        If ListaDevice.SelectedRows.Count > 0 Then
            Dim indexRiga = ListaDevice.SelectedRows(0).Index
            If indexRiga >= 0 Then
                Dim DeviceIndex = CInt(ListaDevice.Rows(indexRiga).Cells("DeviceIndexColumn").Value)
                Dim DeviceFileFullPath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, indexRiga)

                ' A device is saved only while at least one grid row is visible.
                If DeviceHelpers.CountVisibleRows(ListaDevice) > 0 And ListaDevice.SelectedRows.Count > 0 Then
                    DeviceHelpers.SaveDeviceSettingsFromFile(id_frame, "Device", DeviceFileFullPath, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(DeviceIndex))

                End If
            End If
        End If

    End Sub

    Public Sub Carica_settaggi_learn()
        ' Reselects in ListaDevice the device last saved under id_frame, if there is one. Load2
        ' calls it right after the grid is rebuilt.
        DeviceGridSelection.SelectDeviceInTree(ListaDevice, id_frame, "Device")
    End Sub

    ''' <summary>
    ''' Runs one learn reset for the selected leaf device; campochiave is the address column, such
    ''' as XA_ResetKnockLearnAddress. The device file is read again rather than reusing what
    ''' AggiornaControlli read. A command is written to the resolved address, and after 150 ms the
    ''' same address is read back to judge the outcome. A parent device, an unreadable file or no
    ''' learn-enabled rows end the call silently.
    ''' </summary>
    Public Sub Reset_Learn(ByVal campochiave As String)
        Dim isLocked As Boolean
        Dim valx As ULong
        Dim qualeIntervento As UInteger
        Dim indx As Integer
        Dim deviceKey As String
        deviceKey = ""
        Dim rispo As VallaLin.CtrlWinClass
        rispo = New VallaLin.CtrlWinClass
        Dim answerToLearnReset As String
        Dim f As Boolean

        Dim DeviceIndex = CInt(ListaDevice.Rows(ListaDevice.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)

        ' Parent devices are skipped here, as in AggiornaControlli.
        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) <= 0 Then
            Dim DeviceFileFullPath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

            Dim DataSet As New DataSet

            'dati in ingresso alla routine di incapsulamento messaggi
            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False

            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPath), isLocked,
                signatureExists, signatureIsOk, signatureValue, False,
                dbIsEncrypted, isPasswordProtected, False, True) Then

                ' deviceKey, filled by this call, identifies the device in every later
                ' communication call of this routine.
                DeviceCalibrationBridge.ReadDeviceProperties(DataSet, dbIsEncrypted, DeviceFileFullPath, deviceKey)

                ' The expected reply text for the generic reset comes from the first TabCan row
                ' and is checked byte by byte further down.
                answerToLearnReset = CStr(DataSet.Tables("TabCan").Rows(0)("AnswerToLearnReset"))

                Dim revNumCode = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion

                'se la tab non ha righe con learn abilitato non faccio proseguire
                Dim tabRows() As DataRow = DataSet.Tables("MemoryMap").Select("LearnEnable = true")

                ' With no learn-enabled rows the reset stops without a message.
                If tabRows.Length <> 0 Then
                    ' Emptiness is tested on the first learn-enabled row, while the address itself
                    ' is taken from the row of the selected tab.
                    Dim campoVuoto As Boolean = CStr(tabRows(0)(campochiave)) = ""

                    ' Guards the tab index: with three learn-enabled rows only indices 0 to 2
                    ' pass, and any other index skips the reset without a message.
                    If ListaDestTab.SelectedIndex < tabRows.Length Then

                        Dim DataRow As DataRow = tabRows(ListaDestTab.SelectedIndex)

                        'con l'indirizzo vuoto prosegue solo il reset fuel learn, che usa l'indirizzo del reset generico
                        If Not campoVuoto OrElse campochiave = "XA_ResetFuelLearnAddress" Then

                            ' Reached only for fuel learn with an empty address. The generic
                            ' column is used instead, which also sends the write and the reply
                            ' check through the XA_ResetAddress branches below.
                            If campoVuoto Then
                                campochiave = "XA_ResetAddress"
                            End If

                            'controllo se l'address è valido
                            '---------------------------------------------------------->>
                            rispo.DbMisBasePuro_set(deviceKey)
                            ' The communication object turns the address text from the chosen row
                            ' into an absolute address, using the variable's designed size. The
                            ' same address and size serve both the write and the read-back.
                            rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode) = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MainFormHelper.IsOnlineMode, deviceKey, "", "", CStr(DataRow(campochiave)), rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode))
                            If Not rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK Then
                                ' An address that cannot be resolved ends the reset with the learn
                                ' reset address error, and nothing is written.
                                DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceKey, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_LearnReset_Address", DeviceSetupModule.LanguageCode, Nothing), False)
                            Else
                                '----------------------------------------------------------<<

                                Select Case campochiave
                                    Case "XA_ResetAddress"
                                        ' The generic reset writes one fixed code, the code of S
                                        ' times 256 plus the code of R, whatever tab is selected.
                                        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, StringModule.ASCASCII("S") * 256 + StringModule.ASCASCII("R"), rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                                    Case "XA_ResetFuelLearnAddress"
                                        ' Fuel learn codes start at 3 and add the tab index, so
                                        ' tab 1 sends 3 and tab 2 sends 4. Boost starts at 6 and
                                        ' knock at 9 in the same way, so the bases are 3 apart.
                                        qualeIntervento = 3 + ListaDestTab.SelectedIndex
                                        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, qualeIntervento, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                                    Case "XA_ResetBoostLearnAddress"
                                        qualeIntervento = 6 + ListaDestTab.SelectedIndex
                                        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, qualeIntervento, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                                    Case "XA_ResetKnockLearnAddress"
                                        qualeIntervento = 9 + ListaDestTab.SelectedIndex
                                        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, qualeIntervento, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                                End Select

                                ' Gives the device time to answer before the value is read back
                                ' from the same address.
                                TimeModule.msPause(150)

                                Dim Lowdata(-1) As Byte
                                ' Fills valx with the value read and Lowdata with the raw bytes.
                                ' The generic reset checks the bytes, and the numbered resets
                                ' check valx.
                                Call DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), indx, valx, Lowdata)

                                Select Case campochiave
                                    Case "XA_ResetAddress"

                                        f = True
                                        ' controllo che la risposta coincida con il testo atteso

                                        For inc As Integer = 1 To Len(answerToLearnReset)
                                            ' For an expected reply of three characters, character
                                            ' 1 is compared with Lowdata(3), character 2 with
                                            ' Lowdata(2) and character 3 with Lowdata(1), so
                                            ' Lowdata(0) is never compared. The first mismatch
                                            ' marks the reset as refused.
                                            If Not Lowdata(Len(answerToLearnReset) - inc + 1) = StringModule.ASCASCII(Mid(answerToLearnReset, inc, 1)) Then 'scambiando gli indici si tiene conto dell'endianess
                                                f = False
                                                Exit For
                                            End If
                                        Next inc

                                        If f = True Then
                                            ' Message 26 reports success and 27 refusal, the same
                                            ' pair used for the numbered resets.
                                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 26, Nothing)
                                        Else
                                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 27, Nothing)
                                        End If
                                    Case Else
                                        'se ci sono piu tabelle aggiungo al messaggio il numero di tabella

                                        Dim aggiunto(-1) As String

                                        ' The tab number is appended only when there is more than
                                        ' one tab. Str gives a leading space, so tab 2 produces
                                        ' the text " ( 2)".
                                        If ListaDestTab.Items.Count > 1 Then
                                            aggiunto = New String() {" (" & Str(ListaDestTab.SelectedIndex + 1) & ")"}
                                        End If

                                        ' A numbered reset is confirmed when the device answers
                                        ' with the sent code plus 128. For example, fuel learn on
                                        ' tab 2 sends 4 and expects 132.
                                        If valx = qualeIntervento + 128 Then

                                            'comando di reset eseguito correttamente
                                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 26, aggiunto)

                                        Else

                                            'comando di reset negato
                                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 27, aggiunto)

                                        End If
                                        qualeIntervento = 0

                                        ' After the outcome is shown, the command cell is cleared
                                        ' by writing 0. The generic reset branch does not do this.
                                        DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, qualeIntervento, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)

                                End Select
                            End If
                        End If
                    End If
                End If
            End If
            DataSet.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Learns the minimum for one position type; campochiave is the full column name from
    ''' campiRegolazione. The address comes from the first learn-enabled MemoryMap row, whatever the
    ''' tab selection. The flow otherwise follows Reset_Learn: resolve the address, write a code,
    ''' wait 100 ms, read back, compare with the code plus 128, then write 0.
    ''' </summary>
    Public Sub Ok_apprendimento_minimo(ByVal campochiave As String)
        'leggo gli oggetti collegati sulla riga analizzata
        Dim sentCode As UShort
        Dim isLocked As Boolean
        Dim readValue As ULong
        Dim indx As Integer
        Dim deviceKey As String
        deviceKey = ""
        Dim rispo As VallaLin.CtrlWinClass
        rispo = New VallaLin.CtrlWinClass
        Dim f As Boolean


        Dim DeviceIndex = CInt(ListaDevice.Rows(ListaDevice.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)

        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) <= 0 Then
            Dim DeviceFileFullPath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

            Dim DataSet As New DataSet

            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False

            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPath), isLocked,
                signatureExists, signatureIsOk, signatureValue, False,
                dbIsEncrypted, isPasswordProtected, False, True) Then

                DeviceCalibrationBridge.ReadDeviceProperties(DataSet, dbIsEncrypted, DeviceFileFullPath, deviceKey)


                Dim revNumCode = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion

                Dim tableMemoryMapRighe() As DataRow
                Dim tableMemoryMap As DataTable = DataSet.Tables("MemoryMap")
                'seleziono le righe con learn abilitato: la prima contiene l'address da usare

                tableMemoryMapRighe = tableMemoryMap.Select("LearnEnable=True")
                'se esiste il campo address e la cella non è vuota allora procedo

                If tableMemoryMap.Columns.Contains(campochiave) Then
                    ' Only a non-empty address in the first learn-enabled row lets the learn go
                    ' on; otherwise the call ends with no message.
                    If CStr(tableMemoryMapRighe(0)(campochiave)) <> "" Then
                        'controllo se l'address è valido
                        '---------------------------------------------------------->>
                        rispo.DbMisBasePuro_set(deviceKey)
                        rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode) = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MainFormHelper.IsOnlineMode, deviceKey, "", "", CStr(tableMemoryMapRighe(0)(campochiave)), rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode))
                        If Not rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK Then
                            ' With an address that cannot be resolved, the minimum learn stops
                            ' after the communication error and no code is written.
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceKey, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_MinLearn_Address", DeviceSetupModule.LanguageCode, Nothing), False)

                        Else
                            '----------------------------------------------------------<<

                            Select Case campochiave

                                ' The minimum codes are 1, 20 and 22; the maximum routine uses the
                                ' next value of each. A key not listed here leaves sentCode at 0, so
                                ' 0 is written and 128 is expected.
                                Case "XA_ThrottlePositionLearnAddress"
                                    sentCode = 1
                                Case "XA_ExhaustValvePositionAddress"
                                    sentCode = 20
                                Case "XA_PowerChamberPositionAddress"
                                    sentCode = 22

                            End Select

                            ' The code is written to the resolved address using the device's byte
                            ' order taken from DevIDVAR.
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, sentCode, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)

                            TimeModule.msPause(100)
                            Dim Lowdata(-1) As Byte
                            Call DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), indx, readValue, Lowdata)
                            ' The throttle minimum sends 1 and succeeds only if 129 is read back.
                            ' Messages 65 and 66 report success and failure.
                            If readValue = sentCode + 128 Then

                                f = True

                                AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 65, Nothing)

                            Else
                                f = False

                                AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 66, Nothing)

                            End If
                            ' The command cell is reset to 0 whichever way the check went.
                            sentCode = 0
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, sentCode, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)

                            ' On success the min and max controls are switched on again.
                            If f = True Then

                                'per evitare rischi li abilito al termine della routine
                                MinLabel_1.Enabled = True
                                MinSetAndConfirm.Enabled = True
                                MinCommand.Enabled = True

                                MaxLabel_2.Enabled = True
                                MaxSetAndConfirm.Enabled = True
                                MaxCommand.Enabled = True

                            End If
                        End If
                    End If
                End If
            End If
            DataSet.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Maximum counterpart of Ok_apprendimento_minimo. It differs only in the codes 2, 21 and 23,
    ''' the messages 67 and 68, and the value read being held in err.
    ''' </summary>
    Public Sub Ok_apprendimento_massimo(ByVal campochiave As String)

        Dim err As ULong
        Dim isLocked As Boolean
        Dim sentCode As UShort
        Dim indx As Integer
        Dim deviceKey As String
        deviceKey = ""
        Dim rispo As VallaLin.CtrlWinClass
        rispo = New VallaLin.CtrlWinClass
        Dim f As Boolean


        Dim DeviceIndex = CInt(ListaDevice.Rows(ListaDevice.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)

        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) <= 0 Then
            Dim DeviceFileFullPath = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

            Dim DataSet As New DataSet

            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim dbIsEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False

            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, DataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPath), isLocked,
                signatureExists, signatureIsOk, signatureValue, False,
                dbIsEncrypted, isPasswordProtected, False, True) Then

                DeviceCalibrationBridge.ReadDeviceProperties(DataSet, dbIsEncrypted, DeviceFileFullPath, deviceKey)

                Dim revNumCode = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion

                Dim tableMemoryMapRighe() As DataRow
                Dim tableMemoryMap As DataTable = DataSet.Tables("MemoryMap")
                'seleziono le righe con learn abilitato: la prima contiene l'address da usare

                tableMemoryMapRighe = tableMemoryMap.Select("LearnEnable=True")
                'se esiste il campo address e la cella non è vuota allora procedo

                If tableMemoryMap.Columns.Contains(campochiave) Then
                    If CStr(tableMemoryMapRighe(0)(campochiave)) <> "" Then
                        'controllo se l'address è valido
                        '---------------------------------------------------------->>
                        rispo.DbMisBasePuro_set(deviceKey)
                        rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode) = DeviceSetupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MainFormHelper.IsOnlineMode, deviceKey, "", "", CStr(tableMemoryMapRighe(0)(campochiave)), rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode))
                        If Not rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).IsOK Then
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceKey, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_MaxLearn_Address", DeviceSetupModule.LanguageCode, Nothing), False)

                        Else
                            '----------------------------------------------------------<<

                            Select Case campochiave

                                Case "XA_ThrottlePositionLearnAddress"

                                    ' The throttle maximum sends 2 and expects 130 back.
                                    sentCode = 2

                                Case "XA_ExhaustValvePositionAddress"
                                    sentCode = 21

                                Case "XA_PowerChamberPositionAddress"
                                    sentCode = 23

                            End Select

                            DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, sentCode, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)

                            TimeModule.msPause(100)

                            Dim Lowdata(-1) As Byte
                            Call DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), indx, err, Lowdata)

                            ' Same plus-128 acknowledgement rule as the minimum: the power chamber
                            ' maximum sends 23 and needs 151.
                            If err = sentCode + 128 Then
                                f = True
                                AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 67, Nothing)
                            Else
                                f = False
                                AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 68, Nothing)

                            End If
                            sentCode = 0
                            ' The command cell is cleared with 0 after either outcome, as in the
                            ' minimum routine.
                            DeviceSetupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, rispo.VarAddressAndSize.VarSource.FullAddressProperty(MainFormHelper.IsOnlineMode).ReadOnlyAddressValue, sentCode, rispo.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormHelper.IsOnlineMode), DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                            If f = True Then

                                'per evitare rischi li abilito al termine della routine
                                MinLabel_1.Enabled = True
                                MinSetAndConfirm.Enabled = True
                                MinCommand.Enabled = True

                                MaxLabel_2.Enabled = True
                                MaxSetAndConfirm.Enabled = True
                                MaxCommand.Enabled = True

                            End If
                        End If
                    End If
                End If
            End If
            DataSet.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds ListaDevice with every device, then keeps leaf rows only if their Learn column is
    ''' true, always keeps parent rows and deletes the hidden rows. The grid is disabled during the
    ''' rebuild and enabled again at the end.
    ''' </summary>
    Public Sub AGGIORNA_LISTA_DIR_learn()
        'disabilito utente su griglia per evitare comportamenti indesiderati
        ListaDevice.Enabled = False

        'carico tutti i dispositivi
        CaricaListDeviceInExpandableDataGridView(My.Forms.frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice,
                MainMenuMessenger.GetProgrammerWindowName(), ListaDevice, 0, DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing),
                DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing),
                DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing),
                DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing),
                New String() {"Learn"},
                New Object() {False},
                False,
                Nothing)

        ' Visibility is decided row by row from the Devices table, which is indexed by the
        ' DeviceIndexColumn value.
        For iterRow As Integer = 0 To ListaDevice.Rows.Count - 1

            Dim DeviceIndex = CInt(ListaDevice.Rows(iterRow).Cells("DeviceIndexColumn").Value)
            Dim ChildrenCount = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount"))

            ' Zero and negative counts are leaves, matching the test in AggiornaControlli.
            If ChildrenCount = 0 Or ChildrenCount < 0 Then
                ListaDevice.Rows(iterRow).Visible = CBool(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(DeviceIndex).Item("Learn"))
            Else
                ' Parent rows stay visible whether or not any of their children can learn.
                ListaDevice.Rows(iterRow).Visible = True
            End If

        Next

        'elimino righe non visibili
        EliminaNodiRigheInvisibili(ListaDevice)

        'correzioni sulla scrollbar verticale per gestire disallineamenti
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)


        ' FirstDisplayedScrollingRowIndex is -1 when no row is shown; in that case no current cell
        ' is set.
        ' Under Mono the index can still name a row the removal above took away.
        If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 AndAlso ListaDevice.FirstDisplayedScrollingRowIndex < ListaDevice.Rows.Count Then
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells("ValueColumn")
        End If

        'abilito di nuovo utente su griglia
        ListaDevice.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs the chosen reset. The reset itself runs only when AuthorizationBits.FeatureRemote is
    ''' set. Otherwise an authorization failure is shown when an interface is connected or the
    ''' device is in the application line, and nothing happens if neither holds.
    ''' </summary>
    Private Sub CMD1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD1.Click
        If MainFormHelper.AskResumeCommunication(False) = vbCancel Then Exit Sub
        ' Both checks run before authorization is loaded, so a cancelled prompt or a configuration
        ' that fails to open sends nothing.
        If Not DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then Exit Sub

        AuthorizationBits.LoadAuthorization(True)
        If Not AuthorizationBits.FeatureRemote Then

            If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or (MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId) = True) Then
                DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, New String() {"Learn"})

                Exit Sub
            End If
        Else
            'eseguo il reset scelto dall utente
            Using D_C As New ControlDisabling(Me, MyTimer)
                ' Both wrappers are disposed when their blocks end, after EnableMainForm has run.
                Using DWD = New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    MainFormState.DisableMainForm()
                    ' The combo index picks the ID from tipiDiResetId, so ResetBoostLearn becomes
                    ' XA_ResetBoostLearnAddress. For the fuel fallback the stored ID is Reset.
                    Reset_Learn("XA_" & tipiDiResetId(TipoDiReset.SelectedIndex) & "Address")
                    MainFormState.EnableMainForm()
                End Using
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Same gate as CMD1_Click, then the minimum learn for the address column at the chosen
    ''' TipoDiRegolazione index.
    ''' </summary>
    Private Sub MinCommand_Click(sender As Object, e As EventArgs) Handles MinCommand.Click
        If MainFormHelper.AskResumeCommunication(False) = vbCancel Then Exit Sub
        If Not DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then Exit Sub

        AuthorizationBits.LoadAuthorization(True)
        If Not AuthorizationBits.FeatureRemote Then

            If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or (MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId) = True) Then
                DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, New String() {"Learn"})

                Exit Sub
            End If
        Else
            'eseguo l'apprendimento del minimo per il tipo di regolazione scelto
            Using D_C As New ControlDisabling(Me, MyTimer)
                Using DWD = New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    MainFormState.DisableMainForm()
                    Ok_apprendimento_minimo(campiRegolazione(TipoDiRegolazione.SelectedIndex))
                    MainFormState.EnableMainForm()
                End Using
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Same gate again, then the maximum learn for the chosen address column.
    ''' </summary>
    Private Sub MaxCommand_Click(sender As Object, e As EventArgs) Handles MaxCommand.Click
        If MainFormHelper.AskResumeCommunication(False) = vbCancel Then Exit Sub
        If Not DeviceVerifier.OpenDeviceConfiguration(ListaDevice, False) Then Exit Sub

        AuthorizationBits.LoadAuthorization(True)
        If Not AuthorizationBits.FeatureRemote Then

            If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or (MainFormHelper.IsDeviceInApplicationLine(DeviceSetupModule.CurrentDeviceId) = True) Then
                DeviceGridUtilities.ShowAuthorizationFailure(MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, New String() {"Learn"})

                Exit Sub
            End If
        Else
            'eseguo l'apprendimento del massimo per il tipo di regolazione scelto
            Using D_C As New ControlDisabling(Me, MyTimer)
                Using DWD = New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    MainFormState.DisableMainForm()
                    Ok_apprendimento_massimo(campiRegolazione(TipoDiRegolazione.SelectedIndex))
                    MainFormState.EnableMainForm()
                End Using
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Ticks while the form is open: the timer is enabled in Load2 and disabled in
    ''' ChiusuraControllo. The first Info item is shown and refreshed only for a leaf device with
    ''' ConsistencyCheckEnabled equal to 1 and no active session; in every other case it is hidden.
    ''' The Try blocks ignore any failure while setting its visibility.
    ''' </summary>
    Private Sub MyTimer_Tick(sender As Object, e As EventArgs) Handles MyTimer.Tick
        DeviceGridUtilities.CheckF5Pressed()

        DeviceSetupModule.AdjustBlinkInterval(MyTimer)

        If Info.Items.Count > 0 Then
            If isLeafDevice And DeviceSetupModule.ConsistencyCheckEnabled = 1 And Not MainMenuMessenger.IsSessionActive Then
                Try
                    Info.Items(0).Visible = True
                Catch
                End Try

                MainFormHelper.UpdateDeviceStatusItem(Info, DeviceSetupModule.CurrentDeviceId)
                Exit Sub
            Else
                Try
                    Info.Items(0).Visible = False
                Catch
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The row height is set on the template before any rows exist, so every row that
    ''' AGGIORNA_LISTA_DIR_learn adds gets it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
    End Sub

    ''' <summary>
    ''' A mouse release on the grid is passed to the shared grid handler.
    ''' </summary>
    Private Sub ListaDevice_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub

    Private Sub Info_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        ' Only items with tooltip text lead to a device scan prompt.
        If e.ClickedItem.ToolTipText <> "" Then
            MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If
    End Sub

    Private Sub ListaDevice_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaDevice.CellContentClick

    End Sub

End Class
End Namespace
