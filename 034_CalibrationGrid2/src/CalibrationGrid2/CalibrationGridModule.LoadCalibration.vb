' Loads one editable calibration table from the device selected in slot e into the calibration
' editor. It reads the device database into DbDoc and checks its version. It then takes start
' addresses, length, page and buffer settings from the MemoryMap download rows, runs a table
' password check when the euro condition requires one, reads the table name string from the
' device, and finally opens the descriptor and refreshes the editor and menus. State is built up
' step by step in Calibrations(e).BasicCalibrationInfo, and later steps read back earlier ones,
' such as the first table's start address used for the offset. Most failures after the version
' check focus the editor, dispose DbDoc, reset the calibration view and exit, some after showing a
' communication or database message.
Option Explicit On
Imports System
Imports System.IO
Imports LandaVik
Imports ECTDbClassLibrary
Imports GallaNor
Imports System.Windows.Forms
Imports ECTBaseClassLibrary.CalibrationModule
Imports App.State.ApplicationState
Imports App.Data.StartupModule
Imports CalibrationEditorCore.CalibrationSession


Namespace CalibrationGrid2
Partial Module CalibrationGridModule


    ''' <summary>
    ''' e indexes both Calibrations and CalibrationEditors. m is the 1-based position of the wanted
    ''' table among the download rows, and 0 means the first table. Because m is ByVal, normalising
    ''' it below does not change the caller's value, but the normalised value is what gets shown,
    ''' stored and passed to the password and map calls.
    ''' </summary>
    Public Sub LoadCalibration(ByVal e As Integer, ByVal m As Integer)

        ' When not online the method returns at once, before any DataSet is created.
        If Not IsOnline Then Exit Sub
        Dim DbDoc As New DataSet

        Dim MyWriteProtected As Boolean = False
        Dim IsTemplate As Boolean = False
        Dim SIdCalib As Boolean = False
        Dim VarSignatureValue As String = ""
        Dim IsEncrypted As Boolean = False
        Dim IsPasswordProtected As Boolean = False
        Dim Devicename As String

        Dim currentdevice As String

        currentdevice = Calibrations(e).Device_selezionato_fullPathDeviceName

        ' The device name goes through CleanMultiDeviceSuffix for the read, while currentdevice
        ' keeps the full name that is stored later. DbDoc and the encryption and password flags
        ' filled here are used by the rest of the method.
        If Not Calibrations(e).CalibJalvaNoObj.MyRead_DEVICE_MACRO(DeviceManagement, Remotable32Agent, AlterDeviceMode, DbDoc, ECTDeviceFunctions.CleanMultiDeviceSuffix(currentdevice), MyWriteProtected, IsTemplate, SIdCalib, VarSignatureValue, Not DeviceAlterFlag, IsEncrypted, IsPasswordProtected, False, True) Then
            ' A failed read disposes DbDoc and exits without resetting the calibration view.
            DbDoc.Dispose()
            Exit Sub
        End If

        'se qui posso aprire il database in lettura
        If AppOptions.CalibrationManager.CheckDatabaseVersion(DbDoc, False) Then
            ' When the version check fails, the whole body is skipped and only the final Dispose
            ' runs, with no message from this method.
            Calibrations(e).BasicCalibrationInfo.TabelType = 1
            If IsOnline Then
                ' The device toolbar is disabled while the communication form is set up, then put
                ' back to its previous state rather than forced on.
                Dim OldState As Boolean = My.Forms.MainForm.MainToolStripDev.Enabled
                My.Forms.MainForm.MainToolStripDev.Enabled = False
                CalibrationEditor.CalibrationHelpers.InitFormCommunication(e, False)
                My.Forms.MainForm.MainToolStripDev.Enabled = OldState
            End If
            Calibrations(e).BasicCalibrationInfo.CalibrationCategory = LorneNex.SoftwareCategory.Calibration
            ' Trimming dots from ".TAB" stores the extension as "TAB".
            Calibrations(e).BasicCalibrationInfo.CalibrationExtensionWithoutStartingDot = ".TAB".Trim(New Char() {"."c})
            Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = IsEncrypted
            Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = IsPasswordProtected

            ' The signature and full path are recorded as the device the calibration belongs to,
            ' kept apart from the selected-device field.
            Calibrations(e).device_della_calibrazione_signatureValue = VarSignatureValue
            Calibrations(e).Device_della_calibrazione_fullPathDeviceName = currentdevice

            Devicename = ""
            ' Devicename goes in empty and is filled by the loader. From here on it is the key for
            ' DevIDVAR and for every communication call below.
            DeviceSettings.DeviceSettingsLoader.LoadDeviceSettings(e, DbDoc, IsEncrypted, Devicename, Calibrations(e).Device_selezionato_fullPathDeviceName)
            Calibrations(e).BasicCalibrationInfo.Devicename = Devicename
            ' The encryption and password flags are queried again for the selected device and
            ' overwrite the values stored just above.
            Calibrations(e).CalibJalvaNoObj.GetDevice_IsEncrypted(Calibrations(e).Device_selezionato_fullPathDeviceName, IsEncrypted, IsPasswordProtected)
            Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = IsEncrypted
            Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = IsPasswordProtected


            ' The map switch field content is kept both as the opener field and for the ApriMappa
            ' call after a passed password check.
            Dim CampoID_Macro As String = Calibrations(e).ECTCommObj.GetMapSwitchFieldContent(DbDoc)

            Calibrations(e).BasicCalibrationInfo.CalibrationOpenerFieldContent = CampoID_Macro

            Calibrations(e).BasicCalibrationInfo.ElfOriented = Calibrations(e).ECTCommObj.DevIDVAR(Devicename).ElfOriented

            ' This MapDcp field content is only used later, when the euro condition is checked.
            Dim OriginalMapDcpFieldContent_inUppercase_asWrittenInDB As String = Calibrations(e).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(DbDoc)

            ' Only IsOK of the static table start is tested here. The field set next records which
            ' device that search was done for.
            Dim StaticTableStart As AddressS = Calibrations(e).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(IsOnline, Devicename, False, True)
            Calibrations(e).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = Calibrations(e).Device_selezionato_fullPathDeviceName

            ' If the static table start cannot be obtained, a communication problem message with
            ' an empty detail text is shown before the view is reset.
            If Not (StaticTableStart.IsOK) Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(Devicename, ResourceDataSet, LanguageIndex, "", False)
                DbDoc.Dispose()
                AppOptions.CalibrationManager.ResetCalibrationView(e)
                Exit Sub
            End If

            ' The descriptor's custom extension, without its dot, is the default that
            ' GetDefaultCalibrationExtensionBasedOnDescriptorName receives by reference. The
            ' resulting text is then normalised and stored back.
            Dim DefaultExtensionFuncReference As String = Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot.Trim(New Char() {"."c})
            ZenbeDor.GetDefaultCalibrationExtensionBasedOnDescriptorName(DbDoc, LorneNex.SoftwareCategory.Calibration, Calibrations(e).descriptorName, DefaultExtensionFuncReference)
            Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(DefaultExtensionFuncReference)

            '''''''''begin download bytes specify for download table
            Dim CalibTables As DataTable = DbDoc.Tables("MemoryMap")
            ' This starts as an empty array and RicavaInsiemi_download_upload_editable_exportable
            ' fills it with the download rows and the editable count.
            Dim DownloadRows() As DataRow = New DataRow(-1) {}
            Dim NumeroTabelleDownloadEditable As New CalibrationTypeCount

            Calibrations(e).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(DbDoc.Tables("MemoryMap"), LorneNex.SoftwareCategory.Calibration, "", DownloadRows, NumeroTabelleDownloadEditable)

            Dim pausaflag As Boolean = False
            ' The first editable row supplies provisional page size, pause flag, buffer size and
            ' read-only flag. The selected row overwrites all of them further down, and the loop
            ' stops at the first match.
            If NumeroTabelleDownloadEditable.EditableCalibrationCount > 0 Then
                For i = 1 To DownloadRows.Length
                    With DownloadRows(i - 1)
                        If Convert.ToBoolean(DownloadRows(i - 1).Item("EditableCalibration")) Then
                            Calibrations(e).BasicCalibrationInfo.DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(DownloadRows(i - 1), "", pausaflag)
                            Calibrations(e).BasicCalibrationInfo.PausaFlag = pausaflag
                            Calibrations(e).BasicCalibrationInfo.MaxDownloadBuffer = DownloadRows(i - 1)("MaxDownloadBuffer")
                            ' The ReadOnly column is optional, and when it is missing the
                            ' calibration is treated as writable.
                            If DownloadRows(i - 1).Table.Columns.Contains("ReadOnly") Then
                                Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = DownloadRows(i - 1)("ReadOnly")
                            Else
                                Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = False
                            End If
                            Exit For
                        End If
                    End With
                Next
            End If
            'begin: verifica se il valore indirizzo assoluto inizio tabella statica di prima tabella del tipo 'ECTSCalibration.LorneNex.SoftwareCategory.Calibration' uguale a ' XA_AMMStartAddress'
            If DownloadRows.Length = 0 Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                DbDoc.Dispose()
                AppOptions.CalibrationManager.ResetCalibrationView(e)
                Exit Sub
            End If
            ' The start address is always taken from the first download row, editable or not. It
            ' is kept as IndirizzoAssolutoInizioTab1 and becomes the base of TableOffset in the
            ' euro branch.
            Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1 = Calibrations(e).ECTCommObj.Get_XA_AMMStartAddress(IsOnline, Devicename, DownloadRows(0), "XA_AMMStartAddress")
            If Not Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1.IsOK Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                DbDoc.Dispose()
                Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(Devicename, ResourceDataSet, LanguageIndex, EvneZa.VoceDiDatabaseMenu(ResourceDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", LanguageCode, Nothing), False)
                AppOptions.CalibrationManager.ResetCalibrationView(e)

                Exit Sub
            End If
            'end: verifica se il valore indirizzo assoluto inizio tabella statica di prima tabella del tipo 'ECTSCalibration.LorneNex.SoftwareCategory.Calibration uguale a ' XA_AMMStartAddress'
            Dim tabellaselezionataindex As Integer
            ' A table number of 0 selects the first table. For example, m = 0 becomes 1 and uses
            ' DownloadRows(0), while m = 3 uses DownloadRows(2) and needs at least three rows.
            If m = 0 Then
                m = 1
                tabellaselezionataindex = 1
            Else
                tabellaselezionataindex = m
            End If
            ' A table number beyond the row count resets the view without a message.
            If DownloadRows.Length < tabellaselezionataindex Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                DbDoc.Dispose()
                AppOptions.CalibrationManager.ResetCalibrationView(e)

                Exit Sub
            End If
            ' Only rows flagged EditableCalibration can be loaded, and any other row resets the
            ' view.
            If Not Convert.ToBoolean(DownloadRows(tabellaselezionataindex - 1).Item("EditableCalibration")) Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                DbDoc.Dispose()
                AppOptions.CalibrationManager.ResetCalibrationView(e)

                Exit Sub
            End If
            ' This is the start address of the selected table, which is the base for the Ww
            ' address, the name field address and the descriptor.
            Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata = Calibrations(e).ECTCommObj.Get_XA_AMMStartAddress(IsOnline, Devicename, DownloadRows(tabellaselezionataindex - 1), "XA_AMMStartAddress")
            If Not Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                DbDoc.Dispose()
                Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(Devicename, ResourceDataSet, LanguageIndex, "", False)
                AppOptions.CalibrationManager.ResetCalibrationView(e)

                Exit Sub
            End If
            ' Binary_Format is also optional and defaults to False.
            If DownloadRows(tabellaselezionataindex - 1).Table.Columns.Contains("Binary_Format") Then
                Calibrations(e).BasicCalibrationInfo.Binary_Format = DownloadRows(tabellaselezionataindex - 1)("Binary_Format")

            Else
                Calibrations(e).BasicCalibrationInfo.Binary_Format = False
            End If


            ' Page size, pause flag, buffer size and read-only flag now come from the selected row
            ' and replace the values taken from the first editable row.
            Calibrations(e).BasicCalibrationInfo.DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(DownloadRows(tabellaselezionataindex - 1), "", pausaflag)
            Calibrations(e).BasicCalibrationInfo.PausaFlag = pausaflag
            Calibrations(e).BasicCalibrationInfo.MaxDownloadBuffer = DownloadRows(tabellaselezionataindex - 1)("MaxDownloadBuffer")
            If DownloadRows(tabellaselezionataindex - 1).Table.Columns.Contains("ReadOnly") Then
                Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = DownloadRows(tabellaselezionataindex - 1)("ReadOnly")
            Else
                Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = False
            End If
            'lunghezza tabella statica
            Dim lunghezza_tabella As Integer = 0
            ' GetLunghezzaTabella works out the table length from the start, stop and size fields
            ' and writes it into lunghezza_tabella. A failure shows a database message and resets
            ' the view.
            If Not Calibrations(e).ECTCommObj.GetLunghezzaTabella(IsOnline, DownloadRows(tabellaselezionataindex - 1), Devicename, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", lunghezza_tabella, False) Then
                FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                DbDoc.Dispose()
                Dim Dummy() As String = New String(-1) {}

                Dim Res2 As MsgBoxResult = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, SettingsDataSet, ResourceDataSet, LanguageCode, MsgBoxStyle.OkOnly, 175, Dummy)
                AppOptions.CalibrationManager.ResetCalibrationView(e)
                Exit Sub
            End If
            ' The same length later sets num_bytes_tabella and the minimum size of
            ' Calibration_0based_Array.
            Calibrations(e).memorySize = lunghezza_tabella
            Calibrations(e).BasicCalibrationInfo.DD_ByteUpdateDelay = CLng(ZenbeDor.ByteUpdateDelayFromOpenedDatabase(DownloadRows(tabellaselezionataindex - 1), ""))


            'verifica condizione specifica euro
            Calibrations(e).Parola_richiesta = Calibrations(e).ECTCommObj.CheckEuroCondition(DownloadRows(tabellaselezionataindex - 1), Devicename, EvneZa.GetMapDcpOrLegacyDefault(OriginalMapDcpFieldContent_inUppercase_asWrittenInDB), Calibrations(e).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress)
            ' CheckEuroCondition sets Parola_richiesta and also fills
            ' mapDcpOrLegacyDefaultAddress, which must be valid before the offset can be computed.
            If Calibrations(e).Parola_richiesta Then
                If Not Calibrations(e).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.IsOK Then
                    FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                    DbDoc.Dispose()
                    AppOptions.CalibrationManager.ResetCalibrationView(e)
                    Exit Sub
                End If
                ' TableOffset is the first table's start minus the map default address, and the Ww
                ' address is the selected start minus that offset. For example, with a first table
                ' at 0x8000, a map default of 0x2000 and a selected table at 0x8400, the offset is
                ' 0x6000 and the Ww address is 0x2400. A start below the offset leaves the address
                ' initialised instead, because Convert.ToUInt64 throws on a negative value.
                Dim TableOffset As Long = CLng(Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue()) - CLng(Calibrations(e).BasicCalibrationInfo.mapDcpOrLegacyDefaultAddress.ReadOnlyAddressValue())
                If Not (Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() < TableOffset) Then
                    Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.SetAddress(Convert.ToUInt64(Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() - TableOffset))
                Else
                    Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.Initialize()
                End If
            End If

            ' pswornotfound becomes True only when the password check passes, and it lets loading
            ' continue even though a password was required.
            Dim pswornotfound As Boolean = False
            If Calibrations(e).Parola_richiesta Then
                Dim PasswordModified As Boolean = False
                Dim currentdataBaseMapPswIsOk As Boolean = False
                Dim VoidPassword As Boolean = False

                ' The password check gets the main window title, the device, the Ww address and
                ' the table number as a Short. It reports back whether the password was modified,
                ' whether the database map password matched, and whether the password was empty.
                If Not ActiveCalibrationModifier.Check_Parola_Tabelle(CType(My.Forms.MainForm, Form).Text, True,
                       Calibrations(e).ECTCommObj,
                       Devicename,
                       Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue(),
                       CShort(m),
                       ResourceDataSet,
                       LanguageCode,
                       False,
                       PasswordModified,
                       currentdataBaseMapPswIsOk,
                       VoidPassword) Then
                    ' A failed check with a modified or empty password resets the view. Any other
                    ' failure leaves pswornotfound False, so the loading block below is skipped
                    ' and only DbDoc is disposed.
                    If (PasswordModified Or VoidPassword) Then
                        FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                        DbDoc.Dispose()
                        AppOptions.CalibrationManager.ResetCalibrationView(e)
                        Exit Sub
                    End If
                Else
                    pswornotfound = True
                    ' After a passed check the map is opened. If the database map password also
                    ' matched, other processes are told through the calibration window name.
                    Calibrations(e).ECTCommObj.ApriMappa(Devicename, CampoID_Macro, m, IsOnline)
                    If currentdataBaseMapPswIsOk Then
                        LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(LorneNex.SoftwareCategory.Calibration, m, CalibrationMessaging.CalibrationBridge.GetCalibrationWindowName())
                    End If
                End If
            End If
            ' Not binds tighter than Or, so this reads as (Not Parola_richiesta) Or pswornotfound.
            ' Loading therefore runs when no password was needed or when the check passed.
            If Not Calibrations(e).Parola_richiesta Or pswornotfound Then
                ' Both are clones, so setting BeginAddress and passing firsttableAddress on never
                ' changes the stored selected-table address.
                Dim firsttableAddress As AddressS = CType(Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone(), AddressS)
                Dim BeginAddress As AddressS = CType(Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Clone(), AddressS)
                Dim datifield As New OggettoDescrittoreClassFromDatabase
                Dim Nofield As Boolean = False
                Dim TableLengthInBytes As Integer
                ' When a name field is found, BeginAddress becomes the table start plus the
                ' field's start byte, added as Decimal before converting to UInt64. For example,
                ' 0x8400 + 16 gives 0x8410, and the field length becomes the number of bytes to
                ' read. Without a field the length is 0.
                If CalibrationTreeView.CalibrationTreeBuilder.TrySelectCalibration(DbDoc, LorneNex.SoftwareCategory.Calibration, e, firsttableAddress, "", datifield, Nofield) Then
                    'begin: l'indirizzo assoluto relativo è il byte iniziale dei campi LBUS supponendo che neil file delle tabelle statiche statico il byte iniziale dei campi dati LBUS sia $xxxxxx01 (campo xml byte inizio =0)
                    BeginAddress.SetAddress(Convert.ToUInt64(CDec(firsttableAddress.ReadOnlyAddressValue()) + CDec(datifield.byte_inizio.QByte)))
                    'end: l'indirizzo assoluto relativo è il byte iniziale dei campi LBUS supponendo che neil file delle tabelle statiche statico il byte iniziale dei campi dati LBUS sia $xxxxxx01 (campo xml byte inizio =0)
                    TableLengthInBytes = datifield.lunghezza_in_bytes.QByte
                Else
                    TableLengthInBytes = 0
                End If
                ' Nofield reports that the descriptor has no usable field, and loading stops.
                If Nofield Then
                    FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                    DbDoc.Dispose()
                    AppOptions.CalibrationManager.ResetCalibrationView(e)
                    Exit Sub
                End If
                Dim buff As String = ""
                ' With a positive length the name string is read from the device. Otherwise the
                ' table number itself is used: Str(3) gives " 3" and Trim gives "3".
                If TableLengthInBytes > 0 Then
                    If Not Calibrations(e).ECTCommObj.SCO_ReadSWNAmeString(IsOnline, Devicename, BeginAddress.ReadOnlyAddressValue(), CInt(TableLengthInBytes), buff) Then
                        FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                        Dim Dummy() As String = New String(-1) {}

                        ' A failed name read shows a database message, and the editor is focused
                        ' again after the message box closes.
                        Dim Res2 As MsgBoxResult = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, SettingsDataSet, ResourceDataSet, LanguageCode, MsgBoxStyle.OkOnly, 176, Dummy)
                        FocusHelpers.FocusUtilities.FocusCalibrationControl(CalibrationEditors(e))
                        DbDoc.Dispose()
                        AppOptions.CalibrationManager.ResetCalibrationView(e)
                        Exit Sub
                    End If
                Else
                    buff = Trim(Str(tabellaselezionataindex))
                End If
                Dim nome As String = ""
                Dim Data As String = ""
                Dim ora As String = ""
                ' The name string is split into name, date and time parts. After trimming,
                ' tabname_not_void tells the descriptor editor whether any name text exists, which
                ' the number fallback always provides.
                TalvaLor.CalibrationModule.IsolaPartiNomeTabella(buff, nome, Data, ora)
                buff = Trim(buff)
                Dim tabname_not_void As Boolean
                tabname_not_void = buff <> ""

                Calibrations(e).BasicCalibrationInfo.Devicename = Devicename

                Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = IsEncrypted
                Calibrations(e).BasicCalibrationInfo.CalibrationOpenerFieldContent = CampoID_Macro
                Calibrations(e).BasicCalibrationInfo.ElfOriented = Calibrations(e).ECTCommObj.DevIDVAR(Devicename).ElfOriented
                ' A negative selected address is reset to its initial state before it reaches the
                ' descriptor code.
                If Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue < 0 Then
                    Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.Initialize()
                End If
                ' The stored index is the normalised 1-based m, so 0 is kept as 1.
                Calibrations(e).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = m

                'DbMisBasePuro dei canali di animazione viene impostato con il nome del device
                Calibrations(e).CanaliAnimazioni(0).DbMisBasePuro_set(Devicename)
                ' Each of animation channels 0 to 2 gets the device name as its base and has its
                ' variable source reset, so no earlier variable stays bound.
                Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()

                Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_set(Devicename)
                Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()

                Calibrations(e).CanaliAnimazioni(2).DbMisBasePuro_set(Devicename)
                Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
                ' The array only grows, keeping existing bytes. A 256-byte table needs UBound 255,
                ' and an already larger array keeps its size and its extra entries.
                If UBound(Calibrations(e).Calibration_0based_Array) < (lunghezza_tabella - 1) Then
                    ReDim Preserve Calibrations(e).Calibration_0based_Array(lunghezza_tabella - 1)
                End If
                Calibrations(e).BasicCalibrationInfo.num_bytes_tabella = lunghezza_tabella
                ' The descriptor tree is marked as not loaded before the descriptor is edited.
                Calibrations(e).AlberoDescrittoreCaricato = False


                ' The descriptor is read and the editor filled only when editing the descriptor
                ' succeeds. The menus below are refreshed either way.
                If AppOptions.CalibrationManager.EditCalibrationDescriptor(DbDoc, e, tabname_not_void, False) Then
                    AppOptions.CalibrationManager.ReadCalibrationDescriptor(DbDoc, e)
                    Calibrations(e).NomeInCalibrazione = nome
                    Calibrations(e).DataInCalibrazione = Data
                    Calibrations(e).OraInCalibrazione = ora
                    CalibrationEditors(e).CalibrationIndex.Text = CStr(m)
                    CalibrationEditors(e).DeviceName.Text = Path.GetFileNameWithoutExtension(Calibrations(e).Device_selezionato_fullPathDeviceName)
                    CalibrationEditors(e).NOME_LABEL.Text = Calibrations(e).NomeInCalibrazione
                    ' The label shows the formatted date followed by a space and the time text
                    ' from the table name.
                    CalibrationEditors(e).DATA_LABEL.Text = Calibrations(e).FormattaData(Calibrations(e).DataInCalibrazione) + " " +
                                                           Calibrations(e).OraInCalibrazione
                    CalibrationEditors(e).DEVICESCELTO.Visible = True
                    CalibrationEditors(e).INFOTABELLACARICATA.Visible = True


                    ' Saving to a file is offered only when the calibration is not flagged
                    ' NewToBeSaved.
                    CalibrationEditors(e).Savetofilemenu2.Enabled = Not Calibrations(e).NewToBeSaved
                    CalibrationEditors(e).Closemenu2.Visible = True

                    AppOptions.CalibrationManager.UpdateReadOnlyState(e)

                    Dim ChecksumDescriptor As New OggettoDescrittoreClassFromDatabase
                    Dim ChecksumIndex As Integer = 0
                    Dim ChecksumValue As Integer = 0
                    ' The checksum is read first so its label can be shown from the returned
                    ' descriptor and value, before the grid is reordered and the compare state
                    ' evaluated.
                    ReadChecksum(e, ChecksumDescriptor, ChecksumIndex, ChecksumValue, False)
                    ShowChecksumLabel(e, ChecksumDescriptor, ChecksumValue)
                    CalibrationGrid.GridCalibration.ReorderObjectsAndReport(e, True, False)
                    CalibrationEditors(e).ValutaCompare()
                    ' Each successful load gets a new GUID identifying this editing session.
                    Calibrations(e).CalibrationEditingGUID = System.Guid.NewGuid.ToString()


                    App.Security.CalibrationWindowManager.ResetDeviceTree(e)


                    ' The other side is told of the update only after the editor, checksum and
                    ' device tree are ready.
                    CalibrationMessaging.CalibrationBridge.SendCalibrationUpdate(e, False, 1000, 0UL, 0)
                End If
                ' These menu refreshes run on the loading path whether or not the descriptor step
                ' succeeded.
                App.MenuLocalization.MenuLocalizer.UpdateMainMenuState()

                App.MenuLocalization.MenuLocalizer.LocalizeCalibrationMenus(e)
                App.MenuLocalization.MenuLocalizer.UpdateCalibrationMenus()

            End If


        End If
        ' Reached on normal completion and when the version check fails, while the early failure
        ' paths dispose DbDoc themselves.
        DbDoc.Dispose()
    End Sub


End Module
End Namespace
