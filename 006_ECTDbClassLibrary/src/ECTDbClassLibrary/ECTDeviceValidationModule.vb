' Checks a loaded device database and realigns its variable tables with an ELF file, then reports
' and tracks what changed. SimpleDatabaseValidation is the entry point: it gates on a named,
' loaded, intact device, runs structure and content checks, and for ELF-oriented devices descends
' through Data_DbFullValidation, Data_DbFullValidation_2 and Data_CheckIfELFExistsAndValidateAllDb
' to Data_MACROLoadElfIfItIsNotAlreadyLoadedAndValidateAllDb. That routine loads the ELF, or
' reuses an ElfClass that is already loaded, and runs ValidateDB on the tables; ValidateDB
' rewrites addresses, sizes, signedness and types row by row and uses SvalidaNomiUsati to withdraw
' validation from duplicated names. Results are shared through the device object: its DataSet's
' pending changes, LogicallyDeclaredChangeFlag, the ModificaIniziale strings that MostraErrori
' lists, and the per-table ValidationErrors slots.
Option Explicit On
Imports LandaVik
Imports LandaVik.LorneNex
Imports GallaNor

Imports IxneLor
Imports Remotable32AgentInterface
Namespace ECTDbClassLibrary

''' <summary>
''' Keeps no state of its own: everything lives in the ECTDevice, ElfClass and shared-variables
''' objects passed in. Callers that pass the same ElfClass instance by reference let a later call
''' reuse an ELF that is already parsed instead of loading it again.
''' </summary>
Public Module ECTDeviceValidationModule

    ''' <summary>
    ''' Returns True once the device's dataset is accepted as a valid device and the checks have
    ''' run, even if corrections were made. It returns False when no device name is set, the device
    ''' isn't loaded, the checksum step declines, or the dataset isn't a valid device.
    ''' theDatabaseListNeedsRefresh reports whether the caller should reload its device list.
    ''' userInteractionIsEnabled suppresses every message box when False. recheckaftervalidation
    ''' repeats the content check after ELF alignment.
    ''' </summary>
    Public Function SimpleDatabaseValidation(ByVal SharedVars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice, ByRef localelfo As ElfClass, ByVal userInteractionIsEnabled As Boolean, ByVal recheckaftervalidation As Boolean, ByRef theDatabaseListNeedsRefresh As Boolean) As Boolean
        Dim theDbDataSetIsValid As Boolean = False
        Dim checksumchanged = False
        Dim theMsgBoxResult As MsgBoxResult

        Dim theChecksumWasUpdated As Boolean = False
        ' The output flag is cleared at once so that an early exit through any of the guards below
        ' still leaves it defined. The real value is assigned just before the return.
        theDatabaseListNeedsRefresh = False

        Dim theCounterMemoryMapHasBeenForced = False

        ' The expression parses as (name = "") = False, so the body runs only for a non-empty
        ' device name. The same "= False" idiom recurs throughout the module as a negation.
        If localDevice.NomeBaseDeviceCorrente = "" = False Then
            If localDevice.Loaded = True Then
                ' The checksum check may itself prompt the user or save the database. When it
                ' returns False the function falls straight through and returns False.
                If localDevice.ChecksumIsOkOrItHasBeenFixedBySavingDatabaseOrUserDecidedToContinueAnyway(userInteractionIsEnabled) = True Then
                    If localDevice.TheCurrentLoadedDbDataSetIsAValidDevice() = True Then

                        ' Every validation slot is reset before any check runs, so results from an
                        ' earlier run can't survive. ValidateDB and the ELF routine overwrite the
                        ' slots for the tables they examine.
                        For i As Integer = 0 To UBound(localDevice.ValidationErrors)
                            localDevice.ValidationErrors(i) = ECTDevice.ValidationErrorTypeBitField.Nothing_
                        Next

                        ' Structure is checked before the device properties are read and before
                        ' any content check, because the later steps read tables and columns that
                        ' this call guarantees.
                        localDevice.CheckDeviceDatabaseStructure(SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.extern_UltimoIndicelingua)

                        localDevice.GetDevicePropertiesMACRO()

                        checksumchanged = False
                        ' ValidazioneCounterMemoryMap reports a correction only through the ByRef
                        ' flag. The flag is reset first, so a stale True from earlier can't leak
                        ' in.
                        Call ValidazioneCounterMemoryMap(localDevice.DeviceDataSet, checksumchanged)
                        If checksumchanged = True Then
                            ' A memory-map correction may not show up as a pending DataSet change.
                            ' Setting the logical flag forces the save prompt below, and appending
                            ' "MemoryMap" makes MostraErrori list it among the content fixes.
                            localDevice.LogicallyDeclaredChangeFlag = True
                            localDevice.ModificaInizialeContenuto = True
                            localDevice.ModificaInizialeContenuto_string = localDevice.ModificaInizialeContenuto_string & vbCrLf & "MemoryMap"
                        End If
                        ' The argument is True only outside slave mode. Every later call that
                        ' receives SharedVars.SlaveMode = False uses it as the "user interaction
                        ' allowed" switch.
                        localDevice.Data_VerificaContenutoDb(SharedVars.SlaveMode = False)
                        localDevice.TheDeviceDatabaseFileIsOpenAndChecked = True


                        ' Only ELF-oriented devices take the full ELF realignment path. Others go
                        ' to the branch that calls Data_DbFullValidation, which returns at once
                        ' for non-ELF devices.
                        If localDevice.ElfOriented = True Then

                            Dim NomeCompletoELF As String
                            Dim DataElf As Date
                            ' Returns the full ELF path and fills DataElf by reference. DataElf is
                            ' then handed to the existence check, which may compare dates when
                            ' SharedVars.extern_CheckELFDateEnable is set.
                            NomeCompletoELF = localDevice.GetCompletoELFESTNameAndData(DataElf)
                            If BriraLix.ELFExists(NomeCompletoELF, DataElf, False, SharedVars.extern_CheckELFDateEnable) = True Then

                                ' Takes a snapshot before realignment, so the code below can tell
                                ' corrections made by the ELF validation apart from changes that
                                ' were already pending.
                                Dim ExistingDataChangeFlagBeforeValidation As Boolean = (localDevice.DeviceDataSet.HasChanges() = True) Or (localDevice.LogicallyDeclaredChangeFlag = True)

                                ' The ELF-found flag isn't needed here, so a literal is passed.
                                ' Its update is discarded.
                                Data_DbFullValidation(SharedVars, localDevice, localelfo, False)
                                If recheckaftervalidation = True Then
                                    localDevice.Data_VerificaContenutoDb(SharedVars.SlaveMode = False)
                                End If

                                ' The OK-only notice appears only when the dataset was clean
                                ' before and the ELF validation made it dirty.
                                ' ModificaInizialeContenuto records that content was corrected
                                ' even when no dialog is shown.
                                If ExistingDataChangeFlagBeforeValidation = False And ((localDevice.DeviceDataSet.HasChanges() = True) Or (localDevice.LogicallyDeclaredChangeFlag = True)) Then
                                    Dim thismessage() As String = {}
                                    If userInteractionIsEnabled = True Then
                                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 43, thismessage)
                                    End If
                                    localDevice.ModificaInizialeContenuto = True
                                End If

                                ' Any pending change, whether a DataSet edit or a logical flag,
                                ' leads to the save prompt. The dataset counts as valid either
                                ' way; only theMsgBoxResult differs, and it later decides the
                                ' refresh flag.
                                If (localDevice.DeviceDataSet.HasChanges() = True) Or (localDevice.LogicallyDeclaredChangeFlag = True) Then
                                    theMsgBoxResult = ChiediSeVuoleSalvareDopoCorrezione(SharedVars, localDevice, localelfo, userInteractionIsEnabled, theCounterMemoryMapHasBeenForced)
                                    theDbDataSetIsValid = True
                                Else
                                    Dim thismessage() As String = {}
                                    If userInteractionIsEnabled = True Then
                                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 61, thismessage) 'ECTMessage(61)
                                    End If
                                    theDbDataSetIsValid = True
                                End If
                            Else
                                ' solo ricalcolo canali
                                Call RiesameCanaliECanaliVirrtualiDopoValidazione(localDevice, localDevice.ElfOriented, SharedVars.SlaveMode = False)
                                ' This is reached when the ELF file isn't found or fails the date
                                ' check. Only channels and virtual channels are re-examined, so
                                ' the change test here sees only those corrections plus the
                                ' memory-map one.
                                If (localDevice.DeviceDataSet.HasChanges() = True) Or (localDevice.LogicallyDeclaredChangeFlag = True) Then
                                    theMsgBoxResult = ChiediSeVuoleSalvareDopoCorrezione(SharedVars, localDevice, localelfo, userInteractionIsEnabled, theCounterMemoryMapHasBeenForced)
                                    theDbDataSetIsValid = True
                                Else
                                    Dim thismessage() As String = {}
                                    If userInteractionIsEnabled = True Then
                                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 62, thismessage) 'ECTMessage(62)
                                    End If
                                    theDbDataSetIsValid = True
                                End If
                            End If
                        Else
                            ' For devices that aren't ELF-oriented this call does nothing, because
                            ' Data_DbFullValidation checks ElfOriented. The save prompt therefore
                            ' depends only on changes from the structure, memory-map and content
                            ' steps above.
                            Data_DbFullValidation(SharedVars, localDevice, localelfo, False)
                            If (localDevice.DeviceDataSet.HasChanges() = True) Or (localDevice.LogicallyDeclaredChangeFlag = True) Then
                                theMsgBoxResult = ChiediSeVuoleSalvareDopoCorrezione(SharedVars, localDevice, localelfo, userInteractionIsEnabled, theCounterMemoryMapHasBeenForced)
                                theDbDataSetIsValid = True
                            Else
                                Dim thismessage() As String = {}
                                If userInteractionIsEnabled = True Then
                                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 62, thismessage) 'ECTMessage(62)
                                End If
                                theDbDataSetIsValid = True
                            End If
                        End If
                    Else
                        ' The dataset failed the device test. With interaction enabled a notice is
                        ' shown; theDbDataSetIsValid stays False, so the caller gets False.
                        Dim thismessage() As String = {}
                        If userInteractionIsEnabled = True Then
                            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 15, thismessage) 'ECTMessage(15) 'La Database del device è danneggiata
                        End If
                    End If
                End If
            Else
                ' LOADING FAILED
                If localDevice.StatoCryptPrimaDiLettura <> localDevice.StatoCryptDopoLettura Or localDevice.StatoCPPrimaDiLettura <> localDevice.StatoCPDopoLettura Then
                    ' When the encryption or CP state differs between before and after reading,
                    ' the devices XML is saved again. theChecksumWasUpdated then forces a list
                    ' refresh even though loading failed.
                    SharedVars.JalvaNoObj.SaveDevicesXML(SharedVars.MyRemotableDatabaseManagementInterfaceObj)
                    theChecksumWasUpdated = True
                End If
                ' A notice is shown only when the device is still in the encrypted state after the
                ' read attempt, and only if interaction is enabled.
                If localDevice.StatoCryptDopoLettura = True Then
                    Dim thismessage() As String = {}
                    If userInteractionIsEnabled = True Then
                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 71, thismessage) 'ECTMessage(71)
                    End If
                End If
            End If
        End If
        ' The save prompt's result is read only here. If no prompt ran, theMsgBoxResult keeps its
        ' default value, which isn't Yes. For example, a failed load whose CP state changed gives
        ' True, while a clean valid run with no prompt gives False.
        theDatabaseListNeedsRefresh = (theMsgBoxResult = MsgBoxResult.Yes) Or (theChecksumWasUpdated = True)
        Return theDbDataSetIsValid
    End Function


    ''' <summary>
    ''' Channels are re-examined before virtual channels. localElfOriented tells both passes whether
    ''' ELF-derived fields apply, and userInteraction is passed only to the channel pass.
    ''' </summary>
    Public Sub RiesameCanaliECanaliVirrtualiDopoValidazione(ByVal localDevice As ECTDevice, ByVal localElfOriented As Boolean, ByVal userInteraction As Boolean)

        localDevice.RiesaminaContenutoCampiChannels(localElfOriented, userInteraction)
        localDevice.RiesaminaContenutoCampiVirtualChannels(localElfOriented)
    End Sub

    ''' <summary>
    ''' Shows, in a modal list, the structure corrections followed by the content corrections
    ''' gathered in the device's ModificaIniziale strings. Nothing happens unless
    ''' SharedVars.extern_ListaErroriAbilitata is True.
    ''' </summary>
    Public Sub MostraErrori(ByVal SharedVars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice)
        If SharedVars.extern_ListaErroriAbilitata = True Then
            ' Each accumulated string is passed through Semplifica and then split on CRLF, giving
            ' one list entry per recorded correction.
            Semplifica(localDevice.ModificaInizialeStruttura_string)
            Dim lista1() As String = Split(localDevice.ModificaInizialeStruttura_string, vbCrLf)
            Semplifica(localDevice.ModificaInizialeContenuto_string)
            Dim lista2() As String = Split(localDevice.ModificaInizialeContenuto_string, vbCrLf)

            ' The form's captions are localised through Carico_lingua_form before the window title
            ' is set from the menu entry for the fixed-errors list.
            Dim frmrep As New FrmListaStringhePlain
            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, frmrep, "frmListaStringhePlain", True)
            frmrep.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "" & "LISTTITLE_FIXED_ERRORS", Nothing)
            ' The list is display-only: no Cancel button, single selection, and no preselected
            ' record.
            frmrep.My_CancelVisibility = False
            frmrep.My_MultiSelectFlag = False
            frmrep.My_RecordsCount = 0
            frmrep.My_Record = Nothing
            Dim mytable As DataTable
            mytable = New DataTable
            Dim newrow As DataRow
            ' The form is given an empty DataTable with a single "Error" column, and rows are
            ' added through frmrep.My_List.
            frmrep.My_List = mytable
            frmrep.My_Rowfilter = ""
            frmrep.My_List.Columns.Clear()
            frmrep.My_List.Columns.Add(AggiungiCampo("Error", 10, Nothing))
            ' Structure entries are added only when the string is non-empty. Splitting an empty
            ' string would otherwise add one blank row.
            If localDevice.ModificaInizialeStruttura_string = "" = False Then
                For i As Integer = 0 To UBound(lista1)
                    newrow = frmrep.My_List.NewRow()
                    newrow("Error") = lista1(i)
                    frmrep.My_List.Rows.Add(newrow)
                Next
            End If
            ' A blank row is always added as a separator between the structure and content
            ' sections, even if either section is empty.
            newrow = frmrep.My_List.NewRow()
            newrow("Error") = ""
            frmrep.My_List.Rows.Add(newrow)
            If localDevice.ModificaInizialeContenuto_string = "" = False Then
                For i As Integer = 0 To UBound(lista2)
                    newrow = frmrep.My_List.NewRow()
                    newrow("Error") = lista2(i)
                    frmrep.My_List.Rows.Add(newrow)
                Next
            End If
            frmrep.My_ColumnNameToSort = ""
            ' A one-row, two-column array lists the single visible column, "Error", together with
            ' its companion setting.
            ReDim frmrep.My_ColumnNamesToShowInTheVariableList(0, 1)
            frmrep.My_ColumnNamesToShowInTheVariableList(0, 0) = "Error"
            frmrep.My_ColumnNamesToShowInTheVariableList(0, 1) = "!"
            frmrep.CaricaValori()
            Dim OldDialogIsActive As Boolean
            ' The shared dialog-active flag is set for the duration of the modal dialog and
            ' restored to its previous value afterwards, so nested dialogs keep the outer state.
            OldDialogIsActive = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            frmrep.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = OldDialogIsActive
            ' The form is disposed explicitly, because ShowDialog doesn't dispose it on close.
            frmrep.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Saves the device database. For ELF-oriented devices the save comes after a full ELF
    ''' realignment, so corrected addresses and sizes are part of the saved data. The save happens
    ''' whether or not the ELF file was found.
    ''' </summary>
    Public Sub Data_DeviceEditor_SaveDatabase(ByVal SharedVars As IxdeLioSharedVariablesClass, ByVal localdevice As ECTDevice, ByVal localelfo As ElfClass)

        Dim ELFFileExists = False
        If localdevice.ElfOriented = True Then
            Data_DbFullValidation(SharedVars, localdevice, localelfo, ELFFileExists)
        End If

        ' Saves through SimpleDeviceDatabaseSave, passing
        ' SharedVars.extern_TraslationsAreCollapsed.
        localdevice.SimpleDeviceDatabaseSave(False, SharedVars.extern_TraslationsAreCollapsed)

    End Sub
    ''' <summary>
    ''' Entry point for full ELF realignment. It does nothing unless the device has a key and is
    ''' ELF-oriented. It resolves the ELF path and date and delegates; ELFFileExists is the only
    ''' result passed back.
    ''' </summary>
    Public Sub Data_DbFullValidation(ByVal sharedvars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice, ByRef localelfo As ElfClass, ByRef ELFFileExists As Boolean)
        Dim DataElf As DateTime
        ' An empty device key, with or without a multi-device id, skips everything, so
        ' ELFFileExists keeps whatever value the caller passed.
        If localDevice.DeviceKeyWithOrWithoutMultiDeviceId <> "" Then
            If localDevice.ElfOriented = True Then
                Dim NomeCompletoELF As String
                NomeCompletoELF = localDevice.GetCompletoELFESTNameAndData(DataElf)
                Dim ValidationAgainstELFResult As Boolean = False
                Dim ELFFileOnlyNameString As String = ""
                Dim VarNameToMatchELF As String = ""
                ' The validation result, bare file name and identified variable value are
                ' collected into locals and then dropped. This wrapper exposes only ELFFileExists.
                Data_DbFullValidation_2(sharedvars, localDevice, localelfo, NomeCompletoELF, ValidationAgainstELFResult, ELFFileOnlyNameString, DataElf, VarNameToMatchELF, ELFFileExists)

            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs the complete realignment: existence check and table validation, then recording ELF
    ''' details into the database, then refreshing the stored validation states. Every output is
    ''' reset first, so an absent ELF leaves empty strings and a False result.
    ''' </summary>
    Public Sub Data_DbFullValidation_2(ByVal sharedvars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice, ByRef localelfo As ElfClass, ByVal NomeCompletoELF As String, ByRef ValidationAgainstELFResult As Boolean, ByRef ELFFileOnlyNameString As String, ByRef DataElf As DateTime, ByRef VarDaIndividuare As String, ByRef ELFFileExists As Boolean)
        'Esegue tutte le funzioni di riallineamento database
        ' parameters:
        '  elf filename
        '  aggiungi i nuovi
        '  individua variabile indicata => viene inserita nella textbox 
        '  timestamp
        ' legge il file elf
        ' e legge dal database il nome della variabile
        '  => aggiorna la data dell'elf in database...
        '  => aggiorna gli address, le dimensioni

        ValidationAgainstELFResult = False

        ' VarDaIndividuare receives the value the ELF loader identifies for the variable named in
        ' ELFData; it stays empty when no ELF is found.
        VarDaIndividuare = ""
        Dim NomeVarDaIndividuare As String = "" 'hmi am
        Dim SizeVarDaIndividuare As Integer = 0 'hmi am
        Dim AddressOfVarDaIndividuare As Long = 0

        ELFFileOnlyNameString = ""
        ' Fills ELFFileExists, DataElf, the identified value and address, and
        ' ValidationAgainstELFResult in one call. Everything after it depends on ELFFileExists.
        Call Data_CheckIfELFExistsAndValidateAllDb(sharedvars, localDevice, localelfo, NomeCompletoELF, NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare, ELFFileExists, DataElf, ValidationAgainstELFResult)

        ' The ELF name, date, identified value and address are written to the database only when
        ' the file exists. Device properties are then re-read because they may derive from those
        ' fields.
        If ELFFileExists = True Then
            localDevice.RecordELFDataToDatabase(sharedvars, NomeCompletoELF, VarDaIndividuare, AddressOfVarDaIndividuare, DataElf, ELFFileOnlyNameString)
            localDevice.GetDevicePropertiesMACRO()
        End If

        ' This runs whether or not the ELF exists, so the stored states always reflect the
        ' ValidationErrors slots as they stand at this point.
        localDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()
    End Sub

    ''' <summary>
    ''' Clears the device's error range, then validates only if the ELF exists. The name and size of
    ''' the identifying variable come from the first ELFData row, so that table must hold at least
    ''' one row.
    ''' </summary>
    Public Sub Data_CheckIfELFExistsAndValidateAllDb(ByVal sharedvars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice, ByRef localelfo As ElfClass, ByVal NomeCompletoELF As String, ByRef NomeVarDaIndividuare As String, ByRef SizeVarDaIndividuare As Integer, ByRef VarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long, ByRef ELFFileExists As Boolean, ByRef DataElf As DateTime, ByRef ValidationAgainstELFResult As Boolean)
        ' The error range is reset before the existence test, so a missing ELF also clears ranges
        ' left from a previous run.
        localDevice.ResetErrorRange("")
        If Data_ELFEXISTS(sharedvars, localDevice, NomeCompletoELF, DataElf) = True Then 'seleziona il file elf
            ELFFileExists = True
            ' StringaNonNull supplies the name, so a null field reaches the loader as a plain
            ' string rather than DBNull.
            NomeVarDaIndividuare = StringaNonNull(localDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName") 'hmi am
            ' A null size is read as 0. A non-null value is converted with CType to Integer, which
            ' throws if the stored value can't be converted.
            If IsDBNull(localDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFIDStringSize")) = True Then
                SizeVarDaIndividuare = 0
            Else
                SizeVarDaIndividuare = CType(localDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFIDStringSize"), Integer)
            End If
            ' The combined result is False if the ELF fails to load or any table fails validation.
            ValidationAgainstELFResult = Data_MACROLoadElfIfItIsNotAlreadyLoadedAndValidateAllDb(sharedvars, localDevice, localelfo, NomeCompletoELF, NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare)
        End If
    End Sub

    ''' <summary>
    ''' Works out the ELF date to check and returns ELFExists's verdict. With date checking enabled
    ''' and an ELFDate column present, the date stored in the first ELFData row is used. Otherwise
    ''' the file's last write time is used if the file exists.
    ''' </summary>
    Public Function Data_ELFEXISTS(ByVal sharedvars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice, ByVal NomeCompletoELF As String, ByRef DataElf As DateTime) As Boolean

        ' Both conditions are evaluated, because And doesn't short-circuit. The date is parsed
        ' from the stored string by GetDateFromSwedishString.
        If sharedvars.extern_CheckELFDateEnable = True And localDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("ELFDate") = True Then
            DataElf = GetDateFromSwedishString(localDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate"))
        Else
            ' If the file doesn't exist and no stored date applies, DataElf keeps the value the
            ' caller passed in.
            If My.Computer.FileSystem.FileExists(NomeCompletoELF) = True Then
                DataElf = My.Computer.FileSystem.GetFileInfo(NomeCompletoELF).LastWriteTime
            End If
        End If

        ' The same date-check flag is passed, so the date found above matters only when checking
        ' is enabled.
        Return ELFExists(NomeCompletoELF, DataElf, False, sharedvars.extern_CheckELFDateEnable)

    End Function


    ''' <summary>
    ''' Loads the ELF unless the passed ElfClass has already read one, then validates tables against
    ''' it. Returns True only if loading succeeded, every ValidateDB call passed and every
    ''' address-range test passed. localelfo is ByRef, so a newly created instance reaches the
    ''' caller for reuse.
    ''' </summary>
    Public Function Data_MACROLoadElfIfItIsNotAlreadyLoadedAndValidateAllDb(ByVal sharedvars As IxdeLioSharedVariablesClass, ByRef localDevice As ECTDevice, ByRef localelfo As ElfClass, ByVal NomeFileCompleto As String, ByVal NomeVarDaIndividuare As String, ByVal SizeVarDaIndividuare As Integer, ByRef VarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long) As Boolean
        Dim CheckValidationResult As Boolean
        Dim CheckValidationResult2 As Boolean = False

        Dim ELFLoaded As Boolean = False
        ' MyElfoLetto marks an instance that has already read an ELF. Such an instance is reused
        ' as is, and the cached identified value and address are returned without checking that it
        ' was read from the same path.
        If localelfo IsNot Nothing Then
            If localelfo.MyElfoLetto = True Then
                ELFLoaded = True
            End If
        End If

        If ELFLoaded = True Then
            CheckValidationResult = True
            VarDaIndividuare = localelfo.MyVarDaIndividuare
            AddressOfVarDaIndividuare = localelfo.MyAddressOfVarDaIndividuare
        Else
            ' A missing instance is created here, and because the parameter is ByRef the caller
            ' keeps it.
            If localelfo Is Nothing = True Then localelfo = New ElfClass

            Dim generic2 As ElfClass = localelfo

            ' The loader is given the device's excluded prefixes, included and address range lists
            ' and the array-grouping flag. It fills the identified value and address by reference.
            CheckValidationResult = generic2.LoadElfForValidation(sharedvars.MyRemotable32AgentInterfaceObj, sharedvars.AutomaticValidationIsEnabledDuringCurrentSessionFlag, NomeFileCompleto, localDevice.GetExcludedPrefixesList, localDevice.GetUseIncludedAddressRangesList, localDevice.GetAddressRangesList(False), localDevice.Get_ArrayGroupingFlag(localDevice.DeviceDataSet), NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare)

            If CheckValidationResult = True Then
                ' After a successful load, AssegnaVariabileInDtb stores the identified value in
                ' ELFData and updates the device description.
                Call AssegnaVariabileInDtb(sharedvars.MyRemotable32AgentInterfaceObj, localDevice, localelfo, NomeFileCompleto, sharedvars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
            End If
        End If

        ' The descriptor address map is built before any table is validated, so it exists even
        ' when loading failed.
        Dim descrittori As List(Of ECTDevice.Range_Type)
        descrittori = New List(Of ECTDevice.Range_Type)
        localDevice.CreaMappaIndirizziDescrittori(descrittori)

        If CheckValidationResult = True Then
            CheckValidationResult2 = True
            ' CalibrationTypes is validated and offset first. The descriptor map is then rebuilt,
            ' because the address ranges checked for every later table depend on the
            ' CalibrationTypes offsets.
            If localDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") = True Then
                Dim mymainTable As DataTable
                mymainTable = localDevice.DeviceDataSet.Tables("CalibrationTypes")
                If ValidateDB(localDevice, localelfo, mymainTable.TableName, sharedvars.SlaveMode = False) = False Then
                    CheckValidationResult2 = False
                End If

                localDevice.ModificaOffset(mymainTable.TableName)

                ' descrittori
                descrittori = New List(Of ECTDevice.Range_Type)
                localDevice.CreaMappaIndirizziDescrittori(descrittori)

            End If

            ' Every table with a FactoryName column is validated, then its address ranges are
            ' examined against the descriptor map, then its offset is adjusted.
            For Each mymainTable As DataTable In localDevice.DeviceDataSet.Tables
                If mymainTable.Columns.Contains("FactoryName") = True Then
                    ' On a validation failure EsaminaRangeIndirizzi still runs, so its range
                    ' bookkeeping stays complete, but its return value is ignored because the
                    ' table has already failed.
                    If ValidateDB(localDevice, localelfo, mymainTable.TableName, sharedvars.SlaveMode = False) = False Then
                        CheckValidationResult2 = False
                        localDevice.EsaminaRangeIndirizzi(mymainTable.TableName, descrittori)
                    Else
                        ' A table that passed ValidateDB can still fail here. Both its own slot
                        ' and the CalibrationTypes slot are then overwritten with
                        ' InsideExcludedAreas, replacing what ValidateDB stored.
                        If localDevice.EsaminaRangeIndirizzi(mymainTable.TableName, descrittori) = False Then
                            CheckValidationResult2 = False
                            ' errore caduta in simulation channel area o su range esclusi
                            Dim ValidationResultIndex As Integer
                            ValidationResultIndex = localDevice.IndiceValidationResultInBaseAnome(mymainTable.TableName)
                            localDevice.ValidationErrors(ValidationResultIndex) = ECTDevice.ValidationErrorTypeBitField.InsideExcludedAreas
                            ' inserito 21/10/2014
                            Dim SecondValidationResultIndex As Integer
                            SecondValidationResultIndex = localDevice.IndiceValidationResultInBaseAnome("CalibrationTypes")
                            localDevice.ValidationErrors(SecondValidationResultIndex) = ECTDevice.ValidationErrorTypeBitField.InsideExcludedAreas
                        End If
                    End If
                    localDevice.ModificaOffset(mymainTable.TableName)
                End If
            Next
            ' aggiorna lo stato con i risultati delle operazioni di allineamento all'elf
            ' nel database
            localDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()

            ' Passing True makes the channel re-examination treat the device as ELF-oriented
            ' whatever its flag says, since this point is reached only after a successful ELF
            ' load.
            RiesameCanaliECanaliVirrtualiDopoValidazione(localDevice, True, sharedvars.SlaveMode = False)

        End If


        ' When loading failed, CheckValidationResult2 keeps its initial False and no table is
        ' touched.
        Return CheckValidationResult2
    End Function

    ''' <summary>
    ''' Reads the identifying variable's name, address and size from the first ELFData row, loads
    ''' the ELF to find its value, and stores that value in ELFIDStringValue when it differs. It
    ''' then passes the value to AggiornaDescrizioneDevice.
    ''' </summary>
    Public Sub AssegnaVariabileInDtb(ByVal My32AgentRemotableInterfaceObj As IRemotable32AgentInterface, ByRef localDevice As ECTDevice, ByRef localelfo As ElfClass, ByVal NomeCompletoELF As String, ByVal AutomaticValidationIsEnabledFlag As Boolean)
        Dim NomeVarDaIndividuare As String = ""
        NomeVarDaIndividuare = StringaNonNull(localDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
        Dim AddressOfVarDaIndividuare As Long
        ' Val converts the stored text, so text that isn't numeric becomes 0, and a size with a
        ' fraction is rounded when assigned to the Integer.
        AddressOfVarDaIndividuare = Val(StringaNonNull(localDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress"))
        Dim SizeVarDaIndividuare As Integer
        SizeVarDaIndividuare = Val(StringaNonNull(localDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize"))

        Dim VarDaIndividuare As String = ""
        Dim OldTickCount As Long
        OldTickCount = My.Computer.Clock.TickCount
        ' The loaded value comes back through VarDaIndividuare, which starts empty, and the
        ' address variable is updated by reference.
        localelfo.LoadElfForValidation(My32AgentRemotableInterfaceObj, AutomaticValidationIsEnabledFlag, NomeCompletoELF, localDevice.GetExcludedPrefixesList, localDevice.GetUseIncludedAddressRangesList, localDevice.GetAddressRangesList(False), localDevice.Get_ArrayGroupingFlag(localDevice.DeviceDataSet), NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare)
        ' A write happens only when the stored value differs. In that case the device is flagged
        ' as changed and "ELFData  ELFIDStringValue" is appended to the content-change log that
        ' MostraErrori shows.
        If StringaNonNull(localDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringValue") = VarDaIndividuare = False Then
            localDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFIDStringValue") = VarDaIndividuare
            localDevice.LogicallyDeclaredChangeFlag = True
            localDevice.ModificaInizialeContenuto = True
            localDevice.ModificaInizialeContenuto_string = localDevice.ModificaInizialeContenuto_string & vbCrLf & "ELFData  ELFIDStringValue"
        End If

        ' The description is refreshed with the loaded value whether or not it changed.
        Call localDevice.AggiornaDescrizioneDevice(VarDaIndividuare)

    End Sub

    ''' <summary>
    ''' Validates one table against the loaded ELF. Each row's FactoryName is looked up; rows that
    ''' are found have their address, source, sizes, signedness and type corrected, while rows that
    ''' aren't found have these fields cleared. The return value is False if any row fails. A side
    ''' table tracks per-row validity, which is written back into the table's Validated column, and
    ''' the result is stored in the table's ValidationErrors slot.
    ''' </summary>
    Public Function ValidateDB(ByRef localdevice As ECTDevice, ByRef localelfo As ElfClass, ByVal Nometabella As String, ByVal userInteraction As Boolean) As Boolean
        ' variabili di flusso
        Dim NomeCampoMolt As String = ""
        Dim NomeCampoDivisore As String = ""
        ' verifica range e lunghezze
        Dim myelfaddress As ULong
        Dim SignedFlag As Boolean
        Dim ELFVarTypeFlag As Byte
        Dim ELFVarName As String


        Dim validationResult As Boolean = True

        Dim mymainTable As DataTable
        ' The table must exist and every row must have FactoryName and Address. The type checks
        ' below also read Type, NByte and NByteSingleValue for the tables that use them.
        mymainTable = localdevice.DeviceDataSet.Tables(Nometabella)
        Dim myrowcount = mymainTable.Rows.Count

        ' Optional columns are detected once per table, and each later read or write of such a
        ' column is guarded by its flag.
        Dim HasNomeModulo As Boolean = mymainTable.Columns.Contains("Source")
        Dim HasNByte As Boolean = mymainTable.Columns.Contains("NByte")
        If HasNByte = True Then
            NomeCampoMolt = "NByte"
        End If
        Dim HasNByteSingleValue As Boolean = mymainTable.Columns.Contains("NByteSingleValue")
        If HasNByteSingleValue = True Then
            NomeCampoDivisore = "NByteSingleValue"
        End If

        Dim HasSigned = mymainTable.Columns.Contains("Signed")
        Dim mypresignedflag = mymainTable.Columns.Contains("ELFVarType")
        Dim thisHasType = mymainTable.Columns.Contains("Type")
        ' Validated is the per-row validity column. Only tables that have it get the side table
        ' and the duplicate-name pass.
        Dim HasValidated As Boolean = mymainTable.Columns.Contains("Validated") ' verifica se deve tenere traccia della validità
        Dim HasCalibrationTypeID As Boolean = mymainTable.Columns.Contains("CalibrationTypeID")
        Dim HasIsArray As Boolean = mymainTable.Columns.Contains("IsArray")
        Dim HasUseMaxSize As Boolean = mymainTable.Columns.Contains("UseMaxSize")
        Dim ValidationTable As DataTable
        ValidationTable = New DataTable()
        ' The side table copies only the columns the duplicate pass needs, using the same column
        ' types, so it can be filtered and sorted on its own.
        If HasValidated = True Then
            For Each thiscolumn As DataColumn In mymainTable.Columns
                Select Case thiscolumn.ColumnName
                    Case "TabAdr", "FactoryName", "Validated", "Type", "CalibrationTypeID"
                        ValidationTable.Columns.Add(thiscolumn.ColumnName, thiscolumn.DataType)
                End Select
            Next
        End If
        ' Rows are counted from 1, and each access uses r - 1. An empty table skips the loop and
        ' returns True unless the duplicate pass says otherwise.
        For r As Integer = 1 To myrowcount
            Dim validationResult2 As Boolean
            Dim ValidationRow As DataRow
            ' The side row is added in step with the main row, so side row r - 1 always matches
            ' main row r - 1. The final write-back relies on this.
            If HasValidated = True Then
                ValidationRow = ValidationTable.NewRow()
                For Each thiscolumn As DataColumn In mymainTable.Columns
                    Select Case thiscolumn.ColumnName
                        Case "TabAdr", "FactoryName", "Validated", "Type", "CalibrationTypeID"
                            ValidationRow(thiscolumn.ColumnName) = mymainTable.Rows(r - 1)(thiscolumn.ColumnName)
                    End Select
                Next
                ValidationTable.Rows.Add(ValidationRow)
            End If
            validationResult2 = True
            ELFVarName = mymainTable.Rows(r - 1)("FactoryName")
            ' In shared axes a row fails if an earlier row has the same FactoryName and
            ' CalibrationTypeID. Every earlier row is compared, so n rows cost about n²/2
            ' comparisons, and only the later copies of a pair fail here.
            If Nometabella = "CalibrationSharedAxes" Then
                ' 20/10/2014 aggiunta condizione su tabella e verifica duplicati nella stessa tabella
                Dim ELFTypeName As String
                ELFTypeName = mymainTable.Rows(r - 1)("CalibrationTypeID")
                If r > 1 Then
                    For tr As Integer = 1 To r - 1
                        Dim tempFactoryName As String
                        tempFactoryName = mymainTable.Rows(tr - 1)("FactoryName")
                        Dim tempCalibrationTypeID As String
                        tempCalibrationTypeID = mymainTable.Rows(tr - 1)("CalibrationTypeID")
                        If tempFactoryName = ELFVarName And tempCalibrationTypeID = ELFTypeName Then

                            validationResult2 = False
                        End If
                    Next
                End If
            End If
            Dim thisELFaddress As String
            ' The stored address is parsed only when it is longer than two characters and starts
            ' with 0x, ignoring case. For example, "0x1A2B" gives 6699. An empty value, a bare
            ' "0x" or a decimal value leaves 0, which forces a rewrite when the ELF address is not
            ' 0.
            thisELFaddress = Trim(mymainTable.Rows(r - 1)("Address"))
            myelfaddress = 0
            If Len(thisELFaddress) > 2 Then
                If thisELFaddress.ToUpper().StartsWith("0X") = True Then
                    ' converti la thisELFaddress esadecimale in un numerone
                    myelfaddress = ULong.Parse(Mid(thisELFaddress, 3), System.Globalization.NumberStyles.HexNumber)
                End If
            End If


            Dim myNByte_ValueOfDbAddressItHasTo_Be As UInteger
            ' Both width fields are read only when their columns exist. Otherwise they stay 0 and
            ' the array multiplier stays 1.
            If NomeCampoMolt = "" = False Then myNByte_ValueOfDbAddressItHasTo_Be = mymainTable.Rows(r - 1).Item(NomeCampoMolt)
            Dim myNByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr As UInteger
            If NomeCampoDivisore = "" = False Then myNByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr = mymainTable.Rows(r - 1).Item(NomeCampoDivisore)
            Dim myValoreDellaVariabileArray As Integer = 1
            ' The multiplier is NByte divided by NByteSingleValue, rounded to the nearest even
            ' integer by CInt, with a floor of 1. For example, 12 / 4 gives 3, 10 / 4 gives 2, and
            ' 2 / 4 rounds to 0 and is raised to 1.
            If myNByte_ValueOfDbAddressItHasTo_Be > 0 And myNByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr > 0 Then
                myValoreDellaVariabileArray = CInt(myNByte_ValueOfDbAddressItHasTo_Be / myNByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr)
                If myValoreDellaVariabileArray < 1 Then myValoreDellaVariabileArray = 1
            End If


            ' Signedness comes from the Signed column, or failing that from the Type column
            ' through IsSigned, or defaults to unsigned. A non-zero ELFVarType then overrides it.
            If HasSigned = True Then
                SignedFlag = mymainTable.Rows(r - 1)("Signed")
            Else
                If thisHasType = True Then
                    SignedFlag = IsSigned(mymainTable.Rows(r - 1).Item("Type"))
                Else
                    SignedFlag = False
                End If
            End If
            If mypresignedflag = True Then
                ELFVarTypeFlag = mymainTable.Rows(r - 1)("ELFVarType")
                If ELFVarTypeFlag > 0 Then
                    SignedFlag = localdevice.IsELFVarSigned(ELFVarTypeFlag)
                End If
            End If

            Dim nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr As UInteger = myNByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr
            Dim myNByte_ValueOfDbAddressItHasTo_Be_Determinato As UInteger = myNByte_ValueOfDbAddressItHasTo_Be
            Dim moltiplicatore As Integer = myValoreDellaVariabileArray
            ' The size output of Naviga2 starts at -1. If the lookup leaves it at -1, the row
            ' counts as absent from the ELF.
            Dim DimensioneDellaVariabileELF2 As Integer = -1
            Dim ModuleName As String = ""
            Dim ELFData As New ElfClass.ELFChildType
            Dim AddressedInAppLU As Boolean = True
            Dim TypeofElfChild As Integer = 2
            Dim PitchElfChild As Boolean = False
            Dim SizeOfPitchElfChild As Integer = 4
            ' Channels and the two calibration tables each look up a different child type with the
            ' first Naviga2 flag cleared. Every other table uses child type 2 with the flag set.
            Select Case Nometabella
                Case "Channels"
                    TypeofElfChild = 8
                    AddressedInAppLU = False
                    PitchElfChild = False
                Case "CalibrationValues", "CalibrationTypes"
                    TypeofElfChild = 4 ' aggiunta 
                    AddressedInAppLU = False
                    PitchElfChild = False
            End Select
            ' Fills the size, module name and ELFData child record for ELFVarName. The later size
            ' and signedness corrections read from ELFData.Originale.DaDll.
            localelfo.Naviga2(ELFVarName, AddressedInAppLU, TypeofElfChild, DimensioneDellaVariabileELF2, ModuleName, ELFData)
            ' The variable isn't in the ELF. Address, Source and both widths are cleared, each
            ' written only when it differs, and both the row and the table fail.
            If DimensioneDellaVariabileELF2 = -1 Then
                ' non esiste nell'elf
                If Not mymainTable.Rows(r - 1)("Address") = "" Then mymainTable.Rows(r - 1)("Address") = ""
                If HasNomeModulo = True Then
                    If Not mymainTable.Rows(r - 1)("Source") = "" Then mymainTable.Rows(r - 1)("Source") = ""
                End If
                If HasNByte = True Then
                    If Not mymainTable.Rows(r - 1)("NByte") = 0 Then mymainTable.Rows(r - 1)("NByte") = 0
                End If
                If HasNByteSingleValue = True Then
                    If Not mymainTable.Rows(r - 1)("NByteSingleValue") = 0 Then mymainTable.Rows(r - 1)("NByteSingleValue") = 0
                End If
                AddressedInAppLU = False
                validationResult2 = False
                validationResult = False
            Else
                ' trovato
                ' fai ciò che serve
                Dim NomeModuloDaELF As String = ELFData.Originale.DaDll.Name
                SostituisciStringa(NomeModuloDaELF, "].SL[", "][")
                ' The comparison is binary, so it is case-sensitive. A lookup that returns a child
                ' under a different name is treated as a mismatch and cleared in the Else branch
                ' below.
                If StrComp(NomeModuloDaELF, ELFVarName, CompareMethod.Binary) = 0 Then
                    ' The address is rewritten when the ELF address differs from the parsed hex
                    ' value, or when a non-empty stored address evaluates to something else under
                    ' ValEsa. An empty stored address is rewritten only through the first test.
                    If (Not ELFData.Originale.DaDll.Address = myelfaddress) Or (ValEsa(mymainTable.Rows(r - 1)("Address")) = ELFData.Originale.DaDll.Address = False And mymainTable.Rows(r - 1)("Address") = "" = False) Then
                        mymainTable.Rows(r - 1)("Address") = "0x" & FixedSizeAddressHex(ELFData.Originale.DaDll.Address, 4)
                    End If
                    If HasNomeModulo = True Then
                        If Not mymainTable.Rows(r - 1)("Source") = localdevice.CleanModule(ELFData.Originale.DaDll.moduleName) Then mymainTable.Rows(r - 1)("Source") = localdevice.CleanModule(ELFData.Originale.DaDll.moduleName)
                    End If

                    ' When the table has NByteSingleValue, it is aligned to the ELF element size.
                    ' Derived row fields are recomputed only when the stored value really changes,
                    ' with channels and calibration rows each using their own routines.
                    If NomeCampoDivisore = "" = False Then
                        If nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr <> ELFData.Originale.DaDll.byteSize Then
                            nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr = ELFData.Originale.DaDll.byteSize
                            If mymainTable.Rows(r - 1).Item(NomeCampoDivisore) <> nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr Then
                                mymainTable.Rows(r - 1).Item(NomeCampoDivisore) = nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr
                                Select Case Nometabella
                                    Case "Channels"
                                        localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                        localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                    Case Else
                                        localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                        localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                        localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                End Select

                            End If
                        End If
                    Else
                        ' Without that column the ELF element size is still used as the
                        ' single-element width for the NByte calculation below.
                        nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr = ELFData.Originale.DaDll.byteSize
                    End If

                    ' sizes:
                    If NomeCampoMolt = "" = False Then
                        ' NByte starts as element width times the multiplier from the stored
                        ' sizes. For example, a 4-byte element and multiplier 3 give 12.
                        myNByte_ValueOfDbAddressItHasTo_Be_Determinato = CUInt(nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr * moltiplicatore)
                        Dim myisarray As Boolean = False
                        ' VerificaIsArray may correct IsArray before it is read, so the array
                        ' branches below act on the corrected flag.
                        If HasIsArray = True Then
                            localdevice.VerificaIsArray(mymainTable.Rows(r - 1))
                            myisarray = mymainTable.Rows(r - 1).Item("IsArray")
                        End If
                        Dim myUseMaxSize As Boolean = False
                        If HasUseMaxSize = True Then
                            myUseMaxSize = mymainTable.Rows(r - 1).Item("UseMaxSize")
                        End If
                        ' The span runs from NewNameAddress to the end of the element at
                        ' LastNameAddress. For example, NewNameAddress 0x1000, LastNameAddress
                        ' 0x100C and size 4 give 16.
                        Dim myNByte As UInteger = (ELFData.LastNameAddress + ELFData.Originale.DaDll.byteSize) - (ELFData.NewNameAddress)
                        ' se is array treatment
                        If myisarray = True And myUseMaxSize = True Then
                            ' For arrays with UseMaxSize, NByte is set to the whole span, and the
                            ' multiplier is recomputed from the span and the element width. An
                            ' exception during that recomputation is only logged.
                            If mymainTable.Rows(r - 1).Item(NomeCampoMolt) <> myNByte Then
                                myNByte_ValueOfDbAddressItHasTo_Be_Determinato = myNByte
                                Try
                                    If nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr > 0 Then moltiplicatore = CInt(myNByte_ValueOfDbAddressItHasTo_Be_Determinato / nByteSingleValue_LengthOfTheSingleVariableInTheCurrentTabAdr)
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                                mymainTable.Rows(r - 1).Item(NomeCampoMolt) = myNByte
                                Select Case Nometabella
                                    Case "Channels"
                                        localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                        localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                    Case Else
                                        localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                        localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                        localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                End Select
                            End If

                        End If
                        ' An array's NByte is raised to at least one element. If it is already at
                        ' least one element but exceeds the span, the row fails without the stored
                        ' value being changed.
                        If myisarray = True Then

                            If myNByte_ValueOfDbAddressItHasTo_Be_Determinato < ELFData.Originale.DaDll.byteSize Then
                                myNByte_ValueOfDbAddressItHasTo_Be_Determinato = ELFData.Originale.DaDll.byteSize
                                If mymainTable.Rows(r - 1).Item(NomeCampoMolt) <> myNByte_ValueOfDbAddressItHasTo_Be_Determinato Then
                                    mymainTable.Rows(r - 1).Item(NomeCampoMolt) = myNByte_ValueOfDbAddressItHasTo_Be_Determinato
                                    Select Case Nometabella
                                        Case "Channels"
                                            localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                            localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                        Case Else
                                            localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                    End Select

                                End If
                            Else
                                If myNByte_ValueOfDbAddressItHasTo_Be_Determinato > myNByte Then
                                    validationResult2 = False
                                    AddressedInAppLU = False
                                End If

                            End If
                        Else

                            ' A scalar's NByte is forced to the ELF element size. Derived fields
                            ' are recomputed only when the stored NByte actually changes.
                            If myNByte_ValueOfDbAddressItHasTo_Be_Determinato <> ELFData.Originale.DaDll.byteSize Then
                                myNByte_ValueOfDbAddressItHasTo_Be_Determinato = ELFData.Originale.DaDll.byteSize
                                If mymainTable.Rows(r - 1).Item(NomeCampoMolt) <> myNByte_ValueOfDbAddressItHasTo_Be_Determinato Then
                                    mymainTable.Rows(r - 1).Item(NomeCampoMolt) = myNByte_ValueOfDbAddressItHasTo_Be_Determinato
                                    Select Case Nometabella
                                        Case "Channels"
                                            localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                            localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                        Case Else
                                            localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                    End Select
                                End If
                            Else
                                ' When the size already equals the element size but differs from
                                ' the value read at the start of the row, the stored NByte is
                                ' brought into line and derived fields are recomputed.
                                If myNByte_ValueOfDbAddressItHasTo_Be_Determinato <> myNByte_ValueOfDbAddressItHasTo_Be Then
                                    myNByte_ValueOfDbAddressItHasTo_Be = myNByte_ValueOfDbAddressItHasTo_Be_Determinato
                                    mymainTable.Rows(r - 1).Item(NomeCampoMolt) = myNByte_ValueOfDbAddressItHasTo_Be
                                    Select Case Nometabella
                                        Case "Channels"
                                            localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                            localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                        Case Else
                                            localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                    End Select
                                End If
                            End If
                        End If
                        ' coreggi
                        If mymainTable.Rows(r - 1).Item("NByte") = myNByte_ValueOfDbAddressItHasTo_Be_Determinato = False Then
                            ' The final write goes to the NByte column itself and doesn't
                            ' recompute derived fields. It catches any difference the branches
                            ' above left behind.
                            mymainTable.Rows(r - 1).Item("NByte") = myNByte_ValueOfDbAddressItHasTo_Be_Determinato
                        End If
                    End If

                    ' Signed is rewritten only when the ELF reports a non-zero type flag whose
                    ' signedness differs both from the row's effective signedness and from the
                    ' stored Signed value.
                    If HasSigned = True Then

                        If ELFData.Originale.DaDll.flagELFVarType > 0 Then
                            If localdevice.IsELFVarSigned(ELFData.Originale.DaDll.flagELFVarType) = SignedFlag = False Then
                                If mymainTable.Rows(r - 1)("Signed") = localdevice.IsELFVarSigned(ELFData.Originale.DaDll.flagELFVarType) = False Then
                                    mymainTable.Rows(r - 1)("Signed") = localdevice.IsELFVarSigned(ELFData.Originale.DaDll.flagELFVarType)
                                    Select Case Nometabella
                                        Case "Channels"
                                            localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                            localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                        Case Else
                                            localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                    End Select
                                End If
                            End If
                        End If
                    End If
                    ' ELFVarType is rewritten when the ELF's non-zero flag differs from the value
                    ' read earlier and from the stored value, and derived fields are then
                    ' recomputed.
                    If mypresignedflag = True Then
                        If ELFData.Originale.DaDll.flagELFVarType > 0 Then
                            If ELFData.Originale.DaDll.flagELFVarType = ELFVarTypeFlag = False Then
                                If mymainTable.Rows(r - 1)("ELFVarType") = ELFData.Originale.DaDll.flagELFVarType = False Then
                                    mymainTable.Rows(r - 1)("ELFVarType") = ELFData.Originale.DaDll.flagELFVarType
                                    Select Case Nometabella
                                        Case "Channels"
                                            localdevice.RicalcolaMinEMaxInRigaCanale(True, mymainTable.Rows(r - 1), localdevice.DeviceDataSet, False)
                                            localdevice.RiesaminaContenutoCampiChannelsPerUnaRiga(True, userInteraction, mymainTable.Rows(r - 1), False)
                                        Case Else
                                            localdevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaFormatoStringhe(mymainTable.Rows(r - 1))
                                            localdevice.CalibrationValue_VerificaUseMaxSize(mymainTable.Rows(r - 1))
                                    End Select
                                End If
                            End If
                        End If
                    End If
                Else
                    ' campo nome modulo sorgente NON OK !
                    ' cancella tutti i campi add, se add!
                    If mymainTable.Rows(r - 1)("Address") = "" = False Then mymainTable.Rows(r - 1)("Address") = ""
                    ' The name mismatch gets the same treatment as a missing variable: address,
                    ' source and widths are cleared and the row and table fail.
                    If HasNomeModulo = True Then
                        If mymainTable.Rows(r - 1)("Source") = "" = False Then mymainTable.Rows(r - 1)("Source") = ""
                    End If
                    If HasNByte = True Then
                        If Not mymainTable.Rows(r - 1)("NByte") = 0 Then mymainTable.Rows(r - 1)("NByte") = 0
                    End If
                    If HasNByteSingleValue = True Then
                        If Not mymainTable.Rows(r - 1)("NByteSingleValue") = 0 Then mymainTable.Rows(r - 1)("NByteSingleValue") = 0
                    End If

                    validationResult2 = False
                    validationResult = False
                    AddressedInAppLU = False
                End If
            End If
            ' Table-specific checks run after the generic alignment and use the multiplier and
            ' NByte determined above. For tables not listed here nothing more is checked.
            Select Case Nometabella

                Case "CalibrationCurves"
                    Dim mytypevariabile As Integer
                    mytypevariabile = mymainTable.Rows(r - 1)("Type")
                    ' Curve types are promoted only when there are several elements. With an
                    ' element size of 1, one-dimension byte types become two-dimension byte types;
                    ' with 2, two-dimension byte types become two-dimension short types.
                    If moltiplicatore > 1 Then
                        If myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 1 Then
                            Select Case mytypevariabile
                                Case CALIBRATION_VARIABLE_ECT_TYPE.CurvesHexByteOneDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.CurvesHexByteTwoDimensionXAxe
                                Case CALIBRATION_VARIABLE_ECT_TYPE.ValueCurvesHexByteOneDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.ValueCurvesHexByteTwoDimensionXAxe
                            End Select
                        ElseIf myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 2 Then
                            Select Case mytypevariabile
                                Case CALIBRATION_VARIABLE_ECT_TYPE.CurvesHexByteTwoDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.CurvesHexShortTwoDimensionXAxe
                                Case CALIBRATION_VARIABLE_ECT_TYPE.ValueCurvesHexByteTwoDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.ValueCurvesHexShortTwoDimensionXAxe
                            End Select
                        End If
                    End If

                    ' Each reference channel named in the row is looked up in the ELF, and a
                    ' reference that can't be found fails the row and the table.
                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "Var_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)

                    ' The type is read again after the promotion above. Float two-dimension curve
                    ' types check the breakpoint reference through the shared-axis routine, and
                    ' all other curve types use the plain lookup.
                    Select Case Convert.ToUInt32(mymainTable.Rows(r - 1).Item("Type"))
                        Case CALIBRATION_VARIABLE_ECT_TYPE.CurvesFloatTwoDimensionXAxe, CALIBRATION_VARIABLE_ECT_TYPE.ValueCurvesHexFloatTwoDimensionXAxe, CALIBRATION_VARIABLE_ECT_TYPE.CurvesScaledFloatTwoDimensionXAxe
                            ValidateDB_clmcommon32_2(localdevice, localelfo, r, "BreakPoint1_", PitchElfChild, SizeOfPitchElfChild, validationResult2, mymainTable, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                        Case Else
                            ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint1_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    End Select
                    ' A failed array-size check fails both the row and the table, whatever the
                    ' reference checks found.
                    If localdevice.SizeArrayValida(mymainTable.Rows(r - 1)) = False Then validationResult2 = False : validationResult = False

                Case "CalibrationSharedAxes"
                    Dim mytypevariabile As Integer
                    mytypevariabile = mymainTable.Rows(r - 1).Item("Type")

                    ' Shared axes have no byte promotion: with several elements the type is simply
                    ' set to the float one-dimension or two-dimension shared-axis type for element
                    ' sizes 1 and 2.
                    If moltiplicatore > 1 Then
                        If myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 1 Then
                            If mytypevariabile = CALIBRATION_VARIABLE_ECT_TYPE.CurvesFloatOneDimensionSharedAxes = False Then
                                mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.CurvesFloatOneDimensionSharedAxes
                            End If
                        ElseIf myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 2 Then
                            If mytypevariabile = CALIBRATION_VARIABLE_ECT_TYPE.CurvesFloatTwoDimensionSharedAxes = False Then
                                mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.CurvesFloatTwoDimensionSharedAxes
                            End If
                        End If
                    End If
                    ' Shared axes check only the first breakpoint's reference channel, and then
                    ' the array size.
                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint1_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    If localdevice.SizeArrayValida(mymainTable.Rows(r - 1)) = False Then validationResult2 = False : validationResult = False
                Case "CalibrationMaps"
                    Dim mytypevariabile As Integer
                    mytypevariabile = mymainTable.Rows(r - 1).Item("Type")
                    ' Map type promotion follows the curve rules: with several elements,
                    ' one-dimension byte types become two-dimension byte types for size 1, and
                    ' two-dimension byte types become two-dimension short types for size 2.
                    If moltiplicatore > 1 Then
                        If myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 1 Then
                            Select Case mytypevariabile
                                Case CALIBRATION_VARIABLE_ECT_TYPE.MapsHexByteOneDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.MapsHexByteTwoDimensionXAxe
                                Case CALIBRATION_VARIABLE_ECT_TYPE.ValueMapsHexByteOneDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.ValueMapsHexByteTwoDimensionXAxe
                            End Select
                        ElseIf myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 2 Then
                            Select Case mytypevariabile
                                Case CALIBRATION_VARIABLE_ECT_TYPE.MapsHexByteTwoDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.MapsHexShortTwoDimensionXAxe
                                Case CALIBRATION_VARIABLE_ECT_TYPE.ValueMapsHexByteTwoDimensionXAxe
                                    mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.ValueMapsHexShortTwoDimensionXAxe

                            End Select
                        End If
                    End If
                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "Var_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    ' Float two-dimension maps check both breakpoint references through the
                    ' shared-axis routine. Other maps use the plain lookup for both axes.
                    Select Case Convert.ToUInt32(mymainTable.Rows(r - 1).Item("Type"))
                        Case CALIBRATION_VARIABLE_ECT_TYPE.MapsFloatTwoDimensionXAxe, CALIBRATION_VARIABLE_ECT_TYPE.ValueMapsHexFloatTwoDimensionXAxe, CALIBRATION_VARIABLE_ECT_TYPE.MapsScaledFloatTwoDimensionXAxe
                            ValidateDB_clmcommon32_2(localdevice, localelfo, r, "BreakPoint1_", PitchElfChild, SizeOfPitchElfChild, validationResult2, mymainTable, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                            ValidateDB_clmcommon32_2(localdevice, localelfo, r, "BreakPoint2_", PitchElfChild, SizeOfPitchElfChild, validationResult2, mymainTable, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                        Case Else
                            ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint1_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                            ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint2_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    End Select
                    If localdevice.SizeArrayValida(mymainTable.Rows(r - 1)) = False Then validationResult2 = False : validationResult = False

                Case "CalibrationCuboids"
                    Dim mytypevariabile As Integer
                    mytypevariabile = mymainTable.Rows(r - 1).Item("Type")
                    ' Cuboids with several elements are set to the float one-dimension or
                    ' two-dimension shared-axis type for element sizes 1 and 2, and the value
                    ' reference and all three breakpoint references are checked.
                    If moltiplicatore > 1 Then
                        If myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 1 Then
                            If mytypevariabile = CALIBRATION_VARIABLE_ECT_TYPE.CuboidsFloatOneDimensionSharedAxes = False Then
                                mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.CuboidsFloatOneDimensionSharedAxes
                            End If
                        ElseIf myNByte_ValueOfDbAddressItHasTo_Be_Determinato = 2 Then
                            If mytypevariabile = CALIBRATION_VARIABLE_ECT_TYPE.CuboidsFloatTwoDimensionSharedAxes = False Then
                                mymainTable.Rows(r - 1)("Type") = CALIBRATION_VARIABLE_ECT_TYPE.CuboidsFloatTwoDimensionSharedAxes
                            End If
                        End If
                    End If

                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "Var_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint1_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint2_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    ValidateDB_clmcommon32(localelfo, mymainTable, r, "BreakPoint3_", PitchElfChild, SizeOfPitchElfChild, validationResult2, validationResult, DimensioneDellaVariabileELF2, ModuleName, ELFData)
                    If localdevice.SizeArrayValida(mymainTable.Rows(r - 1)) = False Then validationResult2 = False : validationResult = False

                Case "CalibrationValues"
                    ' The widths are re-read from the row, so corrections made above are included.
                    Dim mytypevariabile As Integer = mymainTable.Rows(r - 1).Item("Type")
                    Dim mynbyte As Integer = mymainTable.Rows(r - 1).Item("NByte")
                    Dim mynbytesinglevalue As Integer = mymainTable.Rows(r - 1).Item("NByteSingleValue")
                    Select Case mytypevariabile
                        Case CALIBRATION_VARIABLE_ECT_TYPE.NecDomain
                            ' This type requires one-byte elements and a positive NByte. For
                            ' example, NByte 0 gives a multiple of 0, raised to 1, and 1 × 1 ≠ 0
                            ' fails the row.
                            If mynbytesinglevalue <> 1 Then
                                validationResult2 = False
                                validationResult = False
                                AddressedInAppLU = False
                            Else
                                If mynbytesinglevalue > 0 Then
                                    Dim moltiplicatore2 As Integer = mynbyte / mynbytesinglevalue
                                    If moltiplicatore2 < 1 Then moltiplicatore2 = 1
                                    If mynbytesinglevalue * moltiplicatore2 <> mynbyte Then
                                        validationResult2 = False
                                        validationResult = False
                                        AddressedInAppLU = False
                                    End If
                                Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            End If
                        ' Hex-byte value types accept element widths of 1, 2 and 4, and NByte is
                        ' then set equal to the element width, so these values are never arrays.
                        Case CALIBRATION_VARIABLE_ECT_TYPE.CalibrationValueHexByte, CALIBRATION_VARIABLE_ECT_TYPE.CalibrationValueStateHexByte, CALIBRATION_VARIABLE_ECT_TYPE.CalibrationValueAndStateHexByte
                            Select Case mynbytesinglevalue
                                Case 1, 2, 4 ' testing 240404 4 ok
                                Case Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                            End Select
                            If mynbyte <> mynbytesinglevalue Then
                                mymainTable.Rows(r - 1)("NByte") = mynbytesinglevalue
                                mynbyte = mynbytesinglevalue
                            End If
                        Case CALIBRATION_VARIABLE_ECT_TYPE.CalibrationValueText
                            ' Text values must have an element width of 2, and NByte is then set
                            ' to match. Any other width fails.
                            If mynbytesinglevalue = 2 Then
                                If mynbyte <> mynbytesinglevalue Then
                                    mymainTable.Rows(r - 1)("NByte") = mynbytesinglevalue
                                    mynbyte = mynbytesinglevalue
                                End If
                            Else
                                validationResult2 = False
                                validationResult = False
                                AddressedInAppLU = False
                            End If
                        Case Else
                            ' When the row's ELF type flag is 3, the element width must be 4 or 8.
                            ' Other flags allow 1, 2, 4 or 8. In both cases NByte is set to the
                            ' element width.
                            If ELFVarTypeFlag = 3 Then ' non è float
                                '32bit
                                If mynbytesinglevalue = 4 Or mynbytesinglevalue = 8 Then
                                    If mynbyte <> mynbytesinglevalue Then
                                        mymainTable.Rows(r - 1)("NByte") = mynbytesinglevalue
                                        mynbyte = mynbytesinglevalue
                                    End If
                                Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            Else
                                If mynbytesinglevalue = 1 Or mynbytesinglevalue = 2 Or mynbytesinglevalue = 4 Or mynbytesinglevalue = 8 Then
                                    If mynbyte <> mynbytesinglevalue Then
                                        ' A one-byte element with an NByte other than 2, 4 or 8
                                        ' keeps its NByte, so byte arrays of other lengths
                                        ' survive. For example, width 1 with NByte 16 is left
                                        ' alone, while width 1 with NByte 4 becomes 1.
                                        If mynbytesinglevalue = 1 And (mynbyte = 2 Or mynbyte = 4 Or mynbyte = 8) = False Then
                                        Else
                                            mymainTable.Rows(r - 1)("NByte") = mynbytesinglevalue
                                            mynbyte = mynbytesinglevalue
                                        End If

                                    End If
                                Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            End If
                    End Select


                Case "Channels"
                    Dim mytypevariabile As Integer = mymainTable.Rows(r - 1).Item("Type")
                    Dim mynbyte As Integer = mymainTable.Rows(r - 1).Item("NByte")
                    Dim mynbytesinglevalue As Integer = mymainTable.Rows(r - 1).Item("NByteSingleValue")
                    Select Case mytypevariabile
                        ' String-array channels need one-byte elements and an NByte of at least 1;
                        ' the multiple test is the same one used for the calibration domain type.
                        Case CHANNEL_ECT_TYPE.StringArrayValue
                            If mynbytesinglevalue <> 1 Then
                                validationResult2 = False
                                validationResult = False
                                AddressedInAppLU = False

                            Else
                                If mynbytesinglevalue > 0 Then
                                    Dim moltiplicatore2 As Integer = mynbyte / mynbytesinglevalue
                                    If moltiplicatore2 < 1 Then moltiplicatore2 = 1
                                    If mynbytesinglevalue * moltiplicatore2 <> mynbyte Then
                                        validationResult2 = False
                                        validationResult = False
                                        AddressedInAppLU = False
                                    End If
                                Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            End If
                        ' Bit types need a positive element width and an NByte that is a whole
                        ' multiple of it. For example, NByte 8 with width 4 passes; NByte 6 with
                        ' width 4 rounds to 2 and fails because 8 ≠ 6.
                        Case CHANNEL_ECT_TYPE.Bit2, CHANNEL_ECT_TYPE.Bit3, CHANNEL_ECT_TYPE.Bit4
                            If mynbytesinglevalue > 0 Then
                                Dim moltiplicatore2 As Integer = mynbyte / mynbytesinglevalue
                                If moltiplicatore2 < 1 Then moltiplicatore2 = 1
                                If mynbytesinglevalue * moltiplicatore2 <> mynbyte Then
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            Else
                                validationResult2 = False
                                validationResult = False
                                AddressedInAppLU = False
                            End If

                        Case Else
                            ' Other channel types follow the same width rules as calibration
                            ' values: 4 or 8 when the ELF type flag is 3, otherwise 1, 2, 4 or 8,
                            ' with one-byte elements keeping NByte values other than 2, 4 or 8.
                            If ELFVarTypeFlag = 3 Then ' non è float
                                '32bit
                                If mynbytesinglevalue = 4 Or mynbytesinglevalue = 8 Then
                                    If mynbyte <> mynbytesinglevalue Then
                                        mymainTable.Rows(r - 1)("NByte") = mynbytesinglevalue
                                        mynbyte = mynbytesinglevalue
                                    End If
                                Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            Else
                                If mynbytesinglevalue = 1 Or mynbytesinglevalue = 2 Or mynbytesinglevalue = 4 Or mynbytesinglevalue = 8 Then
                                    If mynbyte <> mynbytesinglevalue Then
                                        If mynbytesinglevalue = 1 = True And (mynbyte = 2 Or mynbyte = 4 Or mynbyte = 8) = False Then
                                        Else
                                            mymainTable.Rows(r - 1)("NByte") = mynbytesinglevalue
                                            mynbyte = mynbytesinglevalue
                                        End If
                                    End If
                                Else
                                    validationResult2 = False
                                    validationResult = False
                                    AddressedInAppLU = False
                                End If
                            End If

                    End Select
            End Select
            ' 1-1- 08 moved from UNA TANTUM to Database selection
            If HasValidated = True Then ValidationTable.Rows(r - 1).Item("Validated") = validationResult2
        Next
        ' Duplicate names are then withdrawn on the side table, and Validated is copied back to
        ' the main table only where it differs, leaving unchanged rows untouched.
        If HasValidated = True Then
            ' Runs after every row has its own result, because a duplicate can invalidate a row
            ' that passed on its own.
            SvalidaNomiUsati(mymainTable, ValidationTable, HasCalibrationTypeID, validationResult)
            For ciclovalidazionecampovalidated As Integer = 1 To myrowcount
                If mymainTable.Rows(ciclovalidazionecampovalidated - 1).Item("Validated") = ValidationTable.Rows(ciclovalidazionecampovalidated - 1).Item("Validated") = False Then
                    mymainTable.Rows(ciclovalidazionecampovalidated - 1).Item("Validated") = ValidationTable.Rows(ciclovalidazionecampovalidated - 1).Item("Validated")
                End If
            Next

        End If

        ' The table's slot is overwritten with one of two values: OutsideElfBounds when any row
        ' failed, otherwise Non_Arrays. The callers may overwrite it again after the range checks.
        Dim ValidationResultIndex As Integer
        ValidationResultIndex = localdevice.IndiceValidationResultInBaseAnome(Nometabella)
        If validationResult = False Then
            localdevice.ValidationErrors(ValidationResultIndex) = ECTDevice.ValidationErrorTypeBitField.OutsideElfBounds
        Else
            localdevice.ValidationErrors(ValidationResultIndex) = ECTDevice.ValidationErrorTypeBitField.Non_Arrays
        End If
        ValidateDB = validationResult

    End Function
    ''' <summary>
    ''' Looks up the row's reference channel in the ELF: prefix and "ReferenceChannel" give the
    ''' column name. An empty reference passes. A reference the ELF lacks fails both the row and the
    ''' table. The shared ELF output arguments are overwritten by the lookup.
    ''' </summary>
    Private Sub ValidateDB_clmcommon32(ByVal elfo As ElfClass, ByVal table As DataTable, ByVal rowNumber As Integer, ByVal prefix As String, ByVal addressedInAppLU As Boolean, ByVal typeOfElfChild As Integer, ByRef rowValidationResult As Boolean, ByRef tableValidationResult As Boolean, ByRef variableSize As Integer, ByRef moduleName As String, ByRef elfData As ElfClass.ELFChildType)
        ' The column must exist for the given prefix. For example, "BreakPoint2_" needs
        ' BreakPoint2_ReferenceChannel.
        Dim CalTAbDaReferenceDaElf As String = table.Rows(rowNumber - 1).Item(prefix & "ReferenceChannel")
        ' An empty reference counts as valid, and the ELF isn't searched.
        If CalTAbDaReferenceDaElf = "" = False Then
            elfo.Naviga2(CalTAbDaReferenceDaElf, addressedInAppLU, typeOfElfChild, variableSize, moduleName, elfData)
            ' A size of -1 is the lookup's "not found" result, as in the main row lookup.
            If variableSize = -1 Then
                tableValidationResult = False
                rowValidationResult = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks a breakpoint reference for a curve or map whose axis is shared. If the named shared
    ''' axis has its own reference channel, the row's reference is cleared. Otherwise the custom
    ''' reference is either checked in the ELF or cleared, as the setting from EvneZa decides.
    ''' </summary>
    Private Sub ValidateDB_clmcommon32_2(ByVal device As ECTDevice, ByVal elfo As ElfClass, ByVal rowNumber As Integer, ByVal prefix As String, ByVal addressedInAppLU As Boolean, ByVal typeOfElfChild As Integer, ByRef rowValidationResult As Boolean, ByRef table As DataTable, ByRef tableValidationResult As Boolean, ByRef variableSize As Integer, ByRef moduleName As String, ByRef elfData As ElfClass.ELFChildType)
        Dim CalTAbToBeNakedReferenceChannel As String = table.Rows(rowNumber - 1).Item(prefix & "ReferenceChannel")
        If CalTAbToBeNakedReferenceChannel = "" = False Then
            Dim thisNakedReferenceChannel As String = ""
            ' The axis name comes from the same prefix, for example BreakPoint1_FactoryName.
            Dim TableDeclaredAxe As String = table.Rows(rowNumber - 1).Item(prefix & "FactoryName")
            If TableDeclaredAxe = "" = False Then
                Dim Selectresult() As DataRow
                ' Single quotes are doubled so that the DataTable filter treats the name as a
                ' literal. Only the shared axes' first breakpoint reference is consulted.
                Selectresult = device.DeviceDataSet.Tables("CalibrationSharedAxes").Select("FactoryName = '" & Replace(TableDeclaredAxe, "'", "''") & "'")
                ' Exactly one matching axis is required. No match, or several, leaves the
                ' reference empty and falls through to the custom-reference rule.
                If Selectresult.Length = 1 Then
                    thisNakedReferenceChannel = Selectresult(0)("BreakPoint1_ReferenceChannel")
                End If
            End If
            ' The row's own reference is cleared here, and no ELF lookup is done.
            If thisNakedReferenceChannel = "" = False Then
                'So This Custom Naked Reference Channel is OK since Naked Reference Channel has been naked
                table.Rows(rowNumber - 1).Item(prefix & "ReferenceChannel") = ""
            Else
                ' When custom references are allowed, the reference must exist in the ELF or the
                ' row and table fail.
                If EvneZa.ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() = True Then
                    ' naviga fra CTE !!!
                    elfo.Naviga2(CalTAbToBeNakedReferenceChannel, addressedInAppLU, typeOfElfChild, variableSize, moduleName, elfData)
                    If variableSize = -1 Then
                        tableValidationResult = False
                        rowValidationResult = False
                    End If
                Else
                    ' When custom references aren't allowed, the reference is cleared and the row
                    ' stays valid.
                    table.Rows(rowNumber - 1).Item(prefix & "ReferenceChannel") = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Groups the side-table rows by scope and withdraws validation from every FactoryName that
    ''' appears more than once in a group. CalibrationTypes is never checked. Tables other than
    ''' Channels are checked only if they have a CalibrationTypeID column.
    ''' </summary>
    Public Sub SvalidaNomiUsati(ByVal tabella As DataTable, ByVal CopiaTabellaAffiancata As DataTable, ByVal EsisteCalibrationTypeIDField As Boolean, ByRef TabellaValidata As Boolean)
        Dim FiltroDirezionalita As String
        If tabella.TableName = "CalibrationTypes" Then Exit Sub

        Dim tic As Long
        tic = My.Computer.Clock.TickCount
        FiltroDirezionalita = ""
        ' Channels are split by Type parity, so one even-type and one odd-type channel may share a
        ' name. Each group is sorted by TabAdr before the pass.
        Select Case tabella.TableName
            Case "Channels"
                FiltroDirezionalita = "(Type % 2 = 0)"
                Call SvalidaNomiUsatiInArrayDiDataRow(CopiaTabellaAffiancata.Select(FiltroDirezionalita, "TabAdr ASC"), TabellaValidata)
                FiltroDirezionalita = "(Type % 2 = 1)"
                Call SvalidaNomiUsatiInArrayDiDataRow(CopiaTabellaAffiancata.Select(FiltroDirezionalita, "TabAdr ASC"), TabellaValidata)
            Case Else
                ' Duplicates are looked for within each calibration type, taken from the
                ' CalibrationTypes rows of the same DataSet, so the same name may appear under
                ' different types.
                If EsisteCalibrationTypeIDField = True Then
                    For Each CalibrationTypesdatarow As DataRow In tabella.DataSet.Tables("CalibrationTypes").Rows
                        Dim NomeDefinito As String
                        NomeDefinito = CalibrationTypesdatarow("ID")
                        ' The ID is quoted with doubled single quotes for the filter, and the rows
                        ' are sorted by FactoryName.
                        Call SvalidaNomiUsatiInArrayDiDataRow(CopiaTabellaAffiancata.Select("CalibrationTypeID = '" & Replace(NomeDefinito, "'", "''") & "'", "FactoryName ASC"), TabellaValidata)
                    Next
                End If

        End Select
        tic = My.Computer.Clock.TickCount
    End Sub

    ''' <summary>
    ''' Withdraws validation from every row whose FactoryName occurs more than once in the given
    ''' rows. TabellaValidata is cleared only when some row was actually still validated. For
    ''' example, names A, B, A clear Validated on both A rows and leave B alone.
    ''' </summary>
    Public Sub SvalidaNomiUsatiInArrayDiDataRow(ByVal righeTabellaAffiancata() As DataRow, ByRef TabellaValidata As Boolean)
        ' colonne significative
        ' FactoryName
        ' Validated

        Dim DictUsati As New Generic.Dictionary(Of String, Boolean)

        Dim NomeCorrente As String
        ' The first pass marks each name as seen. A second sighting flips its value to True,
        ' meaning duplicated.
        For Each dataRowAnonimo As DataRow In righeTabellaAffiancata
            NomeCorrente = dataRowAnonimo("FactoryName")
            If DictUsati.ContainsKey(NomeCorrente) = False Then
                DictUsati.Add(NomeCorrente, False)
            Else
                DictUsati(NomeCorrente) = True
            End If
        Next

        ' The second pass scans all rows once for each duplicated name, so the cost grows with
        ' duplicates times rows.
        For Each retrovalue In DictUsati
            If retrovalue.Value = True Then
                For Each dataRowAnonimo In righeTabellaAffiancata
                    If dataRowAnonimo("FactoryName") = retrovalue.Key Then
                        ' Rows already marked invalid are left as they are, so a table-level
                        ' failure is reported only for rows that would otherwise have stayed
                        ' valid.
                        If dataRowAnonimo("Validated") = True Then
                            dataRowAnonimo("Validated") = False ' modified 30.11.07
                            TabellaValidata = False
                        End If
                    End If
                Next
            End If
        Next
    End Sub


End Module

End Namespace
