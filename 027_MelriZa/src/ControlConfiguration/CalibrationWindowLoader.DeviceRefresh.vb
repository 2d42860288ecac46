' Reloads the device definitions and rebinds every loaded display window to them, with the main
' form disabled and a wait cursor shown until the end. RefreshDevices first resets the four
' address caches and reloads the device table. It then makes three passes over shared state: each
' loaded form's database and macros are reloaded, each updatable control's device paths are
' resolved again, and each form is rebuilt according to its communication submode.
' DisplayState.FormStates, DisplayState.DisplayForms and the keys of DisplayState.ControlCache all
' use the same window index. The Channels tables are built once per device path and reused by the
' controls that follow with the same path.
Imports LandaVik
Imports AppState
Imports App.Devices
Imports BitSequenceConversion
Imports CalibrationNotifications
Imports DisplayControl
Imports DisplayLogging
Imports Dialogs
Imports Access
Imports StreamCopy

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' Takes no arguments and returns nothing; all of its input and output is the shared state in
    ''' BitSequenceHelper, MdiController, DisplayState and LogManager, and the steps below rely on
    ''' each other's results, so their order matters.
    ''' </summary>
    Public Sub RefreshDevices()

        ' The display is hidden before any cache or binding is touched, so nothing is drawn from
        ' half-rebuilt data.
        DisplayWindowManager.HideDisplay(True)

        ' Potentiometer calibrations are updated before the address caches are cleared.
        BitSequenceHelper.UpdatePotentiometerCalibrations()

        ' Each of the four category arrays gets a new AddressCacheEntry in every slot from 0 to
        ' UBound, so addresses resolved against the old device definitions are dropped; an empty
        ' array has UBound -1, and its loop does not run.
        Dim i As Integer
        For i = 0 To UBound(BitSequenceHelper.Category1Entries)
            BitSequenceHelper.Category1Entries(i) = New BitSequenceHelper.AddressCacheEntry
        Next i

        For i = 0 To UBound(BitSequenceHelper.Category3Entries)
            BitSequenceHelper.Category3Entries(i) = New BitSequenceHelper.AddressCacheEntry
        Next i

        For i = 0 To UBound(BitSequenceHelper.Category2Entries)
            BitSequenceHelper.Category2Entries(i) = New BitSequenceHelper.AddressCacheEntry
        Next i

        For i = 0 To UBound(BitSequenceHelper.Category4Entries)
            BitSequenceHelper.Category4Entries(i) = New BitSequenceHelper.AddressCacheEntry
        Next i


        ' The device list is reloaded from file into DeviceTable before any form or control is
        ' resolved, because the path lookups below go through the same DeviceXmlStore.
        MdiController.DeviceTable = MdiController.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, WindowMessageNotifier.DisplayMessageManagerName(), False, True, False)

        ' The main form stays disabled and the cursor stays on wait until the last two statements
        ' of this method, which restore the cursor saved here and re-enable the form.
        MdiController.MdiForm.Enabled = False

        Dim backupCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' d is the window index used by FormStates, DisplayForms and ControlCache alike, and it is
        ' reused by the third pass below.
        Dim d As Integer

        'qui solo per aggiornare la struttura dei dati dei display
        For d = 0 To UBound(DisplayState.FormStates)
            ' Only loaded forms are refreshed, and a form with an empty database path has no
            ' device bound, so it is skipped.
            If (DisplayState.FormStates(d).Loaded = True) Then

                ' This path is read before the reset on the next lines, which would otherwise
                ' clear the value needed for the lookup.
                Dim DEVIALECTID As String = DisplayState.FormStates(d).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName
                If DEVIALECTID <> "" Then


                    Dim DevBaseFULLPathNameNoELf As String
                    DevBaseFULLPathNameNoELf = ""
                    Dim DevFULLFULLPathNameWithELf As String
                    DevFULLFULLPathNameWithELf = ""
                    Dim Description As String = ""
                    ' Resolves the uppercased stored name into a base path without ELF, a full
                    ' path with ELF and a description through ByRef arguments; all three start as
                    ' empty strings, and only the full ELF path is used afterwards in this block.
                    MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(UCase(DisplayState.FormStates(d).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName), DevBaseFULLPathNameNoELf, DevFULLFULLPathNameWithELf, Description)


                    ' The form's device data is reset before SetCurrentDtb binds it to the freshly
                    ' resolved full path, so the form is rebound from a cleared state; the Boolean
                    ' result of SetCurrentDtb is not checked here, unlike the call in the
                    ' normal-mode branch.
                    DisplayState.FormStates(d).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
                    DisplayState.FormStates(d).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, DevFULLFULLPathNameWithELf, MdiController.DeviceXmlStore)

                    ' These flags only receive the ByRef outputs of MyRead_DEVICE_MACRO and are
                    ' not read afterwards; the call is made for its effect on the form's Dataset.
                    Dim MacroFound As Boolean
                    Dim VarFound As Boolean = False
                    Dim HasPassword As Boolean = False
                    Dim VarDescription As String = ""
                    Dim PASSWORDREQUESTED As Boolean = False
                    Dim MacroIsCreated As Boolean = False

                    ' The multi-device suffix is stripped from the full path by
                    ' CleanMultiDeviceSuffix before the macros are read into the form's Dataset.
                    MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, DisplayState.FormStates(d).Redraw_control_from_variable_DbDeviceDiverso.Dataset, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(DevFULLFULLPathNameWithELf), MacroFound, VarFound, HasPassword, VarDescription, False, PASSWORDREQUESTED, MacroIsCreated, False, True)

                End If

            End If


        Next


        'aggiorno anche gli elementi grafici
        Dim DisplayWindowCollec As Dictionary(Of Integer, VallaLin.CtrlWinClass)

        ' The second pass walks every window's control dictionary in ControlCache, whether or not
        ' the window is loaded, and looks only at controls marked as updatable.
        For Each DisplayWindowCollec In DisplayState.ControlCache.Values
            Dim MyCondiviso As VallaLin.CtrlWinClass

            ' gestioni che non dipendono dai dati, che sono dati che posso tenere in memoria
            For Each MyCondiviso In DisplayWindowCollec.Values
                If MyCondiviso.CtrlAggiornabile Then

                    ' Calling ToUpper does not change whether the string is empty, so this test
                    ' only skips controls that have no database path.
                    If (MyCondiviso.DbMisCompleto_get().ToUpper <> "") Then
                        Dim DevBaseFULLPathNameNoELf As String
                        DevBaseFULLPathNameNoELf = ""
                        Dim DevFULLFULLPathNameWithELf As String
                        DevFULLFULLPathNameWithELf = ""
                        Dim Description As String = ""
                        ' The control's path is resolved the same way as the form paths above, and
                        ' DbMis_set then stores the base path, full path and description on the
                        ' control; the third pass reads them back through DbMisCompleto_get and
                        ' DbMisBasePuro_get.
                        MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(MyCondiviso.DbMisCompleto_get().ToUpper, DevBaseFULLPathNameNoELf, DevFULLFULLPathNameWithELf, Description)

                        ' If the lookup finds nothing, all three values reach the control as empty
                        ' strings.
                        MyCondiviso.DbMis_set(DevBaseFULLPathNameNoELf, DevFULLFULLPathNameWithELf, Description)

                    End If

                End If
            Next

        Next


        'resetta tutto
        Dim dbmisBUffer As String = ""
        ' connectionMaintained decides whether ApplySelectionChanges runs at the end of each form;
        ' it is set back to True for every form, and only the calibration failure branch clears
        ' it.
        Dim connectionMaintained As Boolean = True

        ' The third pass rebuilds each form according to its communication submode; this pass
        ' skips forms that are not loaded or that have no objects.
        For d = 0 To UBound(DisplayState.FormStates)
            ' mykey holds the uppercased database path of the last control whose tables were built
            ' in this form; it is cleared for each form, so the first control with a path always
            ' builds them.
            Dim mykey As String = ""
            connectionMaintained = True


            If (DisplayState.FormStates(d).Loaded = True) Then

                ' A loaded form with zero objects skips everything below, including
                ' ApplySelectionChanges.
                If (DisplayState.FormStates(d).QuantitaOggettiFinestra > 0) Then

                    ' Only the calibration, normal and monitor submodes do any work; a form in any
                    ' other submode reaches only the ApplySelectionChanges step.
                    Select Case DisplayState.FormStates(d).Sottomodalita_comunicazione

                        Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE 'nuovo 28-05-15

                            ' ECTObjectGUID is turned into a String and trimmed; a non-blank value
                            ' means a calibration passage is pending, so it is sent with
                            ' SendCopyDataPayload and then Initialize is called so it is not sent
                            ' a second time.
                            If New String(DisplayState.FormStates(d).CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then

                                WindowMessageNotifier.SendCopyDataPayload(DisplayState.FormStates(d).CalibrazionePassaggio, 1150, Nothing)

                                DisplayState.FormStates(d).CalibrazionePassaggio.Initialize()

                            End If

                            ' CaricamentoDBConSuccesso stays True unless the failure branch below
                            ' closes the window, and it controls the final reassignment of file
                            ' names and the status refresh.
                            Dim CaricamentoDBConSuccesso As Boolean = True

                            ' DeviceParametersOk is cleared and the file names are reassigned
                            ' before LoadDeviceParameters, so the parameters are reloaded against
                            ' the current names.
                            DisplayState.FormStates(d).Base.DeviceParametersOk = False
                            BitSequenceHelper.AssignDeviceFileNames(d)

                            Dim multiDeviceConnectionPb As Boolean = False

                            ' The Boolean result is ignored, and errors are left for when the
                            ' screen opens; only the ByRef multiDeviceConnectionPb output steers
                            ' what follows.
                            If Not BitSequenceHelper.LoadDeviceParameters(d, MdiController.GetFirstUpdatableTitle(d), multiDeviceConnectionPb) Then
                                'non esito più connessi gli errori li segnalo all'apertura della schermata
                            End If

                            Dim ListaErroriDescrizioneConfigurazioni As New List(Of String)
                            ' The completion flag starts False, so a multi-device connection
                            ' problem leaves it False and sends the form down the failure branch
                            ' without loading calibration variables.
                            DisplayState.FormStates(d).CompletamentoDatiCalibrazioneFlag = False 'inizializzazione

                            If multiDeviceConnectionPb = False Then
                                ' LoadCalibrationVariables returns the completion flag, adds a
                                ' description to ListaErroriDescrizioneConfigurazioni for each
                                ' configuration problem, and receives multiDeviceConnectionPb,
                                ' which the failure branch tests again.
                                DisplayState.FormStates(d).CompletamentoDatiCalibrazioneFlag = DisplayState.DisplayForms(d).LoadCalibrationVariables(ListaErroriDescrizioneConfigurazioni, multiDeviceConnectionPb)
                            End If


                            ' On success each updatable calibration control is re-placed and
                            ' re-read, the collected errors are reported, and the window's
                            ' calibration state and selection are reset.
                            If DisplayState.FormStates(d).CompletamentoDatiCalibrazioneFlag = True Then
                                'analizza elenco per settare bit per forzare il ribuffering delle letture dal display perchè modificate 

                                If DisplayState.ControlCache.ContainsKey(d) Then
                                    ' Each control is placed through the DisplayForms entry of its
                                    ' own windowindex, not through d.
                                    For Each MyCondiviso As VallaLin.CtrlWinClass In DisplayState.ControlCache(d).Values

                                        If MyCondiviso.CtrlAggiornabile = True Then

                                            Select Case MyCondiviso.tipo


                                                ' Curve and map controls are placed again, and their
                                                ' calibration array control is then looked up by the
                                                ' control's key in the collection; nothing more
                                                ' happens if ArrayControlFound comes back False.
                                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                                    DisplayState.DisplayForms(MyCondiviso.windowindex).PlaceControl(True, MyCondiviso, -1, False, True, True, False)

                                                    Dim ArrayControlFound As Boolean
                                                    Dim ActiveCalibrationArrayControl As MelriZa.Controllo_tipo_CalibrationArray
                                                    ActiveCalibrationArrayControl = DisplayState.DisplayForms(MyCondiviso.windowindex).GetCalibrationArrayControl(MyCondiviso.MyKeyInCollection, ArrayControlFound)

                                                    If ArrayControlFound Then
                                                        Dim RefreshResult As Boolean = False

                                                        ' First-run is set and layout reset is cleared so
                                                        ' the next display cycle treats the array as new
                                                        ' without rebuilding its layout.
                                                        MyCondiviso.CalibrationArray_First_Run = True
                                                        MyCondiviso.CalibrationArray_Reset_Layout = False
                                                        ' Stability is set to NotDefined before the read, so
                                                        ' the Stabile test after Refreshdacentralina
                                                        ' reflects only this read and not a stale earlier
                                                        ' state.
                                                        ActiveCalibrationArrayControl.Stability = LorneNex.ArrayStabilitylevels.NotDefined

                                                        Dim DbMisCalibrationArrayType As String
                                                        ' The string from GetWindowTitle for this control is
                                                        ' passed to Refreshdacentralina, and RefreshResult
                                                        ' receives its ByRef result.
                                                        DbMisCalibrationArrayType = GetWindowTitle(MyCondiviso)

                                                        ActiveCalibrationArrayControl.Refreshdacentralina(DbMisCalibrationArrayType, RefreshResult)

                                                        If ActiveCalibrationArrayControl.Stability = LorneNex.ArrayStabilitylevels.Stabile Then
                                                            ' LatestReadTime is updated only when the array came
                                                            ' back Stabile; an unstable read leaves the earlier
                                                            ' timestamp.
                                                            MyCondiviso.LatestReadTime = Environment.TickCount ' aggiornato dopo dati ok
                                                        End If

                                                    End If

                                                ' For these two control types the three text widths
                                                ' are set to 0 so they are measured again when
                                                ' PlaceControl lays out the control; continuous
                                                ' reading is then reset and the last read result is
                                                ' marked False so the control reads again from
                                                ' scratch.
                                                Case 103, 123
                                                    MyCondiviso.LarghezzaTesto1 = 0  ' Sarà rimisurato automaticamente
                                                    MyCondiviso.LarghezzaTesto2 = 0  ' Sarà rimisurato automaticamente
                                                    MyCondiviso.LarghezzaTestoV = 0  ' Sarà rimisurato automaticamente
                                                    DisplayState.DisplayForms(MyCondiviso.windowindex).PlaceControl(True, MyCondiviso, -1, False, True, True, False)

                                                    MyCondiviso.CalibrationArray_First_Run = True
                                                    MyCondiviso.SettaLetturaContinua() ' resetta inizializzazione singolo read
                                                    MyCondiviso.RisultatoUltimaLettura = False

                                            End Select

                                        End If


                                    Next
                                End If


                                'nuovo 23-07-16
                                If ListaErroriDescrizioneConfigurazioni.Count > 0 Then
                                    ' The error descriptions are joined with CRLF into one string
                                    ' and wrapped in a one-element array as the message argument;
                                    ' for example, errors "A" and "B" give "A" & vbCrLf & "B".
                                    Dim Contenuto As String = String.Join(vbCrLf, ListaErroriDescrizioneConfigurazioni.ToArray())

                                    Dim Copertur() As String = {Contenuto}
                                    ' The three calibration, linearization and taratura list types
                                    ' have empty cases and show no message; every other list type
                                    ' shows the message box.
                                    Select Case DisplayState.FormStates(d).CalibrationListType
                                        Case MelriZa.CtrlTypeEnum.ConfigurAzione_LISTA_CALIBRAZIONE


                                        Case MelriZa.CtrlTypeEnum.ConfigurAzione_LISTA_LINEARIZZAZIONE


                                        Case MelriZa.CtrlTypeEnum.ConfigurAzione_LISTA_TARATURA


                                        Case Else
                                            ' The joined text is the only string argument to
                                            ' ShowDataSetMessageBox, with index 54 taken from the
                                            ' language and menu datasets and only an OK button.
                                            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 54, Copertur)
                                    End Select

                                End If


                                'resetto gestione calibrazione
                                ClearPendingActivities(d)
                                ' In this branch all controls are read only when tooltips are
                                ' shown, while the normal and monitor branch always reads them.
                                If DisplayState.IsTooltipShown Then
                                    DisplayState.DisplayForms(d).ReadAllControls("", False)
                                End If

                                ' Clearing the selection, CurrentWindow and the alignment groups
                                ' before RefreshSelection leaves the window with no selected or
                                ' aligned controls from before the reload.
                                DisplayState.DisplayForms(d).ClearSelection()
                                DisplayWindowManager.CurrentWindow = Nothing
                                DisplayState.DisplayForms(d).AlignmentGroups.Clear()
                                DisplayState.DisplayForms(d).RefreshSelection(3, False)


                            Else

                                ' With a multi-device connection problem the message is suppressed
                                ' and the window is closed silently; otherwise the message is
                                ' shown even when the error list is empty, in which case the
                                ' joined text is "".
                                If Not multiDeviceConnectionPb Then

                                    Dim Contenuto As String = String.Join(vbCrLf, ListaErroriDescrizioneConfigurazioni.ToArray())

                                    Dim Copertur() As String = {Contenuto}
                                    Select Case DisplayState.FormStates(d).CalibrationListType
                                        Case MelriZa.CtrlTypeEnum.ConfigurAzione_LISTA_CALIBRAZIONE


                                        Case MelriZa.CtrlTypeEnum.ConfigurAzione_LISTA_LINEARIZZAZIONE


                                        Case MelriZa.CtrlTypeEnum.ConfigurAzione_LISTA_TARATURA


                                        Case Else
                                            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 54, Copertur)
                                    End Select

                                End If
                                'condizione di errore
                                DisplayState.DisplayForms(d).CloseWindow()
                                ' The window has just been closed, so ApplySelectionChanges is
                                ' skipped for it, and the success steps that follow are skipped as
                                ' well.
                                connectionMaintained = False
                                CaricamentoDBConSuccesso = False

                            End If
                            ' After a successful load the file names are assigned again, the
                            ' calibration passage is refreshed and the window status is redrawn.
                            If CaricamentoDBConSuccesso Then
                                BitSequenceHelper.AssignDeviceFileNames(d)
                                RefreshCalibrationPassage(d)


                                DisplayState.DisplayForms(d).RefreshStatus(False)

                            End If

                        ' In normal and monitor mode each qualifying control is bound again to its
                        ' row in the device's Channels table, and that row's data is compared with
                        ' the control's custom settings.
                        Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_NORMALE, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_MONITOR
                            Dim StartDate As Long = Environment.TickCount
                            ' These tables and views are declared per form, start as Nothing, and
                            ' are built only when a control's path differs from mykey; later
                            ' controls with the same path reuse them.
                            Dim localDataTable As DataTable = Nothing
                            Dim DtaTableOk As DataTable = Nothing
                            Dim DtaTableError As DataTable = Nothing
                            Dim DtaViewOkSorByAddresses As DataView = Nothing
                            Dim DtaViewErrorSorByAddresses As DataView = Nothing

                            ' The ELF flag and the column-presence flags keep their values across
                            ' the controls of this form and change only when the tables are
                            ' rebuilt.
                            Dim ElfOrientedFlag As Boolean
                            Dim LookForMaxGraph As Boolean
                            Dim LookForMinGraph As Boolean
                            Dim LookForELFVarType As Boolean


                            If DisplayState.ControlCache.ContainsKey(d) Then
                                For Each MyCondiviso As VallaLin.CtrlWinClass In DisplayState.ControlCache(d).Values

                                    ' Only controls that are enabled for communication, updatable,
                                    ' and of one of the six listed types are rebound.
                                    If MyCondiviso.AbilitatoAllaComunicazione Then

                                        If MyCondiviso.CtrlAggiornabile Then

                                            Select Case MyCondiviso.tipo

                                                Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_LED, CtrlTypeEnum.CTRL_TIPO_GAUGE, CtrlTypeEnum.CTRL_TIPO_POT, CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP

                                                    ' Both fields are reset before rebinding; by the end
                                                    ' CondizioneRispettoADatabase is 0 when there is no
                                                    ' difference or nothing was compared, 1 when the row
                                                    ' differs from the custom settings, and 2 when the
                                                    ' lookup did not return exactly one row.
                                                    MyCondiviso.CondizioneRispettoADatabase = 0
                                                    MyCondiviso.DtbNByte = 0

                                                    ' For a potentiometer the matching pot control is
                                                    ' emptied and its linked table is marked as not
                                                    ' loaded, so it is loaded again against the new
                                                    ' device data.
                                                    If MyCondiviso.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then 'se potenziometro
                                                        Dim VarFoundCleared As Boolean
                                                        Dim Ctrl_pot_active As MelriZa.Controllo_tipo_potenziometro = DisplayState.DisplayForms(MyCondiviso.windowindex).GetPotentiometerControl(MyCondiviso.MyKeyInCollection, VarFoundCleared) ' cerca eventuale Ctrl_potenziometro su questo MisBase
                                                        If VarFoundCleared Then
                                                            'svuota
                                                            Ctrl_pot_active.Inizializza()
                                                            ' TabellaCollegatacaricataCorrettamente is set to
                                                            ' False after Inizializza, so the table counts as
                                                            ' not loaded until it is filled again.
                                                            Ctrl_pot_active.TabellaCollegatacaricataCorrettamente = False

                                                        End If

                                                    End If

                                                    ' A control without a database path keeps its zeroed
                                                    ' fields and is neither re-addressed nor placed
                                                    ' again.
                                                    If Trim(MyCondiviso.DbMisCompleto_get()) <> "" Then

                                                        ' The comparison ignores case; for example, controls
                                                        ' with paths A.DB, a.db and B.DB in that order build
                                                        ' tables for the first, reuse them for the second
                                                        ' and rebuild them for the third, and a later A.DB
                                                        ' builds them again because mykey holds only the
                                                        ' last path.
                                                        If UCase(MyCondiviso.DbMisCompleto_get()) <> mykey Then 'utile
                                                            ' dbmisBUffer changes only when the tables are
                                                            ' rebuilt, so a control that reuses the previous
                                                            ' tables gets the base path of the control that
                                                            ' built them, assigned a few lines below.
                                                            dbmisBUffer = MyCondiviso.DbMisBasePuro_get()

                                                            ' A DevIDVAR entry for the base path on server node
                                                            ' 0 is created if it is missing, with its start
                                                            ' address initialized, because it is read
                                                            ' immediately afterwards and again for every control
                                                            ' bound to that path.
                                                            If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(dbmisBUffer) Then
                                                                Dim MyDevice As New GallaNor.DeviceMapClass
                                                                MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Add(dbmisBUffer, MyDevice)
                                                                MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(dbmisBUffer).StaticTableStartAddress.Initialize()
                                                            End If

                                                            ' If SetCurrentDtb returns False the tables are not
                                                            ' rebuilt, but mykey is still updated, so later
                                                            ' controls with the same path do not try again.
                                                            If DisplayState.FormStates(MyCondiviso.windowindex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, MyCondiviso.DbMisCompleto_get(), MdiController.DeviceXmlStore) Then
                                                                ' The source name is cleared before
                                                                ' Get_MainDevice_Properties_ByDeviceName is called
                                                                ' with the window's dataset, encryption flag, full
                                                                ' path and base path.
                                                                MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(dbmisBUffer).SourceName = ""
                                                                Dim MultiDeviceConnectionErrorFlag As Boolean = False

                                                                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, MultiDeviceConnectionErrorFlag, True, True, DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, MyCondiviso.DbMisCompleto_get(), dbmisBUffer)

                                                                ElfOrientedFlag = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Item(MyCondiviso.DbMisBasePuro_get()).ElfOriented 'questo comando deve stare qui sennò fa dei rallentamenti che rompono il binding 28-01-22
                                                                ' The Channels table of the window's dataset is the
                                                                ' source for both the Ok copy and the Error copy.
                                                                localDataTable = DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels") 'questo slow speed perchè è riferito ad oggetto
                                                                ' When the database is encrypted, every filter below
                                                                ' gains " AND (Open = True)", so only rows whose
                                                                ' Open field is True are copied.
                                                                Dim stringaAggiuntivoBinding As String = ""
                                                                If DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then
                                                                    stringaAggiuntivoBinding = " AND (Open = True)"
                                                                End If

                                                                ' Column presence is checked once per table, so the
                                                                ' row reads below skip MaxGraph, MinGraph and
                                                                ' ELFVarType when the table lacks them.
                                                                LookForMaxGraph = localDataTable.Columns.Contains("MaxGraph")
                                                                LookForMinGraph = localDataTable.Columns.Contains("MinGraph")
                                                                Dim LookForValidated As Boolean = localDataTable.Columns.Contains("Validated")
                                                                LookForELFVarType = localDataTable.Columns.Contains("ELFVarType")
                                                                ' Rows with an even Type go to the Ok table and rows
                                                                ' with an odd Type go to the Error table; for
                                                                ' example Type 2 goes to Ok and Type 3 goes to
                                                                ' Error. The ELF path also requires Validated = True
                                                                ' and sorts by FactoryName, while the other path
                                                                ' sorts by TabAdr.
                                                                If ElfOrientedFlag Then

                                                                    ' DataTable.Copy gives an independent table with the
                                                                    ' same columns, and CopyTables is then given the
                                                                    ' source table and the filter that decides which
                                                                    ' rows belong in the copy.
                                                                    DtaTableOk = localDataTable.Copy()
                                                                    LandaVik.DataSetUtilitiesModule.CopyTables(localDataTable, DtaTableOk, "(Validated = True) AND ((Type % 2 = 0))" & stringaAggiuntivoBinding)

                                                                    ' The view has no row filter at first and shows
                                                                    ' current rows only; the filter and sort are set for
                                                                    ' each control before the search.
                                                                    DtaViewOkSorByAddresses = New DataView(DtaTableOk, "", "FactoryName", DataViewRowState.CurrentRows)

                                                                    DtaTableError = localDataTable.Copy
                                                                    LandaVik.DataSetUtilitiesModule.CopyTables(localDataTable, DtaTableError, "(Validated = True) AND (Type % 2 = 1)" & stringaAggiuntivoBinding)
                                                                    DtaViewErrorSorByAddresses = New DataView(DtaTableError, "", "FactoryName", DataViewRowState.CurrentRows)
                                                                Else
                                                                    DtaTableOk = localDataTable.Copy()
                                                                    LandaVik.DataSetUtilitiesModule.CopyTables(localDataTable, DtaTableOk, "((Type % 2 = 0))" & stringaAggiuntivoBinding)

                                                                    DtaViewOkSorByAddresses = New DataView(DtaTableOk, "", "TabAdr", DataViewRowState.CurrentRows)

                                                                    DtaTableError = localDataTable.Copy

                                                                    LandaVik.DataSetUtilitiesModule.CopyTables(localDataTable, DtaTableError, "(Type % 2 = 1)" & stringaAggiuntivoBinding)
                                                                    DtaViewErrorSorByAddresses = New DataView(DtaTableError, "", "TabAdr", DataViewRowState.CurrentRows)

                                                                End If
                                                            End If

                                                            ' mykey is updated even when SetCurrentDtb failed.
                                                            mykey = UCase(MyCondiviso.DbMisCompleto_get())
                                                        End If

                                                        ' Every control with a path gets its base path set
                                                        ' here, whether or not the tables were rebuilt for
                                                        ' it.
                                                        MyCondiviso.DbMisBasePuro_set(dbmisBUffer)


                                                        ' Only a control whose VarSource.Type is 3 on an
                                                        ' ELF-oriented device, or 2 on a device that is not,
                                                        ' is looked up in the tables; every other control
                                                        ' goes straight to the address recalculation and
                                                        ' PlaceControl.
                                                        If ((ElfOrientedFlag And (MyCondiviso.VarAddressAndSize.VarSource.Type = 3)) Or (Not ElfOrientedFlag And (MyCondiviso.VarAddressAndSize.VarSource.Type = 2))) Then

                                                            With DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso

                                                                Dim DataRowViewArray() As DataRowView

                                                                If ElfOrientedFlag Then
                                                                    'non va bene la derivazione perchè le viste del dataset dei pgames sono di tipo filter omogeneo
                                                                    'quindi bisogna usare le dataview 
                                                                    ' causa ottimizzazione dtb source varia per ctrl pot
                                                                    Dim CustomRowFilter As String = ""
                                                                    ' Potentiometers are looked up in the odd-Type Error
                                                                    ' view and all other controls in the even-Type Ok
                                                                    ' view; single quotes in the name are doubled for
                                                                    ' the filter, so a'b becomes (FactoryName = 'a''b').
                                                                    If MyCondiviso.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then 'se potenziometro
                                                                        CustomRowFilter = "(FactoryName = '" & Replace(MyCondiviso.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "')"
                                                                        ' RowFilter narrows the view to the one name, and
                                                                        ' Sort is set to FactoryName because FindRows
                                                                        ' searches by the view's sort key.
                                                                        DtaViewErrorSorByAddresses.RowFilter = CustomRowFilter
                                                                        DtaViewErrorSorByAddresses.Sort = "FactoryName"

                                                                        DataRowViewArray = DtaViewErrorSorByAddresses.FindRows({MyCondiviso.VarAddressAndSize.VarSource.FactoryName})
                                                                    Else
                                                                        CustomRowFilter = "(FactoryName = '" & Replace(MyCondiviso.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "')"
                                                                        DtaViewOkSorByAddresses.RowFilter = CustomRowFilter
                                                                        DtaViewOkSorByAddresses.Sort = "FactoryName"

                                                                        DataRowViewArray = DtaViewOkSorByAddresses.FindRows({MyCondiviso.VarAddressAndSize.VarSource.FactoryName})
                                                                    End If
                                                                    ' On the ELF path the rows that were found go
                                                                    ' through RiduciRigheInBaseACase2 with the factory
                                                                    ' name before the row count is tested; the address
                                                                    ' path has no such step.
                                                                    GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(DataRowViewArray, "FactoryName", MyCondiviso.VarAddressAndSize.VarSource.FactoryName, False) ' funzione rimodellata per condiderare anche il riferimento a minimo
                                                                Else
                                                                    Dim CustomRowFilter As String = ""
                                                                    If MyCondiviso.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then 'se potenziometro
                                                                        ' The numeric index is put into the filter without
                                                                        ' quotes; for example index 12 gives (TabAdr = 12),
                                                                        ' and FindRows then searches the TabAdr sort key for
                                                                        ' the same value.
                                                                        CustomRowFilter = "(TabAdr = " & MyCondiviso.VarAddressAndSize.VarSource.StaticTableIndex & ")"
                                                                        DtaViewErrorSorByAddresses.RowFilter = CustomRowFilter
                                                                        DtaViewErrorSorByAddresses.Sort = "TabAdr"

                                                                        DataRowViewArray = DtaViewErrorSorByAddresses.FindRows({MyCondiviso.VarAddressAndSize.VarSource.StaticTableIndex})
                                                                    Else
                                                                        CustomRowFilter = "(TabAdr = " & MyCondiviso.VarAddressAndSize.VarSource.StaticTableIndex & ")"
                                                                        DtaViewOkSorByAddresses.RowFilter = CustomRowFilter
                                                                        DtaViewOkSorByAddresses.Sort = "TabAdr"

                                                                        DataRowViewArray = DtaViewOkSorByAddresses.FindRows({MyCondiviso.VarAddressAndSize.VarSource.StaticTableIndex})
                                                                    End If
                                                                End If

                                                                ' Exactly one row gives a full binding with a
                                                                ' comparison against the custom settings; no row
                                                                ' clears the texts, and several rows bind from the
                                                                ' first row; both of those cases end with
                                                                ' CondizioneRispettoADatabase = 2.
                                                                If DataRowViewArray.Length = 1 Then

                                                                    ' Str(0) returns " 0" with a leading space, and Trim
                                                                    ' removes it, so the column names become VarNameL0,
                                                                    ' VarNameL1, DescL0 and DescL1.
                                                                    MyCondiviso.DtbTitle(0) = DataRowViewArray(0)("VarNameL" & Trim(Str(0))) 'long var name
                                                                    MyCondiviso.DtbTitle(1) = DataRowViewArray(0)("VarNameL" & Trim(Str(1))) ' long var name
                                                                    MyCondiviso.DtbDescription(0) = DataRowViewArray(0)("DescL" & Trim(Str(0))) 'long var name
                                                                    MyCondiviso.DtbDescription(1) = DataRowViewArray(0)("DescL" & Trim(Str(1))) ' long var name
                                                                    MyCondiviso.DtbChannelIndex = DataRowViewArray(0)("TabAdr")
                                                                    MyCondiviso.DtbNByte = DataRowViewArray(0)("NByte")
                                                                    ' On an ELF-oriented device the source is switched
                                                                    ' to an IEC 61131 offset address and its designed
                                                                    ' size is set from the row's NByte.
                                                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(MyCondiviso.DbMisBasePuro_get()).ElfOriented Then
                                                                        'aggiorna size ctrl necessaria per propertychanged nuovo
                                                                        MyCondiviso.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.Iec61131OffsetAddress
                                                                        MyCondiviso.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = MyCondiviso.DtbNByte
                                                                    End If
                                                                    MyCondiviso.DtbFormat = DataRowViewArray(0)("Format")
                                                                    MyCondiviso.DtbAuxiliaryText = DataRowViewArray(0)("Unit")

                                                                    ' A ScaleConverter is filled by GetScalingParameters
                                                                    ' from the CalibrationScalings row linked through
                                                                    ' Channel_ScalingID, and the control is given a
                                                                    ' Clone() of it cast back to ScaleConverter.
                                                                    Dim NewScaPath As New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0) 'costruzione solo per valore unitario
                                                                    GallaNor.EvneZa.GetScalingParameters(DataRowViewArray(0), DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", NewScaPath)
                                                                    MyCondiviso.DtbScaling = CType(NewScaPath.Clone(), GallaNor.ScaleConverter)


                                                                    ' The graph limits change only when the column
                                                                    ' exists and the value is not DBNull; otherwise the
                                                                    ' control keeps its previous limit, since the reset
                                                                    ' at the start touched only the database condition
                                                                    ' and NByte.
                                                                    If LookForMaxGraph Then
                                                                        If Not IsDBNull(DataRowViewArray(0)("MaxGraph")) Then
                                                                            MyCondiviso.DtbLimMaximum_ING_scaled = DataRowViewArray(0)("MaxGraph")
                                                                        End If
                                                                    End If
                                                                    If LookForMinGraph Then
                                                                        If Not IsDBNull(DataRowViewArray(0)("MinGraph")) Then
                                                                            MyCondiviso.DtbLimMinimum_ING_scaled = DataRowViewArray(0)("MinGraph")
                                                                        End If
                                                                    End If

                                                                    MyCondiviso.DtbDatoDefaultInBinario_positivo = DataRowViewArray(0)("Default")
                                                                    ' WriteDefaultValueIfDisabled defaults to False when
                                                                    ' the column is missing and is stored as 0 or 1.
                                                                    MyCondiviso.DtbPotSpedDefaultSeDisab = GallaNor.MathModule.BoolToInt01(LandaVik.DataSetUtilitiesModule.BoolFieldIfExists(DataRowViewArray(0), "WriteDefaultValueIfDisabled", False))
                                                                    ' Type 1 is folded into 0, and a value v that
                                                                    ' IsSigned reports as signed is then stored as v +
                                                                    ' &H100, that is v + 256; the several-row branch
                                                                    ' below folds 1 into 0 but does not add 256.
                                                                    MyCondiviso.DtbRepresentationAndControlType = DataRowViewArray(0)("Type") ' RepresentationAndControlType
                                                                    If MyCondiviso.DtbRepresentationAndControlType = 1 Then MyCondiviso.DtbRepresentationAndControlType = 0
                                                                    If GallaNor.EvneZa.IsSigned(MyCondiviso.DtbRepresentationAndControlType) Then MyCondiviso.DtbRepresentationAndControlType += &H100
                                                                    If LookForELFVarType Then
                                                                        MyCondiviso.DtbELFVarType = DataRowViewArray(0)("ELFVarType")
                                                                    Else
                                                                        MyCondiviso.DtbELFVarType = 0
                                                                    End If
                                                                    ' Memory and memory-dump controls skip the
                                                                    ' comparison; potentiometers compare five properties
                                                                    ' with the custom settings, and all other types
                                                                    ' compare three.
                                                                    Select Case MyCondiviso.tipo
                                                                        Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP 'default per ora
                                                                            ' pot iec per ora non esistente

                                                                        Case CtrlTypeEnum.CTRL_TIPO_POT
                                                                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(MyCondiviso.DbMisBasePuro_get()).ElfOriented Then
                                                                                'questo banalmente resetta l'oggetto custom in modo da far ricostruire tutto
                                                                                MyCondiviso.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = MyCondiviso.DtbNByte
                                                                            End If
                                                                            ' Or does not short-circuit, so every term is
                                                                            ' evaluated; any difference in scaling, unit text
                                                                            ' (ignoring case and surrounding spaces, so "mV"
                                                                            ' matches " MV "), signedness, binary default or
                                                                            ' send-default-if-disabled sets the condition to 1.
                                                                            If Not MyCondiviso.DtbScaling.IsEqual(MyCondiviso.CustomScaling) Or Trim(UCase(MyCondiviso.DtbAuxiliaryText)) <> Trim(UCase(MyCondiviso.CustomAuxiliaryText)) Or Not (GallaNor.EvneZa.IsSigned(MyCondiviso.DtbRepresentationAndControlType) = GallaNor.EvneZa.IsSigned(MyCondiviso.RepresentationAndControlType)) Or Not (MyCondiviso.DtbDatoDefaultInBinario_positivo = MyCondiviso.CustomDatoDefaultInBinario_positivo) Or Not (MyCondiviso.DtbPotSpedDefaultSeDisab = MyCondiviso.CustomPotSpedDefaultSeDisab) Then
                                                                                MyCondiviso.CondizioneRispettoADatabase = 1
                                                                            End If

                                                                        Case Else
                                                                            'parte di ottimizzazione per evitare controlli inutili
                                                                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(MyCondiviso.DbMisBasePuro_get()).ElfOriented Then
                                                                                'questo banalmente resetta l'oggetto custom in modo da far ricostruire tutto
                                                                                MyCondiviso.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = MyCondiviso.DtbNByte
                                                                            End If
                                                                            ' Non-potentiometer controls are compared only on
                                                                            ' scaling, unit text and signedness.
                                                                            If Not MyCondiviso.DtbScaling.IsEqual(MyCondiviso.CustomScaling) Or Trim(UCase(MyCondiviso.DtbAuxiliaryText)) <> Trim(UCase(MyCondiviso.CustomAuxiliaryText)) Or Not (GallaNor.EvneZa.IsSigned(MyCondiviso.DtbRepresentationAndControlType) = GallaNor.EvneZa.IsSigned(MyCondiviso.RepresentationAndControlType)) Then
                                                                                MyCondiviso.CondizioneRispettoADatabase = 1
                                                                            End If

                                                                    End Select

                                                                    If MyCondiviso.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then ' Ctrl_potenziometro
                                                                        ' Once a potentiometer is bound,
                                                                        ' ResolveCalibrationType is called for it with its
                                                                        ' window index and that window's dataset.
                                                                        PotentiometerCalibrationModule.ResolveCalibrationType(MyCondiviso.windowindex, DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, MyCondiviso)
                                                                    End If


                                                                Else 'nuovo 25-11-15
                                                                    ' With no row found, the titles, descriptions,
                                                                    ' format and unit are cleared, while the scaling and
                                                                    ' limits keep their old values and DtbNByte stays 0
                                                                    ' from the reset.
                                                                    If DataRowViewArray.Length = 0 Then
                                                                        ' nuovo non trovato
                                                                        MyCondiviso.DtbTitle(0) = ""
                                                                        MyCondiviso.DtbTitle(1) = ""
                                                                        MyCondiviso.DtbDescription(0) = ""
                                                                        MyCondiviso.DtbDescription(1) = ""
                                                                        MyCondiviso.DtbFormat = ""
                                                                        MyCondiviso.DtbAuxiliaryText = ""

                                                                        MyCondiviso.CondizioneRispettoADatabase = 2
                                                                    Else

                                                                        ' With several rows, the first row's FactoryName
                                                                        ' replaces the control's own, so the control is
                                                                        ' renamed after that row.
                                                                        MyCondiviso.VarAddressAndSize.VarSource.FactoryName = DataRowViewArray(0)("FactoryName")

                                                                        MyCondiviso.DtbTitle(0) = DataRowViewArray(0)("VarNameL" & Trim(Str(0))) 'long var name
                                                                        MyCondiviso.DtbDescription(0) = DataRowViewArray(0)("DescL" & Trim(Str(0))) 'long var name
                                                                        MyCondiviso.DtbTitle(1) = DataRowViewArray(0)("VarNameL" & Trim(Str(1))) ' long var name
                                                                        MyCondiviso.DtbDescription(1) = DataRowViewArray(0)("DescL" & Trim(Str(1))) 'long var name

                                                                        Dim NewScaPath As New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0) 'costruzione solo per valore unitario
                                                                        GallaNor.EvneZa.GetScalingParameters(DataRowViewArray(0), DisplayState.FormStates(MyCondiviso.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", NewScaPath)


                                                                        MyCondiviso.DtbScaling = CType(NewScaPath.Clone(), GallaNor.ScaleConverter)


                                                                        If LookForMinGraph Then 'minimo prima del massimo (negli output prima c'era il default)
                                                                            If Not IsDBNull(DataRowViewArray(0)("MinGraph")) Then
                                                                                ' Val reads the leading numeric part of the field's
                                                                                ' text, unlike the direct assignment in the
                                                                                ' single-row branch.
                                                                                MyCondiviso.DtbLimMinimum_ING_scaled = Val(DataRowViewArray(0)("MinGraph"))
                                                                            End If
                                                                        End If

                                                                        If LookForMaxGraph Then
                                                                            If Not IsDBNull(DataRowViewArray(0)("MaxGraph")) Then
                                                                                MyCondiviso.DtbLimMaximum_ING_scaled = Val(DataRowViewArray(0)("MaxGraph"))
                                                                            End If
                                                                        End If
                                                                        MyCondiviso.DtbAuxiliaryText = Trim(DataRowViewArray(0)("Unit"))

                                                                        MyCondiviso.DtbRepresentationAndControlType = DataRowViewArray(0)("Type") ' RepresentationAndControlType
                                                                        If MyCondiviso.DtbRepresentationAndControlType = 1 Then MyCondiviso.DtbRepresentationAndControlType = 0
                                                                        If LookForELFVarType Then
                                                                            MyCondiviso.DtbELFVarType = DataRowViewArray(0)("ELFVarType")
                                                                        Else
                                                                            MyCondiviso.DtbELFVarType = 0
                                                                        End If
                                                                        MyCondiviso.DtbFormat = DataRowViewArray(0)("Format")
                                                                        MyCondiviso.DtbChannelIndex = DataRowViewArray(0)("TabAdr")
                                                                        MyCondiviso.DtbNByte = DataRowViewArray(0)("NByte")
                                                                        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(MyCondiviso.DbMisBasePuro_get()).ElfOriented Then
                                                                            'aggiorna size ctrl necessaria per propertychanged nuovo
                                                                            MyCondiviso.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.Iec61131OffsetAddress
                                                                            MyCondiviso.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = MyCondiviso.DtbNByte

                                                                        End If

                                                                        Select Case MyCondiviso.tipo
                                                                            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP 'default per ora
                                                                                ' pot iec per ora non esistente

                                                                            Case Else
                                                                                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(MyCondiviso.DbMisBasePuro_get()).ElfOriented Then
                                                                                    'questo banalmente resetta l'oggetto custom in modo da far ricostruire tutto
                                                                                    MyCondiviso.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = MyCondiviso.DtbNByte
                                                                                End If

                                                                        End Select

                                                                        ' The condition is 2 even though data was copied,
                                                                        ' which marks the binding as not matching exactly
                                                                        ' one row.
                                                                        MyCondiviso.CondizioneRispettoADatabase = 2


                                                                    End If
                                                                End If

                                                            End With
                                                        End If

                                                        ' The address and size of every control with a path
                                                        ' are recalculated from the DevIDVAR entry for its
                                                        ' base path, including controls that skipped the row
                                                        ' lookup.
                                                        MyCondiviso.VarAddressAndSize.RicalcolaIndirizzoASize(MdiController.ServerNodes(0).ECTCommObj, MyCondiviso.DbMisBasePuro_get(), DisplayState.IsTooltipShown)

                                                        ' PlaceControl is called with False as its fifth
                                                        ' argument here, where the calibration branch passes
                                                        ' True.
                                                        DisplayState.DisplayForms(MyCondiviso.windowindex).PlaceControl(True, MyCondiviso, -1, False, False, True, False)

                                                    End If


                                            End Select

                                        End If

                                    End If

                                Next

                            End If

                            ' RefreshSelection runs both before and after the reset of activities,
                            ' selection and alignment groups.
                            DisplayState.DisplayForms(d).RefreshSelection(3, False)

                            ' Unlike the calibration branch, all controls are always read again
                            ' here after pending activities are cleared.
                            ClearPendingActivities(d)
                            DisplayState.DisplayForms(d).ReadAllControls("", False)
                            DisplayState.DisplayForms(d).ClearSelection()
                            DisplayWindowManager.CurrentWindow = Nothing
                            DisplayState.DisplayForms(d).AlignmentGroups.Clear()
                            DisplayState.DisplayForms(d).RefreshSelection(3, False)


                    End Select

                    ' ApplySelectionChanges is skipped only for a window that the calibration
                    ' failure branch closed.
                    If connectionMaintained Then

                        DisplayState.DisplayForms(d).ApplySelectionChanges(False, True)

                    End If


                End If
            End If
        Next

        ' After every form is done, all windows are refreshed, the potentiometer tables are
        ' reloaded with 1150, and the learn database is updated.
        BitSequenceHelper.RefreshAllWindows()

        BitSequenceHelper.ReloadPotentiometerTables(1150)

        UpdateActiveLearnDatabase()

        ' Display areas are reset before the logs are refreshed; the general log is requested with
        ' False and the fixed-area log with True, and when both are active both requests are made.
        ResetDisplayAreas()
        If LogManager.GeneralLogActive Then
            LogManager.RequestLogUpdate(False)
        End If

        If LogManager.FixedAreaLogActive Then
            LogManager.RequestLogUpdate(True)
        End If

        'reriabilita display
        Cursor.Current = backupCursor

        ' The cursor saved before the loops has just been restored, and the main form is enabled
        ' again only after every window has been rebuilt.
        MdiController.MdiForm.Enabled = True
    End Sub

End Module
End Namespace
