' Colours calibration grid cells by comparing each displayed raw value with its default and, when
' a comparison window is set, with the matching cell of that window. Per-cell colours are kept in
' StartupModule.ContentArray.Vettore_colori, and only the cells whose colour changed are written
' to the editor's Grid_Filter. ColorizeComparison drives this by checking both windows, calling
' ColorCell for every header and value cell, then repainting flagged cells. GetDimensionKind picks
' the scaling row of an object descriptor for a cell, and ReadScaledValues, UpdateScaledCell and
' GetScaledValue use it to turn the stored raw values into doubles. RefreshExportTargets sets the
' export button and TargetForExport for every loaded window.
Imports LandaVik.LorneNex
Imports GallaNor
Imports App.Data
Imports App.State
Imports Calibration.Conversion
Imports FocusHelpers

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
    '-
    '-	ColorizeComparison
    '-	Colora le modifiche fra form corrente e form di confronto
    '-
    '-	Input: indice_form : index form
    '-	Input: inDaCambioOrdinamento : coloro anche il form corrente
    '-	Input: ordinamento_modificato : flag OUT modifiche trovate
    '-	Input: annullato : se falso ricalcolo la coppia di calibrazioni
    '-

    Public Sub ColorizeComparison(ByVal indice_form As Integer, ByVal inDaCambioOrdinamento As Boolean, ByRef ordinamento_modificato As Boolean, ByVal annullato As Boolean)
        'inizializzo a false
        ordinamento_modificato = False

        'controllo indice arrivato
        '************************************************
        If Not IsVectorFlagSet(indice_form) Then Exit Sub
        '************************************************

        Dim indice_riga As Integer
        Dim indice_colonna As Integer
        Dim indice_form_confronto As Integer
        Dim matrice_modifiche(,) As Boolean

        ' A selected object index of zero counts as no selection; the exit below then leaves every
        ' colour untouched, and ordinamento_modificato has already been reset to False.
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(indice_form).indice_ultimo_oggetto_selezionato

        'se non c'è niente che non ho selezionato ancora non faccio niente
        If indice_oggetto = 0 Then Exit Sub

        'indice form confronto
        indice_form_confronto = ApplicationState.Calibrations(indice_form).finestra_confronto

        Dim indice_oggetto_confronto As Integer
        Dim cella_trovata As Boolean
        Dim max_righe As Integer
        Dim max_colonne As Integer
        Dim max_righe_confronto As Integer
        Dim max_colonne_confronto As Integer
        Dim formCorrente As Integer
        Dim oggettoCorrente As Integer
        Dim formConfronto As Integer
        Dim oggettoConfronto As Integer
        Dim descrittore_valido As Boolean = True
        Dim abilita_confronto As Boolean = True

        ' A comparison index of -1 means there is no comparison window. If the comparison window's
        ' vector flag is not set, descrittore_valido and abilita_confronto both become False. That
        ' skips the comparison repaint block and the second CompareCellValues call.
        If indice_form_confronto > -1 Then
            If Not IsVectorFlagSet(indice_form_confronto) Then
                descrittore_valido = False
                abilita_confronto = False
            Else
                'check descrittori
                '*****************
                indice_oggetto_confronto = ApplicationState.Calibrations(indice_form_confronto).indice_ultimo_oggetto_selezionato

                ' CompareMode_Class decides what the two selected objects must share before
                ' cross-window colouring is enabled. With 2 the FactoryName values must be equal,
                ' and with 1 the byte_inizio.QByte values must be equal. Any other mode leaves
                ' abilita_confronto True without a check.
                Select Case ApplicationState.Calibrations(indice_form).CompareMode_Class
                    Case 2
                        If ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto).FactoryName <> ApplicationState.Calibrations(indice_form_confronto).OGGETTI_ARRAY(indice_oggetto_confronto).FactoryName Then
                            abilita_confronto = False
                        End If

                    Case 1
                        If Not ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto).byte_inizio.QByte = ApplicationState.Calibrations(indice_form_confronto).OGGETTI_ARRAY(indice_oggetto_confronto).byte_inizio.QByte Then
                            abilita_confronto = False
                        End If

                End Select
            End If
        Else
            'non ho form a confronto
            '***********************
            abilita_confronto = False
        End If

        ' This block also runs when abilita_confronto is False. In that case the current window is
        ' passed as -1, so ColorCell compares the comparison window's cells only against their
        ' defaults and clears any earlier difference colouring.
        If descrittore_valido And indice_form_confronto > -1 Then

            'sbianco form confronto
            '************************
            If indice_oggetto_confronto > 0 And abilita_confronto Then
                ' Passing the current window and object as the reference lets ColorCell give cells
                ' that differ from it the difference colour returned by
                ' ComparisonModule.GetDifferenceColor.
                formCorrente = indice_form
                oggettoCorrente = indice_oggetto
            Else
                formCorrente = -1
                oggettoCorrente = -1
            End If

            ' Bp2Count gives the row count and Bp1Count the column count. ReDim uses upper bounds
            ' and the loops are inclusive, so row 0 and column 0 hold the headers. For example,
            ' Bp2Count 3 and Bp1Count 4 give a 4 by 5 matrix.
            max_righe_confronto = ApplicationState.Calibrations(indice_form_confronto).OGGETTI_ARRAY(indice_oggetto_confronto).Bp2Count
            max_colonne_confronto = ApplicationState.Calibrations(indice_form_confronto).OGGETTI_ARRAY(indice_oggetto_confronto).Bp1Count

            ReDim matrice_modifiche(max_righe_confronto, max_colonne_confronto)
            For indice_riga = 0 To max_righe_confronto
                For indice_colonna = 0 To max_colonne_confronto

                    matrice_modifiche(indice_riga, indice_colonna) = False

                    ' The corner cell (0,0) is never coloured and never repainted.
                    If Not (indice_riga = 0 And indice_colonna = 0) Then

                        ' The row 0 and column 0 headers start from COLORE_INTESTAZIONI and all
                        ' other cells from COLORE_VALORI. Through its ByRef arguments, ColorCell
                        ' marks the matrix cell when its stored colour changes. It sets
                        ' ordinamento_modificato when a colour change comes from a value that
                        ' differs from its default.
                        If indice_riga = 0 Or indice_colonna = 0 Then
                            'colore intestazione
                            ColorCell(indice_form_confronto, formCorrente, indice_oggetto_confronto, oggettoCorrente, indice_riga, indice_colonna, COLORE_INTESTAZIONI, matrice_modifiche(indice_riga, indice_colonna), ordinamento_modificato)
                        Else
                            'colore valore
                            ColorCell(indice_form_confronto, formCorrente, indice_oggetto_confronto, oggettoCorrente, indice_riga, indice_colonna, COLORE_VALORI, matrice_modifiche(indice_riga, indice_colonna), ordinamento_modificato)
                        End If
                        ' cella_trovata collects changes across both windows and is passed on to
                        ' ComparisonModule.CompareCellValues.
                        If matrice_modifiche(indice_riga, indice_colonna) Then
                            cella_trovata = True
                        End If
                    End If
                Next indice_colonna
            Next indice_riga

            ' When there is a single column, cell (0,1) is set to the header colour and flagged.
            ' The second pass therefore repaints it even if ColorCell left its stored colour
            ' unchanged.
            If max_colonne_confronto = 1 Then
                'passo per forza rosso la seconda colonna della prima riga
                'altrimenti le modifiche fra singoli bit non hanno senso
                StartupModule.ContentArray.Vettore_colori(indice_form_confronto, 0, 1) = COLORE_INTESTAZIONI
                matrice_modifiche(0, 1) = True
            End If

            ' The second pass writes only flagged cells, so unchanged cells keep their current
            ' back colour. The colour written is the one ColorCell stored in Vettore_colori.
            For indice_riga = 0 To max_righe_confronto
                For indice_colonna = 0 To max_colonne_confronto
                    If indice_colonna > 0 Or indice_riga > 0 Then
                        If matrice_modifiche(indice_riga, indice_colonna) Then
                            ApplicationState.CalibrationEditors(indice_form_confronto).Grid_Filter.SetFilteredCellBackColor(indice_riga, indice_colonna, StartupModule.ContentArray.Vettore_colori(indice_form_confronto, indice_riga, indice_colonna))
                        End If
                    End If
                Next indice_colonna
            Next indice_riga

        End If

        ' CompareCellValues runs from the current window's side only when the current window is
        ' being recoloured too. It runs from the comparison window's side whenever
        ' descrittore_valido is still True, and in both calls cella_trovata is shared.
        If inDaCambioOrdinamento Then ComparisonModule.CompareCellValues(indice_form, indice_form_confronto, indice_oggetto, cella_trovata)
        If descrittore_valido Then ComparisonModule.CompareCellValues(indice_form_confronto, indice_form, indice_oggetto_confronto, cella_trovata)

        ' This block repeats the comparison-window block with the roles swapped. The current
        ' window is coloured against its defaults and, when comparison is enabled, against the
        ' comparison window's selected object.
        If inDaCambioOrdinamento Then
            'devo fare stessa cosa anche per form corrente
            If indice_oggetto > 0 And abilita_confronto Then
                formConfronto = indice_form_confronto
                oggettoConfronto = indice_oggetto_confronto
            Else
                formConfronto = -1
                oggettoConfronto = -1
            End If

            max_righe = ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto).Bp2Count
            max_colonne = ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto).Bp1Count

            ReDim matrice_modifiche(max_righe, max_colonne)
            For indice_riga = 0 To max_righe
                For indice_colonna = 0 To max_colonne
                    matrice_modifiche(indice_riga, indice_colonna) = False

                    If Not (indice_riga = 0 And indice_colonna = 0) Then
                        If indice_riga = 0 Or indice_colonna = 0 Then
                            'colore intestazione
                            ColorCell(indice_form, formConfronto, indice_oggetto, oggettoConfronto, indice_riga, indice_colonna, COLORE_INTESTAZIONI, matrice_modifiche(indice_riga, indice_colonna), ordinamento_modificato)
                        Else
                            'colore valore
                            ColorCell(indice_form, formConfronto, indice_oggetto, oggettoConfronto, indice_riga, indice_colonna, COLORE_VALORI, matrice_modifiche(indice_riga, indice_colonna), ordinamento_modificato)
                        End If
                        If matrice_modifiche(indice_riga, indice_colonna) Then
                            cella_trovata = True
                        End If
                    End If
                Next indice_colonna
            Next indice_riga

            If max_colonne = 1 Then
                'passo per forza rosso la seconda colonna della prima riga
                'altrimenti le modifiche fra singoli bit non hanno senso
                StartupModule.ContentArray.Vettore_colori(indice_form, 0, 1) = COLORE_INTESTAZIONI
                matrice_modifiche(0, 1) = True
            End If

            For indice_riga = 0 To max_righe
                For indice_colonna = 0 To max_colonne
                    If indice_colonna > 0 Or indice_riga > 0 Then
                        If matrice_modifiche(indice_riga, indice_colonna) Then
                            ApplicationState.CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellBackColor(indice_riga, indice_colonna, StartupModule.ContentArray.Vettore_colori(indice_form, indice_riga, indice_colonna))
                        End If
                    End If
                Next indice_colonna
            Next indice_riga

            ' After its cells are repainted, focus goes back to the current window's editor.
            FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(indice_form))
        End If

        ' The calibration pair is recalculated only when the caller did not pass annullato as
        ' True.
        If Not annullato Then ComparisonModule.RecalculateCalibrationPair(indice_form, indice_oggetto)

        ' MandatoryGridRefresh is set whenever the method gets past its early exits, whichever
        ' colouring branches ran.
        ApplicationState.Calibrations(indice_form).MandatoryGridRefresh = True
    End Sub


    '-
    '-	ColorCell
    '-	Colora la singola cella rispetto al default e al form di riferimento
    '-
    '-	Input: indice_tabella : index form
    '-	Input: indice_tabella_riferimento : index form di riferimento
    '-	Input: indice_oggetto : index oggetto
    '-	Input: indice_oggetto_riferimento : index oggetto nel form di riferimento
    '-	Input: indice_riga : index riga
    '-	Input: indice_colonna : index colonna
    '-	Input: colore : colore di base
    '-	Input: trovatoDAVerificare : flag OUT colore cambiato
    '-	Input: annullato : flag OUT valore modificato rispetto al default
    '-

    Public Sub ColorCell(ByVal indice_tabella As Integer, ByVal indice_tabella_riferimento As Integer, ByVal indice_oggetto As Integer, ByVal indice_oggetto_riferimento As Integer,
                         ByVal indice_riga As Integer, ByVal indice_colonna As Integer,
                         ByVal colore As Color, ByRef trovatoDAVerificare As Boolean, ByRef annullato As Boolean)

        ' A table index of -1 means there is no window to colour. The reference index can also be
        ' -1, which turns off the cross-window test below.
        If indice_tabella = -1 Then
            Exit Sub
        End If

        Dim byteDefault As Integer

        'riconduco indice ad eventuale calibrazione di 
        'riferimento che può essere diversa dalla finestra di confronto
        If ApplicationState.Calibrations(indice_tabella).ReferenceCalibrationLoaded Then
            byteDefault = StartupModule.ContentArray.Vettore_default(ApplicationState.Calibrations(indice_tabella).ReferenceCalibrationIndex, indice_riga, indice_colonna)
        Else
            byteDefault = StartupModule.ContentArray.Vettore_default(indice_tabella, indice_riga, indice_colonna)
        End If

        ' There are three outcomes. If the value equals its default and differs from a valid
        ' reference, the cell gets the reference's difference colour. If it equals its default and
        ' matches the reference, or there is no reference, it gets the base colore. Otherwise it
        ' gets a plus or minus colour.
        If byteDefault = StartupModule.ContentArray.Vettore_visualizzato(indice_tabella, indice_riga, indice_colonna) Then
            ' A reference is used only when both its window index is above -1 and its object index
            ' is above zero, the same values ColorizeComparison passes when comparison is enabled.
            If indice_tabella_riferimento > -1 And indice_oggetto_riferimento > 0 Then
                If Not CellValuesEqual(indice_tabella, indice_tabella_riferimento, indice_riga, indice_colonna) Then
                    ' trovatoDAVerificare is set only when the stored colour actually changes.
                    ' Recolouring unchanged data therefore flags nothing for repaint.
                    If StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) <> ComparisonModule.GetDifferenceColor(indice_tabella_riferimento) Then
                        StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) = ComparisonModule.GetDifferenceColor(indice_tabella_riferimento)
                        trovatoDAVerificare = True
                    End If
                Else
                    If StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) <> colore Then
                        StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) = colore
                        trovatoDAVerificare = True
                    End If
                End If
            Else
                If StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) <> colore Then
                    StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) = colore
                    trovatoDAVerificare = True
                End If
            End If
        Else
            Dim myColor As System.Drawing.Color
            ' The comparison uses raw stored values, not scaled ones. For example, with a default
            ' of 10, a displayed 12 gives COLORE_MODIFICHE_PLUS and a displayed 8 gives
            ' COLORE_MODIFICHE_MINUS.
            If byteDefault < StartupModule.ContentArray.Vettore_visualizzato(indice_tabella, indice_riga, indice_colonna) Then
                myColor = COLORE_MODIFICHE_PLUS
            Else
                myColor = COLORE_MODIFICHE_MINUS
            End If
            If StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) <> myColor Then
                StartupModule.ContentArray.Vettore_colori(indice_tabella, indice_riga, indice_colonna) = myColor
                trovatoDAVerificare = True
                ' annullato is raised only together with a colour change in this branch. A cell
                ' that already shows the plus or minus colour from an earlier call does not raise
                ' it again.
                annullato = True
            End If
        End If
    End Sub
    '-
    '-	Pulisci vettore dati Default e Visualizzato
    '-

    Public Sub ResetCellValues(ByVal indice_form As Integer)
        Dim indice_riga As Integer
        Dim indice_colonna As Integer

        ' The row and column upper bounds are read from UBound_vettore_default with arguments 2
        ' and 3. The same bounds are used for both arrays of the given window.
        For indice_riga = 0 To StartupModule.ContentArray.UBound_vettore_default(2)
            For indice_colonna = 0 To StartupModule.ContentArray.UBound_vettore_default(3)
                ' Default and displayed values are both zeroed, so afterwards ColorCell sees every
                ' cell as equal to its default. Vettore_colori is left as it was.
                StartupModule.ContentArray.Vettore_default(indice_form, indice_riga, indice_colonna) = 0
                StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna) = 0
            Next indice_colonna
        Next indice_riga
    End Sub

    '-
    '-	Colore sulla cella trovata dell'oggetto
    '-
    '-	Input: indice_form : index form
    '-	Input: numeroRigheForm : index oggetto
    '-

    Public Sub HighlightFoundCell(ByVal indice_form As Integer, ByVal numeroRigheForm As Integer)
        ' numeroRigheForm is used as the object index into OGGETTI_ARRAY. Zero or below means no
        ' object, and the method returns.
        If Not ApplicationState.Calibrations(indice_form).FormLoaded Then
            Exit Sub
        End If

        If Not numeroRigheForm > 0 Then
            Exit Sub
        End If

        If IsVectorFlagSet(indice_form) Then
            ' The last found cell is highlighted only when LastBp2_trovato lies in 1..Bp2Count and
            ' LastBp1_trovato lies in 1..Bp1Count. Header row and column positions are excluded.
            If ApplicationState.Calibrations(indice_form).LastBp2_trovato > 0 And ApplicationState.Calibrations(indice_form).LastBp2_trovato <= ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(numeroRigheForm).Bp2Count And (ApplicationState.Calibrations(indice_form).LastBp1_trovato > 0 And ApplicationState.Calibrations(indice_form).LastBp1_trovato <= ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(numeroRigheForm).Bp1Count) Then
                ' The foreground is set to black, and the background is restored from
                ' Vettore_colori. The found cell therefore keeps the colour that ColorCell gave
                ' it.
                ApplicationState.CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellForeColor(ApplicationState.Calibrations(indice_form).LastBp2_trovato, ApplicationState.Calibrations(indice_form).LastBp1_trovato, System.Drawing.Color.Black)
                ApplicationState.CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellBackColor(ApplicationState.Calibrations(indice_form).LastBp2_trovato, ApplicationState.Calibrations(indice_form).LastBp1_trovato, StartupModule.ContentArray.Vettore_colori(indice_form, ApplicationState.Calibrations(indice_form).LastBp2_trovato, ApplicationState.Calibrations(indice_form).LastBp1_trovato))
            End If
        End If
    End Sub

    '-
    '-	Ritorna il tipo di dimensione della cella rispetto all'oggetto
    '-

    Public Function GetDimensionKind(ByVal indice_form As Integer, ByVal indice_oggetto As Integer, ByVal indice_riga As Integer, ByVal indice_colonna As Integer) As Integer
        ' The result indexes the descriptor's riga table and selects the scaling for the cell. The
        ' default of 2 is used for value cells.
        Dim tipo_dimensione As Integer = 2

        Select Case ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto).tipondim
            ' With tipondim 2, a column 0 header gives 4 and a row 0 header gives 3, while value
            ' cells and the corner give 2. For example, (0,5) gives 3, (5,0) gives 4 and (2,3)
            ' gives 2.
            Case 2
                If indice_colonna = 0 And indice_riga <> 0 Then
                    tipo_dimensione = 4
                ElseIf indice_riga = 0 And indice_colonna <> 0 Then
                    tipo_dimensione = 3
                Else
                    tipo_dimensione = 2
                End If
            Case Else
                Select Case ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto).tipo
                    ' For tipo 60 or 61 every cell, values included, uses scaling row 3.
                    Case 60, 61
                        tipo_dimensione = 3
                    Case Else
                        ' For other objects, only row 0 headers use row 3. Column 0 cells fall
                        ' through to value scaling 2.
                        If indice_riga = 0 And indice_colonna <> 0 Then
                            tipo_dimensione = 3
                        Else
                            tipo_dimensione = 2
                        End If
                End Select
        End Select

        Return tipo_dimensione
    End Function

    '-
    '-	Ritorna valore di scaling convertito da binario in analogico rispetto a sottostema
    '-

    Public Sub ReadScaledValues(ByVal indice_form As Integer, ByVal indice_oggetto As Integer, ByVal indice_riga As Integer, ByVal indice_colonna As Integer, ByVal tipo_dimensione As Integer,
                                ByRef valore As Double, ByRef valoreDefault As Double, ByRef byteRicavato As ULong, ByRef byteRicavatoDefault As ULong)

        Try
            Dim byteTmpRicavato As ULong
            Dim byteTmpRicavatoDefault As ULong
            Dim tmpObjSrc As OggettoDescrittoreClassFromDatabase

            tmpObjSrc = ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto)

            ' For objects with BpVirtuali, non-value cells are returned as the raw displayed byte
            ' without any scaling. valoreDefault is not assigned on that path, and
            ' byteRicavatoDefault receives the displayed byte, not the default.
            If tmpObjSrc.BpVirtuali And Not tipo_dimensione = 2 Then
                ' CByte throws an OverflowException for values outside 0..255, and the Catch below
                ' then ends the routine.
                byteTmpRicavato = CByte(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
                valore = byteTmpRicavato
                byteRicavato = byteTmpRicavato
                byteRicavatoDefault = byteTmpRicavato
            Else
                'riga(tipo_dimensione) mi da lo scaling associato alla cella

                If tmpObjSrc.BytesSingolaVar = 1 Then
                    byteTmpRicavato = CByte(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
                    valore = tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteTmpRicavato, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)

                    byteTmpRicavatoDefault = CByte(StartupModule.ContentArray.Vettore_default(indice_form, indice_riga, indice_colonna))
                    valoreDefault = tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteTmpRicavatoDefault, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)

                    byteRicavato = byteTmpRicavato
                    byteRicavatoDefault = byteTmpRicavatoDefault
                Else
                    byteTmpRicavato = CULng(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
                    valore = tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteTmpRicavato, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)

                    byteTmpRicavatoDefault = CULng(StartupModule.ContentArray.Vettore_default(indice_form, indice_riga, indice_colonna))
                    valoreDefault = tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteTmpRicavatoDefault, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)

                    byteRicavato = byteTmpRicavato
                    byteRicavatoDefault = byteTmpRicavatoDefault
                End If
            End If

            tmpObjSrc = Nothing
        Catch ex As Exception
            ' Exceptions are only reported through SuperDebugPrint. The ByRef outputs keep
            ' whatever was assigned before the failure, or their incoming values.
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    '-
    '-	Converte il valore della cella con scaling e lo scrive
    '-

    Public Sub UpdateScaledCell(ByVal indice_form As Integer, ByVal indice_riga As Integer, ByVal indice_colonna As Integer, ByVal indice_oggetto As Integer, Optional ByVal forzaScrittura As Boolean = False)
        Dim byteRicavato As Byte
        Dim byteRicavatoU64 As ULong
        Dim valore As Double
        Dim tipo_dimensione As Integer = GetDimensionKind(indice_form, indice_oggetto, indice_riga, indice_colonna)
        Dim tmpObjSrc As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto)

        ' Virtual non-value cells are skipped, as in ReadScaledValues, so nothing is converted or
        ' written for them.
        If Not (tmpObjSrc.BpVirtuali And Not tipo_dimensione = 2) Then
            If tmpObjSrc.BytesSingolaVar = 1 Then
                byteRicavato = CByte(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
                valore = tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteRicavato, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)
            Else
                byteRicavatoU64 = CULng(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
                valore = tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteRicavatoU64, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)
            End If
            ' The scaled value is written back only when the window's vector flag is set, unless
            ' the caller forces the write with forzaScrittura.
            If IsVectorFlagSet(indice_form) Or forzaScrittura Then WriteCellValue(indice_form, indice_riga, indice_colonna, valore, indice_oggetto, tipo_dimensione)
        End If

        tmpObjSrc = Nothing
    End Sub

    '-
    '-	Sola conversione di tipo con scaling
    '-
    Public Function GetScaledValue(ByVal indice_form As Integer, ByVal indice_riga As Integer, ByVal indice_colonna As Integer, ByVal indice_oggetto As Integer) As Double
        Dim byteRicavato As Byte
        Dim byteRicavatoU64 As ULong
        Dim tipo_dimensione As Integer = GetDimensionKind(indice_form, indice_oggetto, indice_riga, indice_colonna)
        Dim tmpObjSrc As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(indice_oggetto)

        ' Unlike the two routines above, there is no BpVirtuali check here, so header cells of
        ' virtual objects are scaled as well. There is also no Try, so a CByte overflow reaches
        ' the caller.
        If tmpObjSrc.BytesSingolaVar = 1 Then
            byteRicavato = CByte(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
            Return tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteRicavato, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)
        Else
            byteRicavatoU64 = CULng(StartupModule.ContentArray.Vettore_visualizzato(indice_form, indice_riga, indice_colonna))
            Return tmpObjSrc.riga(tipo_dimensione).Scaling.BintoingDouble_X(byteRicavatoU64, tmpObjSrc.BytesSingolaVar, tmpObjSrc.Signed)
        End If
    End Function

    '-
    '-	Aggiorna pulsante e form destinazione per l'esportazione
    '-
    Public Sub RefreshExportTargets()
        Dim indice_form As Integer
        Dim indice_oggetto As Integer
        Dim indice_form_confronto As Integer
        Dim indice_oggetto_confronto As Integer

        ' Every window slot up to the upper bound of ApplicationState.Calibrations is visited, and
        ' slots whose form is not loaded are skipped.
        For indice_form = 0 To CShort(UBound(ApplicationState.Calibrations, 1))
            If ApplicationState.Calibrations(indice_form).FormLoaded Then
                ' BUTTON21 is hidden first for each loaded window. It is shown again only when the
                ' selected object has tipondim 1 or 2.
                ApplicationState.CalibrationEditors(indice_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON21"), False)
                If IsVectorFlagSet(indice_form) Then
                    indice_oggetto = ApplicationState.Calibrations(indice_form).indice_ultimo_oggetto_selezionato
                    If indice_oggetto > 0 Then
                        'il pulsante è visibile solo per oggetti con tipondim 1 o 2
                        Select Case ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(ApplicationState.Calibrations(indice_form).indice_ultimo_oggetto_selezionato).tipondim
                            Case 1, 2
                                ApplicationState.CalibrationEditors(indice_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON21"), True)
                                ' TargetForExport is reset to -1 and then set to the comparison
                                ' window only when that window has a selected object with the same
                                ' tipondim. Windows that are not loaded, or whose vector flag is
                                ' not set, keep their earlier target.
                                ApplicationState.Calibrations(indice_form).TargetForExport = -1
                                indice_form_confronto = ApplicationState.Calibrations(indice_form).finestra_confronto
                                If indice_form_confronto > -1 Then
                                    indice_oggetto_confronto = ApplicationState.Calibrations(indice_form_confronto).indice_ultimo_oggetto_selezionato
                                    If indice_oggetto_confronto > 0 Then
                                        ' Both selected indices are checked against
                                        ' OGGETTI_ARRAY.Length before the two descriptors are
                                        ' read, so an out-of-range selection leaves the target at
                                        ' -1.
                                        If ApplicationState.Calibrations(indice_form).indice_ultimo_oggetto_selezionato < ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY.Length AndAlso ApplicationState.Calibrations(indice_form_confronto).indice_ultimo_oggetto_selezionato < ApplicationState.Calibrations(indice_form_confronto).OGGETTI_ARRAY.Length Then
                                            If ApplicationState.Calibrations(indice_form_confronto).OGGETTI_ARRAY(ApplicationState.Calibrations(indice_form_confronto).indice_ultimo_oggetto_selezionato).tipondim = ApplicationState.Calibrations(indice_form).OGGETTI_ARRAY(ApplicationState.Calibrations(indice_form).indice_ultimo_oggetto_selezionato).tipondim Then
                                                ApplicationState.Calibrations(indice_form).TargetForExport = indice_form_confronto
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        Next indice_form
    End Sub

End Module
End Namespace
