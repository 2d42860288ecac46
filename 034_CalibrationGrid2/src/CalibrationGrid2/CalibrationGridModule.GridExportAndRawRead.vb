' Copies or exports the visible grid of a calibration table and keeps its editing toolbar, read
' flags and cell text in step with the data. ExportGridSelection takes the current object
' descriptor of calibration `numero`, works out which grid parts (axis row, axis column, data
' block) can be moved, and narrows these flags against a second calibration when TargetForExport
' names one. After the FrmExport dialog it either writes those parts into the target editor's grid
' or builds tab-separated clipboard text, and then re-applies the target's breakpoints.
' UpdateToolbarState and WriteCellValue act on the same ApplicationState.Calibrations and
' CalibrationEditors entries by index. ReadRawBytes fills a byte buffer from calibration memory in
' the device's byte order.
Imports System.Drawing.Printing
Imports LandaVik.FileCopy
Imports System
Imports System.Security.AccessControl
Imports LandaVik.myDirectoryCleaner
Imports Microsoft.Win32
Imports App.State

Namespace CalibrationGrid2
Partial Friend Module CalibrationGridModule

    ''' <summary>
    ''' Runs with selchange_proibito set on this calibration and, if present, on the target
    ''' calibration. The module-level flags AllowSorting, AllowResizing and CanCopyBlock decide
    ''' whether the axis row, the axis column and the data block take part, and the copy and
    ''' clipboard branches below read them. The flag values left over from this call stay in module
    ''' state after it returns.
    ''' </summary>
    Public Sub ExportGridSelection(ByVal numero As Integer)
        Dim obj As GallaNor.OggettoDescrittoreClassFromDatabase
        obj = Nothing

#Region " INIZIALIZZA VARIABILI E SCALA LA MSHFLEXGRID"
        Dim mycount As Integer
        Dim k As Integer
        Dim num_maxbp1 As Integer
        Dim num_maxbp2 As Integer
        Dim indice_oggetto_local As Integer
        Dim tmp_int_local As Integer

        ' Counts are breakpoint counts plus one, because the grid's first row and column hold
        ' headers, so cell indices run from 1 to these values.
        indice_oggetto_local = ApplicationState.Calibrations(numero).indice_oggetto
        obj = ApplicationState.Calibrations(numero).OGGETTI_ARRAY(indice_oggetto_local)
        mycount = CType(obj, GallaNor.OggettoDescrittoreClass).Bp2Count + 1
        num_maxbp2 = mycount
        k = CType(obj, GallaNor.OggettoDescrittoreClass).Bp1Count + 1
        num_maxbp1 = k


#End Region


        ' Stays set until the end of the method, across the dialog and all the grid writes, and is
        ' cleared only after RefreshGridSelection.
        ApplicationState.Calibrations(numero).selchange_proibito = True


        ' AllowSorting governs the axis row: it is cleared for equispaced objects, arrays with
        ' shared axes and virtual breakpoints.
        AllowSorting = (Not (CType(obj, GallaNor.OggettoDescrittoreClass).Equispaziato)) And (Not (CType(obj, GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi) And (Not (CType(obj, GallaNor.OggettoDescrittoreClass).BpVirtuali)))
        ' AllowResizing governs the axis column, which exists only for two-dimensional objects
        ' (tipondim = 2) that are also not shared axes.
        AllowResizing = (CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 2) And (Not (CType(obj, GallaNor.OggettoDescrittoreClass).Equispaziato)) And (Not (CType(obj, GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi)) And (Not (CType(obj, GallaNor.OggettoDescrittoreClass).AsseCondiviso)) And (Not (CType(obj, GallaNor.OggettoDescrittoreClass).BpVirtuali))
        'copia non condizionale
        AutoExpand = AllowSorting
        IsDirty = AllowResizing
        ' HasCustomColumns and CanCopyBlock govern the data block, which a shared-axis object does
        ' not move.
        HasCustomColumns = (Not (CType(obj, GallaNor.OggettoDescrittoreClass).AsseCondiviso))
        CanCopyBlock = HasCustomColumns

        ' A value of -1 or less means no target calibration, and every target-dependent step below
        ' is then skipped.
        tmp_int_local = ApplicationState.Calibrations(numero).TargetForExport
        Dim mytmp_int_local2 As Integer
        Dim objsource As GallaNor.OggettoDescrittoreClassFromDatabase
        objsource = Nothing
        Dim mycountsource As Integer
        Dim kSource As Integer
        Dim num_maxbp2_source As Integer
        Dim num_maxbp1_source As Integer
        If (tmp_int_local > -1) Then
            ' The target's grid selection is saved before its cells are overwritten further down.
            BpGridLayout.CalibrationCommands.SaveGridSelection(tmp_int_local)
            mytmp_int_local2 = ApplicationState.Calibrations(tmp_int_local).indice_oggetto
            objsource = ApplicationState.Calibrations(tmp_int_local).OGGETTI_ARRAY(mytmp_int_local2)
            mycountsource = CType(objsource, GallaNor.OggettoDescrittoreClass).Bp2Count + 1
            kSource = CType(objsource, GallaNor.OggettoDescrittoreClass).Bp1Count + 1
            num_maxbp2_source = mycountsource
            num_maxbp1_source = kSource

            ' The target also suppresses selection-change handling while it is written; the flag
            ' is not cleared again in this method.
            ApplicationState.Calibrations(tmp_int_local).selchange_proibito = True


            'effettuo copia condizionale memorizzando
            'PER UNA COPPIA DI TABELLE, LE 3 VARIABILI SOTTOSTANTI, LA PRIMA PER IL GRUPPO ASCISSA, LA 2 PER IL GRUPPO ORDINATA DATI E LA TERZA PER IL GRUPPO TESTA (SE CI SONO ASSI CONDIVISI PER LE ARRAY, E DATI PER LE NON ARRAY)
            CanExportPrimaryRows = (AutoExpand) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).Equispaziato)) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi)) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).BpVirtuali))

            'se anche una sola e' falsa settala falsa
            If (CanExportPrimaryRows = False) Then
                ' AllowSorting already equalled AutoExpand, so after this step it is true only
                ' when both this object and the target allow the axis row.
                AllowSorting = False
            End If

            ' Same narrowing for the axis column: both objects must be two-dimensional and free of
            ' the excluding flags.
            CanExportPrimaryColumns = (IsDirty) And (CType(objsource, GallaNor.OggettoDescrittoreClass).tipondim = 2) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).Equispaziato)) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi)) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).BpVirtuali))
            If (CanExportPrimaryColumns = False) Then
                AllowResizing = False
            End If

            ' For the data block the only extra condition is that the target is not a shared axis
            ' either.
            CanExportSecondary = (HasCustomColumns) And (Not (CType(objsource, GallaNor.OggettoDescrittoreClass).AsseCondiviso))
            If (CanExportSecondary = False) Then
                CanCopyBlock = False
            End If

            ' True only when the target has Vettoreflag set, at least one part can move, and both
            ' objects agree on being a shared axis.
            ExpandOnLoad = (ApplicationState.Calibrations(tmp_int_local).Vettoreflag) And (CanExportPrimaryRows Or CanExportPrimaryColumns Or CanExportSecondary) And (CType(obj, GallaNor.OggettoDescrittoreClass).AsseCondiviso = CType(objsource, GallaNor.OggettoDescrittoreClass).AsseCondiviso)
        Else
            ' Without a target the flags keep the values derived from this object alone.
            ExpandOnLoad = False
        End If

        ' Variable names of descriptor rows 3 and 4 are stored in module state before the export
        ' dialog is shown.
        SelectedNodeKey = CType(obj, GallaNor.OggettoDescrittoreClassFromDatabase).riga(3).VarName
        LastFilterText = CType(obj, GallaNor.OggettoDescrittoreClassFromDatabase).riga(4).VarName

        'ATTIVA FORM FILTRI
        If (My.Forms.FrmExport.ShowDialog(My.Forms.MainForm) <> Windows.Forms.DialogResult.Cancel) Then
            Dim myy As Integer
            Dim myx As Integer

            ' A ColumnCount of zero selects copying into the target editor's grid; any other value
            ' builds clipboard text. A cancelled dialog does neither.
            If (ColumnCount = 0) Then
                If (tmp_int_local > -1) Then 'se esiste una tabella di riferimenti
                    If (CType(obj, GallaNor.OggettoDescrittoreClass).AsseCondiviso) Then
                        If (AllowSorting = True) Then   'se l'array e' bidimensionale o hanno bp OMOGENEI
                            ' Loops run from the target's last index down to 2 so that the last
                            ' cells of both grids line up even when their sizes differ.
                            For l As Integer = num_maxbp1_source To 2 Step -1
                                ' Example: this grid has num_maxbp1 = 5 and the target 7. Then l =
                                ' 7, 6, 5, 4 read columns 5, 4, 3, 2, while l = 3 and 2 give 1 and
                                ' 0, which the clamp raises to 2.
                                myx = num_maxbp1 - (num_maxbp1_source - l)
                                ' The clamp keeps the read inside the data columns, so extra
                                ' leading target cells repeat the first source value.
                                If (myx < 2) Then
                                    myx = 2
                                End If
                                ' Shared-axis objects keep their values in grid row 1, so only
                                ' that row is copied, cell by cell; indices minus one turn the
                                ' 1-based counters into 0-based grid indices.
                                ApplicationState.CalibrationEditors(tmp_int_local).Grid_Filter.SetCelltext(1, l - 1, ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(1, myx - 1), "")
                            Next

                        End If
                    Else
                        ' Arrays with shared axes move only their data block, both dimensions
                        ' aligned from the end as above.
                        If (CType(obj, GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi) Then
                            If (CanCopyBlock = True) Then
                                'qui riempi la griglia degli assi
                                For s As Integer = num_maxbp2_source To 2 Step -1
                                    ' Row index alignment works like the column one: myy =
                                    ' num_maxbp2 - (num_maxbp2_source - s), clamped to 2.
                                    myy = num_maxbp2 - (num_maxbp2_source - s)
                                    If (myy < 2) Then
                                        myy = 2
                                    End If
                                    For l As Integer = num_maxbp1_source To 2 Step -1
                                        myx = num_maxbp1 - (num_maxbp1_source - l)
                                        If (myx < 2) Then
                                            myx = 2
                                        End If
                                        ApplicationState.CalibrationEditors(tmp_int_local).Grid_Filter.SetCelltext(s - 1, l - 1, ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(myy - 1, myx - 1), "")
                                    Next
                                Next
                            End If
                        Else
                            ' The axis row and column are rewritten only when the target is
                            ' neither equispaced nor uses virtual breakpoints; the data block
                            ' below is copied whatever those two flags are.
                            If Not CType(objsource, GallaNor.OggettoDescrittoreClass).Equispaziato And Not CType(objsource, GallaNor.OggettoDescrittoreClass).BpVirtuali Then
                                If ((CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 1) And AllowSorting) Or ((CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 2) And AllowSorting) Then
                                    'qui devo risettare la prima RIGA
                                    For l As Integer = num_maxbp1_source To 2 Step -1
                                        myx = num_maxbp1 - (num_maxbp1_source - l)
                                        If (myx < 2) Then
                                            myx = 2
                                        End If
                                        ApplicationState.CalibrationEditors(tmp_int_local).Grid_Filter.SetCelltext(0, l - 1, ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(0, myx - 1), "")
                                    Next
                                End If
                                ' The axis column (grid column 0) is rewritten only for
                                ' two-dimensional objects when AllowResizing survived the target
                                ' check.
                                If (CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 2) And (AllowResizing = True) Then
                                    'qui devo risettare la prima COLONNA

                                    For s As Integer = num_maxbp2_source To 2 Step -1
                                        myy = num_maxbp2 - (num_maxbp2_source - s)
                                        If (myy < 2) Then
                                            myy = 2
                                        End If
                                        ApplicationState.CalibrationEditors(tmp_int_local).Grid_Filter.SetCelltext(s - 1, 0, ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(myy - 1, 0), "")
                                    Next

                                End If
                            End If


                            ' The data block copy is gated by CanCopyBlock alone.
                            If CanCopyBlock = True Then
                                'qui riempi la griglia degli assi
                                For s As Integer = num_maxbp2_source To 2 Step -1
                                    myy = num_maxbp2 - (num_maxbp2_source - s)
                                    If (myy < 2) Then
                                        myy = 2
                                    End If
                                    For l As Integer = num_maxbp1_source To 2 Step -1
                                        myx = num_maxbp1 - (num_maxbp1_source - l)
                                        If (myx < 2) Then
                                            myx = 2
                                        End If
                                        ApplicationState.CalibrationEditors(tmp_int_local).Grid_Filter.SetCelltext(s - 1, l - 1, ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(myy - 1, myx - 1), "")
                                    Next
                                Next
                            End If
                        End If
                    End If
                End If
            Else

                ' Clipboard text uses tabs between cells and CRLF after each row; no target is
                ' needed here, but the flags may already be narrowed by one.
                Dim myToClipboard As String = ""
                If CType(obj, GallaNor.OggettoDescrittoreClass).AsseCondiviso = True Then
                    If (AllowSorting = True) Then
                        ' Each value in the shared-axis row is followed by a tab, including the
                        ' last, and no line break is added.
                        For myx = 2 To num_maxbp1
                            myToClipboard = myToClipboard & ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(1, myx - 1)
                            myToClipboard = myToClipboard & vbTab
                        Next

                    End If
                Else
                    If CType(obj, GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi = True Then

                        ' Rows 2 to num_maxbp2 are written with tabs only between cells, so each
                        ' line has no trailing tab.
                        If CanCopyBlock = True Then
                            'qui riempi la griglia degli assi
                            For myy = 2 To num_maxbp2

                                For myx = 2 To num_maxbp1
                                    myToClipboard = myToClipboard & ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(myy - 1, myx - 1)
                                    If (myx < num_maxbp1) Then
                                        myToClipboard = myToClipboard & vbTab
                                    End If
                                Next
                                myToClipboard = myToClipboard & vbCrLf
                            Next

                        End If
                    Else
                        Dim tmpbool1 As Boolean

                        Dim tmpbool2 As Boolean
                        ' tmpbool1 says whether the axis row is emitted, which needs tipondim of 1
                        ' or 2 and AllowSorting.
                        tmpbool1 = ((CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 1) And AllowSorting) Or ((CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 2) And AllowSorting)

                        ' tmpbool2 says whether each line starts with its axis-column value, which
                        ' needs a two-dimensional object and AllowResizing.
                        tmpbool2 = (CType(obj, GallaNor.OggettoDescrittoreClass).tipondim = 2) And AllowResizing

                        'qui devo leggere la prima RIGA, se
                        If tmpbool1 = True Then
                            If tmpbool2 = True Then
                                ' A leading tab leaves the corner empty so the axis row lines up
                                ' with the data columns. Example for a 2x2 table: tab X1 tab X2
                                ' CRLF, then Y1 tab A tab B CRLF, then Y2 tab C tab D CRLF.
                                myToClipboard = myToClipboard & vbTab
                            End If
                            For myx = 2 To num_maxbp1
                                myToClipboard = myToClipboard & ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(0, myx - 1)
                                If (myx < num_maxbp1) Then
                                    myToClipboard = myToClipboard & vbTab
                                End If
                            Next
                            myToClipboard = myToClipboard & vbCrLf

                        End If


                        'qui riempi la griglia dei dati
                        For myy = 2 To num_maxbp2
                            ' The row header is taken from grid column 0 of the same row and
                            ' followed by a tab before the data cells.
                            If tmpbool2 = True Then
                                myToClipboard = myToClipboard & ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(myy - 1, 0)
                                myToClipboard = myToClipboard & vbTab
                            End If

                            ' With CanCopyBlock false each line carries only its row header, or is
                            ' empty apart from the CRLF.
                            If CanCopyBlock = True Then

                                For myx = 2 To num_maxbp1
                                    myToClipboard = myToClipboard & ApplicationState.CalibrationEditors(numero).Grid_Filter.GetCelltext(myy - 1, myx - 1)
                                    If (myx < num_maxbp1) Then
                                        myToClipboard = myToClipboard & vbTab
                                    End If

                                Next
                            End If

                            myToClipboard = myToClipboard & vbCrLf
                        Next

                    End If
                End If
                ' The text is handed to SostituisciStringa with "." and the configured decimal
                ' separator before it goes to the clipboard.
                LandaVik.StringModule.SostituisciStringa(myToClipboard, ".", LandaVik.StringModule.SeparatoreDecimali)
                ' Clipboard.SetText replaces the current clipboard contents with plain text.
                System.Windows.Forms.Clipboard.SetText(myToClipboard, TextDataFormat.Text)
            End If
        End If

        ' The target is clamped and its breakpoints re-applied whether the dialog was confirmed or
        ' cancelled; mytmp_int_local2 holds the target's object index, set only in the branch
        ' above.
        If (tmp_int_local > -1) Then
            ClampGridValues(tmp_int_local)
            BpGridLayout.CalibrationCommands.Apply_SettaggioBP(tmp_int_local, mytmp_int_local2, True, False)
        End If


        ' The source grid is refreshed before its selection-change handling is turned back on.
        Call RefreshGridSelection(numero)

        ApplicationState.Calibrations(numero).selchange_proibito = False


    End Sub


#Region "visibilita di roba per editing"


    ''' <summary>
    ''' Sets visibility and enablement of toolbar items BUTTON08, BUTTON09 and BUTTON24 and the
    ''' separator before them, and keeps the colour of cell 0,0 in line with whether the vector data
    ''' still match their default.
    ''' </summary>
    Public Sub UpdateToolbarState(ByVal numero As Integer, ByVal localmodifica As Integer)

        'serve a settare nascosti o meno certi icone nella toolnbar in base al numero di tabella


        Dim blnmodificatoVettoreFag As Boolean

        blnmodificatoVettoreFag = False


        ' Visibility of BUTTON08 and BUTTON09 depends only on the table type through ItemFlags;
        ' enablement is decided below.
        ApplicationState.CalibrationEditors(numero).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON08"), ItemFlags(ApplicationState.Calibrations(numero).BasicCalibrationInfo.TabelType))
        ApplicationState.CalibrationEditors(numero).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON09"), ItemFlags(ApplicationState.Calibrations(numero).BasicCalibrationInfo.TabelType))
        ' When the data match, the cell colour is set to COLORE_VALORI and both buttons are
        ' disabled; otherwise it is set to COLORE_MODIFICHE_G and they are enabled as far as
        ' ItemFlags allows.
        If IsVectorMatchingDefault(numero, localmodifica) = True Then

            If (App.Data.StartupModule.ContentArray.Vettore_colori(numero, 0, 0) <> LandaVik.LorneNex.COLORE_VALORI) Then
                App.Data.StartupModule.ContentArray.Vettore_colori(numero, 0, 0) = LandaVik.LorneNex.COLORE_VALORI
                blnmodificatoVettoreFag = True
            End If
            ' The colour is written into Vettore_colori only when it differs, and
            ' blnmodificatoVettoreFag records that so the grid is repainted once below.
            ApplicationState.CalibrationEditors(numero).SetToolbarItemEnable(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON08"), False)
            ApplicationState.CalibrationEditors(numero).SetToolbarItemEnable(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON09"), False)
        Else
            If (App.Data.StartupModule.ContentArray.Vettore_colori(numero, 0, 0) <> LandaVik.LorneNex.COLORE_MODIFICHE_G) Then
                App.Data.StartupModule.ContentArray.Vettore_colori(numero, 0, 0) = LandaVik.LorneNex.COLORE_MODIFICHE_G
                blnmodificatoVettoreFag = True
            End If
            ' Enablement follows the same ItemFlags value used for visibility.
            ApplicationState.CalibrationEditors(numero).SetToolbarItemEnable(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON08"), ItemFlags(ApplicationState.Calibrations(numero).BasicCalibrationInfo.TabelType))
            ApplicationState.CalibrationEditors(numero).SetToolbarItemEnable(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON09"), ItemFlags(ApplicationState.Calibrations(numero).BasicCalibrationInfo.TabelType))
        End If


        'QUA DEVO INSERIRE ANCHE IL DISEGNO DELL'ICONA CALCOLATRICE, SE visibile
        ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("SEPARATOREMODIFICHE").Visible = _
            ApplicationState.CalibrationEditors(numero).GetToolbarItemVisibility(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON08")) Or _
            ApplicationState.CalibrationEditors(numero).GetToolbarItemVisibility(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON09")) Or _
            ApplicationState.CalibrationEditors(numero).GetToolbarItemVisibility(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON24"))


        'QUA DEVO INSERIRE ANCHE IL DISEGNO DEL FLOPPY DISK TABULATORE, SE VISIBILE
        ApplicationState.CalibrationEditors(numero).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON24"), ApplicationState.CalibrationEditors(numero).MemoDatiPrimaDellaConfermaValidi And ItemFlags(ApplicationState.Calibrations(numero).BasicCalibrationInfo.TabelType))
        ' BUTTON24 needs both valid stored pre-confirmation data and an allowing ItemFlags value.
        ' The separator above is evaluated before this visibility is set, so it reads BUTTON24's
        ' visibility from the previous update.
        ApplicationState.CalibrationEditors(numero).SetToolbarItemEnable(ApplicationState.CalibrationEditors(numero).ToolStripVettore.Items("BUTTON24"), ApplicationState.CalibrationEditors(numero).MemoDatiPrimaDellaConfermaValidi And ItemFlags(ApplicationState.Calibrations(numero).BasicCalibrationInfo.TabelType))

        ' Cell 0,0 is repainted only when its colour was actually changed above.
        If blnmodificatoVettoreFag = True Then
            ApplicationState.CalibrationEditors(numero).Grid_Filter.SetFilteredCellBackColor(0, 0, App.Data.StartupModule.ContentArray.Vettore_colori(numero, 0, 0))

        End If
        ' Reference-menu visibility is updated last, after the toolbar state for this table.
        App.MenuLocalization.MenuLocalizer.UpdateReferenceMenuVisibility(numero)

    End Sub


    ''' <summary>
    ''' Sets GiaLetto on every object of the calibration. OGGETTI_ARRAY is walked from index 1 to
    ''' num_oggetti, so element 0 is not touched and a count of zero or less changes nothing.
    ''' </summary>
    Public Sub MarkAllObjectsRead(ByVal numero As Integer)
        Dim localItemIterator As Integer
        localItemIterator = ApplicationState.Calibrations(numero).num_oggetti
        'mette una flag speciale che fa diventare non editabili tutti i numbered dell'oggetto
        For i As Integer = 1 To localItemIterator
            CType(ApplicationState.Calibrations(numero).OGGETTI_ARRAY(i), GallaNor.OggettoDescrittoreClass).GiaLetto = True
        Next

    End Sub
    ''' <summary>
    ''' Clears GiaLetto on the same 1-based range of objects used by MarkAllObjectsRead.
    ''' </summary>
    Public Sub MarkAllObjectsUnread(ByVal numero As Integer)
        Dim localItemIterator As Integer
        localItemIterator = ApplicationState.Calibrations(numero).num_oggetti
        'mette una flag speciale che fa rendere editabili tutti i numbered in run time
        For i As Integer = 1 To localItemIterator
            CType(ApplicationState.Calibrations(numero).OGGETTI_ARRAY(i), GallaNor.OggettoDescrittoreClass).GiaLetto = False
        Next

    End Sub

#End Region

#Region "aggiorna contenuto riga in base a modifica avvenuta"


    ''' <summary>
    ''' Writes NewValoreDouble into grid cell (x, y) of editor `numero`, where x is the row and y
    ''' the column, formatted with the Format of descriptor row bp2, then updates that cell's
    ''' tooltip.
    ''' </summary>
    Public Sub WriteCellValue(ByVal numero As Integer, ByVal x As Integer, ByVal y As Integer, ByVal NewValoreDouble As Double, ByVal itemnum As Integer, ByVal bp2 As Integer)
        '   aggiorna contenuto nella tabella della riga specificata con o senza lo scalettamento
        Dim mytmpout As Double
        Dim tmpconverted As Double
        Dim tmpconvertedmax As Double
        Dim tmpingmin As ULong
        Dim tmpingmax As ULong
        Dim bitnumfrom0_toconvert As ULong
        Dim bytenum As ULong
        Dim myminformatabella As Double
        Dim mymaxformatabella As Double
        Dim OggettoMax As GallaNor.OggettoDescrittoreClassFromDatabase
        Dim tmpStr As String
        Dim tmpstr1 As String
        Dim tmpstr2 As String

        ' The header corner cell holds no value, so nothing is written and the tooltip is not
        ' updated.
        If x = 0 And y = 0 Then
            Exit Sub
        End If

        OggettoMax = ApplicationState.Calibrations(numero).OGGETTI_ARRAY(itemnum)


        ' For tipoBP 2 the header row and header column show intervals: the cell text is the new
        ' value and the second text is "lower , new]", where lower is the previous breakpoint.
        Select Case CType(OggettoMax, GallaNor.OggettoDescrittoreClass).tipoBP
            Case 2

                If x = 0 Then
                    ' The first visible breakpoint has no predecessor, so its lower bound is the
                    ' minimum from MinMaxIngCalcolato for this scaling, byte size, bit length,
                    ' sign and float setting.
                    If y = GetFirstVisibleBp1Index(numero, itemnum) Then
                        bytenum = 0
                        bitnumfrom0_toconvert = 0
                        GallaNor.EvneZa.MinMaxIngCalcolato(CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Scaling, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).lunghezza_in_bytes.QBit, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).Signed, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).FloatValue, myminformatabella, mymaxformatabella, bytenum, bitnumfrom0_toconvert)
                        mytmpout = myminformatabella
                    Else
                        ' Otherwise the lower bound is the converted value of the preceding
                        ' column, y - 1, as returned by ReadScaledValues.
                        ReadScaledValues(numero, itemnum, x, y - 1, bp2, tmpconverted, tmpconvertedmax, tmpingmin, tmpingmax)
                        mytmpout = tmpconverted
                    End If

                    tmpstr1 = Trim(LandaVik.StringModule.FORMATTA_VALORE(mytmpout, CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Format))
                    tmpstr2 = Trim(LandaVik.StringModule.FORMATTA_VALORE(NewValoreDouble, CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Format))
                    tmpStr = ""
                    ' The interval opens with "[" only at column 1 and with "]" elsewhere.
                    ' Example: lower 10, new 20, column 3 gives "]10 , 20]".
                    If y = 1 Then
                        tmpStr = "["
                    Else
                        tmpStr = "]"
                    End If

                    ApplicationState.CalibrationEditors(numero).Grid_Filter.SetCelltext(x, y, tmpstr2, tmpStr & tmpstr1 & " , " & tmpstr2 & "]")
                    'carica cella temporanea script
                Else
                    If y = 0 Then
                        ' Same interval logic for the header column, with x as the breakpoint
                        ' position and x - 1 as its predecessor.
                        If (x = GetFirstVisibleBp2Index(numero, itemnum)) Then
                            bitnumfrom0_toconvert = 0
                            bytenum = 0
                            GallaNor.EvneZa.MinMaxIngCalcolato(CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Scaling, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).lunghezza_in_bytes.QBit, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).Signed, CType(OggettoMax, GallaNor.OggettoDescrittoreClass).FloatValue, myminformatabella, mymaxformatabella, bitnumfrom0_toconvert, bytenum)
                            mytmpout = myminformatabella

                        Else
                            'se la x ha una coordinata di asse normale
                            ReadScaledValues(numero, itemnum, x - 1, y, bp2, tmpconverted, tmpconvertedmax, tmpingmin, tmpingmax)
                            mytmpout = tmpconverted
                        End If
                        tmpstr1 = Trim(LandaVik.StringModule.FORMATTA_VALORE(mytmpout, CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Format))
                        tmpstr2 = Trim(LandaVik.StringModule.FORMATTA_VALORE(NewValoreDouble, CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Format))
                        'carica cella temporanea script
                        tmpStr = ""
                        ' "[" is used only for row 1 and "]" for every other row.
                        If x = 1 Then
                            tmpStr = "["
                        Else
                            tmpStr = "]"
                        End If
                        ApplicationState.CalibrationEditors(numero).Grid_Filter.SetCelltext(x, y, tmpstr2, tmpStr & tmpstr1 & " , " & tmpstr2 & "]")

                    Else
                        ' Interior cells of a tipoBP 2 object get the plain formatted value and an
                        ' empty second text.
                        ApplicationState.CalibrationEditors(numero).Grid_Filter.SetCelltext(x, y, LandaVik.StringModule.FORMATTA_VALORE(NewValoreDouble, CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Format), "")
                        'carica cella temporanea script
                    End If
                End If
            Case Else
                ' one or two dimensional array, so as to show new values in the BD line of strings
                Dim myformat As String
                myformat = CType(OggettoMax, GallaNor.OggettoDescrittoreClassFromDatabase).riga(bp2).Format
                ' Objects with virtual breakpoints use the integer format "0" for every row except
                ' bp2 = 2.
                If (CType(OggettoMax, GallaNor.OggettoDescrittoreClass).BpVirtuali) And Not (bp2 = 2) Then
                    'il format della lista degli errori deve sempre essere di valori puri
                    myformat = "0"
                End If
                ApplicationState.CalibrationEditors(numero).Grid_Filter.SetCelltext(x, y, LandaVik.StringModule.FORMATTA_VALORE(NewValoreDouble, myformat), "")
                'carica cella temporanea script
        End Select

        OggettoMax = Nothing


        ' The tooltip is refreshed after every write, in all branches.
        Call UpdateCellToolTip(numero, x, y, bp2)

    End Sub


    ''' <summary>
    ''' Returns the number after the first ")-" in the text, or the number at the start of the whole
    ''' text when that marker is absent. Val reads digits up to the first character it cannot parse
    ''' and yields 0 when there is none.
    ''' </summary>
    Public Function ParseTrailingValue(ByVal espression As String) As Double
        If InStr(espression, ")-", CompareMethod.Binary) > 0 Then

            Dim primaposax As Integer
            ' Example: in "(3)-12.5" the marker starts at position 3, so primaposax is 5 and Mid
            ' returns "12.5", giving 12.5.
            primaposax = InStr(espression, ")-", CompareMethod.Binary) + 2
            Return Val(Mid(espression, primaposax, Len(espression) - primaposax + 1))
        Else
            ' No marker: the whole expression goes to Val, so "7.25abc" gives 7.25.
            Return Val(espression)
        End If


    End Function


#End Region

    ''' <summary>
    ''' Fills LocalArrayUsedForConversionFrom with the bytes of one variable read from calibration
    ''' memory at StartingPoint. It returns False as soon as a TryReadCalibrationByte call fails,
    ''' leaving the buffer partly filled, and True otherwise.
    ''' </summary>
    Function ReadRawBytes(ByVal numero As Integer, ByRef OggettoMaxLocal As GallaNor.OggettoDescrittoreClassFromDatabase, ByRef LocalArrayUsedForConversionFrom As Byte(), ByVal StartingPoint As Long) As Boolean

        Dim tempok As Boolean
        Dim itmp As Integer
        Dim itmpFirst As Integer
        Dim itmpLast As Integer
        Dim SignInitial As Integer
        Dim byteToAdd As Byte
        Dim byteToAddOptional As Byte
        Dim boolOkOptional As Boolean

        tempok = False

        ' Type 9 values are bit fields, read through one or two whole bytes.
        If CType(OggettoMaxLocal, GallaNor.OggettoDescrittoreClass).tipo = 9 Then                       '	//this is a bool

            'settata a 0 in modo da evitare che il secondo byte stia giu

#Region "obtaining temporary 16 bit from word located in its position"
            boolOkOptional = TryReadCalibrationByte(numero, StartingPoint, byteToAdd)
            If boolOkOptional = False Then
                ReadRawBytes = False
                Exit Function
            End If

            ' Start bit plus bit count above 8 means the field crosses into the next byte.
            ' Example: start bit 6 with 3 bits gives 9, so the byte at StartingPoint + 1 is read
            ' too.
            If CType(OggettoMaxLocal.byte_inizio.QBit + OggettoMaxLocal.lunghezza_in_bytes.QBit, Byte) > 8 Then
                boolOkOptional = TryReadCalibrationByte(numero, StartingPoint + 1, byteToAddOptional)
                If boolOkOptional = False Then
                    ReadRawBytes = False
                    Exit Function
                End If
            Else
                byteToAddOptional = 0
            End If

#End Region

            ' The two bytes, the first and last bit positions and the negated LSBMSB flag of the
            ' device go to Valore_dei_bit_integer. Only element 0 receives the result, and the
            ' rest of the buffer is left as it was.
            LocalArrayUsedForConversionFrom(0) = GallaNor.MathModule.Valore_dei_bit_integer(byteToAdd, byteToAddOptional, CType(OggettoMaxLocal.byte_inizio.QBit, Byte), CType(OggettoMaxLocal.byte_inizio.QBit + (OggettoMaxLocal.lunghezza_in_bytes.QBit - 1), Byte), Not ApplicationState.Calibrations(numero).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(numero).BasicCalibrationInfo.Devicename).LSBMSB)

        Else                                                                                                        'not a bool

            'reset data


            Select Case GallaNor.MathModule.LimitaIntegerA(4, CType(OggettoMaxLocal, GallaNor.OggettoDescrittoreClass).BytesSingolaVar)
                ' A one-byte variable needs no byte-order handling: the loop runs once with i = 0.
                Case 1

                    itmp = 1
                    itmpFirst = 0
                    itmpLast = 0
                    GoTo fine_assegnazione_estremiloop
            End Select

            ' With LSBMSB set, bytes are stored in the order read, at indices 0 to BytesSingolaVar
            ' - 1.
            If ApplicationState.Calibrations(numero).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(numero).BasicCalibrationInfo.Devicename).LSBMSB = True Then           ''		//swap from value coming from serial, into unique byte, so that it is as lsbmsb as my pc
                itmpFirst = 0
                itmpLast = CType(OggettoMaxLocal, GallaNor.OggettoDescrittoreClass).BytesSingolaVar - 1
                itmp = 1
            Else
                ' Otherwise the order is reversed. Example with 2 bytes: the byte at StartingPoint
                ' goes to index 1 and the one at StartingPoint + 1 to index 0.
                itmpFirst = CType(OggettoMaxLocal, GallaNor.OggettoDescrittoreClass).BytesSingolaVar - 1
                itmpLast = 0
                itmp = -1
            End If

fine_assegnazione_estremiloop:

            ' The buffer is zeroed first, for one-byte values too, so bytes beyond the variable's
            ' size read as 0.
            Array.Clear(LocalArrayUsedForConversionFrom, 0, LocalArrayUsedForConversionFrom.Length)
            SignInitial = -1


#Region "obtaining temporary 16 bit from word located in its position"

            ' SignInitial counts read offsets from 0 upward, while i walks the buffer in the
            ' chosen direction.
            For i As Integer = itmpFirst To itmpLast Step itmp
                SignInitial = SignInitial + 1

                boolOkOptional = TryReadCalibrationByte(numero, StartingPoint + SignInitial, byteToAdd)
                If boolOkOptional = False Then
                    ReadRawBytes = False
                    Exit Function
                End If
                ' Each byte is stored as soon as it is read, which is why a later failed read
                ' leaves earlier bytes in place.
                LocalArrayUsedForConversionFrom(i) = byteToAdd
            Next

#End Region

        End If
        ' Reached only when every read succeeded, on both the bit-field path and the multi-byte
        ' path.
        tempok = True
        ReadRawBytes = tempok

    End Function

End Module
End Namespace
