' Opens a window description file into a free display-form slot, builds its controls, shows the
' form and starts their communication, returning the slot index or -1. The file is either a .WDB
' database or, for any other extension, an XML-based dataset. OpenDatabaseWindow reads the summary
' and layout, calls CheckUnsupportedDevices to refuse windows tied to unsupported devices, and
' stores the loaded controls in DisplayState.ControlCache. UpdateWindowControls then walks that
' cache to place each control and load potentiometer calibrations. Polling and the remote-session
' flag are switched off during loading and restored at the Closure label, which the success path
' and every failure path reach, so all state is shared through DisplayState.FormStates and
' DisplayForms indexed by that slot.
Imports System.IO
Imports BRISATIXCommLibrary
Imports BRISATIXCommLibrary.CtrlWinClass
Imports LorneDor
Imports GallaNor
Imports LandaVik
Imports MelriZa
Imports MelriZa.DisplayFormStateClass
Imports AppState
Imports App.Devices
Imports Access
Imports BitSequenceConversion
Imports CalibrationOptions
Imports DeviceLink
Imports Dialogs
Imports DisplayLogging
Imports DisplayWorkspace
Imports ZenmeRix

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' Ritorna l'index della finestra aperta se è andata bene altrimenti ritorna -1
    ''' </summary>
    ''' <param name="ChildWin">Variabile che indica se la finestra è una child o no</param>
    Public Function OpenDatabaseWindow(ByVal winFilePath As String, ByVal ChildWin As Boolean, ByVal containerType As CONTAINER_TYPE, _
                       ByVal ForzaSize As String, Optional ByVal ForzaLocation As String = "", Optional ByVal isKeyboardRequestedByInputKey As Boolean = False) As Integer

        Dim client_left As Integer
        Dim client_top As Integer
        Dim client_width As Integer
        Dim client_height As Integer
        Dim window_ZorderIndex As Integer
        Dim window_state As Short
        Dim OpenedfromWDT As Short
        Dim singleTrack As Boolean
        Dim displForm_Chart_Scroll As Integer
        Dim displForm_Chart_LegendDockMode As Integer
        Dim selectedwin_is16bit As Boolean
        Dim LogEnable As Boolean
        Dim window_isFrozen As Boolean

        ' Checked once and handed to both control loaders, so every control in this window sees
        ' the same answer on whether the conversion-formula file exists.
        Dim nomefileConversion As Boolean = System.IO.File.Exists(Nome_File_Memorizzazione_ConversionFormulas)
        ' Stays -1 unless the whole success branch runs to its end; the already-open case also
        ' returns it unchanged.
        Dim WinIndex As Integer = -1
        Dim dtb As LorneDor.EFITBaseNET
        Dim BaseAddress As Integer
        Dim selectedWin As Short

        Const BASE_POSITION As Integer = 3022

        Dim displayForm_SmoothingLevel As Integer = 0

        Dim nomesplit As String = ""
        Dim percorsoSplit As String = ""
        Dim estensioneSplit As String = ""

        Dim listaffmmCollection As New List(Of DisplayState.ProgramInfo)
        Dim listaffgCollection As New List(Of DisplayState.ProgramInfo)
        Dim listaffsCollection As New List(Of DisplayState.ProgramInfo)

        Dim DatasetPrincipale As DataSet
        Dim ms1, msConfig, ms3 As Int64

        ms1 = My.Computer.Clock.TickCount
        msConfig = ms1
        ms3 = ms1

        ' When a jobs service is running it is stopped and the current document is reported closed
        ' before another window is opened.
        If Not ActiveTabTracker.JobsServiceLayer Is Nothing Then

            ActiveTabTracker.StopService()
            ActiveTabTracker.NotifyCloseDocument(False)

        End If

        ' The path is replaced by its latest version. The already-open check compares upper-cased
        ' paths and DatabaseName is upper-cased; the file itself is opened by its own name (file
        ' names are case-sensitive outside Windows).
        winFilePath = GetLastVersionDb(winFilePath, MdiController.ManageDisplayInXml)

        ' Splits the path into folder, bare name and extension; the bare name activates an
        ' existing tab and becomes the upper-cased DatabaseName.
        FileModule.Split_FileName_Into_Parts(winFilePath, percorsoSplit, nomesplit, estensioneSplit)

        ' se il file è già aperto si attiva la sua finestra
        If IsDatabaseFileLoaded(winFilePath) Then
            ' This early return happens before polling and the remote session are switched off, so
            ' there is nothing to restore yet.
            ActiveTabTracker.ActivateTab(nomesplit)
            Return WinIndex
        End If

        Dim icona As Icon = GetContainerIcon(containerType, winFilePath, False, False)

        ResetPendingState()

        ' From here on the cursor, polling flag, remote-session flag and DisplayState.IsLocked are
        ' changed, and only the code at Closure puts them back, so any new exit must jump to
        ' Closure instead of returning.
        Cursor.Current = Cursors.WaitCursor
        Dim statoDisabilitazioneStatus1 As Boolean
        statoDisabilitazioneStatus1 = MainModule.PollingActive

        MainModule.PollingActive = False
        Dim statoDisabilitazioneSourceData As Boolean
        statoDisabilitazioneSourceData = MdiController.IsRemoteSessionOpen

        MdiController.IsRemoteSessionOpen = False
        TimeModule.msPause(10)

        BitSequenceHelper.nPointerIndex_ResetAll()

        BaseAddress = BASE_POSITION

        DisplayState.IsLocked = True
        Dim dbFilePath As String = winFilePath

        ' When the summary cannot be read, the slot is marked as not loaded and unmodified and
        ' WinIndex stays -1.
        selectedWin = AllocateDisplayFormSlot()

        If Not GetConfigSummaryInfoFromFile02(dbFilePath, window_isFrozen, LogEnable) Then

            DisplayState.FormStates(selectedWin).StatoDatiModificati = False
            DisplayState.FormStates(selectedWin).Loaded = False
            ' An empty database object is created so that the Dispose at Closure has an object to
            ' release when the path ends in .WDB.
            dtb = New EFITBaseNET()

        Else

            DisplayState.FormStates(selectedWin).RealChild = ChildWin

            DisplayState.FormStates(selectedWin).Frozen = window_isFrozen
            DisplayState.FormStates(selectedWin).LogEnable = LogEnable

            DisplayState.FormStates(selectedWin).FormWineditorPrimoResize = True

            DisplayState.FormStates(selectedWin).OperationCounter = 0
            DisplayState.FormStates(selectedWin).OperationIndex = 0

            DisplayState.FormStates(selectedWin).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
            DisplayState.FormStates(selectedWin).Flag_disegna_puntini = False

            DisplayState.FormStates(selectedWin).QuantitaOggettiFinestra = 0
            DisplayState.FormStates(selectedWin).CommIDListCount = 0

            DisplayState.FormStates(selectedWin).ContainerType = containerType

            DisplayState.FormStates(selectedWin).DatabaseName = UCase(nomesplit)
            ' Set to .WDB whichever format is actually read.
            DisplayState.FormStates(selectedWin).DatabaseExtension = ".WDB"

            DisplayState.FormStates(selectedWin).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
            DisplayState.FormStates(selectedWin).Oggetto_focusato = 0 ' default

            DisplayState.FormStates(selectedWin).ultimo_dtb_aperto = ""
            DisplayState.FormStates(selectedWin).stato_ultima_win_aperta = False
            DisplayState.FormStates(selectedWin).StatoDatiModificati = False

            DisplayState.FormStates(selectedWin).Redraw_control_from_variable_DbDeviceDiverso.Dataset = New DataSet
            DisplayState.FormStates(selectedWin).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = ""

            DisplayState.FormStates(selectedWin).Databasepath = percorsoSplit

            'Apertura del database
            dtb = Nothing
            DatasetPrincipale = Nothing

            ' The extension is compared upper-cased, so .wdb and .WDB both take the database route
            ' and every other extension goes to the XML loader; both fill the layout variables by
            ' reference.
            If Path.GetExtension(dbFilePath).ToUpper = ".WDB" Then

                If OpenDeviceDatabase(dtb, selectedWin, client_left, client_top, client_width, client_height, _
                                 window_ZorderIndex, window_state, OpenedfromWDT, singleTrack, displForm_Chart_Scroll, displForm_Chart_LegendDockMode, _
                                 displayForm_SmoothingLevel, selectedwin_is16bit, window_isFrozen, dbFilePath) = False Then

                    GoTo Closure

                End If

            Else
                If LoadDisplayStateFromXml(selectedWin, client_left, client_top, client_width, client_height, _
                                window_state, singleTrack, displForm_Chart_Scroll, displForm_Chart_LegendDockMode, displayForm_SmoothingLevel, _
                                window_isFrozen, DatasetPrincipale, ms1, dbFilePath) = False Then

                    GoTo Closure

                End If
            End If

            ' Only the states 0, 1 and 3 are kept; for example a stored 2 or -1 becomes 0.
            If (window_state < 0 OrElse window_state > 1) AndAlso window_state <> 3 Then
                window_state = 0
            End If

            ' Only intervals from 2 to 256 are accepted; outside that range ChartSecondInterval
            ' keeps the value the slot already holds.
            If displForm_Chart_Scroll >= 2 And displForm_Chart_Scroll <= 256 Then
                DisplayState.FormStates(selectedWin).ChartSecondInterval = displForm_Chart_Scroll
            End If

            DisplayState.FormStates(selectedWin).ChartLegendDockMode = displForm_Chart_LegendDockMode

            ' Clamped to 0..10 before both the form state and the control loaders receive it; for
            ' example 15 becomes 10 and -3 becomes 0.
            If displayForm_SmoothingLevel < 0 Then displayForm_SmoothingLevel = 0
            If displayForm_SmoothingLevel > 10 Then displayForm_SmoothingLevel = 10
            DisplayState.FormStates(selectedWin).SmoothingLevel = displayForm_SmoothingLevel

            'Apertura della tabella del database ed aggiornamento campi
            Dim listaFasi As New List(Of String)

            If Path.GetExtension(dbFilePath).ToUpper = ".WDB" Then
                ' WinCfg is made the active table, and when EnsureGraphFields returns True it is
                ' set active again before the later reads.
                dtb.ELVENODtbSetActiveTable("WinCfg", 0, False)
                If EnsureGraphFields(dtb, listaFasi) Then
                    dtb.ELVENODtbSetActiveTable("WinCfg", 0, False)
                End If
            End If

            Dim listaComp As New List(Of String)

            If Path.GetExtension(dbFilePath).ToUpper = ".WDB" Then
                ' Both branches fill listaffmmCollection with the program entries that
                ' CheckUnsupportedDevices compares against the device table.
                CollectTextDbFormPaths(dtb, listaffmmCollection)

            Else
                CollectDeviceFormPaths(DatasetPrincipale, listaffmmCollection)

            End If


            ' listaComp collects the names of the unsupported devices for the error message.
            If CheckUnsupportedDevices(selectedWin, listaffmmCollection, listaComp) = False Then
                GoTo Closure

            End If


            ' These defaults are passed by reference to EnsureSamplingFields, which can overwrite
            ' them from the database; the XML loader does not receive them.
            Dim Show_Vertical = True
            Dim Show_labl_Vertical = True
            Dim Show_Horizontal = True
            Dim Show_Labl_Horizontal = True
            Dim Show_Up_Major_Tick = True
            Dim Show_Down_Major_Tick As Boolean = True
            Dim pen_lenght_period As Boolean = True
            Dim Show_Value As Boolean = False

            Dim GaugeType As VallaLin.CtrlWinClass.GaugeTypeEnum = Nothing
            Dim GaugeOrientation As VallaLin.CtrlWinClass.GaugeOrientationEnum = Nothing
            Dim Show_Simulated_Gauge As Boolean = True
            Dim Show_Labl_Vertical_Gauge As Boolean = True
            Dim Show_Labl_Horizontal_Gauge As Boolean = True

            ' Filled by the loader and cached per slot below, where UpdateWindowControls reads it.
            Dim dicioCtrlWin As New Dictionary(Of Integer, CtrlWinClass)

            If Path.GetExtension(dbFilePath).ToUpper = ".WDB" Then
                EnsureSamplingFields(dtb, Show_Vertical, Show_labl_Vertical, Show_Horizontal, Show_Labl_Horizontal, Show_Up_Major_Tick, Show_Down_Major_Tick, pen_lenght_period, Show_Simulated_Gauge, Show_Labl_Vertical_Gauge, Show_Labl_Horizontal_Gauge)
                If LoadWindowControls(nomefileConversion, selectedWin, displayForm_SmoothingLevel, listaffgCollection, listaffsCollection, dtb, listaFasi, Show_Vertical, Show_labl_Vertical, Show_Horizontal, Show_Labl_Horizontal, Show_Up_Major_Tick, Show_Down_Major_Tick, pen_lenght_period, Show_Simulated_Gauge, Show_Labl_Vertical_Gauge, Show_Labl_Horizontal_Gauge, dicioCtrlWin) = False Then


                    GoTo Closure
                End If
            Else

                If LoadControls(nomefileConversion, selectedWin, displayForm_SmoothingLevel, listaffgCollection, listaffsCollection, DatasetPrincipale, dicioCtrlWin) = False Then


                    GoTo Closure
                End If


            End If

            DisplayState.ControlCache.Add(selectedWin, dicioCtrlWin)


            ' stato_ultima_win_aperta and ultimo_dtb_aperto were reset above, so unless a loader
            ' changes them only a window with zero objects sets this flag; the same test
            ' re-enables editing further down.
            If DisplayState.FormStates(selectedWin).QuantitaOggettiFinestra = 0 Or _
                (DisplayState.FormStates(selectedWin).stato_ultima_win_aperta And DisplayState.FormStates(selectedWin).ultimo_dtb_aperto = dbFilePath) Then
                DisplayState.FormStates(selectedWin).Flag_disegna_puntini = True
            End If

            RenumberControlOrder(selectedWin)

            ' The stored client values are divided into grid units before the form is created; for
            ' example a client_top of 250 with DefaultPageRows of 20 gives 12.5, which CInt rounds
            ' half to even, to 12. The steps after this run even when CrNewForm returns False.
            If CrNewForm(selectedWin, CInt(client_top / MdiController.DefaultPageRows), CInt(client_left / MdiController.DefaultColumnCount), _
                                CInt(client_height / MdiController.DefaultPageRows), CInt(client_width / MdiController.DefaultColumnCount), icona, ForzaSize, _
                                ForzaLocation, winFilePath, False, ChildWin) Then
                DisplayState.DisplayForms(selectedWin).ShowDisplay()
            End If

            ' lancio i cicli di acquisizione e refresh dei valori
            EnableControlsCommunication(selectedWin)
            ' Communication is enabled and its slots are refreshed before UpdateWindowControls
            ' places the controls.
            RefreshCommunicationSlots(selectedWin)

            If DisplayState.IsTooltipShown Then BitSequenceHelper.CheckAllDevicesStatus()
            DeviceLinkModule.ProcessPotentiometers(selectedWin)
            BitSequenceHelper.RefreshGaugeControls(selectedWin)
            DeviceLinkModule.ReconnectIfNeeded()

            MainModule.SetProgressValue(0)
            ' The progress maximum is the object count, which UpdateWindowControls advances;
            ' afterwards the value is forced to the maximum, because the loop updates it at most
            ' every 200 ms.
            MainModule.SetProgressMaximum(DisplayState.FormStates(selectedWin).QuantitaOggettiFinestra)
            MdiController.MdiForm.pazienza.Visible = True
            UpdateWindowControls(selectedWin)
            MainModule.SetProgressValue(MainModule.GetProgressMaximum())

            DisplayState.DisplayForms(selectedWin).SetWindowState(FormWindowState.Normal)
            DisplayState.DisplayForms(selectedWin).SetDocumentName(winFilePath)
            ShowSplashLogo(True)

            ' Editing stays off while all controls are read and the status is refreshed, then it
            ' is re-enabled under the same condition that set Flag_disegna_puntini.
            DisplayState.FormStates(selectedWin).Modifica_Abilitata = False
            If DisplayState.FormStates(selectedWin).QuantitaOggettiFinestra > 0 Then RefreshLearnState()
            DisplayState.FormStates(selectedWin).FormWineditorPrimoResize = True

            DisplayState.DisplayForms(selectedWin).ReadAllControls("", False)
            DisplayState.DisplayForms(selectedWin).RefreshStatus(False)

            If DisplayState.FormStates(selectedWin).QuantitaOggettiFinestra = 0 Or _
                (DisplayState.FormStates(selectedWin).stato_ultima_win_aperta And DisplayState.FormStates(selectedWin).ultimo_dtb_aperto = dbFilePath) Then
                DisplayState.FormStates(selectedWin).Modifica_Abilitata = True
            End If

            DisplayState.FormStates(selectedWin).ultimo_dtb_aperto = dbFilePath

            ' ToggleEditMode is called only when editing is currently on and either SD_ManagerLog
            ' is off or the window is frozen.
            If Not hMt90rerO9e4DGddxWvK.ManageAuthorizations.SD_ManagerLog Or DisplayState.FormStates(selectedWin).Frozen Then
                If DisplayState.FormStates(selectedWin).Modifica_Abilitata Then
                    DisplayState.DisplayForms(selectedWin).ToggleEditMode()
                End If
            End If

            UpdateActiveLearnDatabase()
            UpdateCommandVisibility()

            msConfig = ms1

            ' For state 1 the strip chart is rebuilt; Multiple_Track is True only when singleTrack
            ' is False and more than one channel is trackable, so 3 channels give True and 1
            ' channel gives False. StatoDatiModificati is then cleared before it is copied into
            ' the form's DataModified.
            If window_state = 1 Then
                DisplayState.DisplayForms(selectedWin).RealTimeStripChartObject.ReinitializeChannels()
                DisplayState.FormStates(selectedWin).Multiple_Track = Not singleTrack And DisplayState.DisplayForms(selectedWin).RealTimeStripChartObject.CountTrackableChannels() > 1
                DisplayState.DisplayForms(selectedWin).RealTimeStripChartObject.SetTrackLayout(False, DisplayState.FormStates(selectedWin).Multiple_Track)
                DisplayState.FormStates(selectedWin).StatoDatiModificati = False
                DisplayState.DisplayForms(selectedWin).RealTimeStripChartObject.LayoutChart()
            End If

            If LogManager.GeneralLogActive Then
                If DisplayState.FormStates(selectedWin).LogEnable Then
                    LogManager.PrintGeneralLog()
                End If
            End If

            If Path.GetExtension(dbFilePath).ToUpper = ".WDB" Then
                ' Only the .WDB database is saved here; the XML dataset is not written back.
                dtb.ELVENODtbSave()
            End If

            ' Only forms reporting no child kind or an MDI child get their controls refreshed.
            Select Case DisplayState.DisplayForms(selectedWin).GetChildKind()
                Case WindowResult.None, WindowResult.MdiChild
                    DisplayState.DisplayForms(selectedWin).RefreshControls(False, False, False)
            End Select

            ' ResizeWindow receives the raw client values, not the grid units given to CrNewForm.
            DisplayState.DisplayForms(selectedWin).ResizeWindow(isKeyboardRequestedByInputKey, client_top, client_left, client_height, client_width, True)

            MdiController.MdiForm.pazienza.Visible = False

            DisplayState.DisplayForms(selectedWin).ApplySelectionChanges(False, True)
            DisplayState.DisplayForms(selectedWin).DataModified = DisplayState.FormStates(selectedWin).StatoDatiModificati

            DisplayState.FormStates(selectedWin).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

            WinIndex = selectedWin

            ' The workspace is saved only after a fully successful load.
            DisplayWorkspaceModule.SaveWorkspace()

        End If



' Reached on success and on every failure. It releases the database or the dataset according to
' the extension, unlocks DisplayState and restores the polling and remote-session flags saved
' before loading.
Closure:

        UpdateCommandVisibility()

        If Path.GetExtension(dbFilePath).ToUpper = ".WDB" Then
            dtb.Dispose()
        Else
            DatasetPrincipale = Nothing
        End If

        DisplayState.IsLocked = False
        MdiController.IsRemoteSessionOpen = statoDisabilitazioneSourceData
        MainModule.PollingActive = statoDisabilitazioneStatus1
        LogManager.UpdateLoadedDisplays()

        Cursor.Current = Cursors.Default

        Return WinIndex
    End Function

    ''' <summary>
    ''' Works only on the controls cached for the slot by OpenDatabaseWindow, laying each one out
    ''' and, for potentiometers, loading the device calibration data.
    ''' </summary>
    Private Sub UpdateWindowControls(ByVal winIndex As Short)
        Dim h As Integer = 0

        Dim ms3 As Int64
        ms3 = My.Computer.Clock.TickCount
        Dim ctrlResizeVarOmonimaHDS As Boolean
        Dim ms31 As Int64
        Dim trovato As Boolean

        ctrlResizeVarOmonimaHDS = False


        ' A slot with no cached controls is left untouched.
        If Not DisplayState.ControlCache.ContainsKey(winIndex) Then Return


        For Each FnzCtrlWin As CtrlWinClass In DisplayState.ControlCache(winIndex).Values
            ' each control takes its channel's database values (limits, scaling, format) and is checked
            ' against them, as a channel picked in the dialog does, then is laid out and shown
            DisplayState.DisplayForms(winIndex).CheckControlAgainstDatabase(FnzCtrlWin)
            DisplayState.DisplayForms(winIndex).PlaceControl(True, FnzCtrlWin, -1, False, True, True, False)

            Select Case FnzCtrlWin.tipo

                Case CtrlTypeEnum.CTRL_TIPO_POT
                    ' Looked up on the form named by the control's own windowindex and its
                    ' collection key; trovato reports whether it was found.
                    Dim CtrlPot As Controllo_tipo_potenziometro = DisplayState.DisplayForms(FnzCtrlWin.windowindex).GetPotentiometerControl(FnzCtrlWin.MyKeyInCollection, trovato)

                    ' SetCurrentDtb selects the control's device database into
                    ' Redraw_control_from_variable_DbDeviceDiverso, and when it returns False the
                    ' potentiometer setup below is skipped.
                    If DisplayState.FormStates(winIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, FnzCtrlWin.DbMisCompleto_get, MdiController.DeviceXmlStore) Then
                        PotentiometerCalibrationModule.ResolveCalibrationType(winIndex, DisplayState.FormStates(winIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, FnzCtrlWin)

                        ' The calibration table is read only when the control has a calibration
                        ' password and the resolved calibration type is valid.
                        If DeviceLinkModule.HasCalibrationPassword(FnzCtrlWin) And PotentiometerCalibrationModule.HasValidCalibrationType(DisplayState.FormStates(FnzCtrlWin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, FnzCtrlWin) Then
                            PotentiometerCalibrationModule.LoadTableAddressesFromDevice(FnzCtrlWin.windowindex, FnzCtrlWin.DbMisCompleto_get, FnzCtrlWin, CtrlPot)

                            Dim nomeVariabile As String = ""
                            ' For ELF-oriented variables the factory name is used; otherwise the
                            ' static table index is turned into a trimmed string, for example 42
                            ' becomes "42".
                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(FnzCtrlWin.DbMisBasePuro_get).ElfOriented Then
                                nomeVariabile = FnzCtrlWin.VarAddressAndSize.VarSource.FactoryName
                            Else
                                nomeVariabile = Trim(CStr(FnzCtrlWin.VarAddressAndSize.VarSource.StaticTableIndex))
                            End If

                            ctrlResizeVarOmonimaHDS = PotentiometerCalibrationModule.LoadCalibrationWithPassword(False, DisplayState.FormStates(FnzCtrlWin.windowindex).Redraw_control_from_variable_DbDeviceDiverso, Trim(FnzCtrlWin.StoreDescriptorName), nomeVariabile, 1100, CtrlPot, FnzCtrlWin)
                        End If

                        ' Set for every potentiometer whose database was selected, whether or not
                        ' a calibration was loaded.
                        FnzCtrlWin.CorrectionTypeDaDDBReadOnly = -1
                        DeviceLinkModule.ResolveReferenceChannel(FnzCtrlWin, CtrlPot)
                        PotentiometerCalibrationModule.ReadBreakPoint3Values(FnzCtrlWin)
                        ' The breakpoint values must be read before the nearest index is chosen
                        ' from them.
                        CtrlPot.Bp_3d_corrente = PotentiometerCalibrationModule.FindNearestBreakPoint3Index(FnzCtrlWin)
                    End If
            End Select

            ' The count h never exceeds QuantitaOggettiFinestra, and the bar is updated only when
            ' more than 200 ms have passed since the last update; for example, 50 controls placed
            ' within 150 ms produce no update here.
            If h < DisplayState.FormStates(winIndex).QuantitaOggettiFinestra Then h = h + 1
            ms31 = My.Computer.Clock.TickCount
            If ms31 - ms3 > 200 Then
                MainModule.SetProgressValue(h)
                ms3 = ms31
            End If


        Next

    End Sub

    ''' <summary>
    ''' Returns False when any program entry matches a device that is marked unsupported, after
    ''' showing message 147 with their names and marking the slot as not loaded. An empty list
    ''' returns True.
    ''' </summary>
    Private Function CheckUnsupportedDevices(ByVal winIndex As Short, ByVal listaffmmCollection As List(Of DisplayState.ProgramInfo), ByVal listapdgCollection As List(Of String)) As Boolean
        ' verifica che ogni device associato alla finestra sia presente e supportato nella tabella dei device

        Dim unSupportedDeviceExist As Boolean
        For Each ffmmCollection As DisplayState.ProgramInfo In listaffmmCollection

            ' Only rows with a ChildrenCount of 0 or more are compared, and the name test ignores
            ' case; Exit For stops at the first matching row, so later rows with the same name are
            ' never checked.
            For i As Integer = 0 To MdiController.DeviceTable.Rows.Count - 1
                If CInt(MdiController.DeviceTable.Rows(i)("ChildrenCount")) >= 0 Then
                    If CStr(MdiController.DeviceTable.Rows(i)("DeviceName")).ToUpper = ffmmCollection.Version.ToUpper Then
                        If MdiController.DeviceTable.Rows(i)("Unsupported") Then
                            unSupportedDeviceExist = True

                            ' Contains is case-sensitive, so names that differ only in case can
                            ' each be listed once.
                            If listapdgCollection.Contains(ffmmCollection.Version) = False Then listapdgCollection.Add(ffmmCollection.Version)
                        End If

                        Exit For
                    End If
                End If

            Next i

        Next
        If unSupportedDeviceExist = True Then
            'messaggio: i device di questa finestra non sono supportati
            Dim listUnsupporteddev As String() = listapdgCollection.ToArray
            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 147, listUnsupporteddev)
            DisplayState.FormStates(winIndex).StatoDatiModificati = False
            DisplayState.FormStates(winIndex).Loaded = False

            Return False
        End If

        Return True

    End Function

End Module

End Namespace
