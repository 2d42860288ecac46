Imports LandaVik.StringModule
Imports GallaNor.CommonModuleAC
Imports TalvaLor
Imports ECTDbClassLibrary
Imports IxneLor
Imports VallaLin
Imports DevComponents.DotNetBar.Controls
Imports ControlConfiguration
Imports AppState
Imports App.Devices
Imports ToolStripHighlighting
Imports ControlSelection

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
  Inherits System.Windows.Forms.UserControl
  Implements IDisplayControl
  '
#Region "Variabili Generali Membro della Classe"
  '
  ' Key dell' oggetto CtrlWinClass
  '
  '
#End Region
  '
  '
#Region "Variabili di Gestione Animazione dei Grafici"
  '
  ' Variabili Animazione dei Grafici trend XY TIPO NON OMOGENEO - 3D e 2D per evidenziare 
  ' il punto di lavoro corrente
  '
  '
  '
#End Region   ' Variabili Animazione Grafici
  '
  '
#Region "Event Reflectors"

  Private Sub SyncThreeDViewFromChart(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart3d.MouseMove
    Dim ctrlwinfunzioni As CtrlWinClass

    Try

      ' If the lookup throws, the message is logged and the handler returns without syncing.
      ctrlwinfunzioni = CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)

    Catch ex As Exception
      '
      SuperDebugPrint(ex.Message)
      '
      Exit Sub
      '
    End Try

    ' The projection angles are written back only when they differ, so mouse moves that do not
    ' rotate the view leave the stored angles untouched.
    If (ctrlwinfunzioni.ThreeDChartElevation <> Chart3d.Charts.Item(0).Projection.Elevation) Then
      ctrlwinfunzioni.ThreeDChartElevation = Chart3d.Charts.Item(0).Projection.Elevation
      '
    End If
    '
    If (ctrlwinfunzioni.ThreeDChartRotation <> Chart3d.Charts.Item(0).Projection.Rotation) Then
      ctrlwinfunzioni.ThreeDChartRotation = Chart3d.Charts.Item(0).Projection.Rotation
      '
    End If

  End Sub

  ''' <summary>
  ''' This handles Chart3d.Resize. The layout is rebuilt only when ArrayIndex is not negative and
  ''' the editor form has finished loading, so resizes during loading are ignored.
  ''' </summary>
  Private Sub OnEditorLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chart3d.Resize
    '
    If ArrayIndex < 0 Then Exit Sub
    '
    '
    ' Avoid redrawing when loading in progress
    ' ----------------------------------------
    If (DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True) = False Then Exit Sub
    '
    AggiornaPorporzioniGrafico2d()
    '
  End Sub

  ''' <summary>
  ''' EventsHandling = Nothing compares against the Boolean default False. This handler, and the
  ''' others that use the same test, therefore run only while EventsHandling is True.
  ''' </summary>
  Private Sub OnRefreshProportions(ByVal sender As System.Object, ByVal e As System.EventArgs)
    '
    If EventsHandling = Nothing Then Exit Sub
    '
    AggiornaPorporzioniGrafico2d()
    '
  End Sub

  Private Sub OnNoOpEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
    '
  End Sub

  Public Sub Colori2d()
    '
    If EventsHandling = Nothing Then Exit Sub
    '
    Dim OriginalSuperVisorDebugMode As Boolean = MdiController.SuperMonitorMode
    ' SuperMonitorMode is forced on only while the property dialog is open. It is set back to its
    ' previous value before the strip is reconfigured.
    MdiController.SuperMonitorMode = True
    '
    My.Forms.GraphPropertiesForm.ShowDialog(My.Forms.frmMDI)
    MdiController.SuperMonitorMode = OriginalSuperVisorDebugMode
    Configura_strip(False)
    '
  End Sub

  Private Sub UpdateMenuButtonSelection(ByVal sender As System.Object, ByVal e As System.EventArgs)
    '
    If (EventsHandling = False) Then
      Exit Sub
      '
    End If
    '
    Dim Vettore_Pulsanti As ToolStripItem

    ' The first highlighted button wins. BUTTON16 and BUTTON17 both select BUTTON16, and BUTTON18
    ' and BUTTON19 both select BUTTON18.
    If (ToolStripHighlighter.IsHighlighted(MenuStrip2d.Items.Item("BUTTON16")) = True) Then
      '
      Vettore_Pulsanti = MenuStrip2d.Items.Item("BUTTON16")
      SelectionHelper.SafeSelectToolStripItem(Vettore_Pulsanti)
      '
    ElseIf (ToolStripHighlighter.IsHighlighted(MenuStrip2d.Items.Item("BUTTON17")) = True) Then
      '
      Vettore_Pulsanti = MenuStrip2d.Items.Item("BUTTON16")
      SelectionHelper.SafeSelectToolStripItem(Vettore_Pulsanti)
      '
    ElseIf (ToolStripHighlighter.IsHighlighted(MenuStrip2d.Items.Item("BUTTON18")) = True) Then
      '
      Vettore_Pulsanti = MenuStrip2d.Items.Item("BUTTON18")
      SelectionHelper.SafeSelectToolStripItem(Vettore_Pulsanti)
      '
    ElseIf (ToolStripHighlighter.IsHighlighted(MenuStrip2d.Items.Item("BUTTON19")) = True) Then
      '
      Vettore_Pulsanti = MenuStrip2d.Items.Item("BUTTON18")
      SelectionHelper.SafeSelectToolStripItem(Vettore_Pulsanti)
      '
    End If
    '
  End Sub

  Private Sub OnSpareEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
    '
  End Sub

  ''' <summary>
  ''' "no" marks the last graph value as unknown, so the next label update compares unequal and
  ''' redraws.
  ''' </summary>
  Private Sub ResetLastGraphValue(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    '
    If EventsHandling = Nothing Then Exit Sub
    '
    DisplayState.FormStates(ArrayIndex).LastDato_Graph = "no"
    '
  End Sub

  Private Sub OnStripGraphMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    '
    If EventsHandling = Nothing Then Exit Sub
    '
    StripGrafico_mousedown_secco(e)
    '
  End Sub

  Private Sub HandleGraphMouseButton(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    '
    If EventsHandling = Nothing Then Exit Sub
    '
    HandleCalibrationClick(e.Button)
    '
  End Sub

  Private Sub OnToolStripItemClicked2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip2d.ItemClicked
    '
    If EventsHandling = Nothing Then Exit Sub
    '
    Dim NomeController As String
    '
    NomeController = e.ClickedItem.Name
    HandleMenuButtonCommand(NomeController)
    '
  End Sub
#End Region
  '
  Private Function FormatUnitSuffix(ByVal DatRecord As DataRow) As String

    ' An empty unit gives an empty suffix, while "bar" gives " [bar]".
    If CType(DatRecord("Var_Unit"), String) = "" Then
      Return ""
    Else
      Return " [" & CType(DatRecord("Var_Unit"), String) & "]"
    End If

  End Function


  ''' <summary>
  ''' Dato is written only when tooltips are shown and the channel's last read succeeded; otherwise
  ''' it keeps the caller's value. Only the channel linked to the graph updates the 2D label.
  ''' </summary>
  Public Sub AnalizzaPuntoAnimazione(ByVal on_line_mode As Boolean, ByVal bpindex As Integer, ByVal ReferenceChannel As OnTheFlyChannel, ByRef Dato As Double)
    '
    Dim ctrlwinfunzioni As CtrlWinClass
    Try
      ' If the lookup throws, the message is logged and nothing is updated.
      ctrlwinfunzioni = CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
    Catch ex As Exception
      SuperDebugPrint(ex.Message)
      Exit Sub
    End Try
    '
    ' Variabili da Dichiarare
    Dim StringaChiaveVariabile As String
    '
    StringaChiaveVariabile = ReferenceChannel.TemporaryReferenceChannelID
    '
    '
    If (DisplayState.IsTooltipShown) And (ReferenceChannel.EsitoUltimaLettura) Then
      '
      Dato = ReferenceChannel.GetUltimoValoreNumericoLetto
      '
      ' Aggiorna le Label
      '
      ' BREAKPOINTS ***********************************************************
      If (ctrlwinfunzioni.TwoDChartType > 0) And (ReferenceChannel.TemporaryReferenceChannelID = DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph.TemporaryReferenceChannelID) Then
        '
        Select Case ctrlwinfunzioni.TwoDChartType
          ' Types 1 and 2 follow the column breakpoint and type 3 the row breakpoint; type 0 skips
          ' the 2D update. The breakpoint value is copied only together with a changed index.
          Case 1, 2
            If ChartVar_animated_2D_Val <> ChartVar_animated_pre_C_Val Then
              ChartVar_animated_2D_Val = ChartVar_animated_pre_C_Val
              '
            End If
            '
            If ChartVar_animated_2D_BP <> ChartVar_animated_pre_C_BP Then
              '
              ChartVar_animated_2D_BP = ChartVar_animated_pre_C_BP
              ChartVar_animated_2D_BP_Val = ChartVar_animated_pre_C_BP_Val
              '
            End If
            '

          Case 3
            If ChartVar_animated_2D_Val <> ChartVar_animated_pre_R_Val Then
              ChartVar_animated_2D_Val = ChartVar_animated_pre_R_Val
              '
            End If
            '
            If ChartVar_animated_2D_BP <> ChartVar_animated_pre_R_BP Then
              '
              ChartVar_animated_2D_BP = ChartVar_animated_pre_R_BP
              ChartVar_animated_2D_BP_Val = ChartVar_animated_pre_R_BP_Val
              '
            End If
            '

        End Select
        '
        UpdateBreakpointGraphLabel(bpindex, Dato, ReferenceChannel.MinEdit, ReferenceChannel.MaxEdit)
        '
      End If
      '
      '
      ' Aggiorna la Griglia
      ' -------------------
      If DisplayState.FormStates(ArrayIndex).LastDato1_Grid = "no" Then
        ' Only the "no" marker is replaced here; a stored formatted value is kept as it is.
        DisplayState.FormStates(ArrayIndex).LastDato1_Grid = ""
      End If
      ' 
      If DisplayState.FormStates(ArrayIndex).LastDato2_Grid = "no" Then
        DisplayState.FormStates(ArrayIndex).LastDato2_Grid = ""
      End If
      '
    Else
      '

    End If
    '
  End Sub

  '
  ' %%%%%%%%%%%_ANALIZZA REFERENCECHANNEL COLLEGATO AL GRAFICO_%%%%%%%%%%
  Public Sub AnalizzaReferenceChannelCollegatoAArray(ByVal on_line_mode As Boolean, ByVal Var_ReferenceChannel As OnTheFlyChannel, ByRef Dato As Double)
    '
    ' Variabili da Dichiarare
    Dim StringaChiaveVariabile As String
    '
    StringaChiaveVariabile = Var_ReferenceChannel.TemporaryReferenceChannelID
    '
    If (DisplayState.IsTooltipShown) And (Var_ReferenceChannel.EsitoUltimaLettura) Then
      ' Dato is left unchanged when the tooltip is hidden or the last read failed.
      Dato = Var_ReferenceChannel.GetUltimoValoreNumericoLetto
      '
    End If
    '
  End Sub
  '
  '
  Public Sub Aggiorna_breakpoint_attivo_in_Grid(ByVal dato1 As Double, ByVal dato2 As Double)

    Dim ctrlwinfunzioni As CtrlWinClass
    '
    Dim d1 As Double
    Dim d1_old As Double
    Dim d2_old As Double
    '
    Dim i As Integer
    Dim j As Integer
    '
    Dim Prossimo_r_trovato As Integer
    Dim Prossimo_c_trovato As Integer
    '
    Dim Corr_r_trovato As Integer
    Dim Corr_c_trovato As Integer
    '
    Dim bkgound As Boolean
    '
    Dim BP_CANC_Attivo As Boolean
    '
    Dim DecimalFormat As String
    '
    BP_CANC_Attivo = IsGridVisible()
    '
    ' 4.6.870.x
    ' Routine di "Formattazione" del dato (nella Label dei Grafici e/o della Griglia)
    '
    DecimalFormat = ".0"
    '
    ' Lo Not condata parte perché il cambiamento di colore degli sfondi 
    ' delle celle della Griglia viene gestito a parte con la variabile 
    ' VARIABLEINVALIDAFLASH
    '
    ' 1   . Aggiornamento Parti Non Animabili
    ' ------------------------------------------------------------------------
    ' Label
    ChartVar_animated_pre_C_Val = dato1
    ChartVar_animated_pre_R_Val = dato2
    '
    ' 2   . Aggiornamento della Griglia con Animazione del Colore Sfondo
    ' ------------------------------------------------------------------------
    '
    ' NOTA
    ' Aggiunto OR CON FLAG "MANDATORY GRID REFRESH" perché non c'è modo di 
    ' tenere traccia della modifica del Breakpoint. nel caso dei Tipo Indipendenti E Dipendenti.
    ' D'altro canto a questo aggiornamento dovrebbe essere pressoché indifferente perché è probabile
    ' che il dato visualizzato sia diverso.
    ' (ATTENZIONE QUI POTREBBE ESSERE OVVIATO)
    If (DisplayState.FormStates(ArrayIndex).LastDato1_Grid <> NUM_to_STRINGA_formato(dato1, "########0" & DecimalFormat)) _
      Or (DisplayState.FormStates(ArrayIndex).LastDato2_Grid <> NUM_to_STRINGA_formato(dato2, "########0" & DecimalFormat)) _
      Or (DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True) Then
      '
      d1_old = Double.MinValue
      d2_old = Double.MinValue
      '
      Corr_r_trovato = GetRowCount()
      Corr_c_trovato = GetColumnCount()
      '
      ' controllo sulle colonne
      ' ------------------------
      For j = RowLimit() To Corr_c_trovato
        '
        d1 = ParseCellNumber(GetHeaderText(0, j))
        '
        If System.Math.Abs(d1 - dato1) <= System.Math.Abs(d1_old - dato1) Then
          d1_old = d1
          Prossimo_c_trovato = j
        Else
          '
          Exit For
          '
        End If
        '
      Next
      '
      If DisplayState.FormStates(ArrayIndex).GridTotRows = 1 Then
        ' A one-row table always uses row 1 and skips the row scan.
        Prossimo_r_trovato = 1
        '
      Else
        '
        ' controllo sulle righe
        ' ------------------------
        For i = ColumnLimit() To Corr_r_trovato
          '
          d1 = ParseCellNumber(GetHeaderText(i, 0))
          '
          If System.Math.Abs(d1 - dato2) <= System.Math.Abs(d2_old - dato2) Then
            d2_old = d1
            Prossimo_r_trovato = i
          Else
            '
            Exit For
            '
          End If
          '
        Next
        '
      End If
      '
      ' Controllo se il nuovo Breakpoint Trovato è proprio quello
      ' identificato nel precedente Aggiornamento
      ' In tal caso non riaggiorna la Griglia
      ' altimenti può entrare in concorrenza con l'utente
      '
      If (Prossimo_r_trovato = DisplayState.FormStates(ArrayIndex).Lastr_trovato) _
        And (Prossimo_c_trovato = DisplayState.FormStates(ArrayIndex).Lastc_trovato) _
        AndAlso (DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = False) Then
        '
        '
        ' Se è presente nessun Animazione secondo il segnale BREAKPOINT_ROWS
        ' OPPURE BREAKPOINT_COLUMNS
        ' oppure identico a quello precedente non fare nulla
        '
        ' In questo caso oltre all' Animazione non viene effettuato nessun
        ' altro Aggiornamento perché il Valore della variabile non è
        ' cambiato corrispondentemente alla Breakpoint Irrilevante.
        '
      Else
        '
        ' Se è presente una Animazione secondo l' identificativo della Breakpoint secondo
        ' il segnale BREAKPOINTS
        ' (Attenzione le variabile che individuano Animazione devono essere
        ' non negative altrimneti in caso di Utente che scorre in griglia senza selezionare
        ' una cella, la variabile "Lastr_trovato" oppure "Lastc_trovato" potrebbe
        ' risultare indefinite
        ' ------------------------------------------------------------------------
        '
        ' Riporta alla colorazione normale lo sfondo dell'ex breakpoint in Griglia
        '
        If (Prossimo_r_trovato > 0) And
           (Prossimo_c_trovato > 0) And
           (ArrayContent.UBound_vettore_colori(2) >= Prossimo_r_trovato) And
           (ArrayContent.UBound_vettore_colori(3) >= Prossimo_c_trovato) And
           (Prossimo_r_trovato <= GetRowCount()) And
           (Prossimo_c_trovato <= GetColumnCount()) Then
          '
          If BP_CANC_Attivo = True Then
            ' The old highlight is cleared, the new cell is highlighted and it is scrolled into
            ' view only while the grid is visible. The stored position is updated whenever the
            ' bounds check passes, visible or not.
            Ripristina_colore_ex_breakpoint_attivo_in_Grid()
            '
            ' Porta lo Sfondo a Colorazione Spezzata Raffigurante la Breakpoint Corrente nella Griglia
            ' (Solo la prima Volta poi viene inibito)
            HighlightGridCell(Grid_New, Prossimo_r_trovato, Prossimo_c_trovato)
            EnsureGridRowVisible(Prossimo_r_trovato)
            EnsureGridColumnVisible(Prossimo_c_trovato)
          End If
          '
          DisplayState.FormStates(ArrayIndex).Lastr_trovato = Prossimo_r_trovato
          DisplayState.FormStates(ArrayIndex).Lastc_trovato = Prossimo_c_trovato
          '
        End If
        '
      End If
      '
      ' Aggiorna la Griglia con il nuovo dato - In parallelo all' Animazione
      ' La label (nella Griglia) Sul breakpoint attivo viene comunque visualizzaata
      ' perché almeno in questo caso il dato cambia obbligatoriamente
      ' --------------------------------------------------------------------
      DisplayState.FormStates(ArrayIndex).LastDato1_Grid = NUM_to_STRINGA_formato(dato1, "########0" & DecimalFormat)
      DisplayState.FormStates(ArrayIndex).LastDato2_Grid = NUM_to_STRINGA_formato(dato2, "########0" & DecimalFormat)
      ' bkgound is never assigned in this method, so this always clears MandatoryGridRefresh after
      ' a scan.
      DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = bkgound
      '
    Else
      '
      ' non cambiare il dato sul grafico ma continua ad animare per sembrare in movimento
      ' ----------------------------------------------------------------------------------
      ' Il linea di principio questa particolarità è relativa solo al caso
      ' dell' Utente che naviga con uno dei CTRL puntati o Home, PageUp, frecce ecc.
      ' Infatti, nel caso contrario non ci sono premesse per cui in generale
      ' l' animazione può risentire purtutavvia dei due Eventi Differenziati
      '
      ' PRISMA TEST 9.12.08
      ' Le variabili DATO_XYZ potrebbero inneigiare sotto l' assegnamento successivo
      ' imbrogliando così pure la posizione dell' UltimoBreakpoint con il precedente
      ' comportando così una Visualizzazione falsata dell' Indicatibilità del 
      ' Carattere "W" per la modifica variabile
      '
      ' qusto è il Breakpoint attuale
      '
    End If
    '
    ChartVar_animated_pre_R_BP = DisplayState.FormStates(ArrayIndex).Lastr_trovato
    ChartVar_animated_pre_C_BP = DisplayState.FormStates(ArrayIndex).Lastc_trovato
    '
#Region "Presumibilmente Valore da Visualizzare nella Label"
    ' 
    '
    ' Qui occorre assicurarsi che il dato visualizzato nella Label sia esattamente quello presente in Breakpoint
    ' E ANCHE ESATTAMENTE L'UNITà' MISURA ASSOCIATA <----
    ' E SOPRATTUTTO IL N° DI DECIMALALI E ANCHE LO STILE DI VISUALIZZAZIONE
    '
    '
#End Region
    '
#Region "Spostamento Cella con dato InScrittura - Al Momento SOLO Wavearrary"
    '
    ' Sposta la cella evidenziato in Modo che il rettangolo (cella + label dedicata) non esca dalla grid display view
    ' perché ho cliccato sulla grid con il successivo cambiamento di cella senza usare le freccette.
    ' oppure perché ho usato il comando "scroll lock" della tastiera oppure perché per qualche motivo la visibilità
    ' della label sulla cella evidenziata è andata persa
    ' --------------------------------------------------------------------------------------------------
    ' Questo posizionamento disponibile solo in modalità WA
    ' farà si che il posizionamento della cella spostabile mediante frecencette in WV 
    ' seguirà strettamente quella tracciata con le freccette stesse da parte dell' Utente
    ' -------------------------------------------------------------------------------------
    Dim i_c_g As Integer
    Dim i_r_g As Integer
    '
    ' 4.4.781 - Anche 1D
    If (DisplayState.TickCount <> 0) Then
      '
      ' PRISMA TEST
      i_c_g = -1
      i_r_g = -1
      '
      If (Grid_New.CurrentCell IsNot Nothing) Then
        ' i_c_g takes the row index and i_r_g the column index. Both stay -1 when there is no
        ' current cell, which forces the assignment below.
        i_c_g = Grid_New.CurrentCell.RowIndex
        i_r_g = Grid_New.CurrentCell.ColumnIndex
      End If
      '
      If (DisplayState.FormStates(ArrayIndex).Lastr_trovato - 1 <> i_c_g) Or (DisplayState.FormStates(ArrayIndex).Lastc_trovato - 1 <> i_r_g) Then
        '
        Try
          ' Stored positions are 1-based and the grid is 0-based, hence the -1. A stored 0, or a
          ' cell that cannot become current, raises an exception here; it is logged and ignored.
          Grid_New.CurrentCell = Grid_New.Rows(DisplayState.FormStates(ArrayIndex).Lastr_trovato - 1).Cells(DisplayState.FormStates(ArrayIndex).Lastc_trovato - 1)
        Catch ex As Exception
          SuperDebugPrint(ex.Message)
        End Try
        '
      End If
      '
    End If
    '
#End Region
    '
    '
    ' ....................................__Animazione nei Grafici 2d_....................................
    ChartVar_animated_pre_C_BP_Val = ParseCellNumber(GetHeaderText(0, ChartVar_animated_pre_C_BP))
    ChartVar_animated_pre_R_BP_Val = ParseCellNumber(GetHeaderText(ChartVar_animated_pre_R_BP, 0))
    '
  End Sub

  Public Sub Aggiorna_breakpoint_attivo_in_Grid_gradoni(ByVal dato1 As Double, ByVal dato2 As Double)

    Dim ctrlwinfunzioni As CtrlWinClass
    '
    Dim d1_inf As Double
    Dim d1_sup As Double
    Dim d1_med As Double
    Dim d2_inf As Double
    Dim d2_sup As Double
    Dim d2_med As Double
    '
    Dim i As Integer
    Dim j As Integer
    Dim ir As Integer
    Dim jr As Integer
    '
    Dim Prossimo_r_trovato As Integer
    Dim Prossimo_c_trovato As Integer
    '
    Dim Corr_r_trovato As Integer
    Dim Corr_c_trovato As Integer
    '
    Dim bkgound As Boolean
    '
    Dim BP_CANC_Attivo As Boolean
    '
    Dim DecimalFormat As String
    '
    BP_CANC_Attivo = IsGridVisible()
    '
    ' 4.6.870.x
    ' Routine di "Formattazione" del dato (nella Label dei Grafici e/o della Griglia)
    '
    DecimalFormat = ".0"
    '
    ' Lo Not condata parte perché il cambiamento di colore degli sfondi 
    ' delle celle della Griglia viene gestito a parte con la variabile 
    ' VARIABLEINVALIDAFLASH
    '
    ' 1   . Aggiornamento Parti Non Animabili
    ' ------------------------------------------------------------------------
    ' Label
    ChartVar_animated_pre_C_Val = dato1
    ChartVar_animated_pre_R_Val = dato2
    '
    ' 2   . Aggiornamento della Griglia con Animazione del Colore Sfondo
    ' ------------------------------------------------------------------------
    '
    ' NOTA
    ' Aggiunto OR CON FLAG "MANDATORY GRID REFRESH" perché non c'è modo di 
    ' tenere traccia della modifica del Breakpoint. nel caso dei Tipo Indipendenti E Dipendenti.
    ' D'altro canto a questo aggiornamento dovrebbe essere pressoché indifferente perché è probabile
    ' che il dato visualizzato sia diverso.
    ' (ATTENZIONE QUI POTREBBE ESSERE OVVIATO)
    If (DisplayState.FormStates(ArrayIndex).LastDato1_Grid <> NUM_to_STRINGA_formato(dato1, "########0" & DecimalFormat)) _
      Or (DisplayState.FormStates(ArrayIndex).LastDato2_Grid <> NUM_to_STRINGA_formato(dato2, "########0" & DecimalFormat)) _
      Or (DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True) Then
      '
      ir = ColumnLimit()
      jr = RowLimit()
      '
      Corr_r_trovato = GetRowCount() + 1
      Corr_c_trovato = GetColumnCount() + 1
      '
      For j = jr To Corr_c_trovato
        '
        If j = jr Then
          ' Each pass tests the open interval between the previous header and the current one. The
          ' first pass uses -1.0E+18 as its lower bound, and the extra pass past the last header
          ' uses 1.0E+18 as its upper bound. With headers 0, 10 and 20 at positions 1 to 3 and a
          ' start of 1, the passes cover below 0, 0 to 10, 10 to 20 and above 20. So 15 gives
          ' position 3 and 25 gives position 4.
          d1_inf = -1.0E+18
          d1_sup = ParseCellNumber(GetHeaderText(0, j))
        Else
          d1_inf = ParseCellNumber(GetHeaderText(0, j - 1))
          If j = Corr_c_trovato Then
            d1_sup = 1.0E+18
          Else
            d1_sup = ParseCellNumber(GetHeaderText(0, j))
          End If
        End If
        '
        d1_med = (d1_inf + d1_sup) / 2
        '
        ' Breakpoint Colonne alla fine
        '
        If (dato1 > d1_inf) And (dato1 < d1_sup) Then
          '
          Dim fail As Boolean = True
          If (DisplayState.FormStates(ArrayIndex).Lastc_trovato > j) Then
            '
            If (dato1 > d1_sup) Then
              fail = False
            End If
            '
          Else
            '
          End If
          '
          If (fail) Then Prossimo_c_trovato = j
          '
        End If
        '
      Next
      '
      If DisplayState.FormStates(ArrayIndex).GridTotRows = 1 Then
        ' A one-row table always uses row 1 and skips the interval scan over rows.
        Prossimo_r_trovato = 1
      Else
        For i = ir To Corr_r_trovato
          '
          If i = ir Then
            d2_inf = -1.0E+18
            d2_sup = ParseCellNumber(GetHeaderText(i, 0))
          Else
            d2_inf = ParseCellNumber(GetHeaderText(i - 1, 0))
            If i = Corr_r_trovato Then
              d2_sup = 1.0E+18
            Else
              d2_sup = ParseCellNumber(GetHeaderText(i, 0))
            End If
          End If
          '
          d2_med = (d2_inf + d2_sup) / 2
          '
          ' Breakpoint Righe alla fine
          '
          If (dato2 > d2_inf) And (dato2 < d2_sup) Then
            '
            Dim fail As Boolean = True
            If (DisplayState.FormStates(ArrayIndex).Lastr_trovato > i) Then
              '
              If (dato2 > d2_sup) Then
                fail = False
              End If
              '
            Else
              '
            End If
            '
            If (fail) Then Prossimo_r_trovato = i
            '
          End If
          '
        Next
        '
      End If
      '
      ' Controllo se il nuovo Breakpoint Trovato è proprio quello
      ' identificato nel precedente Aggiornamento
      ' In tal caso non riaggiorna la Griglia
      ' altimenti può entrare in concorrenza con l'utente
      '
      If (Prossimo_r_trovato = DisplayState.FormStates(ArrayIndex).Lastr_trovato) _
        And (Prossimo_c_trovato = DisplayState.FormStates(ArrayIndex).Lastc_trovato) _
        AndAlso (DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = False) Then
        '
        '
        ' Se è presente nessun Animazione secondo il segnale BREAKPOINT_ROWS
        ' OPPURE BREAKPOINT_COLUMNS
        ' oppure identico a quello precedente non fare nulla
        '
        ' In questo caso oltre all' Animazione non viene effettuato nessun
        ' altro Aggiornamento perché il Valore della variabile non è
        ' cambiato corrispondentemente alla Breakpoint Irrilevante.
        '
      Else
        '
        ' Se è presente una Animazione secondo l' identificativo della Breakpoint secondo
        ' il segnale BREAKPOINTS
        ' (Attenzione le variabile che individuano Animazione devono essere
        ' non negative altrimneti in caso di Utente che scorre in griglia senza selezionare
        ' una cella, la variabile "Lastr_trovato" oppure "Lastc_trovato" potrebbe
        ' risultare indefinite
        ' ------------------------------------------------------------------------
        '
        ' Riporta alla colorazione normale lo sfondo dell'ex breakpoint in Griglia
        '
        If (Prossimo_r_trovato > 0) And
           (Prossimo_c_trovato > 0) And
           (ArrayContent.UBound_vettore_colori(2) >= Prossimo_r_trovato) And
           (ArrayContent.UBound_vettore_colori(3) >= Prossimo_c_trovato) And
           (Prossimo_r_trovato <= GetRowCount()) And
           (Prossimo_c_trovato <= GetColumnCount()) Then
          '
          If BP_CANC_Attivo = True Then
            Ripristina_colore_ex_breakpoint_attivo_in_Grid()
            '
            ' Porta lo Sfondo a Colorazione Spezzata Raffigurante la Breakpoint Corrente nella Griglia
            ' (Solo la prima Volta poi viene inibito)
            HighlightGridCell(Grid_New, Prossimo_r_trovato, Prossimo_c_trovato)
            EnsureGridRowVisible(Prossimo_r_trovato)
            EnsureGridColumnVisible(Prossimo_c_trovato)
          End If
          DisplayState.FormStates(ArrayIndex).Lastr_trovato = Prossimo_r_trovato
          DisplayState.FormStates(ArrayIndex).Lastc_trovato = Prossimo_c_trovato
        Else
          '
          If (Prossimo_r_trovato > 0) And
           (Prossimo_c_trovato > 0) Then
            '
            If BP_CANC_Attivo = True Then
              ' This branch is reached when a positive index lies past the colour table or past
              ' the grid, as the extra pass above the last header can give. The old highlight is
              ' cleared with no new one, and the position is stored only while the grid is
              ' visible.
              Ripristina_colore_ex_breakpoint_attivo_in_Grid()
              '
              ' LA LETTURA é UNIVOCAMENTE IRREGOLARE
              '
              ' Questa solo woversione in Previsione della coesione tra PRISMA e SG4x
              ' attulmente non implementat qui - al 22.4.798.x
              '
              DisplayState.FormStates(ArrayIndex).Lastr_trovato = Prossimo_r_trovato
              DisplayState.FormStates(ArrayIndex).Lastc_trovato = Prossimo_c_trovato
            End If
          Else
            '
          End If
          '
        End If
        '
      End If
      '
      '
      ' nuovissimo 13.3.13
      ' ------------------------
      ' Prossimo_r_trovato e e Prossimo_c_trovato potrebbe rimandare al Breakpoint Valido
      ' ---------------------------------------------------------------------------------------
      '
      ' nuovissimo 31.03.13
      ' ------------------------
      ir = DisplayState.FormStates(ArrayIndex).Lastr_trovato
      jr = DisplayState.FormStates(ArrayIndex).Lastc_trovato
      ' Stored positions are clamped to one below the row and column counts before they drive the
      ' 2D breakpoint values. With 5 columns, a stored column of 6 becomes 4.
      If (ir > GetRowCount() - 1) Then ir = GetRowCount() - 1
      If (jr > GetColumnCount() - 1) Then jr = GetColumnCount() - 1
      '
      DisplayState.FormStates(ArrayIndex).LastDato1_Grid = NUM_to_STRINGA_formato(dato1, "########0" & DecimalFormat)
      DisplayState.FormStates(ArrayIndex).LastDato2_Grid = NUM_to_STRINGA_formato(dato2, "########0" & DecimalFormat)
      ' bkgound is never assigned here either, so the forced refresh flag is always cleared after
      ' a scan.
      DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = bkgound
      '
    Else
      '
      ' non cambiare il dato sul grafico ma continua ad animare per sembrare in movimento
      ' ----------------------------------------------------------------------------------
      ' Il linea di principio questa particolarità è relativa solo al caso
      ' dell' Utente che naviga con uno dei CTRL puntati o Home, PageUp, frecce ecc.
      ' Infatti, nel caso contrario non ci sono premesse per cui in generale
      ' l' animazione può risentire purtutavvia dei due Eventi Differenziati
      '
      ' PRISMA TEST 9.12.08
      ' Le variabili DATO_XYZ potrebbero inneigiare sotto l' assegnamento successivo
      ' imbrogliando così pure la posizione dell' UltimoBreakpoint con il precedente
      ' comportando così una Visualizzazione falsata dell' Indicatibilità del 
      ' Carattere "W" per la modifica variabile
      '
      ' qusto è il Breakpoint attuale
      '
      ir = Math.Min(DisplayState.FormStates(ArrayIndex).Lastr_trovato, GetRowCount() - 1)
      jr = Math.Min(DisplayState.FormStates(ArrayIndex).Lastc_trovato, GetColumnCount() - 1)
      '
    End If
    '
    ChartVar_animated_pre_C_BP = jr
    ChartVar_animated_pre_R_BP = ir
    '
    ChartVar_animated_pre_C_BP_Val = ParseCellNumber(GetHeaderText(0, ChartVar_animated_pre_C_BP))
    ChartVar_animated_pre_R_BP_Val = ParseCellNumber(GetHeaderText(ChartVar_animated_pre_R_BP, 0))
    '
  End Sub

  '
#Region "Aggiorna Grafico"
  ' &_AGG_&
  '
  Private Sub UpdateBreakpointGraphLabel(ByVal bpIndex As Integer, ByVal dato As Double, ByVal minEdit As Double, ByVal maxEdit As Double)
    '
    Dim ctrlwinfunzioni As CtrlWinClass
    Try
      ctrlwinfunzioni = CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
    Catch ex As Exception
      SuperDebugPrint(ex.Message)
      Exit Sub
    End Try
    '
    Dim DecimalFormat As String
    '
    Dim modulo_diff As Double
    '
    modulo_diff = Math.Abs(maxEdit - minEdit)
    ' Decimals follow the edit range. A span under 10 gives two decimals, up to 100 gives one, and
    ' anything above gives none. With MinEdit 0 and MaxEdit 50, the format is "########0.0".
    If modulo_diff < 10 Then
      DecimalFormat = ".00"
    ElseIf modulo_diff <= 100 Then
      DecimalFormat = ".0"
    Else
      DecimalFormat = ""
    End If
    '
    '
    If (DisplayState.FormStates(ArrayIndex).LastDato_Graph <> NUM_to_STRINGA_formato(dato, "########0" & DecimalFormat)) Then
      '
#Region "Aggiornamento Interno"
      Dim ic As Integer
      Dim ir As Integer
      '
      GetCurrentCellPosition(ic, ir)
      '
      ChartVar_bp_2D_corrente = ir
      Select Case ctrlwinfunzioni.TwoDChartType
        Case 2
          ChartVar_bp_2D_corrente = ic

        Case 1, 3
          ChartVar_bp_2D_corrente = ir

      End Select
      '
      If StripGrafico IsNot Nothing Then
        If StripGrafico.Visible Then
          '
          DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = True
          '
          If dato < minEdit Then
            DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = False
          ElseIf dato > maxEdit Then
            DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = False
          Else
            DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = False
          End If
          '
        End If

      End If
      '
      DisplayState.FormStates(ArrayIndex).LastDato_Graph = NUM_to_STRINGA_formato(dato, "########0" & DecimalFormat)
      '
      Dim ectLabelName As String
      If bpIndex = 1 Then
        ' bpIndex 1 reads the Bp1 row and any other value reads the Bp2 row. The column name is
        ' the prefix followed by "Label".
        ectLabelName = CType(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1Prefix + "Label"), String)
      Else
        ectLabelName = CType(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2Prefix + "Label"), String)
      End If
      '
      StripGrafico.Labels.Item(1).Text = MdiController.GetLocalizedText("CalibrationArrayControl", "WORKINGPOINT", Nothing) & " " & ectLabelName & " = " & NUM_to_STRINGA_decimali_significativi(dato, 3, ".")
      StripGrafico.Labels.Item(1).Visible = True

      '
      With (StripGrafico.Charts(0))
        '
        ' Assi
        '
        If (.Axis(Nevron.Chart.StandardAxis.Depth).ConstLines.Count > 0) Then
          Dim coso As Nevron.Chart.NAxisConstLine
          coso = .Axis(Nevron.Chart.StandardAxis.Depth).ConstLines.Item(0)
          ' The marker is placed at the breakpoint header value, not at the live value dato. The
          ' first depth-axis const line must be an NValueAxisMarker, or the CType fails.
          CType(coso, Nevron.Chart.NValueAxisMarker).Value = ChartVar_animated_2D_BP_Val
        End If
        '
      End With
      '
      StripGrafico.Refresh()
      '
#End Region
      '
    End If
    '
  End Sub
  '
#End Region
  '
#Region "Colori Grigliaxxx"
  '
  Private Sub EnsureGridColumnVisible(ByVal columnIndex As Integer)

    Dim trialAttempt As Byte

    If Not GetGridColumnIsDisplayed(columnIndex) Then
      '
      If columnIndex > GetFirstDisplayedColumnNumber() Then
        ' This scrolls right one column per pass, for at most 50 passes, so a column that never
        ' reports as displayed cannot loop forever. A column more than 50 steps away may stay
        ' hidden.
        Do
          ' *****
          trialAttempt = trialAttempt + 1
          ScrollToColumn(GetFirstDisplayedColumnNumber() + 1)
        Loop Until (GetGridColumnIsDisplayed(columnIndex) = True) Or (trialAttempt >= 50)
      Else
        ' A column to the left of the first displayed one becomes the first displayed column
        ' directly.
        ScrollToColumn(columnIndex)
      End If
    End If
  End Sub


  Private Sub EnsureGridRowVisible(ByVal rowIndex As Integer)

    Dim trialAttempt As Byte

    If GetGridRowIsDisplayed(rowIndex) = False Then
      '
      If rowIndex > GetFirstDisplayedRowNumber() Then
        ' This scrolls down one row per pass, for at most 50 passes. A row more than 50 steps away
        ' may stay hidden.
        Do
          ' *****
          trialAttempt = trialAttempt + 1
          Me.SetGridTopRow(GetFirstDisplayedRowNumber() + 1)
        Loop Until (GetGridRowIsDisplayed(rowIndex) = True) Or (trialAttempt >= 50)
      Else
        ' A row above the first displayed one becomes the top row directly.
        Me.SetGridTopRow(rowIndex)
      End If
    End If
  End Sub
  '
  Private Function ParseCellNumber(ByVal text As String) As Double
    '
    Dim i As Integer
    '
    If InStr(text, ")-") > 0 Then
      ' Elimina gli spazi indesidervole custom nella Label
      ' generati da NumberFormat con il carattere "O" in NumberFormat
      ' Scambiato in calibrazione array - Di Norma dovrebbe esserci zero
      i = InStr(text, ")-") + 2 ' "(n,ddd)" (1° spazio bianco da eliminare) "-nnnn.xxxx"
      '
      Return Val(Mid(text, i, Len(text) - i + 1))
    Else
      '
      Return Val(text)
    End If
  End Function

  '
  Private Sub HighlightGridCell(ByVal Grid As DevComponents.DotNetBar.Controls.DataGridViewX, ByVal r As Integer, ByVal c As Integer)
    '
    ' ForeColor Fisso per la Cella Spezzata ...
    Call SetHeaderForeColor(Grid, r, c, Color.White)
    '
    ' BackColor per la Cella Spezzata
    Call SetGridHeaderColor(Grid, r, c, Color.Black)
    '
  End Sub
  '
  Private Sub SetGridHeaderColor(ByVal Grid As DevComponents.DotNetBar.Controls.DataGridViewX, ByVal r As Integer, ByVal c As Integer, ByVal colore As Color)
    '
    Select Case r
      ' Row and column 0 address the headers. From 1 upward, r maps to Rows(r - 1) and c to
      ' Columns(c - 1) or Cells(c - 1). With r = 0 and c = 0, the top-left header cell is
      ' coloured.
      Case 0
        Select Case c
          Case 0
            ' The colour is assigned only when it differs, avoiding a needless style change on an
            ' unchanged cell.
            If Grid.TopLeftHeaderCell.Style.BackColor <> colore Then Grid.TopLeftHeaderCell.Style.BackColor = colore
          Case Else
            If Grid.Columns(c - 1).HeaderCell.Style.BackColor <> colore Then Grid.Columns(c - 1).HeaderCell.Style.BackColor = colore
        End Select
      Case Else
        Select Case c
          Case 0
            If Grid.Rows(r - 1).HeaderCell.Style.BackColor <> colore Then Grid.Rows(r - 1).HeaderCell.Style.BackColor = colore
          Case Else
            If Grid.Rows(r - 1).Cells(c - 1).Style.BackColor <> colore Then Grid.Rows(r - 1).Cells(c - 1).Style.BackColor = colore
        End Select
    End Select
    '
  End Sub
  '
#End Region 'Colorazione Griglia
  '

End Class
End Namespace
