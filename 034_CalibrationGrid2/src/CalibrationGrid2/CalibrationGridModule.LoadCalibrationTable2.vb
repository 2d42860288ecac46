' Loads calibration table 1 of the selected device into the calibration editor at index e, and
' does nothing unless the session is online. It reads the device database into a DataSet, checks
' its version, and copies format, page size, buffer, read-only and address settings from the first
' loadable MemoryMap row into BasicCalibrationInfo. It then checks the table password when one is
' required, reads the table name, date and time from the device, and sizes the calibration byte
' array. After that it loads the descriptor, fills the editor labels and menus, and sends a
' calibration update. Each failure focuses the editor and returns early, and every exit path
' disposes the DataSet.
Imports System.IO
Imports App.Data
Imports App.State
Imports CalibrationEditorCore
Imports ECTDbClassLibrary
Imports GallaNor

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' e indexes both ApplicationState.Calibrations and ApplicationState.CalibrationEditors, and
    ''' the same index is passed to every helper. The method returns no value and works only through
    ''' the shared state and the editor controls.
    ''' </summary>
    Public Sub LoadCalibrationTable2(ByVal e As Integer)
        ' questa sub apre solo la tabella FORZATAMENTE TABELLA 1 di default

        If Not CalibrationSession.IsOnline Then Return

        ' The device database DataSet is read by most later steps, so it stays open until an exit
        ' point disposes it.
        Dim SavedFirstLoadTable As DataSet = New DataSet()
        Dim SavedOK As Boolean
        Dim CurrentLoadOK As Boolean = False
        Dim codici_disponibili As Boolean = False
        Dim calibfilestring As String = ""
        Dim DatabaseIsEncrypted As Boolean = False
        Dim password_was_present As Boolean = False
        Dim DataString As String
        Dim LoadOnly As DataRow()
        Dim calibrationdevicename As String
        Dim FieldContenent As String
        Dim ContenutoCampoMapDcpEE As String
        Dim IndirizzoAssolutoMappa As AddressS
        Dim EditableTable As DataTable
        Dim PwOK As Boolean
        Dim descrittore As OggettoDescrittoreClassFromDatabase
        Dim IndirizzoMap As AddressS
        Dim nome_table As String
        Dim data_table As String
        Dim ora_table As String
        Dim TableExists As Boolean
        Dim dummybool As Boolean
        Dim DescriptorFlag As Boolean

        ' MyRead_DEVICE_MACRO returns a Boolean that gates the whole load. The DataSet, encryption
        ' flags and signature string passed to it are read afterwards as the loaded database
        ' state. The device name has its multi-device suffix removed before the read.
        If ApplicationState.Calibrations(e).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, SavedFirstLoadTable, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName), SavedOK, CurrentLoadOK, codici_disponibili, calibfilestring, (Not StartupModule.DeviceAlterFlag), DatabaseIsEncrypted, password_was_present, False, True) Then

            ' If the version check fails, nothing is changed and control falls through to the
            ' final Dispose.
            If AppOptions.CalibrationManager.CheckDatabaseVersion(SavedFirstLoadTable, False) Then

                ' The table type is fixed to 1, matching the forced table 1 loaded below.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1

                If CalibrationSession.IsOnline Then
                    ' The device toolbar is disabled while form communication is set up. It is
                    ' then restored to its previous state rather than forced on, so a toolbar that
                    ' was already disabled stays disabled.
                    Dim WasEnabled As Boolean = My.Forms.MainForm.MainToolStripDev.Enabled
                    My.Forms.MainForm.MainToolStripDev.Enabled = False
                    CalibrationEditor.CalibrationHelpers.InitFormCommunication(e, False)
                    My.Forms.MainForm.MainToolStripDev.Enabled = WasEnabled
                End If

                ApplicationState.Calibrations(e).BasicCalibrationInfo.CalibrationCategory = LandaVik.LorneNex.SoftwareCategory.calibration
                ' Trimming dots from ".ECF" stores "ECF", which fits the property's no-leading-dot
                ' naming.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.CalibrationExtensionWithoutStartingDot = ".ECF".Trim(New Char() {"."c})


                ' These flags are set here from the first read and overwritten later from
                ' GetDevice_IsEncrypted.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DatabaseIsEncrypted
                ApplicationState.Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = password_was_present

                ApplicationState.Calibrations(e).device_della_calibrazione_signatureValue = calibfilestring
                ' The selected device path becomes the device of the calibration, alongside its
                ' signature string.
                ApplicationState.Calibrations(e).Device_della_calibrazione_fullPathDeviceName = ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName


                ' DataString starts as the descriptor's custom extension without dots. Whatever it
                ' holds after the default-extension lookup is stored back with a leading dot and
                ' in upper case.
                DataString = ApplicationState.Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot.Trim(New Char() {"."c})
                ECTDbClassLibrary.ZenbeDor.GetDefaultCalibrationExtensionBasedOnDescriptorName(SavedFirstLoadTable, LandaVik.LorneNex.SoftwareCategory.calibration, ApplicationState.Calibrations(e).descriptorName, DataString)
                ApplicationState.Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot = LandaVik.FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(DataString)
                ' LoadOnly starts empty and ct starts fresh, so the rows and counts read below
                ' come only from this database's MemoryMap table.
                LoadOnly = New DataRow() {}

                Dim ct As New CalibrationTypeCount()


                ' The calibration-category rows of MemoryMap are sorted into LoadOnly, and the
                ' counts go into ct. Later steps read only LoadOnly(0).
                ApplicationState.Calibrations(e).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(SavedFirstLoadTable.Tables("MemoryMap"), LandaVik.LorneNex.SoftwareCategory.calibration,
                        "", LoadOnly, ct)


                ' calibrationdevicename is cleared before the settings load. Afterwards it is the
                ' device key for the ECTCommObj calls and becomes BasicCalibrationInfo.Devicename.
                calibrationdevicename = ""

                DeviceSettings.DeviceSettingsLoader.LoadDeviceSettings(e, SavedFirstLoadTable, DatabaseIsEncrypted,
                     calibrationdevicename, ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName)


                ' se non ci sono templates o tabelle editabili non va avanti

                If ct.DownloadableCalibrationCount = 0 Then

                    ' With no downloadable calibration there is nothing to open, so focus returns
                    ' to the editor and the method exits without showing a message.
                    FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))


                    SavedFirstLoadTable.Dispose()

                    Return

                End If


                ' The first loadable row decides editability. A non-editable table also resets the
                ' calibration view before exiting.
                If Not Convert.ToBoolean(LoadOnly(0)("EditableCalibration")) Then

                    FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))
                    SavedFirstLoadTable.Dispose()
                    AppOptions.CalibrationManager.ResetCalibrationView(e)
                    Return
                End If

                ' The ELF orientation comes from the device entry that the loaded settings named.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(calibrationdevicename).ElfOriented
                FieldContenent = ApplicationState.Calibrations(e).ECTCommObj.GetMapSwitchFieldContent(SavedFirstLoadTable)
                ApplicationState.Calibrations(e).BasicCalibrationInfo.CalibrationOpenerFieldContent = FieldContenent

                ' The raw map field content is kept here for the password decision below.
                ContenutoCampoMapDcpEE = ApplicationState.Calibrations(e).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(SavedFirstLoadTable)

                ' The static table start address is looked up on the device. The device path used
                ' for that lookup is recorded, so later code can tell which device the address
                ' belongs to.
                IndirizzoAssolutoMappa = ApplicationState.Calibrations(e).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, calibrationdevicename, False, True)
                ApplicationState.Calibrations(e).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName

                If Not IndirizzoAssolutoMappa.IsOK Then

                    FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))

                    ' A communication-problem message with no detail text is shown before the
                    ' DataSet is released.
                    ApplicationState.Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(calibrationdevicename, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)


                    SavedFirstLoadTable.Dispose()
                    Return
                End If

                EditableTable = SavedFirstLoadTable.Tables("MemoryMap")

                ' Binary_Format and ReadOnly are optional columns. A database without them gets
                ' False.
                If LoadOnly(0).Table.Columns.Contains("Binary_Format") Then
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.Binary_Format = CBool(LoadOnly(0)("Binary_Format"))
                Else
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.Binary_Format = False
                End If


                ' GESTIONE DD_PAGE_SIZE
                Dim pausa_flag As Boolean = False
                ' The page size helper also reports a pause flag, which is kept alongside the page
                ' size.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.DD_PageSize = ECTDbClassLibrary.ZenbeDor.PageSizeFromOpenedDatabase(LoadOnly(0), "", pausa_flag)
                ApplicationState.Calibrations(e).BasicCalibrationInfo.PausaFlag = pausa_flag
                ' FINE GESTINE DD_PAGE_SIZE
                ApplicationState.Calibrations(e).BasicCalibrationInfo.MaxDownloadBuffer = CInt(LoadOnly(0)("MaxDownloadBuffer"))

                ' A missing ReadOnly column means the table is treated as writable.
                If LoadOnly(0).Table.Columns.Contains("ReadOnly") Then
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = CBool(LoadOnly(0)("ReadOnly"))
                Else
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = False
                End If


                ' nuova ricerca della tabella 1
                ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1 =
                ApplicationState.Calibrations(e).ECTCommObj.Get_XA_AMMStartAddress(CalibrationSession.IsOnline, calibrationdevicename, LoadOnly(0), "XA_AMMStartAddress")


                ' The selected-table address is a clone of the table 1 start, so later changes to
                ' one address object do not alter the other.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata = CType(ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1.Clone(), AddressS)


                ' The byte update delay is widened to Long before it is stored.
                ApplicationState.Calibrations(e).BasicCalibrationInfo.DD_ByteUpdateDelay = CLng(ECTDbClassLibrary.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(LoadOnly(0), ""))
                ' An unfound table 1 start address aborts the load with a detailed error message
                ' looked up in the resource database.
                If Not ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK Then ' indirizzo non trovato

                    FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))

                    ApplicationState.Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(calibrationdevicename, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, EvneZa.VoceDiDatabaseMenu(StartupModule.ResourceDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", ApplicationState.LanguageCode, Nothing), False)

                    SavedFirstLoadTable.Dispose()
                    Return
                End If

                ' CheckEuroCondition decides whether a table password is required. It is also
                ' given mapDcpOrLegacyDefaultAddress, which is then validated before any password
                ' check runs.
                ApplicationState.Calibrations(e).Parola_richiesta =
                      ApplicationState.Calibrations(e).ECTCommObj.CheckEuroCondition(LoadOnly(0), calibrationdevicename, EvneZa.GetMapDcpOrLegacyDefault(ContenutoCampoMapDcpEE), ApplicationState.Calibrations(e).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress)


                If ApplicationState.Calibrations(e).Parola_richiesta Then
                    ' A required password with an invalid address exits silently, with no message.
                    If Not ApplicationState.Calibrations(e).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.IsOK() Then


                        FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))


                        SavedFirstLoadTable.Dispose()
                        Return
                    End If
                End If

                ' PwOK becomes True only after a successful password check. It is the second way
                ' past the gate below.
                PwOK = False
                If ApplicationState.Calibrations(e).Parola_richiesta Then

                    Dim PWCorrect, CalibrationPasswordHasChanged, DefaultPasswordExists As Boolean

                    PWCorrect = False
                    CalibrationPasswordHasChanged = False
                    DefaultPasswordExists = False

                    ' The password is checked against table number 1 at the map address. On
                    ' success the map is opened as table 1 with the original switch field content.
                    If StartupModule.ActiveCalibrationModifier.Check_Parola_Tabelle(My.Forms.MainForm.Text, True, ApplicationState.Calibrations(e).ECTCommObj, calibrationdevicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.ReadOnlyAddressValue, CShort(1), StartupModule.ResourceDataSet, ApplicationState.LanguageCode, False, PWCorrect, CalibrationPasswordHasChanged, DefaultPasswordExists) Then
                        PwOK = True
                        ApplicationState.Calibrations(e).ECTCommObj.ApriMappa(calibrationdevicename, FieldContenent, 1, CalibrationSession.IsOnline)

                        If CalibrationPasswordHasChanged Then
                            ' A changed password is announced to the calibration window under the
                            ' calibration category and table 1.
                            LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(LandaVik.LorneNex.SoftwareCategory.calibration, 1, CalibrationMessaging.CalibrationBridge.GetCalibrationWindowName())
                        End If
                    Else
                        ' On a failed check the method returns when the password was correct or a
                        ' default password exists. In the other case PwOK stays False, the gate
                        ' below skips the load, and only the final Dispose runs.
                        If PWCorrect Or DefaultPasswordExists Then
                            FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))
                            SavedFirstLoadTable.Dispose()
                            Return
                        End If
                    End If
                End If

                ' Not binds tighter than Or, so this reads (password not required) Or PwOK.
                If Not ApplicationState.Calibrations(e).Parola_richiesta Or PwOK Then

                    descrittore = New OggettoDescrittoreClassFromDatabase

                    ' IndirizzoMap works on a copy, so advancing it below leaves the stored
                    ' selected-table address unchanged.
                    IndirizzoMap = CType(ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone(), AddressS)
                    Dim special_tab_name As String
                    Dim numero_assoluto_by_tab As Integer

                    special_tab_name = ""
                    numero_assoluto_by_tab = 0
                    Dim oldBusy As Boolean
                    ' When the calibration descriptor is found, IndirizzoMap moves to the name
                    ' field and the field length is taken from the descriptor. When it is not
                    ' found, the length is 0 and the name is not read from the device.
                    If CalibrationTreeView.CalibrationTreeBuilder.TrySelectCalibration(SavedFirstLoadTable, LandaVik.LorneNex.SoftwareCategory.calibration, e, IndirizzoMap, "", descrittore, oldBusy) Then
                        ' The sum is done in Decimal and then converted to UInt64. For example, a
                        ' start of 4096 plus byte_inizio 16 gives 4112. A result outside the
                        ' UInt64 range would make Convert.ToUInt64 throw.
                        IndirizzoMap.SetAddress(Convert.ToUInt64(CDec(IndirizzoMap.ReadOnlyAddressValue) + descrittore.byte_inizio.QByte))


                        numero_assoluto_by_tab = descrittore.lunghezza_in_bytes.QByte

                    Else
                        numero_assoluto_by_tab = 0
                    End If
                    ' oldBusy is checked whether or not the selection succeeded, and it aborts the
                    ' load without a message.
                    If oldBusy Then

                        FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))


                        SavedFirstLoadTable.Dispose()
                        Return

                    End If

                    ' data e ora tabella
                    nome_table = ""
                    data_table = ""
                    ora_table = ""

                    ' legge il nome della tabella
                    If numero_assoluto_by_tab > 0 Then
                        ' This reads numero_assoluto_by_tab bytes at the name address as a string.
                        ' The string is then split into name, date and time parts, and a failed
                        ' read shows message 176 with the device name.
                        If ApplicationState.Calibrations(e).ECTCommObj.SCO_ReadSWNAmeString(CalibrationSession.IsOnline, calibrationdevicename, IndirizzoMap.ReadOnlyAddressValue, numero_assoluto_by_tab, special_tab_name) Then
                            TalvaLor.CalibrationModule.IsolaPartiNomeTabella(special_tab_name, nome_table, data_table, ora_table)
                        Else
                            FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))
                            App.Messages.GeneralUtilities.ShowMessageBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 176, New String() {ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename})
                            SavedFirstLoadTable.Dispose()
                            Return
                        End If
                    Else
                        ' With no name field, the literal "1" is split instead, so the labels
                        ' still get values.
                        special_tab_name = "1"
                        TalvaLor.CalibrationModule.IsolaPartiNomeTabella(special_tab_name, nome_table, data_table, ora_table)
                    End If


                    ' An empty name part means no table name was found. That result is passed to
                    ' the descriptor editing step as TableExists.
                    TableExists = (nome_table <> "")
                    Dim AddressByte As Integer = 0

                    dummybool = False
                    ' The table length in bytes comes from the start, stop and size fields of the
                    ' first row. A failure disposes the DataSet and then shows message 175.
                    If ApplicationState.Calibrations(e).ECTCommObj.GetLunghezzaTabella(CalibrationSession.IsOnline, LoadOnly(0), calibrationdevicename, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", AddressByte, dummybool) Then
                        ApplicationState.Calibrations(e).memorySize = AddressByte
                    Else
                        FocusHelpers.FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(e))

                        SavedFirstLoadTable.Dispose()
                        App.Messages.GeneralUtilities.ShowMessageBox(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 175, New String() {})
                        Return

                    End If

                    ' A negative selected-table start address is reset with Initialize, and
                    ' non-negative addresses are kept as they are.
                    If ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue >= 0 Then
                    Else
                        ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                    End If


                    ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename = calibrationdevicename

                    ' The encryption and password flags are read again for the selected device
                    ' path, replacing the values stored earlier.
                    ApplicationState.Calibrations(e).CalibJalvaNoObj.GetDevice_IsEncrypted(ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName, DatabaseIsEncrypted, password_was_present)
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DatabaseIsEncrypted
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = password_was_present

                    ' The memory map calibration index is 1-based, so 1 is the first calibration,
                    ' which matches table 1.
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = 1

                    ' The opener field content was needed only for opening the map, so it is
                    ' cleared once the table is loaded.
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.CalibrationOpenerFieldContent = ""


                    ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.Initialize()

                    ' Animation channels 0, 1 and 2 each get the device's base measurement set and
                    ' a cleared variable source.
                    ApplicationState.Calibrations(e).CanaliAnimazioni(0).DbMisBasePuro_set(calibrationdevicename)

                    ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()

                    ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_set(calibrationdevicename)

                    ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()

                    ApplicationState.Calibrations(e).CanaliAnimazioni(2).DbMisBasePuro_set(calibrationdevicename)
                    ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

                    ' The array only grows, and ReDim Preserve keeps the existing bytes. For
                    ' example, AddressByte 512 with UBound 255 resizes it to 0..511. A larger
                    ' array keeps its size, while num_bytes_tabella records the real length.
                    If UBound(ApplicationState.Calibrations(e).Calibration_0based_Array, 1) < AddressByte - 1 Then
                        ReDim Preserve ApplicationState.Calibrations(e).Calibration_0based_Array(AddressByte - 1)
                    End If
                    ApplicationState.Calibrations(e).BasicCalibrationInfo.num_bytes_tabella = AddressByte

                    ' The descriptor tree is marked as not loaded before the descriptor is edited
                    ' and read.
                    ApplicationState.Calibrations(e).AlberoDescrittoreCaricato = False

                    ' The editor fields, checksum and grid are filled only when descriptor editing
                    ' succeeds. The menu updates after this block run in either case.
                    If AppOptions.CalibrationManager.EditCalibrationDescriptor(SavedFirstLoadTable, e, TableExists, DescriptorFlag) Then
                        AppOptions.CalibrationManager.ReadCalibrationDescriptor(SavedFirstLoadTable, e)

                        ApplicationState.Calibrations(e).NomeInCalibrazione = nome_table
                        ApplicationState.Calibrations(e).DataInCalibrazione = data_table
                        ApplicationState.Calibrations(e).OraInCalibrazione = ora_table

                        ' The index label shows "1" because this method always loads table 1.
                        ApplicationState.CalibrationEditors(e).CalibrationIndex.Text = "1"

                        ApplicationState.CalibrationEditors(e).DeviceName.Text = Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName)

                        ApplicationState.CalibrationEditors(e).NOME_LABEL.Text = ApplicationState.Calibrations(e).NomeInCalibrazione

                        ' The date label joins the formatted table date and the raw time part with
                        ' a space.
                        ApplicationState.CalibrationEditors(e).DATA_LABEL.Text =
                            ApplicationState.Calibrations(e).FormattaData(ApplicationState.Calibrations(e).DataInCalibrazione) & " " & ApplicationState.Calibrations(e).OraInCalibrazione


                        ApplicationState.CalibrationEditors(e).DEVICESCELTO.Visible = True

                        ApplicationState.CalibrationEditors(e).INFOTABELLACARICATA.Visible = True
                        ' Saving to file is disabled while the calibration is still marked
                        ' NewToBeSaved.
                        ApplicationState.CalibrationEditors(e).Savetofilemenu2.Enabled = Not ApplicationState.Calibrations(e).NewToBeSaved
                        ApplicationState.CalibrationEditors(e).Closemenu2.Visible = True
                        AppOptions.CalibrationManager.UpdateReadOnlyState(e)

                        Dim special_descriptor As New OggettoDescrittoreClassFromDatabase
                        Dim SelectedField_0based As Integer
                        Dim ProToCallLineNumber_0based As Integer

                        ' ReadChecksum fills the special descriptor and the 0-based line number.
                        ' ShowChecksumLabel then reads both, so the two calls must stay in this
                        ' order.
                        ReadChecksum(e, special_descriptor, SelectedField_0based, ProToCallLineNumber_0based, False)
                        ShowChecksumLabel(e, special_descriptor, ProToCallLineNumber_0based)

                        CalibrationGrid.GridCalibration.ReorderObjectsAndReport(e, True, False)

                        ApplicationState.CalibrationEditors(e).ValutaCompare()
                        ' Each successful load gets a new editing GUID.
                        ApplicationState.Calibrations(e).CalibrationEditingGUID = System.Guid.NewGuid.ToString
                        App.Security.CalibrationWindowManager.ResetDeviceTree(e)


                        ' The other calibration windows are told about the newly loaded table.
                        CalibrationMessaging.CalibrationBridge.SendCalibrationUpdate(e, False, 1000, 0UL, 0)

                    End If

                    ' The menus are refreshed whenever the password gate was passed, even when
                    ' descriptor editing returned False.
                    App.MenuLocalization.MenuLocalizer.UpdateMainMenuState()
                    App.MenuLocalization.MenuLocalizer.LocalizeCalibrationMenus(e)
                    App.MenuLocalization.MenuLocalizer.UpdateCalibrationMenus()

                End If

            End If
        End If

        ' This Dispose covers the fall-through paths: a failed device read, a failed version
        ' check, a failed password gate and a completed load. The early returns dispose the
        ' DataSet themselves.
        SavedFirstLoadTable.Dispose()

    End Sub


End Module
End Namespace
