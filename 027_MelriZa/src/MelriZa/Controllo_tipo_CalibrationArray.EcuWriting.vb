' Handles what follows an edit of the calibration grid: it redraws every cell, updates the
' absolute and percentage change fields for the current cell, and sends changed array values out
' through App.Devices.MdiController.CalibrationEditor. Each editing path (undo, write, Enter key)
' follows the same order: PrimaDiModificaSu_Grid_New, a Grid_Key_Filter_Edit_Data_ready check,
' then InizializzaDati to hand this control's arrays to the editor, the editor action, then
' RecuperaDatiModificati and RiCreaTabellaValori to take the results back, and finally
' DopoModificaSu_Grid_New to refresh. During that exchange selchange_proibito is held True.
' Whether anything changed is decided by comparing ArrayContent.Vettore_default with
' ArrayContent.Vettore_visualizzato, and SavedValues keeps a snapshot of the default values taken
' just before a write.
Imports LandaVik.StringModule

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When True, Aggiorna_perc returns at once and leaves the strip fields as they are.
    ''' </summary>
    Private SuspendPercentageUpdate As Boolean

    ''' <summary>
    ''' Runs after any change to the arrays. It recomputes the display of every cell first and
    ''' resets selection and header colours, then refreshes the strip, the 3D chart and the toolbar.
    ''' It then restores the current cell and the breakpoint selection. The possible immediate write
    ''' comes last, so it runs on a fully refreshed control.
    ''' </summary>
    Public Sub DopoModificaSu_Grid_New()

        Dim MyCell As System.Windows.Forms.DataGridViewCell
        Dim N_Rows As Integer
        Dim N_Cols As Integer
        Dim i As Integer
        Dim j As Integer

        N_Rows = GetRowCount()
        ' Cells are visited from index 1, so row 0 and column 0 are not recomputed here; the
        ' column count is read again for each row.
        For i = 1 To N_Rows
            N_Cols = GetColumnCount()
            For j = 1 To N_Cols
                ComputeCellDisplayValue(i, j, False)
            Next
        Next
        ResetSelectionSilently()
        SetHeaderColors()
        ' Flags the form state for a forced grid refresh and empties both cached LastDato strings.
        AppState.DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True
        AppState.DisplayState.FormStates(ArrayIndex).LastDato1_Grid = ""
        AppState.DisplayState.FormStates(ArrayIndex).LastDato2_Grid = ""
        Azzero_Percentuali_Di_Modifica()
        Configura_strip(False)
        Chart3D_aggiorna_grafico3d(False)
        UpdateToolbarState2()
        SelectCell(ArrayState.Currow, ArrayState.CurCol)
        MyCell = Grid_New.CurrentCell
        ' IsGridUpdating makes OnDisplayChanged return early, so clearing and re-selecting cells
        ' below does not call UpdateToolbarState once per cell.
        IsGridUpdating = True
        Dim cello As System.Windows.Forms.DataGridViewCell
        For Each cello In Grid_New.SelectedCells
            cello.Selected = False
        Next
        ' With no current cell, for example on an empty grid, nothing is re-selected and the
        ' selection stays empty.
        If Microsoft.VisualBasic.IsNothing(MyCell) = False Then
            Grid_New.CurrentCell = MyCell
            Grid_New.CurrentCell.Selected = True
        End If
        IsGridUpdating = False
        ' Breakpoint cells are re-selected after the clear above, so the set in
        ' ArrayState.Selezionati is kept.
        SelectBreakpointCells(ArrayState.Selezionati)
        VerificaSeScrivereImmediatamenteLeModificheAlVettoreInCentralina()
    End Sub

    ''' <summary>
    ''' Writes only when DisplayState.MinWidth is 0 and the displayed array differs from the default
    ''' array. Scrivi_ARRAY_MACRO can reach DopoModificaSu_Grid_New again through the write path, so
    ''' this check can run again after a write.
    ''' </summary>
    Public Sub VerificaSeScrivereImmediatamenteLeModificheAlVettoreInCentralina()
        If AppState.DisplayState.MinWidth = 0 Then
            'VERIFICO SE IL VETTORE E' CAMBIATO E SE SI' LO SCRIVO
            If Vettore_immutato() = False Then
                Scrivi_ARRAY_MACRO()
                ResetSelectionSilently()
                UpdateToolbarState2()
            End If
        End If
    End Sub

#Region "Strip"
    Public Sub Azzero_Percentuali_Di_Modifica()
        ' Both branches call Aggiorna_perc; the single-cell versus multi-cell split is made inside
        ' it.
        If GetOnlyOneSelected() Then Aggiorna_perc() Else Aggiorna_perc()
    End Sub

    Public Function GetOnlyOneSelected() As Boolean
        ' True only for exactly one selected cell; no selection gives False.
        Return Grid_New.SelectedCells.Count = 1
    End Function
#End Region

    ''' <summary>
    ''' For the current cell it converts the displayed and default raw values to scaled values and
    ''' shows their difference. For example, with default 50 and displayed 55, the absolute field
    ''' shows 5 and the percentage field shows (55-50)/50*100 = 10. A value below the default gives
    ''' negative results.
    ''' </summary>
    Public Sub Aggiorna_perc()
        If SuspendPercentageUpdate Then Exit Sub
        Dim valoreVisualizzato As Double
        Dim valoreDefault As Double
        Dim byteVisualizzato As Byte
        Dim longVisualizzato As ULong
        Dim byteDefault As Byte
        Dim longDefault As ULong
        Dim percentuale As Double
        Dim riga As Integer
        Dim colonna As Integer
        GetCurrentCellPosition(riga, colonna)
        ' The scaling object is cloned, so conversions run on a separate instance rather than the
        ' one held in FormStates.
        Dim scala As GallaNor.ScaleConverter = CType(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone(), GallaNor.ScaleConverter)
        ' Display format, element width in bytes and signedness all come from the element's data
        ' row.
        Dim formato As String = CStr(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow("Var_Format"))
        Dim nByte As Byte = CByte(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow("NByteSingleValue"))
        Dim conSegno As Boolean = CBool(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow("Signed"))
        ' One-byte elements go through CByte, which raises an OverflowException if the stored
        ' value is outside 0 to 255. Wider elements are masked to their low 32 bits.
        If nByte = 1 Then
            byteVisualizzato = CByte(ArrayContent.Vettore_visualizzato(0, riga, colonna))
            valoreVisualizzato = scala.BintoingDouble_X(byteVisualizzato, nByte, conSegno)
            byteDefault = CByte(ArrayContent.Vettore_default(0, riga, colonna))
            valoreDefault = scala.BintoingDouble_X(byteDefault, nByte, conSegno)
        Else
            ' The mask turns a negative stored value into its 32-bit pattern; for example, -1 And
            ' &HFFFFFFFF gives 4294967295, which BintoingDouble_X then reads using conSegno.
            longVisualizzato = CULng(CLng(ArrayContent.Vettore_visualizzato(0, riga, colonna)) And &HFFFFFFFFL)
            valoreVisualizzato = scala.BintoingDouble_X(longVisualizzato, nByte, conSegno)
            longDefault = CULng(CLng(ArrayContent.Vettore_default(0, riga, colonna)) And &HFFFFFFFFL)
            valoreDefault = scala.BintoingDouble_X(longDefault, nByte, conSegno)
        End If
        If GetOnlyOneSelected() Then
            ' A zero default would divide by zero, so in that case the percentage field, its label
            ' and its separator are hidden and emptied.
            If Math.Abs(valoreDefault) > 0 Then
                percentuale = (valoreVisualizzato - valoreDefault) / valoreDefault * 100
                correzione_percentuale_valore.Text = FORMATTA_VALORE(percentuale, formato)
                correzione_percentuale_valore_separatore.Visible = True
                correzione_percentuale_valore.Visible = True
                correzione_percentuale_valore_etichetta.Visible = True
            Else
                correzione_percentuale_valore_separatore.Visible = False
                correzione_percentuale_valore.Visible = False
                correzione_percentuale_valore_etichetta.Visible = False
                correzione_percentuale_valore.Text = ""
            End If
            correzione_assoluta_valore.Text = FORMATTA_VALORE(valoreVisualizzato - valoreDefault, formato)
            correzione_assoluta_valore_separatore.Visible = True
            correzione_assoluta_valore.Visible = True
            correzione_assoluta_valore_etichetta.Visible = True
        Else
            correzione_assoluta_valore.Text = ""
            correzione_percentuale_valore.Text = ""
            correzione_percentuale_valore_separatore.Visible = True
            correzione_percentuale_valore.Visible = True
            correzione_percentuale_valore_etichetta.Visible = True
            correzione_assoluta_valore_separatore.Visible = True
            correzione_assoluta_valore.Visible = True
            correzione_assoluta_valore_etichetta.Visible = True
        End If
    End Sub

    Private Sub OnDisplayChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_New.SelectionChanged
        ' Ignored while DopoModificaSu_Grid_New is rearranging the selection.
        If IsGridUpdating Then Exit Sub
        UpdateToolbarState()
    End Sub

    ''' <summary>
    ''' Compares every position from 0 up to and including the row and column counts, skipping only
    ''' the corner (0,0). For example, 2 rows by 3 columns gives 3x4 positions, so 11 comparisons.
    ''' It returns False at the first difference: the inner Exit For leaves the column loop and the
    ''' check below leaves the row loop.
    ''' </summary>
    Public Function Vettore_immutato() As Boolean
        Dim i As Integer
        Dim ii As Integer
        Vettore_immutato = True
        For i = 0 To GetRowCount()
            For ii = 0 To GetColumnCount()
                If i = 0 And ii = 0 Then
                Else
                    If ArrayContent.Vettore_default(0, i, ii) <> ArrayContent.Vettore_visualizzato(0, i, ii) Then
                        Vettore_immutato = False
                        Exit For
                    End If
                End If
            Next
            If Not Vettore_immutato Then Exit For
        Next
    End Function

    ''' <summary>
    ''' Undoes the pending changes through the editor's Annulla_modifiche_ARRAY. Locals start empty
    ''' and are passed with -1,-1 to Grid_Key_Filter_Edit_Data_ready; if that returns False, nothing
    ''' is changed.
    ''' </summary>
    Public Sub Annulla_modifiche_ARRAY_MACRO()
        Dim riga As Integer
        Dim colonna As Integer
        Dim scala As New GallaNor.ScaleConverter
        Dim valoreMin As Double
        Dim valoreMax As Double
        Dim rapporto As String = ""
        Dim testo As String = ""
        Dim dimensioneCorretta As String = ""
        Dim listaBPs As New List(Of GallaNor.EvneZa.GridBPsIndexes)
        Dim maxVariazionePerc As Double
        Dim maxVariazioneRigaPerc As Double
        Dim sinRiga As String = ""
        Dim cosRiga As String = ""
        Dim tanRiga As String = ""
        Dim correzioneRiga(-1) As Double
        Dim sinColonna As String = ""
        Dim cosColonna As String = ""
        Dim tanColonna As String = ""
        Dim correzioneColonna(-1) As Double
        PrimaDiModificaSu_Grid_New()
        If Grid_Key_Filter_Edit_Data_ready(ArrayIndex, -1, -1, riga, colonna, scala, valoreMin, valoreMax, rapporto, testo, dimensioneCorretta, listaBPs, maxVariazionePerc, maxVariazioneRigaPerc, sinRiga, cosRiga, tanRiga, correzioneRiga, sinColonna, cosColonna, tanColonna, correzioneColonna) Then
            ' Stays True for the whole exchange with the editor and is reset only after
            ' DopoModificaSu_Grid_New.
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
            Dim arrayBytesNumericOut(-1) As Byte
            ' Builds the byte table from num_bytes_tabella; the editor receives it together with
            ' ArrayContent and returns it filled.
            CreaTabella0Based(arrayBytesNumericOut, AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)
            Dim DatiModificati_REP(-1) As GallaNor.EvneZa.ModifiedByteInfo
            ' DataModified goes in as possoScrivere and comes back through RecuperaDatiModificati.
            ' The returned value replaces DataModified.
            Dim possoScrivere As Boolean = DataModified
            ' The editor is loaded with this control's state, including the communication object
            ' of server node 0, that device's byte order (LSBMSB), the offsets, limits and
            ' breakpoint counts. It must come before Annulla_modifiche_ARRAY, which works on this
            ' data.
            App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(ArrayIndex).Base, DatiModificati_REP, App.Devices.MdiController.ServerNodes(0).ECTCommObj, App.Devices.MdiController.DeviceXmlStore, Me, Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex, ArrayContent, arrayBytesNumericOut, possoScrivere, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, FirstOffset, EndIndex, ColumnLimit(), RowLimit(), Descriptor.Bp2Count, Descriptor.Bp1Count, IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)
            App.Devices.MdiController.CalibrationEditor.Annulla_modifiche_ARRAY()
            App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, arrayBytesNumericOut, possoScrivere, DatiModificati_REP)
            ' The value table is rebuilt from the returned bytes before the display refresh reads
            ' it.
            Me.RiCreaTabellaValori(arrayBytesNumericOut)
            DataModified = possoScrivere
            DopoModificaSu_Grid_New()
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
        End If
    End Sub

#Region "Mappa_relativaCorrente_e_leggi_scrivi_in_centralina"
    ''' <summary>
    ''' Sends the modified parts of the array through the editor's CORE write. IsRemoteSessionOpen
    ''' is forced False for the duration and restored at the end, including after a failed write.
    ''' Pending bit-sequence checks are awaited and a 250 ms pause follows before the write starts.
    ''' </summary>
    Public Sub SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE(ByVal owner As System.Windows.Forms.Form)
        Dim ScrittureStatiche_OLD As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
        App.Devices.MdiController.IsRemoteSessionOpen = False
        BitSequenceConversion.BitSequenceHelper.WaitForPendingCheck()
        System.Threading.Thread.Sleep(250)
        ' Sets the editor's skip-communication-check flag and snapshots the default values. The
        ' flag stays set through the refresh below until the POST call clears it.
        DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_PRE()
        'MUOVO IL CURSORE DEL MOUSE AL CURSORE A CLESSIDRA
        Dim cursore_old As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        PrimaDiModificaSu_Grid_New()
        'manda la vettoreModificati in centralina
        Dim possoScrivere As Boolean = AppState.DisplayState.IsTooltipShown
        Dim esitoScrittura As Boolean
        esitoScrittura = App.Devices.MdiController.CalibrationEditor.SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(owner, possoScrivere)
        'ARRIPRISTINO DEL CURSORE DEL MOUSE
        System.Windows.Forms.Cursor.Current = cursore_old
        ' On failure, dataset message 34 is shown with DD_ByteUpdateDelay as its one argument. Str
        ' puts a leading space before non-negative numbers, so 50 becomes " 50".
        If esitoScrittura = False Then
            Dim settori(0) As String
            settori(0) = Str(AppState.DisplayState.FormStates(ArrayIndex).Base.DD_ByteUpdateDelay)
            Dim result As MsgBoxResult = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 34, settori)
        End If

        ' The grid is refreshed whether or not the write succeeded.
        DopoModificaSu_Grid_New()

        DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_POST()
        App.Devices.MdiController.IsRemoteSessionOpen = ScrittureStatiche_OLD
    End Sub

    Public Sub DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_PRE()
        App.Devices.MdiController.CalibrationEditor.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = True
        MemorizzoSituazionePrimaDellaConferma()
    End Sub

    Public Function DISPLAY_SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_POST() As Boolean
        App.Devices.MdiController.CalibrationEditor.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = False
    End Function
#End Region

    ''' <summary>
    ''' Copies Vettore_default, not the displayed array, into SavedValues, sized by its upper bounds
    ''' in dimensions 2 and 3. Position (0,0) is left unset.
    ''' </summary>
    Public Sub MemorizzoSituazionePrimaDellaConferma()
        ReDim SavedValues(ArrayContent.UBound_vettore_default(2), ArrayContent.UBound_vettore_default(3))
        For i As Integer = 0 To ArrayContent.UBound_vettore_default(2)
            For j As Integer = 0 To ArrayContent.UBound_vettore_default(3)
                If i > 0 Or j > 0 Then SavedValues(i, j) = ArrayContent.Vettore_default(0, i, j)
            Next
        Next
        HasSavedState = True
    End Sub

    ''' <summary>
    ''' Restores the snapshot into the displayed array, bounded by the grid's own row and column
    ''' counts. HasSavedState is not cleared, so the same snapshot can be restored again.
    ''' </summary>
    Public Sub RiprendoSituazionePrimaDellaConferma()
        If HasSavedState Then
            PrimaDiModificaSu_Grid_New()
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
            For i As Integer = 0 To Grid_New.RowCount
                For k As Integer = 0 To Grid_New.ColumnCount
                    If i > 0 Or k > 0 Then ArrayContent.Vettore_visualizzato(0, i, k) = SavedValues(i, k)
                Next
            Next
            DopoModificaSu_Grid_New()
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
        End If
    End Sub

    ''' <summary>
    ''' Same preparation as the undo path, but the editor's Vettore_immutato decides whether to
    ''' write. After the data is taken back, and only if a write happened and bytes changed, the
    ''' changed address range is computed and sent as a notification with code 1300.
    ''' </summary>
    Public Sub Scrivi_ARRAY_MACRO()
        Dim riga As Integer
        Dim colonna As Integer
        Dim scala As New GallaNor.ScaleConverter
        Dim valoreMin As Double
        Dim valoreMax As Double
        Dim rapporto As String = ""
        Dim testo As String = ""
        Dim dimensioneCorretta As String = ""
        Dim listaBPs As New List(Of GallaNor.EvneZa.GridBPsIndexes)
        Dim maxVariazionePerc As Double
        Dim maxVariazioneRigaPerc As Double
        Dim sinRiga As String = ""
        Dim cosRiga As String = ""
        Dim tanRiga As String = ""
        Dim correzioneRiga(-1) As Double
        Dim sinColonna As String = ""
        Dim cosColonna As String = ""
        Dim tanColonna As String = ""
        Dim correzioneColonna(-1) As Double
        PrimaDiModificaSu_Grid_New()
        If Grid_Key_Filter_Edit_Data_ready(ArrayIndex, -1, -1, riga, colonna, scala, valoreMin, valoreMax, rapporto, testo, dimensioneCorretta, listaBPs, maxVariazionePerc, maxVariazioneRigaPerc, sinRiga, cosRiga, tanRiga, correzioneRiga, sinColonna, cosColonna, tanColonna, correzioneColonna) Then
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
            Dim arrayBytesNumericOut(-1) As Byte
            CreaTabella0Based(arrayBytesNumericOut, AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)
            Dim DatiModificati_REP(-1) As GallaNor.EvneZa.ModifiedByteInfo
            Dim possoScrivere As Boolean = DataModified
            App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(ArrayIndex).Base, DatiModificati_REP, App.Devices.MdiController.ServerNodes(0).ECTCommObj, App.Devices.MdiController.DeviceXmlStore, Me, Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex, ArrayContent, arrayBytesNumericOut, possoScrivere, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, FirstOffset, EndIndex, ColumnLimit(), RowLimit(), Descriptor.Bp2Count, Descriptor.Bp1Count, IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)
            Dim scritto As Boolean = False
            If Not App.Devices.MdiController.CalibrationEditor.Vettore_immutato() Then
                ' The main MDI form is used as owner for any dialogs raised during the write.
                SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE(My.Forms.frmMDI)
                scritto = True
            End If
            App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, arrayBytesNumericOut, possoScrivere, DatiModificati_REP)
            Me.RiCreaTabellaValori(arrayBytesNumericOut)
            DataModified = possoScrivere
            If scritto Then
                ' These start values ensure the first offset sets both the lowest and the highest
                ' address.
                Dim indirizzoMin As UInteger = UInteger.MaxValue
                Dim indirizzoMax As UInteger = 0UI
                ' The start address is refreshed from the selected table before the absolute
                ' addresses are computed.
                AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.CalibrationStartAddress = AppState.DisplayState.FormStates(ArrayIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
                ' An empty change list sends no notification and leaves the stored range as it
                ' was.
                If DatiModificati_REP.Length > 0 Then
                    For indice As Integer = 0 To DatiModificati_REP.Length - 1
                        Dim info As GallaNor.EvneZa.ModifiedByteInfo = DatiModificati_REP(indice)
                        If indirizzoMin > CUInt(AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset) Then indirizzoMin = CUInt(AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset)
                        If indirizzoMax < CUInt(AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset) Then indirizzoMax = CUInt(AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset)
                    Next
                    AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.ChangedMemoryAreaStartAddress = indirizzoMin
                    ' The size includes both ends. For example, start &H1000 with offsets 4, 9 and
                    ' 6 gives a low of &H1004, a high of &H1009 and a size of 6.
                    AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio.ChangedMemoryAreaSize = CInt(indirizzoMax - indirizzoMin + 1)
                    CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio, 1300, DatiModificati_REP)
                End If
            End If
            AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
        End If
    End Sub

    Private Sub OnGridKeyPress2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Grid_New.KeyPress
        ' Enter is marked handled here, then every character is passed on as a Keys code; char 13
        ' maps to Keys.Return.
        If e.KeyChar = ChrUNICODE(13) Then e.Handled = True
        Dim REP_ As Integer = ArrayIndex
        Call Grid_KeyPress_codice(CType(ASCUnicode(e.KeyChar), Windows.Forms.Keys))
    End Sub

    Public Sub Grid_KeyPress_codice(ByVal KeyCode As System.Windows.Forms.Keys)
        Dim scgr As Integer
        Dim scgc As Integer
        GetCurrentCellPosition(scgr, scgc)
        ' The corner cell (0,0) never takes input.
        If scgr = 0 And scgc = 0 Then Exit Sub
        If Not _allowEditing Then
            ' When editing is not allowed, a row below ColumnLimit() moves to that row, and a
            ' column below RowLimit() moves to that column.
            If scgr < ColumnLimit() Then SelectCell(ColumnLimit(), scgc)
            If scgc < RowLimit() Then SelectCell(scgr, RowLimit())
        End If
        Dim riga As Integer
        Dim colonna As Integer
        Dim scala As GallaNor.ScaleConverter
        Dim valoreMin As Double
        Dim valoreMax As Double
        Dim rapporto, testo, dimensioneCorretta As String
        Dim listaBPs As List(Of GallaNor.EvneZa.GridBPsIndexes)
        Dim maxVariazionePerc As Double
        Dim maxVariazioneRigaPerc As Double
        ' Keys are ignored while any of the three entry boxes has focus, so Enter typed there does
        ' not also commit the grid.
        If Not Valore_input_diretto.Focused And Not correzione_assoluta_valore.Focused And Not correzione_percentuale_valore.Focused Then
            ' Only Return triggers a commit; other keys do nothing here.
            Select Case KeyCode
                Case System.Windows.Forms.Keys.Return
                    scala = New GallaNor.ScaleConverter
                    rapporto = ""
                    testo = ""
                    dimensioneCorretta = ""
                    listaBPs = New List(Of GallaNor.EvneZa.GridBPsIndexes)
                    Dim sinRiga As String = ""
                    Dim cosRiga As String = ""
                    Dim tanRiga As String = ""
                    Dim correzioneRiga(-1) As Double
                    Dim sinColonna As String = ""
                    Dim cosColonna As String = ""
                    Dim tanColonna As String = ""
                    Dim correzioneColonna(-1) As Double
                    PrimaDiModificaSu_Grid_New()
                    If Grid_Key_Filter_Edit_Data_ready(ArrayIndex, -1, -1, riga, colonna, scala, valoreMin, valoreMax, rapporto, testo, dimensioneCorretta, listaBPs, maxVariazionePerc, maxVariazioneRigaPerc, sinRiga, cosRiga, tanRiga, correzioneRiga, sinColonna, cosColonna, tanColonna, correzioneColonna) Then
                        AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
                        Dim arrayBytesNumericOut(-1) As Byte
                        CreaTabella0Based(arrayBytesNumericOut, AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)
                        Dim DatiModificati_REP(-1) As GallaNor.EvneZa.ModifiedByteInfo
                        Dim possoScrivere As Boolean = DataModified
                        App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(ArrayIndex).Base, DatiModificati_REP, App.Devices.MdiController.ServerNodes(0).ECTCommObj, App.Devices.MdiController.DeviceXmlStore, Me, Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex, ArrayContent, arrayBytesNumericOut, possoScrivere, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, FirstOffset, EndIndex, ColumnLimit(), RowLimit(), Descriptor.Bp2Count, Descriptor.Bp1Count, IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)
                        ' Grid_key_filter gets mode 7 and the three entry boxes. Only when it
                        ' returns True are the results taken back and the grid refreshed;
                        ' selchange_proibito is reset either way.
                        If App.Devices.MdiController.CalibrationEditor.Grid_key_filter(App.Devices.MdiController.ActiveChildForm, _allowEditing, 7, riga, colonna, scala, valoreMin, valoreMax, rapporto, testo, dimensioneCorretta, listaBPs, maxVariazionePerc, maxVariazioneRigaPerc, sinRiga, cosRiga, tanRiga, correzioneRiga, sinColonna, cosColonna, tanColonna, correzioneColonna, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then
                            App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, arrayBytesNumericOut, possoScrivere, DatiModificati_REP)
                            Me.RiCreaTabellaValori(arrayBytesNumericOut)
                            DataModified = possoScrivere
                            DopoModificaSu_Grid_New()
                        End If
                        AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached with AddHandler. Keys from a
    ''' control named PARTI, in any letter case, are ignored, as is everything until the editor form
    ''' has fully loaded.
    ''' </summary>
    Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim keyCode As Integer = e.KeyCode
        ' Integer division by &H10000 moves the modifier bits down: Shift gives 1, Control 2, Alt
        ' 4, so Ctrl+Shift+A (&H30041) gives 3.
        Dim shift As Integer = e.KeyData \ &H10000
        Dim REP_ As Integer = ArrayIndex
        Select Case CType(sender, System.Windows.Forms.Control).Name.ToUpper
            Case "PARTI"
                Exit Sub
            Case Else
        End Select
        If Not AppState.DisplayState.FormStates(REP_).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        Form_Editor_KeyDown(e, e.KeyCode, shift)
    End Sub

End Class
End Namespace
