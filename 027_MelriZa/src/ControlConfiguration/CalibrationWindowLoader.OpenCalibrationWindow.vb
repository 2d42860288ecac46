' Loads a calibration window from a stored definition and returns the display slot it fills, or -1
' when nothing is opened. The definition is either a .CDB database, read record by record with
' missing columns added and defaulted, or an XML file, optionally encrypted, read into a DataSet
' through LoadCalibrationEntry. Either way, each stored item becomes a CtrlWinClass in a
' dictionary keyed by a running number. That dictionary is registered in DisplayState.ControlCache
' under the slot, after which the form is created, its calibration variables are checked and each
' control is placed. Polling, the remote-session flag and DisplayState.IsLocked are saved or set
' before loading. They are restored at the uscita label, which every failure after that point
' jumps to.
Imports System.IO
Imports System.Xml
Imports VallaLin
Imports MelriZa
Imports AppState
Imports App.Devices
Imports ZenmeRix
Imports Dialogs
Imports BitSequenceConversion
Imports DisplayWorkspace
Imports CalibrationOptions

Namespace ControlConfiguration
    Partial Module CalibrationWindowLoader

        ''' <summary>
        ''' percorso is the window file path, contaPainter selects the container icon and type, and
        ''' fatherName, separatorName and embedded are passed on to CrNewForm. Replicated goes only
        ''' to ResizeWindow. The result is the allocated form slot on success and -1 on any early
        ''' return or abort.
        ''' </summary>
        Public Function OpenCalibrationWindow(ByVal percorso As String, ByVal embedded As Boolean, ByVal contaPainter As DisplayFormStateClass.CONTAINER_TYPE, ByVal fatherName As String, Optional ByVal separatorName As String = "", Optional ByVal Replicated As Boolean = False) As Integer

            Dim dbOk As Boolean
            Dim logEnableXml As Boolean
            Dim dataModified As Boolean = False
            ' Stays -1 until the success path assigns winIdx near the end, so every GoTo uscita
            ' and every early Return reports failure.
            Dim winIndex As Integer = -1
            Dim winIdx As Short
            Dim SmoVal As Integer = 0
            Dim RESOX As MsgBoxResult

            Dim riga1 As Integer
            Dim colonna1 As Integer
            Dim Altezza1 As Integer
            Dim Larghezza1 As Integer
            Dim WinIndexInCommCollections As Integer

            Dim dbNameSetAndVerified As String
            Dim pathofDB As String = ""
            Dim nameofDB As String = ""
            Dim privateextension As String = ""
            Dim frozen As Boolean
            Dim psw As String = ""

            ' An active tab is closed and tracking is switched off before the new window is
            ' considered.
            If ActiveTabTracker.ActiveTab IsNot Nothing Then
                ActiveTabTracker.CloseActiveTab()
                ActiveTabTracker.EnableTracking(False)
            End If

            ' Returning here happens before any global flag is changed, so nothing needs
            ' restoring.
            If Not ActiveTabTracker.CanOpenWindow Then
                Return winIndex
            End If

            'gestione del nuovo modo di vedere i database e quindi anche verifica del path corrente 
            Dim dataFolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
            ' Only the part after the data folder is upper-cased, and the prefix takes the casing
            ' of dataFolder. For example, with dataFolder "C:\Data\" and percorso
            ' "c:\data\sub\win.cdb", the path becomes "C:\Data\SUB\WIN.CDB". Any other path is
            ' upper-cased whole.
            If dataFolder <> "" AndAlso percorso.StartsWith(dataFolder, StringComparison.OrdinalIgnoreCase) Then percorso = dataFolder & UCase(percorso.Substring(dataFolder.Length)) Else percorso = UCase(percorso)

            ' Fills pathofDB, nameofDB and privateextension by reference from the normalised path.
            LandaVik.FileModule.Split_FileName_Into_Parts(percorso, pathofDB, nameofDB, privateextension)

            ' A file that is already open is only brought to the front, and -1 is returned before
            ' any state is touched.
            If IsDatabaseFileLoaded(percorso) Then
                ActiveTabTracker.OpenGenericFile(nameofDB)
                Return winIndex  'escó senza caricare
            End If

            Dim MKey As String
            Dim newCtrl As CtrlWinClass

            ' The container icon is computed from the original request and later handed to
            ' CrNewForm.
            Dim dummyIcon As Icon = GetContainerIcon(contaPainter, percorso, False, False)
            ResetPendingState()

            Cursor.Current = Cursors.WaitCursor

            ' The polling flag is saved so uscita can put it back on every exit path from here on.
            ' Polling is then held off while the window loads.
            Dim oldDisplayChannelConsistCheckingFlag As Boolean = MainModule.PollingActive
            MainModule.PollingActive = False

            ' The remote-session flag is saved and cleared the same way, and is restored at
            ' uscita.
            Dim oldDisplayListenActivation As Boolean = MdiController.IsRemoteSessionOpen
            MdiController.IsRemoteSessionOpen = False

            ' A short pause plus WaitForPendingCheck lets any bit-sequence check already running
            ' finish before the load starts.
            GallaNor.TimeModule.msPause(10)
            BitSequenceHelper.WaitForPendingCheck()

            ' Stays True for the whole load and is cleared at uscita.
            DisplayState.IsLocked = True  'indica caricamento in corso

            'inizio nuova gestione con classe 
            GetConfigSummaryInfoFromFile02(percorso, frozen, Nothing)
            ' Every later write goes into FormStates(winIdx). The slot is allocated even when the
            ' load later fails, and those paths mark it with Loaded = False.
            winIdx = AllocateDisplayFormSlot()

            DisplayState.FormStates(winIdx).RealChild = embedded
            DisplayState.FormStates(winIdx).Frozen = frozen
            DisplayState.FormStates(winIdx).FormWineditorPrimoResize = True
            DisplayState.FormStates(winIdx).OperationCounter = 0
            DisplayState.FormStates(winIdx).OperationIndex = 0

            ' Stays False until the very end of the success path, so a half-loaded window never
            ' reports complete loading.
            DisplayState.FormStates(winIdx).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
            DisplayState.FormStates(winIdx).Flag_disegna_puntini = False
            DisplayState.FormStates(winIdx).QuantitaOggettiFinestra = 0
            DisplayState.FormStates(winIdx).CommIDListCount = 0

            DisplayState.FormStates(winIdx).ContainerType = contaPainter

            DisplayState.FormStates(winIdx).DatabaseName = UCase(nameofDB)
            ' The extension is recorded as ".CDB" even when the XML branch below is the one that
            ' reads the file.
            DisplayState.FormStates(winIdx).DatabaseExtension = ".CDB"
            DisplayState.FormStates(winIdx).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
            DisplayState.FormStates(winIdx).Oggetto_focusato = 0

            ' Both "last opened" markers are reset here for the new slot. They are compared again
            ' when deciding the dotted-grid flag and edit mode.
            DisplayState.FormStates(winIdx).ultimo_dtb_aperto = ""
            DisplayState.FormStates(winIdx).stato_ultima_win_aperta = False  'di default non ho aperto ancora nessuna win
            DisplayState.FormStates(winIdx).StatoDatiModificati = False

            'inzializzo l'ultimo device aperto e il corrispondente database pointer
            DisplayState.FormStates(winIdx).Redraw_control_from_variable_DbDeviceDiverso.Dataset = New DataSet
            DisplayState.FormStates(winIdx).Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = ""
            DisplayState.FormStates(winIdx).Databasepath = pathofDB

            ' The name is first built with a .CDB extension. GetLastVersionDb may then return a
            ' different file, and the extension of its result decides which loading branch runs,
            ' whether the database is saved and what is released at uscita.
            dbNameSetAndVerified = pathofDB & "\" & nameofDB & ".CDB"
            dbNameSetAndVerified = GallaNor.EvneZa.GetLastVersionDb(dbNameSetAndVerified, MdiController.ManageDisplayInXml)

            Dim myDb As LorneDor.EFITBaseNET = New LorneDor.EFITBaseNET
            Dim ds_win As DataSet = New DataSet

            Dim stringaTableDaCaricare As String = ""
            ' Collects the controls keyed by their 1-based running number. Because each number is
            ' used once, Add never meets a duplicate key.
            Dim ListOf_CHART_WIN As Dictionary(Of Integer, CtrlWinClass) = New Dictionary(Of Integer, CtrlWinClass)

            Dim unWin As CtrlWinClass
            Dim numEvalProgressLastTick As Integer
            Dim tstart As Long
            Dim normalizationf As Single

            Dim thePw As Byte()
            Dim Dev_DescriptorType As Short
            Dim Dev_DescriptorName As String
            Dim Dev_CalibrationNumber As Integer
            Dim Dev_Category As LandaVik.LorneNex.SoftwareCategory
            Dim DeviceShortCode As String
            Dim devicename As String

            Dim DefMinIntervalExists As Boolean
            Dim DefaultSampType As Boolean
            Dim DefaultGridVis As Boolean
            Dim DefaultVis As Boolean
            Dim DefaultDiametro As Boolean
            Dim Default3DRot As Boolean
            Dim TwoDSinhronized As Boolean
            Dim nuovaWin As Boolean

            ' Only a .CDB result is read through the database engine. Anything else goes to the
            ' XML branch.
            If Path.GetExtension(dbNameSetAndVerified).ToUpper() = ".CDB" Then

                ' ELVENODbOpen returns psw by reference. On failure the load is abandoned, and
                ' myDb is disposed at uscita because the extension is .CDB.
                If Not LorneDor.ELVENODbModule.ELVENODbOpen(myDb, dbNameSetAndVerified, dbOk, psw, False, False) Then
                    DisplayState.FormStates(winIdx).StatoDatiModificati = False
                    DisplayState.FormStates(winIdx).Loaded = False
                    GoTo uscita
                End If

                ' The window is marked frozen when the database password equals the cleaned ASCII
                ' text of the first 100 bytes returned by Cooler. The same derived text is the
                ' decryption key in the XML branch.
                thePw = GallaNor.BriraLix.Cooler()
                If psw = LandaVik.StringModule.PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(thePw, 0, 100), False, False) Then
                    frozen = True
                    DisplayState.FormStates(winIdx).Frozen = frozen
                End If

                ' Geometry comes from the first WinCfgInfo record. Val yields 0 for empty or
                ' non-numeric text, so a missing width or height falls back to 1000.
                myDb.ELVENODtbSetActiveTable("WinCfgInfo")
                myDb.ELVENODtbTableRecordsMoveFirst()
                riga1 = Val(myDb.ELVENODtbTableRecordSet("Top"))  'Top (in twips su schermo a risoluzione 800x600)
                colonna1 = Val(myDb.ELVENODtbTableRecordSet("Left")) 'Left
                Larghezza1 = Val(myDb.ELVENODtbTableRecordSet("Width"))  'Width
                Altezza1 = Val(myDb.ELVENODtbTableRecordSet("Height"))   'Height
                If Larghezza1 = 0 Then Larghezza1 = 1000
                If Altezza1 = 0 Then Altezza1 = 1000

                ' Each optional column follows the same pattern: read it if present, otherwise add
                ' it and write the current default. The new column is kept by the save near the
                ' end. Here LogEnable stays False unless the stored Loggable value says otherwise.
                DisplayState.FormStates(winIdx).LogEnable = False
                If myDb.ELVENODtbTableFieldExists("Loggable") Then
                    DisplayState.FormStates(winIdx).LogEnable = myDb.ELVENODtbTableRecordSet("Loggable")
                Else
                    myDb.ELVENODtbTableAddField("Loggable", 1, 0)
                    myDb.ELVENODtbTableRecordSet("Loggable") = Trim(Str(CInt(DisplayState.FormStates(winIdx).LogEnable)))
                End If

                ' The zoom ratio defaults to 1.0 and is parsed with ValVirgoleDouble when the
                ' column exists.
                DisplayState.FormStates(winIdx).BackGroungControls_Ratio = 1.0F
                If myDb.ELVENODtbTableFieldExists("ZoomRatio") Then
                    DisplayState.FormStates(winIdx).BackGroungControls_Ratio = LandaVik.StringModule.ValVirgoleDouble(myDb.ELVENODtbTableRecordSet("ZoomRatio"))
                Else
                    myDb.ELVENODtbTableAddField("ZoomRatio", 7, 0)
                    myDb.ELVENODtbTableRecordSet("ZoomRatio") = DisplayState.FormStates(winIdx).BackGroungControls_Ratio
                End If

                ' A stored smoothing level is taken as is here and clamped to 0..10 after both
                ' branches.
                If myDb.ELVENODtbTableFieldExists("SmoothingLevel") Then
                    SmoVal = myDb.ELVENODtbTableRecordSet("SmoothingLevel")
                Else
                    SmoVal = 0
                    myDb.ELVENODtbTableAddField("SmoothingLevel", 3, 0)
                    myDb.ELVENODtbTableRecordSet("SmoothingLevel") = SmoVal
                End If

                'inizio gestione categoria
                Dev_DescriptorType = CType(myDb.ELVENODtbTableRecordSet("List"), Short)

                Select Case Dev_DescriptorType
                    Case 103
                        stringaTableDaCaricare = "CalibrationValues"
                    Case 104
                        stringaTableDaCaricare = "CalibrationCurves"
                    Case 105
                        stringaTableDaCaricare = "CalibrationMaps"
                    Case Else
                        stringaTableDaCaricare = ""
                End Select
                ' The descriptor name is stored in the window base and, when the device is
                ' missing, passed to the device dialog.
                Dev_DescriptorName = myDb.ELVENODtbTableRecordSet("Descriptor")

                ' A missing CalibrationNumber column is added and treated as 0, which becomes 1
                ' when stored as the 1-based index below.
                If myDb.ELVENODtbTableFieldExists("CalibrationNumber") Then
                    Dev_CalibrationNumber = CType(myDb.ELVENODtbTableRecordSet("CalibrationNumber"), Integer)
                Else
                    myDb.ELVENODtbTableAddField("CalibrationNumber", 4, 0)
                    Dev_CalibrationNumber = 0
                End If

                ' The stored category goes through CByte before the enum cast, so only values from
                ' 0 to 255 convert. A missing column is added and read as category 0.
                If myDb.ELVENODtbTableFieldExists("Category") Then
                    Dev_Category = CType(CByte(myDb.ELVENODtbTableRecordSet("Category")), LandaVik.LorneNex.SoftwareCategory)
                Else
                    myDb.ELVENODtbTableAddField("Category", 4, 0)
                    Dev_Category = CType(0, LandaVik.LorneNex.SoftwareCategory)
                End If

                ' An empty Device field means the window has no device, so the lookup and the
                ' dialog are skipped and an empty code flows on.
                DeviceShortCode = myDb.ELVENODtbTableRecordSet("Device").Trim
                If Trim(DeviceShortCode) <> "" Then
                    'win dotata di un device...
                    Dim loadedDeviceFullPath = MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceShortCode)
                    ' The device index is looked up from the resolved full path, and -1 means the
                    ' device is not in the loaded device list.
                    Dim loadedDeviceIndex = MdiController.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(loadedDeviceFullPath)
                    If loadedDeviceIndex > -1 Then
                        'verifico FLAG PER VEDERE SE ERA UNSUPPORTED
                        If CType(MdiController.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows(loadedDeviceIndex).Item("Unsupported"), Boolean) = True Then
                            'esce senza mappare davvero!!
                            Dim str2() As String = {DeviceShortCode}
                            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 147, str2)
                            DisplayState.FormStates(winIdx).StatoDatiModificati = False 'termino senza aver modificato qualcosa (esco senza aprire win              
                            DisplayState.FormStates(winIdx).Loaded = False 'annullo il caricamento win!
                            GoTo uscita  'ha applicato su una win unsupported
                        End If
                    Else
                        'device mancante
                        Dim str2() As String = {DeviceShortCode}
                        ' For a missing device, message 18 asks Yes or No. Yes starts the
                        ' device-choice loop, and No abandons the load.
                        RESOX = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.YesNo, 18, str2)
                        If RESOX = MsgBoxResult.Yes Then
                            'apro finestrella configurazione
                            Dim folderfullname As String = ""
                            ' Repeats until the chosen device file exists. Each pass clears the
                            ' shared Settings and passes in the calibration number, type and list
                            ' name. It then shows FrmDeviceChannel modally over the MDI form.
                            Do
                                DisplayState.Settings.DeviceFullPath = ""    'volutamente "" e non deviceFilePath
                                DisplayState.Settings.DeviceIndex = 0
                                DisplayState.Settings.DeviceFullName = ""
                                DisplayState.Settings.DeviceNumber = 0
                                DisplayState.Settings.DevicePath = ""
                                DisplayState.Settings.DeviceShortName = ""
                                DisplayState.Settings.DeviceDbName = ""
                                DisplayState.Settings.DeviceLoaded = False
                                DisplayState.Settings.DeviceOkFlag = True
                                DisplayState.Settings.CalibrationNumber = Dev_CalibrationNumber
                                DisplayState.Settings.CalibrationType = New DisplayState.SoftwareInfo(Dev_DescriptorName, Dev_Category)
                                DisplayState.Settings.ListTypeWording = stringaTableDaCaricare
                                DisplayState.Settings.IsDrawingBehaviour = False

                                ' TcpLaunched is forced True only while the dialog is shown, and
                                ' its previous value is put back right after.
                                Dim salvaDRAWING_BEHAVIOUR = MdiController.TcpLaunched
                                MdiController.TcpLaunched = True

                                ' PendingCount carries the slot index to the dialog.
                                DisplayState.PendingCount = winIdx
                                My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                                MdiController.TcpLaunched = salvaDRAWING_BEHAVIOUR

                                ' The dialog leaves DeviceShortName empty when no device was
                                ' chosen, and the load is then abandoned.
                                If DisplayState.Settings.DeviceShortName = "" Then
                                    DisplayState.FormStates(winIdx).StatoDatiModificati = False 'termino senza aver modificato qualcosa (esco senza aprire win              
                                    DisplayState.FormStates(winIdx).Loaded = False 'annullo il caricamento win!
                                    GoTo uscita
                                End If
                                ' Choosing a replacement device marks the window as changed. This
                                ' reaches StatoDatiModificati and the form's DataModified at the
                                ' end.
                                dataModified = True 'indico che è comunque cambiata

                                DisplayState.Settings.DeviceFullName = ""
                                DisplayState.Settings.DeviceNumber = 0
                                DeviceShortCode = DisplayState.Settings.DeviceShortName
                                folderfullname = MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceShortCode)

                                ' The existence check uses the path with CleanMultiDeviceSuffix
                                ' applied. When it fails, message 14 is shown and the loop asks
                                ' again.
                                If Not IO.File.Exists(LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(folderfullname)) Then
                                    CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 14, New String() {})
                                End If
                            Loop Until IO.File.Exists(LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(folderfullname))
                        Else
                            'esce senza mappare davvero!!
                            DisplayState.FormStates(winIdx).StatoDatiModificati = False 'termino senza aver modificato qualcosa (esco senza aprire win              
                            DisplayState.FormStates(winIdx).Loaded = False 'annullo il caricamento win!
                            GoTo uscita
                        End If
                    End If
                End If
                ' The path is resolved again from the current short code, which is either the
                ' stored one or the one chosen in the dialog.
                devicename = MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceShortCode)

                DisplayState.FormStates(winIdx).Base.DeviceShortName_base = DeviceShortCode
                DisplayState.FormStates(winIdx).Base.DeviceCompleFileName_full = devicename
                DisplayState.FormStates(winIdx).Base.CalibrationDescriptorName = Dev_DescriptorName
                ' Converts the stored 0-based calibration number to the 1-based index the base
                ' expects, so 0 is stored as 1.
                DisplayState.FormStates(winIdx).Base.ProgressiveMemoryMapCalibration1BasedIndex = Dev_CalibrationNumber + 1
                DisplayState.FormStates(winIdx).Base.CalibrationCategory = Dev_Category
                ' Runs once the descriptor, device and category fields of the base are filled.
                DisplayState.FormStates(winIdx).LoadCalibrationExtension()
                DisplayState.FormStates(winIdx).CalibrationListType = Dev_DescriptorType

                ' All further column checks and record reads act on CalibrationItems.
                myDb.ELVENODtbSetActiveTable("CalibrationItems")
                WinIndexInCommCollections = 0

                ' Each flag below is True when its column already existed. When a column has just
                ' been added, the record loop uses a per-type default instead of reading the empty
                ' value.
                DefMinIntervalExists = True
                If Not myDb.ELVENODtbTableFieldExists("MinimumSamplingInterval") Then
                    myDb.ELVENODtbTableAddField("MinimumSamplingInterval", 7, 0)
                    DefMinIntervalExists = False
                End If

                DefaultSampType = True
                If Not myDb.ELVENODtbTableFieldExists("SamplingType") Then
                    myDb.ELVENODtbTableAddField("SamplingType", 4, 0)
                    DefaultSampType = False
                End If

                DefaultGridVis = True
                If Not myDb.ELVENODtbTableFieldExists("GridIsVisible") Then
                    myDb.ELVENODtbTableAddField("GridIsVisible", 1, 0)
                    DefaultGridVis = False
                End If

                DefaultVis = True
                If Not myDb.ELVENODtbTableFieldExists("ThreeDChartIsVisible") Then
                    myDb.ELVENODtbTableAddField("ThreeDChartIsVisible", 1, 0)
                    DefaultVis = False
                End If

                DefaultDiametro = True
                If Not myDb.ELVENODtbTableFieldExists("ThreeDChartElevation") Then
                    myDb.ELVENODtbTableAddField("ThreeDChartElevation", 7, 0)
                    DefaultDiametro = False
                End If

                Default3DRot = True
                If Not myDb.ELVENODtbTableFieldExists("ThreeDChartRotation") Then
                    myDb.ELVENODtbTableAddField("ThreeDChartRotation", 7, 0)
                    Default3DRot = False
                End If

                TwoDSinhronized = True
                If Not myDb.ELVENODtbTableFieldExists("TwoDChartType") Then
                    myDb.ELVENODtbTableAddField("TwoDChartType", 4, 0)
                    TwoDSinhronized = False
                End If

                ' When TwoDChartSingleCurve is added here, the controls keep whatever initial
                ' value CtrlWinClass gives that property.
                nuovaWin = True
                If Not myDb.ELVENODtbTableFieldExists("TwoDChartSingleCurve") Then
                    myDb.ELVENODtbTableAddField("TwoDChartSingleCurve", 1, 0)
                    nuovaWin = False
                End If

                If myDb.ELVENODtbTableRecordsCount > 0 Then
                    myDb.ELVENODtbTableRecordsMoveFirst()
                    Do While Not myDb.ELVENODtbTableRecordsEof
                        ' Records whose list type is outside 103..105 are skipped and not counted.
                        ' A window of that kind ends with no controls.
                        If Dev_DescriptorType < 103 OrElse Dev_DescriptorType > 105 Then
                            'ho sbagliato flag categoria
                        Else
                            'inizio gestione dati controlli object dentro il contenitore
                            WinIndexInCommCollections = CShort(WinIndexInCommCollections + 1)

                            ' The collection key combines the slot index and the running number.
                            MKey = BuildTimestampedId(winIdx, WinIndexInCommCollections)
                            newCtrl = New CtrlWinClass With {
                                .MyKeyInCollection = MKey,
                                .windowindex = winIdx,
                                .tipo = Dev_DescriptorType,
                                .ID = WinIndexInCommCollections,
                                .OrdineScritturaPerLogStoreEChart = WinIndexInCommCollections,
                                .CtrlAggiornabile = True
                            }

                            newCtrl.VarAddressAndSize.VarSource.Type = CType(3, LandaVik.LorneNex.AddressType)

                            newCtrl.VarAddressAndSize.VarSource.FactoryName = myDb.ELVENODtbTableRecordSet("Name")
                            'assegna indirizzo logico e fisico alla variabile
                            If myDb.ELVENODtbTableFieldExists("Offset") Then
                                newCtrl.VarAddressAndSize.VarSource.CalibrationOffset = CInt(myDb.ELVENODtbTableRecordSet("Offset"))
                            End If

                            If myDb.ELVENODtbTableFieldExists("Size") Then
                                ' The same Size value is written into both indexed size
                                ' properties, using DisplayState.IsTooltipShown as the index.
                                newCtrl.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = CInt(myDb.ELVENODtbTableRecordSet("Size"))
                                newCtrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = CInt(myDb.ELVENODtbTableRecordSet("Size"))
                            End If

                            If DefMinIntervalExists Then
                                newCtrl.MinimumSamplingIntervalInSeconds = Val(myDb.ELVENODtbTableRecordSet("MinimumSamplingInterval"))
                            Else
                                ' Default interval for a newly added column: 0 seconds for type
                                ' 103 and 1 second for 104 and 105. For example, a 104 record gets
                                ' 1, which is then written back to the record as decimal text with
                                ' "." as separator.
                                Select Case Dev_DescriptorType
                                    Case 103
                                        newCtrl.MinimumSamplingIntervalInSeconds = 0
                                    Case 104, 105
                                        newCtrl.MinimumSamplingIntervalInSeconds = 1
                                End Select
                                myDb.ELVENODtbTableRecordSet("MinimumSamplingInterval") = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(newCtrl.MinimumSamplingIntervalInSeconds, 10, ".")
                            End If

                            If DefaultSampType Then
                                newCtrl.SamplingType = CType(CInt(Val(myDb.ELVENODtbTableRecordSet("SamplingType"))), LandaVik.LorneNex.SamplingTypes)
                            Else
                                ' Default sampling type for a newly added column: 0 for type 103
                                ' and -1 for 104 and 105. Only this default and the interval are
                                ' written back to the record.
                                Select Case Dev_DescriptorType
                                    Case 103
                                        newCtrl.SamplingType = CType(0, LandaVik.LorneNex.SamplingTypes)
                                    Case 104, 105
                                        newCtrl.SamplingType = CType(-1, LandaVik.LorneNex.SamplingTypes)
                                End Select
                                myDb.ELVENODtbTableRecordSet("SamplingType") = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(CInt(newCtrl.SamplingType), 10, ".")
                            End If

                            If DefaultGridVis Then
                                newCtrl.GridIsVisible = myDb.ELVENODtbTableRecordSet("GridIsVisible")
                            Else
                                ' Grid visibility defaults to off for single values and on for
                                ' curves and maps. This default is kept in memory only and is not
                                ' written to the record.
                                Select Case Dev_DescriptorType
                                    Case 103
                                        newCtrl.GridIsVisible = False
                                    Case 104, 105
                                        newCtrl.GridIsVisible = True
                                End Select
                            End If

                            If DefaultVis Then
                                newCtrl.ThreeDChartIsVisible = myDb.ELVENODtbTableRecordSet("ThreeDChartIsVisible")
                            Else
                                newCtrl.ThreeDChartIsVisible = False
                            End If

                            If DefaultDiametro Then
                                newCtrl.ThreeDChartElevation = Val(myDb.ELVENODtbTableRecordSet("ThreeDChartElevation"))
                            Else
                                ' A newly added elevation column gives type 105 an elevation of 38
                                ' and every other type 0. Rotation below follows the same rule
                                ' with -28.
                                If Dev_DescriptorType = 105 Then
                                    newCtrl.ThreeDChartElevation = 38
                                Else
                                    newCtrl.ThreeDChartElevation = 0
                                End If
                            End If

                            If Default3DRot Then
                                newCtrl.ThreeDChartRotation = Val(myDb.ELVENODtbTableRecordSet("ThreeDChartRotation"))
                            Else
                                If Dev_DescriptorType = 105 Then
                                    newCtrl.ThreeDChartRotation = -28
                                Else
                                    newCtrl.ThreeDChartRotation = 0
                                End If
                            End If

                            If TwoDSinhronized Then
                                newCtrl.TwoDChartType = myDb.ELVENODtbTableRecordSet("TwoDChartType")
                            Else
                                newCtrl.TwoDChartType = 0
                            End If
                            If nuovaWin Then
                                newCtrl.TwoDChartSingleCurve = myDb.ELVENODtbTableRecordSet("TwoDChartSingleCurve")
                            End If

                            ' Both flags are set on every new control, in this branch and in all
                            ' three XML loops.
                            newCtrl.CalibrationArray_First_Run = True
                            newCtrl.CalibrationArray_Reset_Layout = True

                            ' The item count drives the dotted-grid flag, the variable check, the
                            ' progress maximum and edit mode later on.
                            DisplayState.FormStates(winIdx).QuantitaOggettiFinestra += 1
                            ListOf_CHART_WIN.Add(WinIndexInCommCollections, newCtrl)

                            newCtrl.Dispose()
                        End If
                        myDb.ELVENODtbTableRecordsMoveNext()
                    Loop
                End If
            Else
                ' The XML branch first reads the summary from the resolved file. That call
                ' supplies the frozen and log flags, and a False result abandons the load.
                If GetConfigSummaryInfoFromFile02(dbNameSetAndVerified, frozen, logEnableXml) Then
                    DisplayState.FormStates(winIdx).Frozen = frozen
                    DisplayState.FormStates(winIdx).LogEnable = logEnableXml
                Else
                    DisplayState.FormStates(winIdx).StatoDatiModificati = False
                    DisplayState.FormStates(winIdx).Loaded = False
                    GoTo uscita
                End If

                Dim loadMessage As String
                Dim loadedPrograms As List(Of DisplayState.ProgramInfo)
                Dim missingPrograms As List(Of DisplayState.ProgramInfo)
                Dim rowCounter As Integer
                Dim xmlStream As FileStream = Nothing

                Try
                    ds_win = New DataSet
                    ' TryOpenFileStream is called repeatedly for as long as it returns True. Once
                    ' more than 5000 ms of clock ticks have passed, the error is logged and the
                    ' load is abandoned.
                    Dim openStart As Long = My.Computer.Clock.TickCount
                    While TryOpenFileStream(dbNameSetAndVerified, xmlStream, FileMode.Open, FileAccess.Read)
                        If My.Computer.Clock.TickCount - openStart > 5000 Then
                            GallaNor.EvneZa.InstantErrorLog("Device XML read - Can't open stream - file is locked:" & dbNameSetAndVerified, True)
                            DisplayState.FormStates(winIdx).StatoDatiModificati = False
                            DisplayState.FormStates(winIdx).Loaded = False
                            GoTo uscita
                        End If
                    End While

                    Dim xmlText As String
                    Dim xmlDoc As XmlDocument

                    Try
                        ' Failing to rewind the stream aborts the load after the stream is closed.
                        xmlStream.Position = 0
                    Catch ex As Exception
                        Try
                            xmlStream.Close()
                        Catch ex2 As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                            GallaNor.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbNameSetAndVerified, True)
                        End Try
                        DisplayState.FormStates(winIdx).StatoDatiModificati = False
                        DisplayState.FormStates(winIdx).Loaded = False
                        GoTo uscita
                    End Try

                    xmlText = ""
                    ' A frozen file is read as text and decrypted with the same key text used for
                    ' the password check. Otherwise it is read as UTF-8, which is code page 65001.
                    If frozen Then
                        xmlText = File.ReadAllText(dbNameSetAndVerified)
                        Dim theKey As Byte() = GallaNor.BriraLix.Cooler()
                        xmlText = ECTSCLibrary.StringCipher.DecryptUTF8(xmlText, LandaVik.StringModule.PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(theKey, 0, 100), False, False))
                    Else
                        xmlText = File.ReadAllText(dbNameSetAndVerified, System.Text.Encoding.GetEncoding(65001))
                    End If

                    xmlDoc = New XmlDocument
                    Try
                        ' Text that is not well-formed XML is logged, the stream is closed and the
                        ' load is abandoned.
                        xmlDoc.LoadXml(xmlText)
                    Catch ex As Exception
                        GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                        GallaNor.EvneZa.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & dbNameSetAndVerified, True)
                        Try
                            xmlStream.Close()
                        Catch ex2 As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                            GallaNor.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbNameSetAndVerified, True)
                        End Try
                        DisplayState.FormStates(winIdx).StatoDatiModificati = False
                        DisplayState.FormStates(winIdx).Loaded = False
                        GoTo uscita
                    End Try

                    Try
                        ' The parsed document becomes tables in ds_win. The stream is closed
                        ' whether or not ReadXml succeeds, and a ReadXml failure abandons the
                        ' load.
                        ds_win.ReadXml(New XmlNodeReader(xmlDoc))
                        Try
                            xmlStream.Close()
                        Catch ex As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                            GallaNor.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbNameSetAndVerified, True)
                        End Try
                    Catch ex As Exception
                        ds_win = Nothing
                        GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                        GallaNor.EvneZa.InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & dbNameSetAndVerified, True)
                        Try
                            xmlStream.Close()
                        Catch ex2 As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                            GallaNor.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbNameSetAndVerified, True)
                        End Try
                        DisplayState.FormStates(winIdx).StatoDatiModificati = False
                        DisplayState.FormStates(winIdx).Loaded = False
                        GoTo uscita
                    End Try
                Catch exOuter As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & exOuter.Message)
                    GallaNor.EvneZa.InstantErrorLog("Device XML read - Can't read db:" & dbNameSetAndVerified, True)
                    If xmlStream IsNot Nothing Then
                        Try
                            xmlStream.Close()
                        Catch ex2 As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex2.Message)
                            GallaNor.EvneZa.InstantErrorLog("Device XML read - can't close stream:" & dbNameSetAndVerified, True)
                        End Try
                    End If
                    DisplayState.FormStates(winIdx).StatoDatiModificati = False
                    DisplayState.FormStates(winIdx).Loaded = False
                    GoTo uscita
                End Try

                ' XML geometry is multiplied here and divided by the same factors when CrNewForm
                ' is called. Top and Height use DefaultColumnCount, while Left and Width use
                ' DefaultPageRows. With DefaultColumnCount = 15, a Top of 10 gives riga1 = 150,
                ' and CrNewForm receives 10 again.
                riga1 = CInt(ds_win.Tables("Main").Rows(0)("Top")) * MdiController.DefaultColumnCount
                colonna1 = CInt(ds_win.Tables("Main").Rows(0)("Left")) * MdiController.DefaultPageRows
                Larghezza1 = CInt(ds_win.Tables("Main").Rows(0)("Width")) * MdiController.DefaultPageRows
                Altezza1 = CInt(ds_win.Tables("Main").Rows(0)("Height")) * MdiController.DefaultColumnCount
                SmoVal = CInt(ds_win.Tables("Main").Rows(0)("SmoothingLevel"))

                ' LoadCalibrationEntry reads the window-level calibration data from ds_win, and a
                ' False result abandons the load.
                If Not LoadCalibrationEntry(ds_win, winIdx) Then
                    DisplayState.FormStates(winIdx).StatoDatiModificati = False
                    DisplayState.FormStates(winIdx).Loaded = False
                    GoTo uscita
                End If

                ' The message text and both program lists are shared across all three table loops.
                ' rowCounter also keeps counting across them. For example, 2 values and 3 curves
                ' give values keys 1-2, curves keys 3-5, and maps start at 6.
                loadMessage = ""
                loadedPrograms = New List(Of DisplayState.ProgramInfo)
                missingPrograms = New List(Of DisplayState.ProgramInfo)
                rowCounter = 0

                For Each valueRow As DataRow In ds_win.Tables("CalibrationValue").Rows
                    rowCounter += 1
                    WinIndexInCommCollections = rowCounter
                    MKey = BuildTimestampedId(winIdx, WinIndexInCommCollections)
                    ' In the XML branch, the control type comes from the table being read rather
                    ' than from a stored list type.
                    newCtrl = New CtrlWinClass With {
                        .MyKeyInCollection = MKey,
                        .windowindex = winIdx,
                        .tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE,
                        .ID = WinIndexInCommCollections,
                        .CtrlAggiornabile = True
                    }
                    LoadOrderAndPosition(valueRow, newCtrl)
                    LoadVariableFromRow(valueRow, newCtrl, loadedPrograms, missingPrograms, winIdx, loadMessage, "CalibrationValues")
                    ' The offset, interval and sampling type are read directly from each row
                    ' without an existence check.
                    newCtrl.VarAddressAndSize.VarSource.CalibrationOffset = CInt(valueRow("OffsetFromCalibrationStartAddress"))
                    newCtrl.MinimumSamplingIntervalInSeconds = CDbl(valueRow("MinimumSamplingInterval"))
                    newCtrl.SamplingType = CType(CInt(valueRow("SamplingType")), LandaVik.LorneNex.SamplingTypes)
                    ' Single values always have the chart options off.
                    newCtrl.GridIsVisible = False
                    newCtrl.ThreeDChartIsVisible = False
                    newCtrl.ThreeDChartElevation = 0
                    newCtrl.TwoDChartType = 0
                    newCtrl.TwoDChartSingleCurve = False
                    newCtrl.CalibrationArray_First_Run = True
                    newCtrl.CalibrationArray_Reset_Layout = True
                    DisplayState.FormStates(winIdx).QuantitaOggettiFinestra += 1
                    ListOf_CHART_WIN.Add(rowCounter, newCtrl)
                    newCtrl.Dispose()
                Next

                For Each curveRow As DataRow In ds_win.Tables("CalibrationCurve").Rows
                    rowCounter += 1
                    WinIndexInCommCollections = rowCounter
                    MKey = BuildTimestampedId(winIdx, WinIndexInCommCollections)
                    newCtrl = New CtrlWinClass With {
                        .MyKeyInCollection = MKey,
                        .windowindex = winIdx,
                        .tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA,
                        .ID = WinIndexInCommCollections,
                        .CtrlAggiornabile = True
                    }
                    LoadOrderAndPosition(curveRow, newCtrl)
                    LoadVariableFromRow(curveRow, newCtrl, loadedPrograms, missingPrograms, winIdx, loadMessage, "CalibrationValues")
                    newCtrl.VarAddressAndSize.VarSource.CalibrationOffset = CInt(curveRow("OffsetFromCalibrationStartAddress"))
                    newCtrl.MinimumSamplingIntervalInSeconds = CDbl(curveRow("MinimumSamplingInterval"))
                    newCtrl.SamplingType = CType(CInt(curveRow("SamplingType")), LandaVik.LorneNex.SamplingTypes)
                    ' Curves take grid visibility and the 2D settings from the row. Their 3D
                    ' settings are not set here.
                    newCtrl.GridIsVisible = CBool(curveRow("GridIsVisible"))
                    newCtrl.TwoDChartType = CInt(curveRow("TwoDChartType"))
                    newCtrl.TwoDChartSingleCurve = CBool(curveRow("TwoDChartSingleCurve"))
                    newCtrl.CalibrationArray_First_Run = True
                    newCtrl.CalibrationArray_Reset_Layout = True
                    DisplayState.FormStates(winIdx).QuantitaOggettiFinestra += 1
                    ListOf_CHART_WIN.Add(rowCounter, newCtrl)
                    newCtrl.Dispose()
                Next

                For Each mapRow As DataRow In ds_win.Tables("CalibrationMap").Rows
                    rowCounter += 1
                    WinIndexInCommCollections = rowCounter
                    MKey = BuildTimestampedId(winIdx, WinIndexInCommCollections)
                    newCtrl = New CtrlWinClass With {
                        .MyKeyInCollection = MKey,
                        .windowindex = winIdx,
                        .tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA,
                        .ID = WinIndexInCommCollections,
                        .CtrlAggiornabile = True
                    }
                    LoadOrderAndPosition(mapRow, newCtrl)
                    LoadVariableFromRow(mapRow, newCtrl, loadedPrograms, missingPrograms, winIdx, loadMessage, "CalibrationValues")
                    newCtrl.VarAddressAndSize.VarSource.CalibrationOffset = CInt(mapRow("OffsetFromCalibrationStartAddress"))
                    newCtrl.MinimumSamplingIntervalInSeconds = CDbl(mapRow("MinimumSamplingInterval"))
                    newCtrl.SamplingType = CType(CInt(mapRow("SamplingType")), LandaVik.LorneNex.SamplingTypes)
                    newCtrl.GridIsVisible = CBool(mapRow("GridIsVisible"))
                    ' Maps are the only items whose 3D visibility, elevation and rotation come
                    ' from the file.
                    newCtrl.ThreeDChartIsVisible = CBool(mapRow("ThreeDChartIsVisible"))
                    newCtrl.ThreeDChartElevation = CSng(mapRow("ThreeDChartElevation"))
                    newCtrl.ThreeDChartRotation = CSng(mapRow("ThreeDChartRotation"))
                    newCtrl.TwoDChartType = CInt(mapRow("TwoDChartType"))
                    newCtrl.TwoDChartSingleCurve = CBool(mapRow("TwoDChartSingleCurve"))
                    newCtrl.CalibrationArray_First_Run = True
                    newCtrl.CalibrationArray_Reset_Layout = True
                    DisplayState.FormStates(winIdx).QuantitaOggettiFinestra += 1
                    ListOf_CHART_WIN.Add(rowCounter, newCtrl)
                    newCtrl.Dispose()
                Next
            End If

            ' The dictionary is registered under the slot index. Later steps find the controls
            ' only through ControlCache.
            DisplayState.ControlCache.Add(winIdx, ListOf_CHART_WIN)

            'IMPOSTAZIONE SMOOTHING LEVEL WINDOW
            If SmoVal < 0 Then SmoVal = 0
            ' Clamps the smoothing level to the range 0..10, so 15 becomes 10 and -3 becomes 0.
            If SmoVal > 10 Then SmoVal = 10

            DisplayState.FormStates(winIdx).SmoothingLevel = SmoVal

            'finestra flag puntini 
            If DisplayState.FormStates(winIdx).QuantitaOggettiFinestra = 0 Or (DisplayState.FormStates(winIdx).stato_ultima_win_aperta And DisplayState.FormStates(winIdx).ultimo_dtb_aperto = dbNameSetAndVerified) Then
                DisplayState.FormStates(winIdx).Flag_disegna_puntini = True
            End If

            ' Positions and sizes are divided back by the factors used above. The window is shown
            ' only when CrNewForm returns True.
            If CrNewForm(winIdx, CInt(colonna1 / MdiController.DefaultPageRows), CInt(riga1 / MdiController.DefaultColumnCount), CInt(Larghezza1 / MdiController.DefaultPageRows), CInt(Altezza1 / MdiController.DefaultColumnCount), dummyIcon, fatherName, separatorName, percorso, False, embedded) Then
                DisplayState.DisplayForms(winIdx).ShowWindow()
            End If

            If DisplayState.FormStates(winIdx).QuantitaOggettiFinestra > 0 Then
                Dim lista_mancanze As List(Of String) = New List(Of String)
                Dim errorRingToLoadNowFlag As Boolean
                ' LoadCalibrationVariables fills lista_mancanze and the error flag by reference
                ' and returns whether the calibration data is complete.
                DisplayState.FormStates(winIdx).CompletamentoDatiCalibrazioneFlag = DisplayState.DisplayForms(winIdx).LoadCalibrationVariables(lista_mancanze, errorRingToLoadNowFlag)
                If DisplayState.FormStates(winIdx).CompletamentoDatiCalibrazioneFlag = False Then

                    ' Message 501 is shown only when the error flag is set. The window is torn
                    ' down either way.
                    If errorRingToLoadNowFlag Then
                        Dim sAppo(-1) As String
                        CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 501, sAppo)
                    End If

                    'selecting all controls
                    If DisplayState.ControlCache.ContainsKey(winIdx) Then
                        ' All cached controls are marked selected so that RemoveSelectedControls
                        ' removes every one before the window is reset and closed.
                        For Each unControl As CtrlWinClass In DisplayState.ControlCache(winIdx).Values
                            unControl.Selected = True
                        Next
                    End If

                    DisplayState.DisplayForms(winIdx).RemoveSelectedControls()
                    DisplayState.DisplayForms(winIdx).ResetWindow(True)
                    DisplayState.DisplayForms(winIdx).CloseWindow() 'win salvata fittiziamente
                    DisplayState.FormStates(winIdx).StatoDatiModificati = False
                    DisplayState.FormStates(winIdx).Loaded = False 'annullo il caricamento win!                  
                    GoTo uscita
                End If
            End If

            ' Communication is enabled and the slots refreshed only after the variables have been
            ' found complete.
            EnableControlsCommunication(winIdx)
            RefreshCommunicationSlots(winIdx)

            ' When DisplayState.IsTooltipShown is True, device status is checked here and all
            ' controls are read again after placement.
            If DisplayState.IsTooltipShown Then BitSequenceHelper.CheckAllDevicesStatus()

            MainModule.SetProgressValue(0)
            ' The progress bar runs from 0 to the item count while controls are placed.
            MainModule.SetProgressMaximum(DisplayState.FormStates(winIdx).QuantitaOggettiFinestra)

            MdiController.MdiForm.pazienza.Visible = True

            numEvalProgressLastTick = 0
            tstart = My.Computer.Clock.TickCount

            If DisplayState.ControlCache.ContainsKey(winIdx) Then
                For Each unWin In DisplayState.ControlCache(winIdx).Values
                    Dim fatalerror As Boolean = False

                    ' Each control is placed in the order of the cached dictionary. Any fatal
                    ' error stops the whole load.
                    DisplayState.DisplayForms(winIdx).PlaceControl(True, unWin, -1, fatalerror, True, True, False)
                    Dim tscorrente As Long
                    If fatalerror Then
                        Dim nome() As String = {""}
                        ' The message depends on the list type from the database. The XML branch
                        ' never sets stringaTableDaCaricare, so its failures reach Case Else and
                        ' show message 54.
                        Select Case stringaTableDaCaricare
                            Case "CalibrationValues"
                            Case "CalibrationCurves"
                                CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 52, nome)
                            Case "CalibrationMaps"
                                CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 53, nome)
                            Case Else
                                CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 54, nome)
                        End Select

                        'selecting all controls
                        If DisplayState.ControlCache.ContainsKey(winIdx) Then
                            ' As with incomplete variables, every control is selected and removed
                            ' before the window closes and the load is abandoned.
                            For Each unControl As CtrlWinClass In DisplayState.ControlCache(winIdx).Values
                                unControl.Selected = True
                            Next
                        End If

                        DisplayState.DisplayForms(winIdx).RemoveSelectedControls()
                        DisplayState.DisplayForms(winIdx).CloseWindow()

                        DisplayState.FormStates(winIdx).StatoDatiModificati = False
                        DisplayState.FormStates(winIdx).Loaded = False

                        GoTo uscita
                    End If

                    ' The count never goes past the item total, so the progress value stays within
                    ' the maximum set above.
                    If numEvalProgressLastTick < DisplayState.FormStates(winIdx).QuantitaOggettiFinestra Then
                        numEvalProgressLastTick += 1
                    End If

                    tscorrente = My.Computer.Clock.TickCount
                    ' The bar is refreshed at most once per 200 ms of ticks, and the final value
                    ' is set once after the loop.
                    If tscorrente - tstart > 200 Then 'aggiornamento contatore non troppo frequente
                        MainModule.SetProgressValue(numEvalProgressLastTick)
                        tstart = tscorrente
                    End If
                Next
            End If

            ' Forces the bar to full, whatever the last throttled update showed.
            MainModule.SetProgressValue(MainModule.GetProgressMaximum())

            DisplayState.DisplayForms(winIdx).SetWindowState(FormWindowState.Normal)
            DisplayState.DisplayForms(winIdx).SetDocumentName(percorso)

            ShowSplashLogo(True)

            'inizializzare il flag di modifica abilitata
            DisplayState.FormStates(winIdx).Modifica_Abilitata = False

            ' Learn state is refreshed only when the window holds at least one control.
            If DisplayState.FormStates(winIdx).QuantitaOggettiFinestra > 0 Then RefreshLearnState()

            DisplayState.FormStates(winIdx).FormWineditorPrimoResize = True

            If DisplayState.IsTooltipShown Then DisplayState.DisplayForms(winIdx).ReadAllControls("", False)

            If DisplayState.FormStates(winIdx).QuantitaOggettiFinestra = 0 Or (DisplayState.FormStates(winIdx).stato_ultima_win_aperta And DisplayState.FormStates(winIdx).ultimo_dtb_aperto = dbNameSetAndVerified) Then
                'se non ci sono controlli nella window. e' sempre attiva la modifica
                DisplayState.FormStates(winIdx).Modifica_Abilitata = True
            End If

            ' The database name is stored only after the comparison above, which therefore sees
            ' the value held before this load.
            DisplayState.FormStates(winIdx).ultimo_dtb_aperto = dbNameSetAndVerified

            ' The toggle runs only when editing was enabled, and then only when SD_ManagerLog is
            ' off or the window is frozen.
            If Not hMt90rerO9e4DGddxWvK.ManageAuthorizations.SD_ManagerLog Or DisplayState.FormStates(winIdx).Frozen Then
                If DisplayState.FormStates(winIdx).Modifica_Abilitata Then
                    DisplayState.DisplayForms(winIdx).ToggleEditMode()
                End If
            End If

            If Path.GetExtension(dbNameSetAndVerified).ToUpper() = ".CDB" Then
                ' Saving keeps any columns and defaults written during the .CDB read.
                myDb.ELVENODtbSave()
            End If

            ' True only when a replacement device was chosen in the dialog.
            DisplayState.FormStates(winIdx).StatoDatiModificati = dataModified

            ' Receives the undivided coordinates, so XML values arrive still scaled by the factors
            ' above.
            DisplayState.DisplayForms(winIdx).ResizeWindow(Replicated, colonna1, riga1, Larghezza1, Altezza1, True)

            MdiController.MdiForm.pazienza.Visible = False

            normalizationf = 1.0F
            ' Because And evaluates both operands, ComputeFitRatio is called whether or not the
            ' window is frozen.
            If Not DisplayState.FormStates(winIdx).Frozen And DisplayState.DisplayForms(winIdx).ComputeFitRatio(True, False, normalizationf) Then
            End If

            ' Copies the modified state to the form so that it matches the slot record.
            DisplayState.DisplayForms(winIdx).DataModified = DisplayState.FormStates(winIdx).StatoDatiModificati

            ' Set only here, at the end of a full load.
            DisplayState.FormStates(winIdx).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True

            ' Reaching this line is the only way the function returns the slot instead of -1.
            winIndex = winIdx

            DisplayWorkspaceModule.RedrawWorkspace()
            RefreshCalibrationPassage(winIdx)
            DisplayState.DisplayForms(winIdx).RefreshStatus(False)

' Reached both by every abort after the global flags were changed and by the success path, so the
' restore steps below always run once loading has begun.
uscita:
            UpdateCommandVisibility()
            ' The database object is disposed for .CDB loads. For XML loads only the DataSet
            ' reference is dropped.
            If Path.GetExtension(dbNameSetAndVerified).ToUpper() = ".CDB" Then
                myDb.Dispose()
            Else
                ds_win = Nothing
            End If

            ' Unlocks the display and restores the remote-session and polling flags saved before
            ' loading, then resets the cursor.
            DisplayState.IsLocked = False
            MdiController.IsRemoteSessionOpen = oldDisplayListenActivation
            MainModule.PollingActive = oldDisplayChannelConsistCheckingFlag
            Cursor.Current = Cursors.Default

            ' Returns the slot index after a full load and -1 after any abort.
            Return winIndex
        End Function

    End Module
End Namespace
