' Loads one calibration table from a connected device into the shared
' ApplicationState.Calibrations(DevIndex) entry and its editor, with the table chosen by a 1-based
' position among the memory-map rows the device database returns. The single Sub runs only online.
' It reads the device database into a temporary DataSet and checks its version. It then resolves
' the static table start address, the selected row's start address, the password condition, the
' table length and an optional name string read from device memory. Only after all of these pass
' does it load the descriptor and refresh the editor, checksum, tree and menus. Every early exit
' after the read focuses the editor and disposes the DataSet, and most also reset the calibration
' view.
Imports System.ComponentModel
Imports LandaVik
Imports Nevron.System
Imports ZalreTra
Imports System.IO
Imports Nevron.Chart
Imports AlsaVoAC
Imports Nevron.Chart.WinForm
Imports Nevron.Presentation
Imports TorriRix
Imports DevComponents.TreeGX
Imports ECTDbClassLibrary
Imports VallaLin
Imports ExpandableGridView
Imports GallaNor
Imports ECTSBUILibrary
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports System.Text
Imports DevComponents.DotNetBar.Schedule
Imports ECTTabOrder
Imports System.Xml.Schema
Imports TalvaLor
Imports App.Data
Imports App.Messages
Imports App.MenuLocalization
Imports App.Security
Imports App.State
Imports AppOptions
Imports CalibrationEditor
Imports CalibrationEditorCore
Imports CalibrationGrid
Imports CalibrationMessaging
Imports CalibrationTreeView
Imports DeviceSettings
Imports FocusHelpers

Namespace CalibrationGrid2
Partial Friend Module CalibrationGridModule


    ''' <summary>
    ''' Verifica se la tabella è readOnly oppure se serve la password.
    ''' Verifica se il device è presente nella tabella MemoryMap
    ''' della struttura Dataset e se contiene almeno predefinedCalibrationPosition1BasedIndex elementi
    ''' </summary>
    Public Sub LoadCalibrationTable(ByVal DevIndex As Integer, ByVal predefinedCalibrationPosition1BasedIndex As Integer)
        ' Offline sessions return at once, before any DataSet is created or any calibration state
        ' is touched.
        If Not CalibrationSession.IsOnline Then
            Exit Sub
        End If

        ' DSTemp receives the device database; it is disposed on every exit path below and again
        ' at the normal end of the Sub.
        Dim DSTemp As New System.Data.DataSet
        Dim IsEuro As Boolean
        Dim IsOilExpert As Boolean = False
        Dim IsReadOnly As Boolean = False
        Dim currentSigNature As String = ""
        Dim isEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False
        ' The selected full path is captured before the read; on success it is also copied to
        ' Device_della_calibrazione_fullPathDeviceName.
        Dim devicename As String = ApplicationState.Calibrations(DevIndex).Device_selezionato_fullPathDeviceName

        Dim DeviceRefDb As String
        Dim MapContent As String
        Dim mapDcpContent As String
        Dim myindexStartAddress As GallaNor.AddressS
        Dim tb_local_MemoryMap As DataTable
        Dim descriptorcustomCalibrationExtension As String
        Dim tbMemoryMapElementi As DataRow()
        Dim entryCalibrationCount As ECTDbClassLibrary.CalibrationTypeCount
        Dim errorState0_EntryCalibrationCount As Integer
        Dim pausaFlag As Boolean
        Dim condition As Boolean
        Dim myCalSize As Integer
        Dim ok As Boolean
        Dim startAddressOld As GallaNor.AddressS
        Dim endAddressOld As GallaNor.AddressS
        Dim descrittore As GallaNor.OggettoDescrittoreClassFromDatabase
        Dim elementoTroppoGrandeDisponibile As Boolean
        Dim maxbyte_inizio_descr As Integer
        Dim indexFromSWNameString As String
        Dim nomeTavola As String
        Dim dataTavola As String
        Dim oraTavola As String
        Dim myIsNumeric As Boolean
        Dim oggettoDescrittoreTrovato As Boolean
        Dim checksumPosition As Integer
        Dim checksumValue As Integer

        ' The name passed here has its multi-device suffix removed. The flag variables passed
        ' alongside DSTemp are read afterwards as results of this call. If the call returns False,
        ' only the final Dispose runs and the menus are not refreshed.
        If ApplicationState.Calibrations(DevIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, _
                                                                             StartupModule.Remotable32Agent, _
                                                                             StartupModule.AlterDeviceMode, DSTemp, _
                                                                             LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(devicename), _
                                                                             IsEuro, IsOilExpert, IsReadOnly, _
                                                                             currentSigNature, Not StartupModule.DeviceAlterFlag, _
                                                                             isEncrypted, isPasswordProtected, _
                                                                             False, True) Then

            ' A failed version check skips the whole load, including the menu refresh at the end,
            ' and leaves the calibration state unchanged.
            If CalibrationManager.CheckDatabaseVersion(DSTemp, False) Then

                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.TabelType = 1 'ESSENTIAL
                If CalibrationSession.IsOnline Then
                    ' The previous Enabled value is restored rather than forced to True, so a
                    ' container that was already disabled stays disabled once communication setup
                    ' finishes.
                    Dim tempEnabled As Boolean = My.Forms.MainForm.view_controlcontainter.Enabled
                    My.Forms.MainForm.view_controlcontainter.Enabled = False
                    CalibrationHelpers.InitFormCommunication(DevIndex, False)
                    My.Forms.MainForm.view_controlcontainter.Enabled = tempEnabled
                End If

                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CalibrationCategory = LorneNex.SoftwareCategory.Calibration
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = isEncrypted
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = isPasswordProtected
                ApplicationState.Calibrations(DevIndex).device_della_calibrazione_signatureValue = currentSigNature
                ApplicationState.Calibrations(DevIndex).Device_della_calibrazione_fullPathDeviceName = devicename
                ' DeviceRefDb starts empty and is filled by LoadDeviceSettings; every later
                ' device-specific call is keyed on this value, not on the full path.
                DeviceRefDb = ""
                DeviceSettingsLoader.LoadDeviceSettings(DevIndex, DSTemp, isEncrypted, DeviceRefDb, _
                                             ApplicationState.Calibrations(DevIndex).Device_selezionato_fullPathDeviceName)

                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.Devicename = DeviceRefDb
                ' The encryption and password flags are queried again by device path, and the
                ' results overwrite the values stored a few lines above from the first read.
                ApplicationState.Calibrations(DevIndex).CalibJalvaNoObj.GetDevice_IsEncrypted(ApplicationState.Calibrations(DevIndex).Device_selezionato_fullPathDeviceName, _
                                                                               isEncrypted, isPasswordProtected)
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = isEncrypted
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = isPasswordProtected
                ' MapContent is kept locally for ApriMappa in the password branch; the copy stored
                ' in CalibrationOpenerFieldContent is cleared again once loading completes.
                MapContent = ApplicationState.Calibrations(DevIndex).ECTCommObj.GetMapSwitchFieldContent(DSTemp)
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CalibrationOpenerFieldContent = MapContent
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(DevIndex).ECTCommObj.DevIDVAR(DeviceRefDb).ElfOriented
                ' mapDcpContent is used only to derive the address passed to the password
                ' condition check.
                mapDcpContent = ApplicationState.Calibrations(DevIndex).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(DSTemp)


                myindexStartAddress = ApplicationState.Calibrations(DevIndex).ECTCommObj. _
                                                  SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, _
                                                                                       DeviceRefDb, False, True)
                ApplicationState.Calibrations(DevIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ApplicationState.Calibrations(DevIndex).Device_selezionato_fullPathDeviceName
                ' An invalid start address shows a communication message for DeviceRefDb, resets
                ' the view and ends the load.
                If Not (myindexStartAddress.IsOK()) Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))
                    ApplicationState.Calibrations(DevIndex).ECTCommObj.MessaggioProblemaComunicazione(DeviceRefDb, StartupModule.ResourceDataSet, _
                                                                                      ApplicationState.LanguageIndex, _
                                                                                      "", False)
                    DSTemp.Dispose()
                    CalibrationManager.ResetCalibrationView(DevIndex)
                    Exit Sub
                End If
                tb_local_MemoryMap = DSTemp.Tables("MemoryMap")

                ' The stored extension keeps a leading dot, which is trimmed before the lookup.
                ' The result is normalised back: if the value comes back as "cal", the stored
                ' extension becomes ".CAL".
                descriptorcustomCalibrationExtension = ApplicationState.Calibrations(DevIndex).descriptorCustomCalibrationExtensionWithStartingDot.Trim("."c)
                ECTDbClassLibrary.GetDefaultCalibrationExtensionBasedOnDescriptorName(DSTemp, LorneNex.SoftwareCategory.Calibration, _
                                                                             ApplicationState.Calibrations(DevIndex).descriptorName, _
                                                                             descriptorcustomCalibrationExtension)
                ApplicationState.Calibrations(DevIndex).descriptorCustomCalibrationExtensionWithStartingDot = _
                    FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(descriptorcustomCalibrationExtension)

                ' The empty array and the new count are starting values; the call below fills them
                ' with the memory-map rows for this extension.
                tbMemoryMapElementi = New DataRow() {}
                entryCalibrationCount = New CalibrationTypeCount
                ApplicationState.Calibrations(DevIndex).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(DSTemp.Tables("MemoryMap"), _
                                                                                                                     LorneNex.SoftwareCategory.Calibration, _
                                                                                                                     ApplicationState.Calibrations(DevIndex).descriptorCustomCalibrationExtensionWithStartingDot, _
                                                                                                                     tbMemoryMapElementi, _
                                                                                                                     entryCalibrationCount)
                ' The 1-based position doubles as the minimum row count and, minus one, as the
                ' array index. Position 3 needs at least 3 rows and reads row index 2.
                errorState0_EntryCalibrationCount = predefinedCalibrationPosition1BasedIndex

                ' Too few rows ends the load silently, without a message. With position 3 and only
                ' 2 rows returned, the Sub exits here.
                If (tbMemoryMapElementi.Length < errorState0_EntryCalibrationCount) Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))
                    DSTemp.Dispose()
                    CalibrationManager.ResetCalibrationView(DevIndex)
                    Exit Sub
                End If

                ' The selected row's EditableCalibration value must convert to True; otherwise the
                ' load ends silently with the view reset.
                If Not System.Convert.ToBoolean(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Item("EditableCalibration")) Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))
                    DSTemp.Dispose()
                    CalibrationManager.ResetCalibrationView(DevIndex)
                    Exit Sub
                End If

                ' pausaFlag is cleared before PageSizeFromOpenedDatabase can set it, and the
                ' result is copied into BasicCalibrationInfo.PausaFlag.
                pausaFlag = False
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.DD_PageSize = _
                    PageSizeFromOpenedDatabase(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1), _
                                               "", pausaFlag)
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.PausaFlag = pausaFlag
                ' MaxDownloadBuffer is read without a column check, whereas ReadOnly is optional
                ' and defaults to False when the column is absent.
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.MaxDownloadBuffer = CInt(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Item("MaxDownloadBuffer"))
                If tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Table.Columns.Contains("ReadOnly") Then
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ReadOnlyFlag = CBool(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Item("ReadOnly"))
                Else
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ReadOnlyFlag = False
                End If


                ' The absolute start address of the selected table comes from the row's
                ' XA_AMMStartAddress field and is later used as the base for the name-string
                ' address.
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata = _
                    ApplicationState.Calibrations(DevIndex).ECTCommObj. _
                    Get_XA_AMMStartAddress(CalibrationSession.IsOnline, _
                                           DeviceRefDb, _
                                           tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1), _
                                           "XA_AMMStartAddress")

                ' An invalid table address shows the same communication message as the
                ' static-table failure, then resets the view.
                If Not ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                    DSTemp.Dispose()

                    ApplicationState.Calibrations(DevIndex).ECTCommObj.MessaggioProblemaComunicazione(DeviceRefDb, StartupModule.ResourceDataSet, _
                                                                                      ApplicationState.LanguageIndex, _
                                                                                      "", False)
                    CalibrationManager.ResetCalibrationView(DevIndex)
                    Exit Sub
                End If

                '*************************************************************************************
                'INIZIO GESTIONE PASSWORD!
                '*************************************************************************************
                ApplicationState.Calibrations(DevIndex).Parola_richiesta = ApplicationState.Calibrations(DevIndex).ECTCommObj. _
                                                           CheckEuroCondition(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1), _
                                                                              DeviceRefDb, _
                                                                              GallaNor.EvneZa.GetMapDcpOrLegacyDefault(mapDcpContent), _
                                                                              ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo. _
                                                                                 mapDcpOrLegacyDefaultAddress)

                ' Parola_richiesta and mapDcpOrLegacyDefaultAddress are both set by
                ' CheckEuroCondition. When a password is required, that address must be valid,
                ' otherwise the load ends without a message and without resetting the view.
                If ApplicationState.Calibrations(DevIndex).Parola_richiesta Then
                    If Not (ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.IsOK()) Then
                        FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                        DSTemp.Dispose()

                        Exit Sub
                    End If
                End If

                ' condition records whether the password check below succeeded, and the final
                ' password gate reads it.
                condition = False
                If ApplicationState.Calibrations(DevIndex).Parola_richiesta Then

                    Dim NeedsMapUpload As Boolean = False
                    Dim NeedsSendNewPasswordInfo As Boolean = False
                    Dim CurrentDatabaseNeedsChanging As Boolean = False
                    ' The password check receives the window title, the address value and the
                    ' 1-based position narrowed to Short. On success the map is opened with
                    ' MapContent for that position, and a changed password is propagated when
                    ' NeedsSendNewPasswordInfo comes back True.
                    If StartupModule.ActiveCalibrationModifier.Check_Parola_Tabelle(DirectCast(My.Forms.MainForm, System.Windows.Forms.Form).Text, _
                                                                True, ApplicationState.Calibrations(DevIndex).ECTCommObj, DeviceRefDb, _
                                                                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.ReadOnlyAddressValue(), _
                                                                CShort(predefinedCalibrationPosition1BasedIndex), StartupModule.ResourceDataSet, _
                                                                ApplicationState.LanguageCode, _
                                                                False, NeedsMapUpload, _
                                                                NeedsSendNewPasswordInfo, _
                                                                CurrentDatabaseNeedsChanging) Then
                        condition = True
                        ApplicationState.Calibrations(DevIndex).ECTCommObj.ApriMappa(DeviceRefDb, MapContent, predefinedCalibrationPosition1BasedIndex, CalibrationSession.IsOnline)

                        If NeedsSendNewPasswordInfo Then
                            CalibrationPasswordHasChanged(LorneNex.SoftwareCategory.Calibration, predefinedCalibrationPosition1BasedIndex, CalibrationBridge.GetCalibrationWindowName())
                        End If

                    ElseIf (NeedsMapUpload Or CurrentDatabaseNeedsChanging) Then
                        ' A failed check that also needs a map upload or a database change ends
                        ' the load here, without resetting the view.
                        FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                        DSTemp.Dispose()

                        Exit Sub
                    End If
                End If

                ' Any other failed check also ends the load. Past this point, either no password
                ' was required or the check succeeded.
                If ApplicationState.Calibrations(DevIndex).Parola_richiesta And Not (condition) Then
                    ' ULTIMA CONTROPROVA! se device azzerato o blank
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                    DSTemp.Dispose()
                    Exit Sub
                End If
                'FINE GESTIONE PASSWORD!

                If tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Table.Columns.Contains("Binary_Format") Then
                    ' Binary_Format is optional in the memory map and defaults to False when the
                    ' column is absent.
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.Binary_Format = CBool(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Item("Binary_Format"))
                Else
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.Binary_Format = False
                End If

                ' Page size, pause flag, buffer size and read-only state are read again from the
                ' same row, overwriting the values set before the password step. pausaFlag is not
                ' cleared first, so it enters this call with the value left by the first call.
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.DD_PageSize = _
                             PageSizeFromOpenedDatabase(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1), _
                                                        "", pausaFlag)
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.PausaFlag = pausaFlag
                ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.MaxDownloadBuffer = CInt(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Item("MaxDownloadBuffer"))
                If tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Table.Columns.Contains("ReadOnly") Then
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ReadOnlyFlag = CBool(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1).Item("ReadOnly"))
                Else
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ReadOnlyFlag = False
                End If


                ' myCalSize starts at 0 and is filled from the row's start, stop and size fields;
                ' it is only trusted when ok comes back True.
                myCalSize = 0
                ok = ApplicationState.Calibrations(DevIndex).ECTCommObj.GetLunghezzaTabella _
                                                       (CalibrationSession.IsOnline, _
                                                        tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1), _
                                                        DeviceRefDb, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", myCalSize, False)


                ' A failed length lookup shows database message 175 with no parameters, resets the
                ' view and ends the load.
                If Not (ok) Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                    DSTemp.Dispose()
                    Dim localParameters(-1) As String
                    GeneralUtilities.MessaggioProblemaDatabase(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, _
                                                ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 175, localParameters)

                    CalibrationManager.ResetCalibrationView(DevIndex)
                    Exit Sub

                Else
                    ' The table length is stored as memorySize and reused below for
                    ' num_bytes_tabella and for sizing Calibration_0based_Array.
                    ApplicationState.Calibrations(DevIndex).memorySize = myCalSize

                    ' The byte update delay comes from the same memory-map row and is stored
                    ' widened to Long.
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.DD_ByteUpdateDelay = _
                        CLng(ECTDbClassLibrary.ByteUpdateDelayFromOpenedDatabase(tbMemoryMapElementi(errorState0_EntryCalibrationCount - 1), ""))

                    ' Two separate clones of the table start are made. The first is passed to
                    ' TrySelectCalibration. The second becomes the name-string address: start plus
                    ' the descriptor's byte_inizio, so start 4096 and byte_inizio 16 give 4112.
                    startAddressOld = ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.
                        IndirizzoAssolutoInizioTabSelezionata.Clone()
                    endAddressOld = ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.
                        IndirizzoAssolutoInizioTabSelezionata.Clone()

                    descrittore = New GallaNor.OggettoDescrittoreClassFromDatabase
                    maxbyte_inizio_descr = 0
                    If CalibrationTreeBuilder.TrySelectCalibration(DSTemp, LorneNex.SoftwareCategory.Calibration, DevIndex, startAddressOld, _
                                     ApplicationState.Calibrations(DevIndex).descriptorCustomCalibrationExtensionWithStartingDot.Trim("."c), descrittore, _
                                     elementoTroppoGrandeDisponibile) Then
                        ' The sum is done in Decimal and then converted to UInt64, so adding the
                        ' offset does not wrap around in the address's own type.
                        endAddressOld.SetAddress(System.Convert.ToUInt64(CDec(startAddressOld.ReadOnlyAddressValue()) + _
                                                                         CDec((descrittore).byte_inizio.QByte)))
                        ' The descriptor's byte length sets how many bytes of name string to read;
                        ' it stays 0 when no descriptor is selected.
                        maxbyte_inizio_descr = (descrittore).lunghezza_in_bytes.QByte
                    Else
                        maxbyte_inizio_descr = 0
                    End If
                    ' This flag is tested whether or not a descriptor was selected, and when set
                    ' it resets the view and ends the load.
                    If elementoTroppoGrandeDisponibile Then
                        FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                        DSTemp.Dispose()
                        CalibrationManager.ResetCalibrationView(DevIndex)
                        Exit Sub
                    End If

                    indexFromSWNameString = ""
                    ' A positive length means the name string is read from device memory at the
                    ' computed address; a read failure shows database message 176 and resets the
                    ' view.
                    If maxbyte_inizio_descr > 0 Then

                        If Not (ApplicationState.Calibrations(DevIndex).ECTCommObj. _
                        SCO_ReadSWNAmeString(CalibrationSession.IsOnline, _
                                             DeviceRefDb, _
                                             endAddressOld.ReadOnlyAddressValue(), _
                                             maxbyte_inizio_descr, _
                                             indexFromSWNameString)) Then
                            FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))

                            Dim localParameters(-1) As String
                            GeneralUtilities.MessaggioProblemaDatabase(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, _
                                                        ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 176, localParameters)

                            FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(DevIndex))
                            DSTemp.Dispose()
                            CalibrationManager.ResetCalibrationView(DevIndex)
                            Exit Sub
                        End If


                    Else
                        ' Without a descriptor, the position itself serves as the string. Str(3)
                        ' gives " 3" with a leading sign space, and Trim turns it into "3".
                        indexFromSWNameString = Trim(Str(predefinedCalibrationPosition1BasedIndex))
                    End If

                    nomeTavola = ""
                    dataTavola = ""
                    oraTavola = ""
                    ' The string is split into name, date and time parts. myIsNumeric then tests
                    ' only that what remains after trimming is non-empty, not that it is numeric.
                    IsolaPartiNomeTabella(indexFromSWNameString, nomeTavola, dataTavola, oraTavola)
                    indexFromSWNameString = Trim(indexFromSWNameString)
                    myIsNumeric = (indexFromSWNameString <> "")


                    'Fine caricamento
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.Devicename = DeviceRefDb
                    ' CalibrationOpenerFieldContent is cleared here, after MapContent has already
                    ' been used by the password branch.
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = isEncrypted
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.CalibrationOpenerFieldContent = ""
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(DevIndex).ECTCommObj.DevIDVAR(DeviceRefDb).ElfOriented
                    ' A start address that reads as negative is reset through Initialize; a
                    ' non-negative one is left as it is.
                    If (ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.
                            IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() >= 0) Then

                    Else
                        ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                    End If
                    ' The three animation channels 0 to 2 are each bound to DeviceRefDb, and their
                    ' variable source is reinitialised so no earlier address carries over.
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = predefinedCalibrationPosition1BasedIndex
                    ApplicationState.Calibrations(DevIndex).CanaliAnimazioni(0).DbMisBasePuro_set(DeviceRefDb)
                    ApplicationState.Calibrations(DevIndex).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
                    ApplicationState.Calibrations(DevIndex).CanaliAnimazioni(1).DbMisBasePuro_set(DeviceRefDb)
                    ApplicationState.Calibrations(DevIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
                    ApplicationState.Calibrations(DevIndex).CanaliAnimazioni(2).DbMisBasePuro_set(DeviceRefDb)
                    ApplicationState.Calibrations(DevIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

                    ' The array only grows and keeps its contents, never shrinking. UBound 99 with
                    ' myCalSize 256 becomes indices 0 to 255, while UBound 511 with the same size
                    ' is left untouched.
                    If UBound(ApplicationState.Calibrations(DevIndex).Calibration_0based_Array) < (myCalSize - 1) Then
                        ReDim Preserve ApplicationState.Calibrations(DevIndex).Calibration_0based_Array(0 To (myCalSize - 1))
                    End If
                    ApplicationState.Calibrations(DevIndex).BasicCalibrationInfo.num_bytes_tabella = myCalSize

                    ' The descriptor tree is marked not loaded before the descriptor is edited and
                    ' read.
                    ApplicationState.Calibrations(DevIndex).AlberoDescrittoreCaricato = False

                    ' The editor labels, checksum and tree are refreshed only when
                    ' EditCalibrationDescriptor returns True; otherwise the Sub goes straight to
                    ' the menu refresh.
                    If CalibrationManager.EditCalibrationDescriptor(DSTemp, DevIndex, myIsNumeric, oggettoDescrittoreTrovato) Then
                        CalibrationManager.ReadCalibrationDescriptor(DSTemp, DevIndex)

                        ApplicationState.Calibrations(DevIndex).NomeInCalibrazione = nomeTavola
                        ApplicationState.Calibrations(DevIndex).DataInCalibrazione = dataTavola
                        ApplicationState.Calibrations(DevIndex).OraInCalibrazione = oraTavola

                        ' The header shows the position, the file name of the device path without
                        ' its extension, the table name, and the formatted date joined to the time
                        ' by one space.
                        ApplicationState.CalibrationEditors(DevIndex).CalibrationIndex.Text = CStr(predefinedCalibrationPosition1BasedIndex)
                        ApplicationState.CalibrationEditors(DevIndex).DeviceName.Text = System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(DevIndex).Device_selezionato_fullPathDeviceName)
                        ApplicationState.CalibrationEditors(DevIndex).NOME_LABEL.Text = ApplicationState.Calibrations(DevIndex).NomeInCalibrazione
                        ApplicationState.CalibrationEditors(DevIndex).DATA_LABEL.Text = ApplicationState.Calibrations(DevIndex).FormattaData(ApplicationState.Calibrations(DevIndex).DataInCalibrazione) & " " & ApplicationState.Calibrations(DevIndex).OraInCalibrazione

                        ApplicationState.CalibrationEditors(DevIndex).DEVICESCELTO.Visible = True
                        ApplicationState.CalibrationEditors(DevIndex).INFOTABELLACARICATA.Visible = True

                        ' Save to file is disabled while the calibration is flagged NewToBeSaved.
                        ApplicationState.CalibrationEditors(DevIndex).Savetofilemenu2.Enabled = Not (ApplicationState.Calibrations(DevIndex).NewToBeSaved)

                        ApplicationState.CalibrationEditors(DevIndex).Closemenu2.Visible = True
                        CalibrationManager.UpdateReadOnlyState(DevIndex)


                        ' A fresh descriptor object goes to ReadChecksum, and the same object and
                        ' checksum value then feed ShowChecksumLabel.
                        Dim waitingDescriptor As New GallaNor.OggettoDescrittoreClassFromDatabase

                        ReadChecksum(DevIndex, waitingDescriptor, checksumPosition, checksumValue, False)

                        ShowChecksumLabel(DevIndex, waitingDescriptor, checksumValue)

                        ' After reordering and comparison, each successful load gets a new editing
                        ' GUID before the device tree is reset and the update is sent.
                        GridCalibration.ReorderObjectsAndReport(DevIndex, True, False)
                        ApplicationState.CalibrationEditors(DevIndex).ValutaCompare()
                        ApplicationState.Calibrations(DevIndex).CalibrationEditingGUID = System.Guid.NewGuid.ToString()
                        CalibrationWindowManager.ResetDeviceTree(DevIndex)
                        CalibrationBridge.SendCalibrationUpdate(DevIndex, False, 1000, 0UL, 0)

                    End If
                End If
                ' The menus are refreshed after any load that passed the version check and reached
                ' the end, including one where descriptor editing returned False.
                MenuLocalizer.UpdateMainMenuState()
                MenuLocalizer.LocalizeCalibrationMenus(DevIndex)
                MenuLocalizer.UpdateCalibrationMenus()
            End If
        End If
        ' Normal end for both successful and unsuccessful reads: the temporary DataSet is released
        ' here.
        DSTemp.Dispose()
    End Sub

End Module
End Namespace
