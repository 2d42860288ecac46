' Builds, for one device, the list of ECU calibration names for the calibration grid, and lets the
' user pick an S-record address range for a calibration upload. Both routines load the device's
' "MemoryMap" table through DeviceSettingsLoader. They filter its rows with
' RicavaInsiemi_download_upload_editable_exportable by software category and extension, then walk
' the resulting rows. SelectSrecordCalibration and the first pass of BuildCalibrationList look
' only at rows flagged EditableCalibration. BuildCalibrationList writes into
' ApplicationState.Calibrations(deviceIndex) and ColumnFlags and appends to the caller's list,
' while SelectSrecordCalibration works on its own dataset and returns its result through ByRef
' arguments.
Imports DevComponents.DotNetBar
Imports ECTBaseClassLibrary.Calibration
Imports ECTDbClassLibrary
Imports LandaVik.LorneNex
Imports LandaVik
Imports VallaLin
Imports TalvaLor
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports IxneLor
Imports IxneLor.FormAndControlModule
Imports IxneLor.DatagridModuleAC
Imports App.Data
Imports App.State
Imports App.Messages
Imports App.Menus
Imports AppOptions
Imports CalibrationEditor
Imports CalibrationEditorCore
Imports DeviceSettings

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

#Region "Tabella statica"

    ''' <summary>
    ''' Fills calibrationList only when the session is online and the table type is Array; in every
    ''' other case it returns with the list untouched. errorOccurred is only ever set True here,
    ''' never reset, and a failed static-table lookup returns without setting it. LoadDeviceSettings
    ''' fills deviceDataSet and yields tableName, which every later address lookup uses.
    ''' </summary>
    Private Sub BuildCalibrationList(ByVal deviceIndex As Integer, ByRef deviceDataSet As System.Data.DataSet, ByVal attachDataSet As Boolean, ByVal showErrors As Boolean, ByVal calibrationList As List(Of CalibrationInfo), ByRef errorOccurred As Boolean)

        Dim tableName As String = ""
        Call DeviceSettingsLoader.LoadDeviceSettings(deviceIndex, deviceDataSet, attachDataSet, tableName, ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName)

        If CalibrationSession.IsOnline And ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = CalibType.Array Then

            ' The static table start must resolve before anything else is read; the path stored
            ' next records which device this lookup was made for.
            Dim Indirizzo_inizio_tabella_statica As AddressS = ApplicationState.Calibrations(deviceIndex).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, tableName, False, True)

            ApplicationState.Calibrations(deviceIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName

            ' On failure the communication message appears only when showErrors is set; otherwise
            ' the method returns silently.
            If Not Indirizzo_inizio_tabella_statica.IsOK() Then

                If showErrors Then
                    Call ApplicationState.Calibrations(deviceIndex).ECTCommObj.MessaggioProblemaComunicazione(tableName, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)
                End If

                Exit Sub

            End If

        Else

            Exit Sub

        End If

        ' Se modificato, allora va gestito anche nei metodi "SelectSrecordCalibration()"

        Dim ECT_Map_Switch As String = ApplicationState.Calibrations(deviceIndex).ECTCommObj.GetMapSwitchFieldContent(deviceDataSet)
        ' mapName is later passed through GetMapDcpOrLegacyDefault for the CheckEuroCondition
        ' call.
        Dim mapName As String = ApplicationState.Calibrations(deviceIndex).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(deviceDataSet)

        Dim dtm As DataTable = CType(deviceDataSet.Tables.Item("MemoryMap"), DataTable)

        ' Finding the current calibration extension

        Dim descriptorCalibrationExtension As String = ApplicationState.Calibrations(deviceIndex).descriptorCustomCalibrationExtensionWithStartingDot.Trim("."c)

        ' The extension is passed without its dots and is written back to the field through the
        ' FileModule helper after the descriptor-based default has been applied. The undotted
        ' local copy is what filters the map rows below.
        Call GetDefaultCalibrationExtensionBasedOnDescriptorName(deviceDataSet, SoftwareCategory.Calibration, ApplicationState.Calibrations(deviceIndex).descriptorName, descriptorCalibrationExtension)

        ApplicationState.Calibrations(deviceIndex).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(descriptorCalibrationExtension)

        Dim calTypeCount As New CalibrationTypeCount

        Dim drMappe() As DataRow = {}

        ' drMappe and calTypeCount are filled from the MemoryMap rows matching the Calibration
        ' category and the extension; drMappe(0) later serves as the reference row for both
        ' address lookups.
        ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(deviceDataSet.Tables.Item("MemoryMap"), SoftwareCategory.Calibration, descriptorCalibrationExtension, drMappe, calTypeCount)

        ' No editable calibration means nothing to list, so the method leaves without flagging an
        ' error.
        If calTypeCount.EditableCalibrationCount = 0 Then
            Exit Sub
        End If

        Dim numCalTotali As Integer = 0

        ' First pass: numbers the EditableCalibration rows from 1 and stores each one's localised
        ' description in CategoryAndExtCalibration1BasedArray at that number, leaving slot 0
        ' unused.
        For indMem As Integer = 1 To drMappe.Length

            If Convert.ToBoolean(drMappe(indMem - 1)("EditableCalibration")) = False Then
                Continue For
            End If

            numCalTotali += 1

            ' The array grows on demand: when its length is not above numCalTotali it is resized
            ' to upper bound numCalTotali + 1. For example, numCalTotali = 3 on a length-3 array
            ' gives length 5, so the next row fits without another resize.
            If Not (ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray.Length > numCalTotali) Then
                ReDim Preserve ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(numCalTotali + 1)
            End If

            ' Str puts a leading space before a positive number, so Trim is needed: LanguageIndex
            ' 2 becomes " 2" and then column "DescL2". A map lacking that column gives an empty
            ' description.
            If deviceDataSet.Tables.Item("MemoryMap").Columns.Contains("DescL" & Trim(Str(ApplicationState.LanguageIndex))) Then
                ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(numCalTotali) = drMappe(indMem - 1).Item("DescL" & Trim(Str(ApplicationState.LanguageIndex)))
            Else
                ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(numCalTotali) = ""
            End If

        Next

        ' Recupero indirizzo variabile parametri DAQ dello strumento di calibrazione

        Dim INDIRIZZO_FISICO_VARIABILE_PAR_DAQ_STRUMENTO_DI_CALIBRAZIONE As AddressS

        ' Recupero indirizzo fisico variabile

        Dim AutomaticUpDownCalibTypeName As String

        ' XA_AMMStartAddress names the column that the DAQ parameter address is read from, taken
        ' from the first matching row.
        AutomaticUpDownCalibTypeName = "XA_AMMStartAddress"

        INDIRIZZO_FISICO_VARIABILE_PAR_DAQ_STRUMENTO_DI_CALIBRAZIONE = ApplicationState.Calibrations(deviceIndex).ECTCommObj.Get_XA_AMMStartAddress(CalibrationSession.IsOnline, tableName, drMappe(0), AutomaticUpDownCalibTypeName)

        ' Failure here shows message 94 with "1" as its parameter and sets errorOccurred; nothing
        ' is added to calibrationList.
        If Not INDIRIZZO_FISICO_VARIABILE_PAR_DAQ_STRUMENTO_DI_CALIBRAZIONE.IsOK() Then
            Dim disp(0) As String
            disp(0) = "1"
            Dim m2 As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, _
                                               StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 94, disp)
            errorOccurred = True

        Else

            ' Carica la variabile gestione parametri DAQ dello strumento di calibrazione

            Dim INDIRIZZO_FISICO_VAR_PAR_DAQ_STRUM_CALIB As New AddressS

            ' CheckEuroCondition decides whether the requested word is needed and may fill the
            ' second address that is checked below.
            ApplicationState.Calibrations(deviceIndex).Parola_richiesta = ApplicationState.Calibrations(deviceIndex).ECTCommObj.CheckEuroCondition(drMappe(0), tableName, GetMapDcpOrLegacyDefault(mapName), INDIRIZZO_FISICO_VAR_PAR_DAQ_STRUM_CALIB)

            Dim DeltaIndMem As Long = 0

            If ApplicationState.Calibrations(deviceIndex).Parola_richiesta Then

                ' When the word is required, the second address must resolve too; otherwise
                ' message 94 is shown and the method exits before any name is listed.
                If Not INDIRIZZO_FISICO_VAR_PAR_DAQ_STRUM_CALIB.IsOK() Then

                    Dim disp2(0) As String
                    disp2(0) = "1"

                    Dim m2 As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, _
                                                       StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 94, disp2)
                    errorOccurred = True

                    Exit Sub

                End If

                ' DeltaIndMem is the offset between the two addresses, e.g. 0x4100 - 0x4000 =
                ' 0x100.
                DeltaIndMem = CLng(INDIRIZZO_FISICO_VARIABILE_PAR_DAQ_STRUMENTO_DI_CALIBRAZIONE.ReadOnlyAddressValue) - CLng(INDIRIZZO_FISICO_VAR_PAR_DAQ_STRUM_CALIB.ReadOnlyAddressValue)

            End If

            ' NomePrecedente and messageAlreadyShown go by reference into ReadSoftwareNameAt and
            ' carry over from row to row, so a value set for one row is still in effect for the
            ' next.
            Dim NomePrecedente As String = ""
            Dim messageAlreadyShown As Boolean = False

            ' The second pass runs over every filtered row, not only EditableCalibration ones.
            ' indMem is the 1-based position in drMappe, which is what each CalibrationInfo
            ' records.
            For indMem As Integer = 1 To drMappe.Length
                Dim r As DataRow = drMappe(indMem - 1)

                Dim variableName As String = ""

                ' Only rows whose Editable flag is set have their name read from the device; the
                ' others keep an empty variableName.
                Dim toBeProcessed As Boolean = CBool(r("Editable"))

                If toBeProcessed = True Then

                    Dim Address As String = ""
                    Dim NomeFunzione As String = ""

                    If ReadSoftwareNameAt(deviceDataSet, deviceIndex, r, tableName, indMem, descriptorCalibrationExtension, variableName, Address, NomeFunzione, NomePrecedente, messageAlreadyShown) Then

                    Else

                        ' messageAlreadyShown avoids a second popup when ReadSoftwareNameAt has
                        ' already reported; otherwise message 94 names the failing row number. The
                        ' loop then stops, so rows after the failure are not added, while those
                        ' before it stay in calibrationList.
                        If Not messageAlreadyShown Then
                            Dim disp(0) As String
                            disp(0) = Trim(Str(indMem))
                            Dim m2 As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet,
                                                               StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 94, disp)
                        End If
                        errorOccurred = True
                        Exit For
                    End If

                    If variableName <> "" Then
                        ' ColumnFlags(deviceIndex) is set once any row yields a name and is not
                        ' cleared here.
                        ColumnFlags(deviceIndex) = True
                    End If

                Else
                    variableName = ""
                End If

                ' A non-empty NomePrecedente wins over the row's own name, and while it stays set
                ' every row, editable or not, is added under it. A row with neither name is
                ' skipped.
                If NomePrecedente <> "" Then
                    Dim tempProc As New CalibrationInfo
                    tempProc.ECURetrievedName = NomePrecedente
                    tempProc.ProgressiveMemoryMapCalibration1BasedIndex = indMem
                    calibrationList.Add(tempProc)
                Else
                    If variableName <> "" Then
                        Dim tempProc As New CalibrationInfo
                        tempProc.ECURetrievedName = variableName
                        tempProc.ProgressiveMemoryMapCalibration1BasedIndex = indMem
                        calibrationList.Add(tempProc)
                    End If
                End If
            Next
        End If

    End Sub

#End Region

#Region "Elenco indirizzi dataset srecord"

    ''' <summary>
    ''' Funzione usata esclusivamente per il dataset della calibrazione per l'upload di una calibrazione in formato Srecord
    ''' </summary>
    Public Function SelectSrecordCalibration(ByVal deviceIndex As Integer, ByVal title As String, ByVal category As LorneNex.SoftwareCategory, ByVal extension As String, ByRef calibrationId As Integer, ByRef Partenza As ULong, ByRef Arrivo As ULong, ByRef fillByte As Byte, ByRef cancelled As Boolean, ByVal hideEndAndSource As Boolean, ByVal addMaxSizeRange As Boolean, ByVal addDescriptorRange As Boolean) As Boolean

        ' found stays False on every path except the two that pick a range, so any read, version,
        ' column or address failure returns False. The dataset created here is disposed before the
        ' single return.
        Dim ReadingOK As Boolean
        Dim found As Boolean = False

        Dim SoftwareFullPathDeviceName As String = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName
        Dim DataSetAreaCalibrazioneSrecord As System.Data.DataSet = New System.Data.DataSet

        Dim FIRSTTIME As Boolean = False
        Dim SuccedutoErrore As Boolean = False
        Dim ErrorText As String = ""
        Dim DoItYouMustAttachDataSet As Boolean = False
        Dim FirstTimeNotUsed As Boolean = False

        ' MyRead_DEVICE_MACRO loads the database of the selected device, with its multi-device
        ' suffix removed, into the local dataset. Because the Ifs are nested, a failed read or a
        ' failed CheckDatabaseVersion skips straight to disposal.
        If ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, DataSetAreaCalibrazioneSrecord, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(SoftwareFullPathDeviceName), ReadingOK, FIRSTTIME, SuccedutoErrore, ErrorText, Not StartupModule.DeviceAlterFlag, DoItYouMustAttachDataSet, FirstTimeNotUsed, False, True) Then
            If CalibrationManager.CheckDatabaseVersion(DataSetAreaCalibrazioneSrecord, False) Then

                Dim NomeTabellaSRecord As String = ""

                ' DoItYouMustAttachDataSet, set by the read above, decides whether
                ' LoadDeviceSettings attaches the dataset, and NomeTabellaSRecord comes back for
                ' the address lookups.
                Call DeviceSettingsLoader.LoadDeviceSettings(deviceIndex, DataSetAreaCalibrazioneSrecord, DoItYouMustAttachDataSet, NomeTabellaSRecord, ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName)

                Dim dtm As DataTable = CType(DataSetAreaCalibrazioneSrecord.Tables.Item("MemoryMap"), DataTable)

                Dim drMappe() As DataRow = {}

                Dim CalibTypeCount As New CalibrationTypeCount

                ' Unlike BuildCalibrationList, the category and extension come from the caller;
                ' the extension is trimmed of dots before filtering.
                ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(DataSetAreaCalibrazioneSrecord.Tables.Item("MemoryMap"), category, extension.Trim("."c), drMappe, CalibTypeCount)

                Dim lst As New List(Of CalibraType)

                Dim calibrationRange As CalibraType
                Dim errReadAddress As Boolean = False
                Dim Me_INDICE_CALIBRAZIONE As Integer = 0

                ' All three S-record columns must exist and at least one editable calibration must
                ' match; otherwise nothing is listed and found stays False.
                If Not (CalibTypeCount.EditableCalibrationCount = 0 Or Not dtm.Columns.Contains("SRecordStartAddress") Or Not dtm.Columns.Contains("SRecordMaxSize") Or Not dtm.Columns.Contains("SRecordFill")) Then

                    ' indMem is 0-based here, so each range's ID is indMem + 1, the 1-based
                    ' position of its row in drMappe.
                    For indMem As Integer = 0 To drMappe.Length - 1

                        If Convert.ToBoolean(drMappe(indMem).Item("EditableCalibration")) = False Then
                            Continue For
                        End If

                        ' The start address comes from the row's SRecordStartAddress column rather
                        ' than XA_AMMStartAddress.
                        Dim IndirizzoFonte As AddressS = ApplicationState.Calibrations(deviceIndex).ECTCommObj.Get_XA_AMMStartAddress(CalibrationSession.IsOnline, NomeTabellaSRecord, drMappe(indMem), "SRecordStartAddress")

                        Dim SRecordMaxSize As String = StringModule.StringaNonNull(drMappe(indMem), "SRecordMaxSize")
                        Dim SRecordFill As String = StringModule.StringaNonNull(drMappe(indMem), "SRecordFill")
                        Dim Description As String = StringModule.StringaNonNull(drMappe(indMem), "DescL" & Trim(Str(ApplicationState.LanguageIndex)))

                        ' One row with an unresolved address, an empty size or an empty fill sets
                        ' errReadAddress, which later discards the whole list even if other rows
                        ' were valid.
                        If IndirizzoFonte.IsOK() And SRecordMaxSize <> "" And SRecordFill <> "" Then

                            ' Partenza and Arrivo are the caller's ByRef variables, so the scan
                            ' overwrites them even when the function ends up returning False.
                            Partenza = IndirizzoFonte.ReadOnlyAddressValue
                            Dim LenArray As ULong

                            LenArray = StringModule.ValTollerante_BinEsaDecSeparatori(SRecordMaxSize)

                            ' A size that parses to zero counts as a read error for that row.
                            If Partenza >= 0 And LenArray > 0 Then

                                If addMaxSizeRange = True Then

                                    If LenArray > 0 Then
                                        ' End addresses are inclusive: start 0x8000 with size
                                        ' 0x100 gives 0x80FF.
                                        Arrivo = CULng(Partenza + (LenArray - 1))
                                        calibrationRange = New CalibraType With {.ID = indMem + 1, .Partenza = Partenza, .Arrivo = Arrivo, .fbs = SRecordFill, .source = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE_MAXSIZE", Nothing), .Description = Description}
                                        Me_INDICE_CALIBRAZIONE = Me_INDICE_CALIBRAZIONE + 1
                                        lst.Add(calibrationRange)
                                    End If

                                End If

                                ' The descriptor range uses the same start with length
                                ' num_bytes_descrittore, so with both flags set one row gives two
                                ' entries that share an ID and differ in source.
                                If addDescriptorRange = True Then
                                    Arrivo = CULng(Partenza + (ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.num_bytes_descrittore - 1))
                                    calibrationRange = New CalibraType With {.ID = indMem + 1, .Partenza = Partenza, .Arrivo = Arrivo, .fbs = SRecordFill, .source = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE_DESCRIPTOR", Nothing), .Description = Description}
                                    Me_INDICE_CALIBRAZIONE = Me_INDICE_CALIBRAZIONE + 1
                                    lst.Add(calibrationRange)
                                End If


                            Else

                                errReadAddress = True

                            End If

                        Else
                            errReadAddress = True
                        End If

                    Next

                    ' With DeviceAlterFlag set, the first range is taken without asking and an
                    ' empty list returns False. Without that flag a single range is taken
                    ' directly, and any other count, zero included, goes to the dialog.
                    If errReadAddress = False Then

                        If lst.Count = 0 And StartupModule.DeviceAlterFlag Then
                            found = False
                        ElseIf lst.Count = 1 Or StartupModule.DeviceAlterFlag Then
                            calibrationId = lst(0).ID
                            Partenza = lst(0).Partenza
                            Arrivo = lst(0).Arrivo
                            ' The fill text is parsed with the same tolerant parser as the size
                            ' before being assigned to the Byte.
                            fillByte = StringModule.ValTollerante_BinEsaDecSeparatori(lst(0).fbs)
                            found = True


                        Else
                            ' The picker lists every range with its hex start and end and its fill
                            ' text; the chosen row is read back from these same cells.
                            Dim Form4 As New FrmListaStringhePlain
                            Call Carico_lingua_form(StartupModule.SettingsDataSet, ApplicationState.LanguageCode, Form4, "frmListaStringhePlain", False)
                            Form4.SearchVisible = False
                            Form4.My_MultiSelectFlag = False
                            Form4.My_RecordsCount = 0
                            Form4.My_Record = Nothing
                            Form4.My_List = New DataTable
                            Form4.My_Rowfilter = ""
                            Form4.My_List.Columns.Add(AggiungiCampo("ID", SearchField.NumF))
                            Form4.My_List.Columns.Add(AggiungiCampo("Description", SearchField.Testo))
                            Form4.My_List.Columns.Add(AggiungiCampo("Start", SearchField.Testo))
                            Form4.My_List.Columns.Add(AggiungiCampo("End", SearchField.Testo))
                            Form4.My_List.Columns.Add(AggiungiCampo("Source", SearchField.Testo))
                            Form4.My_List.Columns.Add(AggiungiCampo("FillByte", SearchField.Testo))
                            Form4.Text = title

                            For firme As Integer = 0 To lst.Count - 1

                                Dim FirmaIntestazione As DataRow = Form4.My_List.NewRow

                                FirmaIntestazione("ID") = lst(firme).ID
                                FirmaIntestazione("Description") = lst(firme).Description
                                FirmaIntestazione("Start") = "0x" & Hex(lst(firme).Partenza)
                                FirmaIntestazione("End") = "0x" & Hex(lst(firme).Arrivo)
                                FirmaIntestazione("FillByte") = lst(firme).fbs
                                FirmaIntestazione("Source") = lst(firme).source

                                Form4.My_List.Rows.Add(FirmaIntestazione)

                            Next

                            ' The column array holds one row per shown column, with the field name
                            ' in slot 0 and the localised caption in slot 1. Upper bound 2 shows
                            ' ID, Description and Start; upper bound 4 adds End and Source.
                            If hideEndAndSource = True Then
                                ReDim Form4.My_ColumnNamesToShowInTheVariableList(2, 1)
                            Else
                                ReDim Form4.My_ColumnNamesToShowInTheVariableList(4, 1)
                            End If

                            Form4.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                            Form4.My_ColumnNamesToShowInTheVariableList(0, 1) = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ID", Nothing)
                            Form4.My_ColumnNamesToShowInTheVariableList(1, 0) = "Description"
                            Form4.My_ColumnNamesToShowInTheVariableList(1, 1) = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_DESCRIPTION", Nothing)
                            Form4.My_ColumnNamesToShowInTheVariableList(2, 0) = "Start"
                            Form4.My_ColumnNamesToShowInTheVariableList(2, 1) = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_STARTADDRESS", Nothing)

                            If hideEndAndSource = False Then
                                Form4.My_ColumnNamesToShowInTheVariableList(3, 0) = "End"
                                Form4.My_ColumnNamesToShowInTheVariableList(3, 1) = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ENDADDRESS", Nothing)
                                Form4.My_ColumnNamesToShowInTheVariableList(4, 0) = "Source"
                                Form4.My_ColumnNamesToShowInTheVariableList(4, 1) = MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_ADDRESSSOURCE", Nothing)
                            End If

                            Form4.CaricaValori()
                            ' IsFileDialogOpen is saved, forced True while the modal list is open
                            ' and restored afterwards, so an outer value survives.
                            Dim FAgg As Boolean = CalibrationHelpers.IsFileDialogOpen
                            CalibrationHelpers.IsFileDialogOpen = True
                            Form4.ShowDialog(My.Forms.MainForm)
                            CalibrationHelpers.IsFileDialogOpen = FAgg
                            ' A null My_Record means the user closed without choosing; cancelled
                            ' is set True here and never reset by this function.
                            If Form4.My_Record Is Nothing Then
                                cancelled = True
                                found = False
                                Form4.Dispose()
                            Else
                                ' Start and End are parsed back from their "0x" text, so the
                                ' returned values are the ones shown in the grid.
                                calibrationId = Val(Form4.My_Record(0).Item("ID"))
                                Partenza = StringModule.ValTollerante_BinEsaDecSeparatori(Form4.My_Record(0).Item("Start"))
                                Arrivo = StringModule.ValTollerante_BinEsaDecSeparatori(Form4.My_Record(0).Item("End"))
                                fillByte = StringModule.ValTollerante_BinEsaDecSeparatori(Form4.My_Record(0).Item("FillByte"))
                                found = True
                                Form4.Dispose()
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Reached on every path, including each failure.
        DataSetAreaCalibrazioneSrecord.Dispose()

        Return found

    End Function

#End Region

End Module
End Namespace
