' Loads one legacy calibration table from the connected device into the calibration slot
' m_ValoreIndice, using NumMaxTabelle as the 1-based position of the table among the legacy
' memory-map rows. The device description is read into a DataSet and its version checked. The code
' then sets up communication, device settings and the table start address, and applies any
' password gate. It sizes the table, reads its header name and hands off to the descriptor editor.
' State is written into ApplicationState.Calibrations and ApplicationState.CalibrationEditors at
' the same index, so both must already hold an entry for that slot. Every failure returns early,
' usually after focusing the editor, disposing the DataSet and resetting the calibration view.
Imports LandaVik
Imports LandaVik.LorneNex
Imports ECTDbClassLibrary
Imports GallaNor
Imports App.State
Imports App.Data
Imports App.Messages
Imports App.MenuLocalization
Imports App.Security
Imports AppOptions
Imports CalibrationEditor
Imports CalibrationEditorCore
Imports CalibrationGrid
Imports CalibrationMessaging
Imports CalibrationTreeView
Imports DeviceSettings
Imports FocusHelpers

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' Works only while the session is online; the check is made again before the communication
    ''' set-up, but the early return here means nothing is read offline.
    ''' </summary>
    Public Sub LoadCalibration2(ByVal m_ValoreIndice As Integer, ByVal NumMaxTabelle As Integer)

        If Not CalibrationSession.IsOnline Then
            Exit Sub
        End If

        Dim TempReturnValue As MsgBoxResult

        Dim db As New DataSet
        Dim lo_return As Boolean
        Dim Trovato As Boolean = False
        Dim Leggi_file_in_chiaro As Boolean = False
        ' Filled by MyRead_DEVICE_MACRO and later stored as the calibration's device signature.
        Dim device_signatureValue As String = "" 'serve perchè non sono in generazione da classe base
        Dim descriptor_IsEncrypted As Boolean = False
        Dim descriptor_IsPasswordProtected As Boolean = False
        ' The device path is captured once, and the multi-device suffix is stripped from it before
        ' the descriptor read; the unstripped path is what gets stored on success.
        Dim FullPathDeviceName As String = ApplicationState.Calibrations(m_ValoreIndice).Device_selezionato_fullPathDeviceName

        Dim returnAddressValueAsString As String
        Dim ContenutoCampoMapDcpFromOpenedDatabase As String = ""
        Dim returnAddress As AddressS
        Dim DataTableMemoryMap As DataTable
        Dim LocalCalibrationOpenerDefaultExtension As String
        Dim rows() As DataRow
        Dim CalibrationTypeCount As ECTDbClassLibrary.CalibrationTypeCount
        Dim PausaFlag As Boolean
        Dim ActualNum As Integer
        Dim PasswordRequestFlag As Boolean
        Dim TabSizeValue As Integer
        Dim ret_val As Boolean
        Dim IndirizzoAssolutoInizioTabSelezionata As AddressS
        Dim IndirizzoAssolutoInizioTabSelezionata0Based As AddressS
        Dim DescrittoreClassFromDatabase As OggettoDescrittoreClassFromDatabase
        Dim DescrittoreTrovato As Boolean
        Dim LunghezzaIntestazioneGruppo As Integer
        Dim newTableName As String
        Dim tableName As String
        Dim Id As String
        Dim TableString As String
        Dim HasTableName As Boolean
        Dim FlagOld As Boolean
        Dim LocalPasswordRequestFlag As Boolean
        Dim confirmedPwd As Boolean
        Dim m_ReadOnlyFlag As Boolean
        Dim ChecksumStart As Integer
        Dim ChecksumValue As Integer

        ' MyRead_DEVICE_MACRO fills db and reports through its ByRef flags, including the
        ' encryption and password-protection flags used below; when it returns False or the
        ' version check fails, control skips to the final db.Dispose and nothing in the slot
        ' changes.
        If ApplicationState.Calibrations(m_ValoreIndice).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, db, ECTDeviceFunctions.CleanMultiDeviceSuffix(FullPathDeviceName), lo_return, Trovato, Leggi_file_in_chiaro, device_signatureValue, Not StartupModule.DeviceAlterFlag, descriptor_IsEncrypted, descriptor_IsPasswordProtected, False, True) Then

            If CalibrationManager.CheckDatabaseVersion(db, False) Then

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.TabelType = 1 'fattaTABELLA

                If CalibrationSession.IsOnline Then
                    Dim WasEnabled As Boolean

                    ' The toolbar's prior Enabled state is saved and restored instead of being
                    ' forced back to True, so a toolbar that was already disabled stays disabled
                    ' after InitFormCommunication.
                    WasEnabled = My.Forms.MainForm.MainToolStripDev.Enabled
                    My.Forms.MainForm.MainToolStripDev.Enabled = False
                    CalibrationHelpers.InitFormCommunication(m_ValoreIndice, False)
                    My.Forms.MainForm.MainToolStripDev.Enabled = WasEnabled
                End If

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CalibrationCategory = SoftwareCategory.Legacy 'openmode

                ' Trimming the dot from ".LRN" stores "LRN", matching the property's without-dot
                ' convention.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CalibrationExtensionWithoutStartingDot = ".LRN".Trim("."c)
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = descriptor_IsEncrypted
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = descriptor_IsPasswordProtected

                ApplicationState.Calibrations(m_ValoreIndice).device_della_calibrazione_signatureValue = device_signatureValue
                ApplicationState.Calibrations(m_ValoreIndice).Device_della_calibrazione_fullPathDeviceName = FullPathDeviceName

                Dim deviceNameLocal As String = ""
                ' deviceNameLocal goes in empty and is read back from LoadDeviceSettings; every
                ' later device call (addresses, table length, name read, channels) is keyed by
                ' this name, not by the file path.
                DeviceSettingsLoader.LoadDeviceSettings(m_ValoreIndice, db, descriptor_IsEncrypted, deviceNameLocal, ApplicationState.Calibrations(m_ValoreIndice).Device_selezionato_fullPathDeviceName)
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.Devicename = deviceNameLocal

                ' The flags stored just above from the descriptor read are overwritten here with
                ' what GetDevice_IsEncrypted reports for the selected device path, and the stored
                ' values are refreshed from it.
                ApplicationState.Calibrations(m_ValoreIndice).CalibJalvaNoObj.GetDevice_IsEncrypted(ApplicationState.Calibrations(m_ValoreIndice).Device_selezionato_fullPathDeviceName, descriptor_IsEncrypted, descriptor_IsPasswordProtected)

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = descriptor_IsEncrypted
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = descriptor_IsPasswordProtected

                ' The map switch field content is kept both here and in
                ' returnAddressValueAsString, which is later passed to ApriMappa when a password
                ' is accepted.
                returnAddressValueAsString = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.GetMapSwitchFieldContent(db)

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CalibrationOpenerFieldContent = returnAddressValueAsString

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.DevIDVAR(deviceNameLocal).ElfOriented

                ContenutoCampoMapDcpFromOpenedDatabase = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(db)

                ' The static table start must resolve before anything table-specific is read; the
                ' device path used for this search is recorded so it can be compared later.
                returnAddress = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, deviceNameLocal, False, True)
                ApplicationState.Calibrations(m_ValoreIndice).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ApplicationState.Calibrations(m_ValoreIndice).Device_selezionato_fullPathDeviceName

                ' A bad static-table address is treated as a communication problem: a message is
                ' shown and the view is reset.
                If returnAddress.IsOK = False Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                    ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.MessaggioProblemaComunicazione(deviceNameLocal, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)

                    db.Dispose()
                    CalibrationManager.ResetCalibrationView(m_ValoreIndice)
                    Exit Sub
                End If

                'The table contains the basic class and derived classes information
                DataTableMemoryMap = db.Tables("MemoryMap")
                ' The descriptor's custom extension, without its dot, is the starting value that
                ' GetDefaultCalibrationExtensionBasedOnDescriptorName may replace; the result is
                ' stored back in with-dot, upper-case form.
                LocalCalibrationOpenerDefaultExtension = ApplicationState.Calibrations(m_ValoreIndice).descriptorCustomCalibrationExtensionWithStartingDot.Trim("."c)

                ZenbeDor.GetDefaultCalibrationExtensionBasedOnDescriptorName(db, SoftwareCategory.Legacy, ApplicationState.Calibrations(m_ValoreIndice).descriptorName, LocalCalibrationOpenerDefaultExtension)
                ApplicationState.Calibrations(m_ValoreIndice).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(LocalCalibrationOpenerDefaultExtension)

                'here we are loading basic data----------------------------------------------
                rows = {}
                ' RicavaInsiemi_download_upload_editable_exportable fills rows and
                ' CalibrationTypeCount from the MemoryMap table, limited to the Legacy category,
                ' so rows holds only legacy entries in the order that call returns.
                CalibrationTypeCount = New ECTDbClassLibrary.CalibrationTypeCount
                ' restricting to LEGACY SOFTWARE CATEGORY
                ApplicationState.Calibrations(m_ValoreIndice).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(db.Tables("MemoryMap"), SoftwareCategory.Legacy, "", rows, CalibrationTypeCount)

                PausaFlag = False
                ' NumMaxTabelle is 1-based, so the chosen row is rows(ActualNum - 1); for example
                ' NumMaxTabelle = 3 needs at least 3 rows and uses rows(2). Too few rows, or a
                ' chosen row whose EditableCalibration is False, ends the load silently with a
                ' view reset.
                ActualNum = NumMaxTabelle
                If rows.Length < ActualNum Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))
                    db.Dispose()
                    CalibrationManager.ResetCalibrationView(m_ValoreIndice)
                    Exit Sub
                End If

                'Controlla che l'ultima tabella sia editabile
                If Not Convert.ToBoolean(rows(ActualNum - 1)("EditableCalibration")) Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))
                    db.Dispose()
                    CalibrationManager.ResetCalibrationView(m_ValoreIndice)
                    Exit Sub
                End If

                ' Page size, pause flag, download buffer and read-only state all come from the
                ' chosen row; a table without a ReadOnly column is treated as writable.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(rows(ActualNum - 1), "", PausaFlag)
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.PausaFlag = PausaFlag
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.MaxDownloadBuffer = CInt(rows(ActualNum - 1)("MaxDownloadBuffer"))

                If rows(ActualNum - 1).Table.Columns.Contains("ReadOnly") = True Then
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ReadOnlyFlag = CBool(rows(ActualNum - 1)("ReadOnly"))
                Else
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ReadOnlyFlag = False
                End If

                ' The table's absolute start address is resolved from the row's XA_AMMStartAddress
                ' column through the device; if it is not usable, the same communication message
                ' as above is shown.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.Get_XA_AMMStartAddress(CalibrationSession.IsOnline, deviceNameLocal, rows(ActualNum - 1), "XA_AMMStartAddress")

                If ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK = False Then

                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                    db.Dispose()
                    ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.MessaggioProblemaComunicazione(deviceNameLocal, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)
                    CalibrationManager.ResetCalibrationView(m_ValoreIndice)
                    Exit Sub
                End If

                ' The password requirement is taken from the selected row rows(ActualNum - 1).
                ' mapDcpOrLegacyDefaultAddress is passed
                ' here, and its IsOK is tested just below.
                ApplicationState.Calibrations(m_ValoreIndice).Parola_richiesta = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.CheckEuroCondition(rows(ActualNum - 1), _
                        deviceNameLocal, EvneZa.GetMapDcpOrLegacyDefault(ContenutoCampoMapDcpFromOpenedDatabase), _
                        ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress)

                ' When a password is required, its address must be valid; otherwise loading stops
                ' with no message and without resetting the view.
                If ApplicationState.Calibrations(m_ValoreIndice).Parola_richiesta Then
                    If ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.IsOK = False Then

                        FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                        db.Dispose()

                        Exit Sub
                    End If
                End If

                PasswordRequestFlag = False

                ' Check_Parola_Tabelle asks for the password against the address from
                ' mapDcpOrLegacyDefaultAddress; its three ByRef flags report whether a password
                ' was asked, whether it was confirmed, and whether the result is read-only.
                If ApplicationState.Calibrations(m_ValoreIndice).Parola_richiesta Then 'This only happens when passwordaddress isnot write only
                    LocalPasswordRequestFlag = False
                    confirmedPwd = False
                    m_ReadOnlyFlag = False
                    Select Case StartupModule.ActiveCalibrationModifier.Check_Parola_Tabelle( _
                                                             CType(My.Forms.MainForm, Form).Text, _
                                                             True, _
                                                             ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj, _
                                                             deviceNameLocal, _
                                                             ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.ReadOnlyAddressValue, _
                                                             CShort(NumMaxTabelle), StartupModule.ResourceDataSet, _
                                                             ApplicationState.LanguageCode, _
                                                             False, _
                                                             LocalPasswordRequestFlag, _
                                                             confirmedPwd, _
                                                             m_ReadOnlyFlag)
                        '22 novembre 2012 Modificata subf per distinguere il caso Cancel da caso Error
                        Case True
                            ' PasswordRequestFlag records the accepted password; ApriMappa is then
                            ' called with the map switch content and table number, and a confirmed
                            ' password is broadcast through CalibrationPasswordHasChanged.
                            PasswordRequestFlag = True
                            ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.ApriMappa(deviceNameLocal, _
                                                            returnAddressValueAsString, _
                                                            NumMaxTabelle, _
                                                            CalibrationSession.IsOnline)
                            If confirmedPwd Then
                                LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(SoftwareCategory.Legacy, NumMaxTabelle, CalibrationBridge.GetCalibrationWindowName())
                            End If
                        Case Else
                            ' Here the return early only when the check asked for a password or
                            ' reported read-only; any other non-True result still stops at the
                            ' next test, because Parola_richiesta is set while PasswordRequestFlag
                            ' stays False.
                            If LocalPasswordRequestFlag Or m_ReadOnlyFlag Then
                                FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                                db.Dispose()
                                Exit Sub
                            End If
                    End Select

                End If

                ' Single gate after the password step: a required password that was not accepted
                ' always ends the load, without a view reset.
                If ApplicationState.Calibrations(m_ValoreIndice).Parola_richiesta = True And PasswordRequestFlag = False Then 'PWD_OK come flag

                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                    db.Dispose()
                    Exit Sub

                End If

                ' Binary_Format is optional in the memory map; a missing column means False.
                If rows(ActualNum - 1).Table.Columns.Contains("Binary_Format") = True Then
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.Binary_Format = CBool(rows(ActualNum - 1)("Binary_Format"))
                Else
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.Binary_Format = False

                End If

                ' Page size, pause flag, buffer size and read-only state are taken again from the
                ' same chosen row, with the same rule that a missing ReadOnly column means
                ' writable.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(rows(ActualNum - 1), "", PausaFlag)
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.PausaFlag = PausaFlag
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.MaxDownloadBuffer = CInt(rows(ActualNum - 1)("MaxDownloadBuffer"))

                If rows(ActualNum - 1).Table.Columns.Contains("ReadOnly") = True Then
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ReadOnlyFlag = CBool(rows(ActualNum - 1)("ReadOnly"))
                Else
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ReadOnlyFlag = False
                End If

                TabSizeValue = 0
                ' GetLunghezzaTabella derives the table size in bytes from the row's start/stop
                ' address columns and size value, writing it into TabSizeValue; a False result
                ' shows a database message and resets the view.
                ret_val = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.GetLunghezzaTabella(CalibrationSession.IsOnline, rows(ActualNum - 1), deviceNameLocal, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", TabSizeValue, False)
                If ret_val = False Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                    db.Dispose()
                    Dim dummyStr(-1) As String
                    TempReturnValue = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 175, dummyStr)
                    CalibrationManager.ResetCalibrationView(m_ValoreIndice)
                    Exit Sub
                End If
                ApplicationState.Calibrations(m_ValoreIndice).memorySize = TabSizeValue

                ' The byte update delay from the chosen row is widened to Long for storage.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.DD_ByteUpdateDelay = CLng(ZenbeDor.ByteUpdateDelayFromOpenedDatabase(rows(ActualNum - 1), ""))

                ' Two copies of the table start are taken: the first stays at the table start for
                ' descriptor selection, and the second is moved to the group header below.
                IndirizzoAssolutoInizioTabSelezionata = CType(ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone, AddressS)
                IndirizzoAssolutoInizioTabSelezionata0Based = CType(ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone, AddressS)

                '-----------------Parte relativa alla classe osservata--------------------
                DescrittoreClassFromDatabase = New OggettoDescrittoreClassFromDatabase
                LunghezzaIntestazioneGruppo = 0
                ' If a descriptor is selected, the header address becomes table start plus
                ' byte_inizio, e.g. start 0x1000 with byte_inizio 16 gives 0x1010, and the header
                ' length is lunghezza_in_bytes; otherwise the header length stays 0.
                If CalibrationTreeBuilder.TrySelectCalibration(db, SoftwareCategory.Legacy, m_ValoreIndice, IndirizzoAssolutoInizioTabSelezionata, "", DescrittoreClassFromDatabase, DescrittoreTrovato) Then
                    IndirizzoAssolutoInizioTabSelezionata0Based.SetAddress(CULng(IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CType(DescrittoreClassFromDatabase, OggettoDescrittoreClass).byte_inizio.QByte))
                    LunghezzaIntestazioneGruppo = CType(DescrittoreClassFromDatabase, OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                Else
                    LunghezzaIntestazioneGruppo = 0
                End If

                ' When TrySelectCalibration reports DescrittoreTrovato, the load stops here with a
                ' view reset, before any name is read from the device.
                If DescrittoreTrovato Then
                    FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))
                    db.Dispose()
                    CalibrationManager.ResetCalibrationView(m_ValoreIndice)
                    Exit Sub
                End If
                '------------------------------------------------------

                'tentativo di leggere la Table Name con due letture ECT Banco
                'la seconda lettura è tipo ECUSN
                newTableName = ""
                ' With a header present, its bytes are read from the device as the table name; a
                ' failed read shows a database message, refocuses the editor and resets the view.
                If LunghezzaIntestazioneGruppo > 0 Then
                    'NomeTabella NON NULLO verifico che sia una scritta valida

                    If ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.SCO_ReadSWNAmeString(CalibrationSession.IsOnline, deviceNameLocal, IndirizzoAssolutoInizioTabSelezionata0Based.ReadOnlyAddressValue, LunghezzaIntestazioneGruppo, newTableName) = False Then

                        FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))

                        Dim dummyStr(-1) As String
                        TempReturnValue = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 176, dummyStr)

                        FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(m_ValoreIndice))
                        db.Dispose()
                        CalibrationManager.ResetCalibrationView(m_ValoreIndice)

                        Exit Sub
                    End If
                Else
                    ' Without a header the table number becomes the name: Str(3) gives " 3" with a
                    ' leading sign space, and Trim makes it "3".
                    newTableName = Trim(Str(ActualNum))
                End If

                'frammento il nome e restituisco le sue parti
                tableName = ""
                Id = ""
                TableString = ""
                ' The name is split into tableName, Id and TableString before trimming; these
                ' parts later fill NomeInCalibrazione, DataInCalibrazione and OraInCalibrazione.
                TalvaLor.CalibrationModule.IsolaPartiNomeTabella(newTableName, tableName, Id, TableString)

                newTableName = Trim(newTableName) ' evita problemi di numeri dispari di lettere
                ' HasTableName is True for any non-blank name and is passed to
                ' EditCalibrationDescriptor.
                HasTableName = newTableName <> ""

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.Devicename = deviceNameLocal

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = descriptor_IsEncrypted

                ' The opener field content stored earlier is cleared here, while the device name,
                ' encryption flag and ElfOriented value are stored again from the values gathered
                ' above.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.CalibrationOpenerFieldContent = ""
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(m_ValoreIndice).ECTCommObj.DevIDVAR(deviceNameLocal).ElfOriented

                ' A negative stored start address is reset through Initialize instead of being
                ' kept.
                If ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue < 0 Then
                    ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                End If

                ' The 1-based table position is kept as the progressive memory-map index for this
                ' slot.
                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = NumMaxTabelle

                ' we consider 3 channel
                ApplicationState.Calibrations(m_ValoreIndice).CanaliAnimazioni(0).DbMisBasePuro_set(deviceNameLocal)
                ' Each of the three animation channels, indexes 0 to 2, is bound to the device and
                ' has its variable source reset, so CanaliAnimazioni must hold at least three
                ' entries.
                ApplicationState.Calibrations(m_ValoreIndice).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
                ApplicationState.Calibrations(m_ValoreIndice).CanaliAnimazioni(1).DbMisBasePuro_set(deviceNameLocal)
                ApplicationState.Calibrations(m_ValoreIndice).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
                ApplicationState.Calibrations(m_ValoreIndice).CanaliAnimazioni(2).DbMisBasePuro_set(deviceNameLocal)
                ApplicationState.Calibrations(m_ValoreIndice).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

                ' The byte buffer only grows: with UBound 99 and TabSizeValue 256 it is resized to
                ' UBound 255, keeping existing bytes, while a larger buffer is left as it is.
                If UBound(ApplicationState.Calibrations(m_ValoreIndice).Calibration_0based_Array) < TabSizeValue - 1 Then
                    ReDim Preserve ApplicationState.Calibrations(m_ValoreIndice).Calibration_0based_Array(TabSizeValue - 1)
                End If

                ApplicationState.Calibrations(m_ValoreIndice).BasicCalibrationInfo.num_bytes_tabella = TabSizeValue

                ' AlberoDescrittoreCaricato is cleared before EditCalibrationDescriptor; the
                ' descriptor is read and the editor filled only when that call returns True, while
                ' the menu refresh at the end runs either way.
                ApplicationState.Calibrations(m_ValoreIndice).AlberoDescrittoreCaricato = False
                If CalibrationManager.EditCalibrationDescriptor(db, m_ValoreIndice, HasTableName, FlagOld) Then
                    CalibrationManager.ReadCalibrationDescriptor(db, m_ValoreIndice)

                    ApplicationState.Calibrations(m_ValoreIndice).NomeInCalibrazione = tableName
                    ApplicationState.Calibrations(m_ValoreIndice).DataInCalibrazione = Id
                    ApplicationState.Calibrations(m_ValoreIndice).OraInCalibrazione = TableString

                    ' The editor shows the table number, the device file name without extension,
                    ' and the name and formatted date and time parts taken from the header.
                    ApplicationState.CalibrationEditors(m_ValoreIndice).CalibrationIndex.Text = CType(NumMaxTabelle, String)
                    ApplicationState.CalibrationEditors(m_ValoreIndice).DeviceName.Text = IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(m_ValoreIndice).Device_selezionato_fullPathDeviceName)
                    ApplicationState.CalibrationEditors(m_ValoreIndice).NOME_LABEL.Text = ApplicationState.Calibrations(m_ValoreIndice).NomeInCalibrazione
                    ApplicationState.CalibrationEditors(m_ValoreIndice).DATA_LABEL.Text = ApplicationState.Calibrations(m_ValoreIndice).FormattaData(ApplicationState.Calibrations(m_ValoreIndice).DataInCalibrazione) & " " & ApplicationState.Calibrations(m_ValoreIndice).OraInCalibrazione

                    ApplicationState.CalibrationEditors(m_ValoreIndice).DEVICESCELTO.Visible = True
                    ApplicationState.CalibrationEditors(m_ValoreIndice).INFOTABELLACARICATA.Visible = True

                    ' Saving to file is offered only when the calibration is not flagged
                    ' NewToBeSaved.
                    ApplicationState.CalibrationEditors(m_ValoreIndice).Savetofilemenu2.Enabled = Not ApplicationState.Calibrations(m_ValoreIndice).NewToBeSaved
                    ApplicationState.CalibrationEditors(m_ValoreIndice).Closemenu2.Visible = True

                    CalibrationManager.UpdateReadOnlyState(m_ValoreIndice)

                    Dim ChecksumDescriptor As New OggettoDescrittoreClassFromDatabase
                    ' The checksum is read into a fresh descriptor and its start and value, and
                    ' ShowChecksumLabel displays it from that same descriptor and value.
                    ReadChecksum(m_ValoreIndice, ChecksumDescriptor, ChecksumStart, ChecksumValue, False)
                    ShowChecksumLabel(m_ValoreIndice, ChecksumDescriptor, ChecksumValue)

                    GridCalibration.ReorderObjectsAndReport(m_ValoreIndice, True, False)

                    ' Per allineare il contenuto col formato infochildMDI
                    ApplicationState.CalibrationEditors(m_ValoreIndice).ValutaCompare()

                    ' A new GUID marks each successful load as a distinct editing session.
                    ApplicationState.Calibrations(m_ValoreIndice).CalibrationEditingGUID = Guid.NewGuid.ToString

                    CalibrationWindowManager.ResetDeviceTree(m_ValoreIndice)

                    ' After the tree reset, the loaded calibration is announced through
                    ' CalibrationBridge.
                    CalibrationBridge.SendCalibrationUpdate(m_ValoreIndice, False, 1000, 0UL, 0)

                End If

                ' Menus are refreshed once the version check passes and the early returns are
                ' avoided, whether or not the descriptor could be edited.
                MenuLocalizer.UpdateMainMenuState()
                MenuLocalizer.LocalizeCalibrationMenus(m_ValoreIndice)
                MenuLocalizer.UpdateCalibrationMenus()

            End If

        End If

        ' Reached when the read or version check fails and at the end of a completed load; every
        ' early return above disposes db itself before leaving.
        db.Dispose()

    End Sub

End Module
End Namespace
