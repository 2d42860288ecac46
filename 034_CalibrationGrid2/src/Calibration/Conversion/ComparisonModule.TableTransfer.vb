' Copies calibration objects from a source calibration (index i) into a destination calibration
' (CurrCalibIndex) and sends the differing bytes to the device. TransferCalibrationTable walks the
' source objects and checks each one with CompareObject and uguaglianzaLeggiTipoCurva. Each
' accepted pair goes to WriteChangedBytes. For BY_POINTS tables that method patches the in-memory
' array. For other tables it writes the smallest span of changed bytes through Programming and
' records the old values in a shared change log. If any object was written, the destination
' descriptor is reloaded and the table-type objects are transferred a second time; then values,
' checksum, tree and menus are refreshed. AreDescriptorsEqual, RefreshDeviceTree and
' IsMemberCompareEnabled are small helpers that work on the same ApplicationState calibration
' entries.
Imports TalvaLor
Imports GallaNor
Imports GallaNor.EvneZa
Imports IxneLor
Imports App.Data
Imports App.State
Imports CalibrationGrid
Imports CalibrationGrid2
Imports CalibrationTreeView
Imports BpGridLayout
Imports CalibrationEditorCore
Imports DeviceChecks

Namespace Calibration.Conversion
Partial Module ComparisonModule

    ''' <summary>
    ''' Objects are indexed from 1 to num_oggetti. When GroupIds holds entries, only those object
    ''' indices are handled; when it is Nothing or empty, all of them are. There is no early Return,
    ''' so every path ends at L1, where the form and cursor are restored.
    ''' </summary>
    Public Sub TransferCalibrationTable(i As Integer, CurrCalibIndex As Integer)

        Dim variableExists As Boolean
        Dim idx_dest As Integer
        Dim ChecksumOffset As Integer
        Dim ChecksumValue As Integer
        Dim CodeStructuresFound As Boolean
        Dim VariablesAndFormula As Dictionary(Of String, CalibrationValueStructureAndContent)
        Dim bMacro As Boolean
        Dim VariableBypointsConverting As Boolean

        Dim Ds As DataSet

        Dim ots As Boolean = (CalibrationGridModule.GroupIds.Count = 0)
        Ds = New DataSet
        Dim NumOfByteChanged As Integer = 0

        ' ReDim to -1 leaves a zero-length log, so its Length at the end counts only the bytes
        ' logged in this run. The PROGRESSIVO address notification after the checksum depends on
        ' that count.
        ReDim ApplicationState.Calibrations(CurrCalibIndex).StepChangedBufferInfo(-1)
        Dim kk As Integer
        Dim mycursor As Cursor

        ' The caller's cursor is kept so that L1 can put it back whatever path is taken.
        mycursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        My.Forms.MainForm.Enabled = False
        My.Forms.MainForm.Progresso.Enabled = False

        ' A PROGRESSIVO table is processed only after the lock is obtained and
        ' VerifyProgressiveTable returns True. Otherwise execution jumps to L1, which restores the
        ' form and cursor, after releasing write enable and lock if they were taken. On the normal
        ' path they are released after the checksum is shown.
        If ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.TabelType = CalibratableArray.TabelTypes.PROGRESSIVO Then
            ' When the lock is not granted, write enable was never turned on, so the jump to L1
            ' has nothing to release.
            If ApplicationState.Calibrations(CurrCalibIndex).ECTCommObj.SCO_Client_LockForMe = CalibratableArray.LockResults.LOCKED Then
                ApplicationState.Calibrations(CurrCalibIndex).ECTCommObj.SCO_EnWren()
                Dim fx8Break As Boolean = False
                Dim RifCLose As Boolean = False
                Dim IsUpdated As Boolean = False
                ' Only the Boolean result of VerifyProgressiveTable is tested. A False result
                ' releases write enable and the lock in reverse order, then skips the whole
                ' transfer.
                If AddressRangeChecker.VerifyProgressiveTable(CurrCalibIndex, ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex, ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.CalibrationOpenerFieldContent, ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata, RifCLose, False, IsUpdated) = True Then fx8Break = True
                If Not fx8Break Then
                    ApplicationState.Calibrations(CurrCalibIndex).ECTCommObj.SCO_DisWren()
                    ApplicationState.Calibrations(CurrCalibIndex).ECTCommObj.SCO_Client_UnLockForMe()
                    GoTo L1
                End If

            Else
                GoTo L1
            End If
        End If

        'è il primo che programma e poi diventa lui il generatore della variabili per gli altri

        CodeStructuresFound = False
        VariablesAndFormula = Nothing
        bMacro = False
        VariableBypointsConverting = False
        Dim macro_riferimento As String = ""
        Dim macro_destinazione As Boolean = False
        Dim macro_tipo_destinazione As Boolean = False
        ' Reads the source device macro into Ds. On success, the variables and formulas are
        ' collected by name. If the read fails, VariablesAndFormula stays Nothing and every type-1
        ' object is skipped in the first pass.
        If ApplicationState.Calibrations(i).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, Ds, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(i).Device_selezionato_fullPathDeviceName), variableExists, bMacro, VariableBypointsConverting, macro_riferimento, Not StartupModule.DeviceAlterFlag, macro_destinazione, macro_tipo_destinazione, False, True) = True Then
            VariablesAndFormula = New Dictionary(Of String, CalibrationValueStructureAndContent)
            RicavaVariabiliFormule(Ds, VariablesAndFormula, ApplicationState.Calibrations(i).descriptorName)
            Ds.Dispose()
        End If

        My.Forms.MainForm.Progresso.Maximum = ApplicationState.Calibrations(i).num_oggetti
        My.Forms.MainForm.Progresso.Value = 0
        My.Forms.MainForm.Progresso.Visible = True

        ' First pass: the only pass that handles type-1 objects and sets CodeStructuresFound.
        For k = 1 To ApplicationState.Calibrations(i).num_oggetti

            Dim AskforThisObject As Boolean
            ' Nothing and an empty GroupIds both mean that every object is selected. Otherwise the
            ' match is on the 1-based object index k.
            If CalibrationGridModule.GroupIds Is Nothing Then
                AskforThisObject = True
            Else
                If CalibrationGridModule.GroupIds.Count = 0 Then
                    AskforThisObject = True
                Else
                    AskforThisObject = CalibrationGridModule.GroupIds.Contains(k)
                End If
            End If

            If AskforThisObject Then
                If CType(ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo > 0 Then

                    Select Case CType(ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo

                        ' Types 12–20 and 22–30 are handled; 21 and every type not listed fall
                        ' into Case Else and are left alone. A True from CompareObject leaves the
                        ' object untouched. Otherwise idx_dest must be above -1 and
                        ' uguaglianzaLeggiTipoCurva must accept the pair before any bytes are
                        ' written.
                        Case 12 To 20, 22 To 30
                            If CompareObject(i, False, k, idx_dest) = True Then
                            ElseIf idx_dest > -1 Then
                                If uguaglianzaLeggiTipoCurva(i, ApplicationState.Calibrations(i).finestra_confronto, k, idx_dest) = True Then
                                    WriteChangedBytes(i, CurrCalibIndex, ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(idx_dest), k, idx_dest, ApplicationState.Calibrations(CurrCalibIndex).StepChangedBufferInfo, NumOfByteChanged)
                                    ApplicationState.SetTableModified(CurrCalibIndex, True)
                                    CType(ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(idx_dest), OggettoDescrittoreClass).GiaLetto = False
                                    ' Setting this flag is what triggers the descriptor reload
                                    ' below and the LoadCalibrationTable call near the end.
                                    CodeStructuresFound = True
                                Else

                                End If
                            End If

                        Case 1
                            ' A type-1 object is transferred only when its FactoryName is a key
                            ' collected from the source macro. The same compare, accept and write
                            ' sequence as the table types follows.
                            If VariablesAndFormula IsNot Nothing AndAlso VariablesAndFormula.ContainsKey(CType(ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName) Then
                                If CompareObject(i, False, k, idx_dest) = True Then
                                ElseIf idx_dest > -1 Then

                                    If uguaglianzaLeggiTipoCurva(i, ApplicationState.Calibrations(i).finestra_confronto, k, idx_dest) = True Then
                                        WriteChangedBytes(i, CurrCalibIndex, ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(idx_dest), k, idx_dest, ApplicationState.Calibrations(CurrCalibIndex).StepChangedBufferInfo, NumOfByteChanged)
                                        ApplicationState.SetTableModified(CurrCalibIndex, True)
                                        CType(ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(idx_dest), OggettoDescrittoreClass).GiaLetto = False
                                        CodeStructuresFound = True
                                    Else

                                    End If
                                End If
                            End If
                        Case Else
                    End Select

                End If


                ' The bar advances only for selected objects, so with a group filter it can stop
                ' short of Maximum.
                My.Forms.MainForm.Progresso.Value = k
            End If
        Next

        My.Forms.MainForm.Progresso.Visible = False


        ' Runs only if the first pass wrote at least one object. The destination macro is read
        ' again and its descriptor is rebuilt from it.
        If CodeStructuresFound = True Then 'qui devo leggere tutti gli oggetti
            If ApplicationState.Calibrations(CurrCalibIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, Ds, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(CurrCalibIndex).Device_selezionato_fullPathDeviceName), variableExists, bMacro, VariableBypointsConverting, macro_riferimento, Not StartupModule.DeviceAlterFlag, macro_destinazione, macro_tipo_destinazione, False, True) = True Then

                ' One slot more than num_oggetti so that the 1-based indices fit; slot 0 is never
                ' filled.
                Dim OggettiSubTreeTemp((ApplicationState.Calibrations(CurrCalibIndex).num_oggetti + 1) - 1) As OggettoDescrittoreClassFromDatabase

                For k = 1 To ApplicationState.Calibrations(CurrCalibIndex).num_oggetti
                    ' Clones are taken before Leggi_descrittore_dtb so that each object's Places
                    ' list can be carried over once the descriptor has been read again.
                    OggettiSubTreeTemp(k) = CType(ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(k).Clone, OggettoDescrittoreClassFromDatabase)
                Next
                ApplicationState.Calibrations(CurrCalibIndex).Leggi_descrittore_dtb(CalibrationSession.IsOnline, StartupModule.DeviceAlterFlag, My.Forms.MainForm, ApplicationState.CalibrationEditors(CurrCalibIndex).tutti.Text, Ds, ApplicationState.Calibrations(CurrCalibIndex).descriptorName, CurrCalibIndex, True)
                'Add places from previus descrittioe
                For k = 1 To ApplicationState.Calibrations(CurrCalibIndex).num_oggetti
                    ' Old and new objects are paired by index k alone. Each reloaded object
                    ' receives the Places of the clone at the same position.
                    CType(ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(k), OggettoDescrittoreClass).Places.AddRange(CType(OggettiSubTreeTemp(k), OggettoDescrittoreClass).Places)
                Next
                Ds.Dispose()

            End If
        End If


        My.Forms.MainForm.Progresso.Maximum = ApplicationState.Calibrations(i).num_oggetti
        My.Forms.MainForm.Progresso.Value = 0
        My.Forms.MainForm.Progresso.Visible = True

        ' Second pass over the source, repeating only the table types (12–20, 22–30). It does not
        ' touch CodeStructuresFound, so it cannot trigger another reload.
        For k = 1 To ApplicationState.Calibrations(i).num_oggetti


            Dim AskforThisObject As Boolean
            If CalibrationGridModule.GroupIds Is Nothing Then
                AskforThisObject = True
            Else
                If CalibrationGridModule.GroupIds.Count = 0 Then
                    AskforThisObject = True
                Else
                    AskforThisObject = CalibrationGridModule.GroupIds.Contains(k)
                End If
            End If
            If AskforThisObject Then
                If CType(ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo > 0 Then
                    Select Case CType(ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo

                        Case 12 To 20, 22 To 30
                            If CompareObject(i, False, k, idx_dest) = True Then
                            ElseIf idx_dest > -1 Then
                                If uguaglianzaLeggiTipoCurva(i, ApplicationState.Calibrations(i).finestra_confronto, k, idx_dest) = True Then
                                    WriteChangedBytes(i, CurrCalibIndex, ApplicationState.Calibrations(i).OGGETTI_ARRAY(k), ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(idx_dest), k, idx_dest, ApplicationState.Calibrations(CurrCalibIndex).StepChangedBufferInfo, NumOfByteChanged)
                                    ApplicationState.SetTableModified(CurrCalibIndex, True)
                                    CType(ApplicationState.Calibrations(CurrCalibIndex).OGGETTI_ARRAY(idx_dest), OggettoDescrittoreClass).GiaLetto = False
                                Else

                                End If
                            End If

                        Case Else

                    End Select
                End If

                My.Forms.MainForm.Progresso.Value = k
            End If
        Next

        ' All destination values are read after both passes, so the grid shows what was written.
        CalibrationGridModule.ReadCalibrationValues(CurrCalibIndex, "")
        My.Forms.MainForm.Progresso.Visible = False


        Dim ChecksumObject As New OggettoDescrittoreClassFromDatabase
        ' The checksum is read and shown only after all writes, so the label reflects the new
        ' table content.
        CalibrationGridModule.ReadChecksum(CurrCalibIndex, ChecksumObject, ChecksumOffset, ChecksumValue, False)
        CalibrationGridModule.ShowChecksumLabel(CurrCalibIndex, ChecksumObject, ChecksumValue)
        If ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.TabelType = CalibratableArray.TabelTypes.PROGRESSIVO Then
            ' The table address is notified only if this run logged at least one changed byte.
            ' Write enable and the lock are then released in any case, matching the acquisition at
            ' the start.
            If ApplicationState.Calibrations(CurrCalibIndex).StepChangedBufferInfo.Length > 0 Then
                CalibrationGridModule.NotifyTableAddress(CurrCalibIndex, CUInt(ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue), ApplicationState.Calibrations(CurrCalibIndex).BasicCalibrationInfo.num_bytes_tabella_reali)
            End If

            ApplicationState.Calibrations(CurrCalibIndex).ECTCommObj.SCO_DisWren()
            ApplicationState.Calibrations(CurrCalibIndex).ECTCommObj.SCO_Client_UnLockForMe()
        End If
        kk = ApplicationState.Calibrations(CurrCalibIndex).currentGroup
        ' The table is reloaded only after a descriptor reload; objects are reordered and reported
        ' every time.
        If CodeStructuresFound = True Then CalibrationGridModule.LoadCalibrationTable(CurrCalibIndex)
        GridCalibration.ReorderObjectsAndReport(CurrCalibIndex, True, False)
        ' Both trees are hidden while node values are updated from the root node, the calibration
        ' is committed and the menus are refreshed. They are shown and refreshed again afterwards.
        ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV.Visible = False
        ApplicationState.CalibrationEditors(CurrCalibIndex).ElencoGruppiEOggettiTreeDEV.Visible = False


        'qui forse sarebbe meglio resettare la categoria
        CalibrationTreeBuilder.UpdateNodeValues(CurrCalibIndex, ApplicationState.CalibrationEditors(CurrCalibIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)

        CalibrationCommands.TryCommitCalibration(CurrCalibIndex)
        RefreshCalibrationMenus(True)

        ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV.Visible = True
        ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV.Refresh()
        ApplicationState.CalibrationEditors(CurrCalibIndex).ElencoGruppiEOggettiTreeDEV.Visible = True
        ApplicationState.CalibrationEditors(CurrCalibIndex).ElencoGruppiEOggettiTreeDEV.Refresh()


' Common exit: reached by normal completion and by both PROGRESSIVO early exits. It restores the
' progress bar, the form and the saved cursor.
L1:

        My.Forms.MainForm.Progresso.Enabled = True 'attiva la rotellina
        My.Forms.MainForm.Enabled = True
        Cursor.Current = mycursor
    End Sub

    ''' <summary>
    ''' Acts only when the vector flag is set for calibration i. It syncs the reference selection,
    ''' then enters the grid cell for the node currently selected in that calibration's tree.
    ''' </summary>
    Public Sub RefreshDeviceTree(i As Integer)

        'aggiorna gli oggetti con quelli del primo programmatore
        If CalibrationGridModule.IsVectorFlagSet(i) = True Then
            CalibrationGridModule.SyncReferenceCalibrationSelection(i)
            CalibrationGridModule.EnterGridCell(i, ApplicationState.CalibrationEditors(i).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
        End If


    End Sub

    ''' <summary>
    ''' True only when nine fields match: FactoryName, tipo, tipondim, tipoBP, ThreeD_type, byte
    ''' length, bit length, BytesSingolaVar and Signed. And does not short-circuit, so every
    ''' comparison is evaluated. Both arguments are cast to OggettoDescrittoreClass before reading
    ''' the fields.
    ''' </summary>
    Public Function AreDescriptorsEqual(ByVal e As OggettoDescrittoreClassFromDatabase, ByVal m As OggettoDescrittoreClassFromDatabase) As Boolean

        Return ((CType(e, OggettoDescrittoreClass).FactoryName = CType(m, OggettoDescrittoreClass).FactoryName) And (CType(e, OggettoDescrittoreClass).tipo = CType(m, OggettoDescrittoreClass).tipo) And _
          (CType(e, OggettoDescrittoreClass).tipondim = CType(m, OggettoDescrittoreClass).tipondim) And (CType(e, OggettoDescrittoreClass).tipoBP = CType(m, OggettoDescrittoreClass).tipoBP) And (CType(e, OggettoDescrittoreClass).ThreeD_type = CType(m, OggettoDescrittoreClass).ThreeD_type And (CType(e, OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(m, OggettoDescrittoreClass).lunghezza_in_bytes.QByte) And (CType(e, OggettoDescrittoreClass).lunghezza_in_bytes.QBit = CType(m, OggettoDescrittoreClass).lunghezza_in_bytes.QBit) And (CType(e, OggettoDescrittoreClass).BytesSingolaVar = CType(m, OggettoDescrittoreClass).BytesSingolaVar) And (CType(e, OggettoDescrittoreClass).Signed = CType(m, OggettoDescrittoreClass).Signed)))

    End Function

    'prende dal dev e aggiorna i loro oggetto
    Public Function WriteChangedBytes(ByVal i As Integer, ByVal DestCalibIndex As Integer, ByVal SourceOGGETTI_ARRAY As OggettoDescrittoreClassFromDatabase, ByVal DestOGGETTI_ARRAY As OggettoDescrittoreClassFromDatabase, ByVal FromIdx As Integer, ByVal ToIdx As Integer, ByRef OBBy() As ModifiedByteInfo, ByRef ploNumOfByteChanged As Integer) As Boolean

        ' Both buffers take the destination object's byte length. TryTransferBytes fills them; the
        ' o buffer is later logged as the value before and the n buffer holds the bytes to write.
        Dim tempmod_byte_o(CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1) As Byte
        Dim tempmod_byte_n(CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1) As Byte
        ' BY_POINTS destinations get the new bytes copied straight into Calibration_0based_Array
        ' at the object's byte_inizio. Nothing is sent to the device, nothing is logged, and the
        ' function result stays False.
        If ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.TabelType = CalibratableArray.TabelTypes.BY_POINTS Then

            TryTransferBytes(i, DestCalibIndex, SourceOGGETTI_ARRAY, DestOGGETTI_ARRAY, FromIdx, ToIdx, tempmod_byte_o, tempmod_byte_n, 0)
            'Trasferiamo così come sono senza nessun controllo nel bufefr verticale quindi non conrollo anche il cosmobajt
            For ty = 0 To CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1
                ApplicationState.Calibrations(DestCalibIndex).Calibration_0based_Array(CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).byte_inizio.QByte + ty) = tempmod_byte_n(ty)
            Next
        Else
            ' A source object with zero length is skipped, leaving the result False.
            If CType(SourceOGGETTI_ARRAY, OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then

                TryTransferBytes(i, DestCalibIndex, SourceOGGETTI_ARRAY, DestOGGETTI_ARRAY, FromIdx, ToIdx, tempmod_byte_o, tempmod_byte_n, 0)

                'analizza il pezzo
                'crea il messaggio di programmazione e agiungilo in coda al buffer 
                'eventaulmente traccia un elenco di byte modificati in uyn'array e scivilo a settore poiche non le read all non le aggiorna
                Dim PrimoByte As Integer = -1
                ' -1 marks that no differing byte has been found yet; both span ends start from
                ' it.
                Dim PrimoIdx As Integer = PrimoByte
                Dim UltImoIdx As Integer = PrimoByte

                ' Finds the first and last differing positions. Example: differences at k=3 and
                ' k=7 give a span of 3..7, five bytes, and the unchanged bytes 4–6 are sent as
                ' well.
                For k = 0 To CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1

                    If Not tempmod_byte_n(k) = tempmod_byte_o(k) Then

                        If PrimoIdx = PrimoByte Then
                            PrimoIdx = k
                            UltImoIdx = k
                        Else
                            UltImoIdx = k
                        End If

                    End If

                Next

                ' With no difference, PrimoIdx stays -1: no device write happens, nothing is
                ' logged, and the result is False.
                If PrimoIdx > PrimoByte Then
                    Dim StartK As Integer = PrimoIdx
                    Dim NumOfBytesToSend As Integer = UltImoIdx - PrimoIdx + 1
                    Dim DevProg As Programming
                    DevProg = New Programming(StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, ApplicationState.Calibrations(DestCalibIndex).ECTCommObj, ApplicationState.Calibrations(DestCalibIndex).CalibJalvaNoObj, StartupModule.DeviceManagement, StartupModule.Remotable32Agent)
                    ' The log grows by the span length. An empty log gives a start of 0, so for
                    ' the 3..7 example entries 0–4 are added.
                    Dim tmpStartIdx As Integer = OBBy.Length
                    ReDim Preserve OBBy(tmpStartIdx + NumOfBytesToSend - 1)
                    ' An upper bound of NumOfBytesToSend gives one extra element. The span is
                    ' stored from index 1, so for the five-byte example it fills 1..5 and index 0
                    ' stays zero.
                    Dim tempVettoreScrittura(NumOfBytesToSend) As Byte


                    For k = PrimoIdx To UltImoIdx
                        ' Offsets are relative to the table start: object start plus position in
                        ' the object, e.g. byte_inizio 40 and k=3 give 43.
                        OBBy(tmpStartIdx + k - PrimoIdx).offset = CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).byte_inizio.QByte + k
                        OBBy(tmpStartIdx + k - PrimoIdx).valueBefore = tempmod_byte_o(k)
                        tempVettoreScrittura((k - PrimoIdx) + 1) = tempmod_byte_n(k)
                    Next
                    Dim yy As Integer = 0
                    Dim zl As Short = 0
                    ' The target address is table start + byte_inizio + StartK (start+43 in the
                    ' example), with NumOfBytesToSend bytes. The byte delay is used only when
                    ' DD_ByteUpdateDelay is above zero, and this write's result becomes the
                    ' function result.
                    WriteChangedBytes = DevProg.ScritturaMemoriaAPagine(Nothing, ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, CULng(ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).byte_inizio.QByte + StartK), CType(NumOfBytesToSend, ULong), tempVettoreScrittura, ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.DD_ByteUpdateDelay > 0, ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.DD_ByteUpdateDelay, ApplicationState.Calibrations(DestCalibIndex).BasicCalibrationInfo.DD_PageSize, "", yy, zl, OBBy, ploNumOfByteChanged)

                    ' After the call, the running count grows by the span length, including any
                    ' unchanged bytes inside the span.
                    ploNumOfByteChanged = ploNumOfByteChanged + NumOfBytesToSend
                    DevProg.Dispose()
                    CType(DestOGGETTI_ARRAY, OggettoDescrittoreClass).GiaLetto = False
                    ' The destination object at ToIdx is read back after the write, so its
                    ' in-memory value follows the device.
                    Dim readOk As Boolean = CalibrationGridModule.ReadCalibrationObject(DestCalibIndex, ToIdx)
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' True only for the three INTERPOLATION_LINEAR compare modes (SQUEAR, INT, UINT); any other
    ''' memberCompareMode gives False.
    ''' </summary>
    Public Function IsMemberCompareEnabled(ByVal i As Integer) As Boolean

        Return ((ApplicationState.Calibrations(i).memberCompareMode = CalibratableArray.Compare_mode.INTERPOLATION_LINEAR_SQUEAR) Or (ApplicationState.Calibrations(i).memberCompareMode = CalibratableArray.Compare_mode.INTERPOLATION_LINEAR_INT) Or (ApplicationState.Calibrations(i).memberCompareMode = CalibratableArray.Compare_mode.INTERPOLATION_LINEAR_UINT))

    End Function

End Module
End Namespace
