' Event handlers for one calibration editor control: Enter-key editing of grid values, menus and
' mouse events on the 2D strip chart, copying and pasting values between selected tree nodes
' through the clipboard, and the save, save-as, print and close menu commands. Almost every
' handler copies myWindowIndex into a local and uses it to index the per-window entries in
' ApplicationState, so that index must be valid before any event fires. Value editing runs in a
' fixed order: save the grid selection, load the cell data, initialise the shared modifier, run
' its key filter, read the changed data back, then re-apply the breakpoint settings. Copy and
' paste walk the tree in the same depth-first order, so copied lines paste back position by
' position.
Imports ECTBaseClassLibrary.ECTBaseClass
Imports GallaNor
Imports GallaNor.EvneZa
Imports Nevron.GraphicsCore
Imports Nevron.Chart.X11
Imports Nevron.Chart.CalendarIntervals
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.Chart.VectorSymbols
Imports Nevron.Chart.TechnicalIndicators
Imports Nevron.Chart.ColoredSymbols
Imports Nevron.Chart.ContourLevels
Imports Nevron.Chart.PointMarkers
Imports Nevron.Chart.Maps
Imports Nevron.Chart.CSHM
Imports Nevron.Chart.PSD
Imports Nevron.Chart.Designers
Imports GallaNor.FillColor.ColorSelector
Imports App.Data
Imports App.Highlight
Imports App.Messages
Imports App.State
Imports BpGridLayout
Imports CalibrationExport
Imports CalibrationGrid2
Imports CalibrationTreeView
Imports CalibrationViewHelper
Imports ChartAnimation
Imports DialogGuard
Imports FocusHelpers

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

#Region "variabili locali + myWindowIndex"
#End Region

#Region " codice fatto cubo x DEV"
    ''' <summary>
    ''' Acts only on Enter. A table index of zero ends the handler before the key is even checked.
    ''' </summary>
    Private Sub HandleValueKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim kk As Integer = myWindowIndex

        Dim Id_Tabella As Integer = ApplicationState.Calibrations(kk).indice_oggetto
        If Id_Tabella = 0 Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            ' When the filter grid's GetTopLeftPosition returns True, the edit is dropped before
            ' the selection is saved or any data is loaded.
            If ApplicationState.CalibrationEditors(kk).Grid_Filter.GetTopLeftPosition() Then Exit Sub

            Dim Oggetto As OggettoDescrittoreClassFromDatabase = Nothing
            Dim ir As Integer
            Dim ic As Integer

            Dim Convertitore As New ScaleConverter

            Dim RANGEMINVISUAL As Double
            Dim RANGEMAXVISUAL As Double

            Dim MIN_DIFF_VET_BP1 As String = ""
            Dim MAX_DIFF_VET_BP1 As String = ""
            Dim DIFF_VET_BP1_PERCENT As String = ""

            Dim ModifBuffer As New List(Of GridBPsIndexes)

            Dim MIN_X_BP2_VET As Double
            Dim MAX_X_BP2_VET As Double

            Dim TESTO_BP2_1 As String = ""
            Dim TESTO_BP2_2 As String = ""
            Dim TESTO_BP2_3 As String = ""
            ' These two arrays start with zero elements rather than as Nothing, so the loader and
            ' the key filter always receive a real array.
            Dim AselX_bp2_init_vet(-1) As Double

            Dim TESTO_BP1_1 As String = ""
            Dim TESTO_BP1_2 As String = ""
            Dim TESTO_BP1_3 As String = ""
            Dim AselY_bp1_init_vet(-1) As Double

            'oggetto to be saved
            Call CalibrationCommands.SaveGridSelection(kk)
            ' Every local declared above goes into TryLoadCellEditData, and the same values then
            ' go on to Grid_key_filter. When loading fails, the modifier is skipped and control
            ' falls through to the focus step.
            If CalibrationCommands.TryLoadCellEditData(kk, Id_Tabella, Oggetto, -1, -1, ir, ic, Convertitore, RANGEMINVISUAL, RANGEMAXVISUAL, MIN_DIFF_VET_BP1, MAX_DIFF_VET_BP1, DIFF_VET_BP1_PERCENT, ModifBuffer, MIN_X_BP2_VET, MAX_X_BP2_VET, TESTO_BP2_1, TESTO_BP2_2, TESTO_BP2_3, AselX_bp2_init_vet, TESTO_BP1_1, TESTO_BP1_2, TESTO_BP1_3, AselY_bp1_init_vet) Then

                ' Selection-change handling is blocked while the modifier is working. It is
                ' cleared after the filter call, whether or not the filter accepted the edit.
                ApplicationState.Calibrations(kk).selchange_proibito = True '12 apr

                ' The modified flag is read here and passed both into the modifier and into
                ' RecuperaDatiModificati. The value that comes back is what SetTableModified
                ' stores.
                Dim isChangedFinestra As Boolean = ApplicationState.GetTableModified(kk)

                ' InizializzaDati must run before Grid_key_filter, because it hands the shared
                ' modifier this window's arrays, the object, the value limits and step, and the
                ' first visible breakpoint indexes.
                StartupModule.ActiveCalibrationModifier.InizializzaDati(kk, ApplicationState.Calibrations(kk).BasicCalibrationInfo, ApplicationState.Calibrations(kk).StepChangedBufferInfo, _
                        ApplicationState.Calibrations(kk).ECTCommObj, ApplicationState.Calibrations(kk).CalibJalvaNoObj, Me, Oggetto, _
                        StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, _
                               ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, _
                               ApplicationState.Calibrations(kk).Calibration_0based_Array,
                    isChangedFinestra, _
                    ApplicationState.Calibrations(kk).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(kk).BasicCalibrationInfo.Devicename).LSBMSB, _
                    CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, _
                    CalibrationGridModule.GetFirstVisibleBp2Index(kk, Id_Tabella), _
                   CalibrationGridModule.GetFirstVisibleBp1Index(kk, Id_Tabella), Oggetto.Bp2Count, Oggetto.Bp1Count, ApplicationState.Calibrations(kk).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(kk).SessionDataLocalCopy)

                ' The three tool-strip text boxes are passed as the sources of the absolute,
                ' percentage and direct input. Only a True result copies the edited data back into
                ' this window.
                If StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(kk).BPsInFaseEditazione, 3, ir, ic, Convertitore, RANGEMINVISUAL, RANGEMAXVISUAL, _
                        MIN_DIFF_VET_BP1, MAX_DIFF_VET_BP1, DIFF_VET_BP1_PERCENT, ModifBuffer, MIN_X_BP2_VET, MAX_X_BP2_VET, _
                          TESTO_BP2_1, TESTO_BP2_2, TESTO_BP2_3, AselX_bp2_init_vet, TESTO_BP1_1, TESTO_BP1_2, TESTO_BP1_3, AselY_bp1_init_vet, _
                          correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then

                    ' Copies the modifier's results back into ContentArray and this window's
                    ' calibration array, and updates the modified flag and the step-change buffer.
                    Call StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(kk).Calibration_0based_Array, _
                                isChangedFinestra, ApplicationState.Calibrations(kk).StepChangedBufferInfo)


                    Call ApplicationState.SetTableModified(kk, isChangedFinestra)

                    ' Re-applies the breakpoint settings for the edited table, using the flags
                    ' True and False.
                    Call CalibrationCommands.Apply_SettaggioBP(kk, Id_Tabella, True, False)
                End If

                ApplicationState.Calibrations(kk).selchange_proibito = False
            End If

            ' This runs on every Enter that got past the earlier checks, even when loading failed.
            If correzione_percentuale_valore.Visible Then Call FocusUtilities.FocusToolStripTextBox(correzione_percentuale_valore)

        End If

    End Sub

    ''' <summary>
    ''' Shows the graph properties dialog modally, then rebuilds this window's strip chart so that
    ''' any changes show. The window index is stored in ApplicationState.RowCount before the dialog
    ''' opens.
    ''' </summary>
    Public Sub ColoriGrafico2d()
        Dim locWindowIndex As Integer
        locWindowIndex = myWindowIndex

        ApplicationState.RowCount = locWindowIndex

        ' The flag is saved and then restored, not reset to False. An outer dialog that had
        ' already set it keeps its value once this one closes.
        Dim old_flag1 = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        Call My.Forms.GraphPropertiesForm.ShowDialog(My.Forms.MainForm)
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = old_flag1

        Call StripChartHelper.BuildStripChart(locWindowIndex)
    End Sub

    'vista 2d
    Private Sub HandleMenuButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Buttons 16 to 19 are checked in order, and the first one that is highlighted gets
        ' selected. When none is highlighted, nothing happens.
        Dim oggg As ToolStripItem = MenuStrip2d.Items("BUTTON16")
        If HighlightHelper.IsHighlighted(oggg) Then
            oggg = MenuStrip2d.Items("BUTTON16")
            Call FocusUtilities.SelectToolStripItem(oggg)
        Else
            oggg = MenuStrip2d.Items("BUTTON17")
            If HighlightHelper.IsHighlighted(oggg) Then
                oggg = MenuStrip2d.Items("BUTTON17")
                Call FocusUtilities.SelectToolStripItem(oggg)
            Else
                oggg = MenuStrip2d.Items("BUTTON18")
                If HighlightHelper.IsHighlighted(oggg) Then
                    oggg = MenuStrip2d.Items("BUTTON18")
                    Call FocusUtilities.SelectToolStripItem(oggg)
                Else
                    oggg = MenuStrip2d.Items("BUTTON19")
                    If HighlightHelper.IsHighlighted(oggg) Then
                        oggg = MenuStrip2d.Items("BUTTON19")
                        Call FocusUtilities.SelectToolStripItem(oggg)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ResetGraphDataPoint(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim kk As Integer
        kk = myWindowIndex

        Dim Id_Tabella As Integer = ApplicationState.Calibrations(kk).indice_oggetto
        If Id_Tabella = 0 Then Exit Sub
        ' Marks the last X value for the current table's strip channel with "no". If no table is
        ' selected (index zero), nothing is changed.
        ApplicationState.Calibrations(kk).LastDatoX_Graph(ChartAnimator.GetStripChannelIndex(kk, Id_Tabella)) = "no"

    End Sub

    Private Sub ForwardGraphMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim indice_finestra = myWindowIndex
        ' Passes the full mouse event arguments to OnStripMouseDown for this window.
        Call StripChartHelper.OnStripMouseDown(indice_finestra, e)
    End Sub

    Private Sub ForwardGraphMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim indice_finestra = myWindowIndex
        ' Only the mouse button is passed on, not the position.
        Call StripChartHelper.SelectNearestPoint(indice_finestra, e.Button)
    End Sub

#End Region

    Private Sub HandleWindowRefresh2(ByVal sender As Object, ByVal e As System.EventArgs) Handles note_su_tabella_GO.Click
        Dim kk As Integer
        kk = myWindowIndex
        ' Opens the notes of this window's table for external editing.
        Call CalibrationCommands.EditNotesExternally(kk)
    End Sub

#Region "COPIA E INCOLLA"

    ''' <summary>
    ''' Only the first root node and its descendants are searched. With an empty tree, the list
    ''' stays empty and the clipboard call still runs.
    ''' </summary>
    Public Sub COPIA_oggetto_DEV(ByVal finestra_locale As Integer)

        ' See if there is at least one node
        Dim listVetValues As New List(Of String)
        If ApplicationState.CalibrationEditors(finestra_locale).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            Call CollectSelectedValueNames(finestra_locale, ApplicationState.CalibrationEditors(finestra_locale).ElencoGruppiEOggettiTreeDEV.Nodes(0), listVetValues)
        End If
        Call GeneralUtilities.CopyLinesToClipboard(listVetValues.ToArray, vbCrLf)
    End Sub

    ''' <summary>
    ''' A depth-first walk in which IP is shared ByRef across all levels, so each selected Object
    ''' node with an ObjectId above zero takes the next value. Example: with two values and three
    ''' such nodes, the first two are written, IP reaches 2 and the loop at that level stops.
    ''' </summary>
    Public Sub IncollaRicorsivo_DEV(ByVal finestra_locale As Integer, ByVal parentnode As DevComponents.AdvTree.Node, ByVal values() As String, ByRef IP As Integer)

        Dim node As DevComponents.AdvTree.Node

        For Each node In parentnode.Nodes
            If node.IsSelected Then 'modificare il valore dell'oggetto selezionato leggendolo dal buffer 

                ' The DataKey is cast to NodeTag for every selected node. Selected nodes of any
                ' other kind consume no value.
                Select Case CType(node.DataKey, CalibrationTreeBuilder.NodeTag).Kind
                    Case CalibrationTreeBuilder.NodeKind.[Object]

                        Dim idOggetto As Integer = CType(node.DataKey, CalibrationTreeBuilder.NodeTag).ObjectId
                        If idOggetto > 0 Then
                            If values.Length > IP Then
                                ' Writes the value under "cvalue" for the object, with the flags
                                ' True and False.
                                Call CalibrationGridModule.WriteObjectCalibration(finestra_locale, idOggetto, node, "cvalue", True, values(IP), False)
                            Else

                            End If
                            ' IP advances even when no value was left to write.
                            IP += 1


                        End If

                End Select
                ' Ends only the current level. The callers' loops go on, but no further values are
                ' written because IP is past the end.
                If values.Length <= IP Then Exit For
            End If
            ' Children are visited after their parent, including children of selected nodes. This
            ' matches the order the copy command uses.
            Call IncollaRicorsivo_DEV(finestra_locale, node, values, IP)

        Next

    End Sub
    Public Sub INCOLLA_oggetto_DEV(ByVal finestra_locale As Integer)
        Dim IP As Integer = 0

        ' The clipboard text is split on CRLF, the same separator the copy command joins with.
        Dim values() As String = GeneralUtilities.SplitClipboardText(vbCrLf)
        If values.Length < 1 Then Exit Sub

        If ApplicationState.CalibrationEditors(finestra_locale).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            Call IncollaRicorsivo_DEV(finestra_locale, ApplicationState.CalibrationEditors(finestra_locale).ElencoGruppiEOggettiTreeDEV.Nodes(0), values, IP)
        End If

        Dim kk As Integer
        Dim controlObject As Integer

        Dim Oggetto_loc As New OggettoDescrittoreClassFromDatabase

        ' The checksum is read into a new object and then shown. This also happens when the tree
        ' is empty. Here kk is not the window index; it only carries a value from ReadChecksum to
        ' ShowChecksumLabel.
        Call CalibrationGridModule.ReadChecksum(finestra_locale, Oggetto_loc, controlObject, kk, False)

        Call CalibrationGridModule.ShowChecksumLabel(finestra_locale, Oggetto_loc, kk)


    End Sub
#End Region

#Region "menu"

    ''' <summary>
    ''' Saves the table to its current file path. Tables of type 1 are skipped, and nothing happens
    ''' when CollectNonEditableItems sets DoNothing.
    ''' </summary>
    Private Sub HandleLoadTableFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles Savetofilemenu2.Click
        Dim kk As Integer
        kk = myWindowIndex

        If ApplicationState.Calibrations(kk).BasicCalibrationInfo.TabelType = 1 Then Exit Sub

        Dim DoNothing As Boolean

        Dim ok_to_savechanges As Boolean = CalibrationGridModule.CollectNonEditableItems(kk, True, DoNothing)
        If DoNothing Then Exit Sub

        ' Stays True for the whole prompt-and-save sequence and is cleared afterwards, whether or
        ' not the user agreed to overwrite.
        CalibrationGridModule.IsDownloadInProgress = True

        Dim flagUserMulch As Boolean
        flagUserMulch = False

        Dim msgRes2 As MsgBoxResult

        ' An existing file is overwritten only after the user answers Yes to database message 25,
        ' which shows the path. A missing file is written without asking.
        If IO.File.Exists(ApplicationState.Calibrations(kk).file_tabella) Then
            Dim extr_Str() As String = {vbCrLf & ApplicationState.Calibrations(kk).file_tabella}
            msgRes2 = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 25, extr_Str)
            If msgRes2 = MsgBoxResult.Yes Then flagUserMulch = True
        Else
            flagUserMulch = True
        End If

        Dim ok_to_write_file As Boolean
        If flagUserMulch Then Call CalibrationGridModule.SaveCalibrationTable(kk, ApplicationState.Calibrations(kk).file_tabella, False, ok_to_write_file)

        CalibrationGridModule.IsDownloadInProgress = False

    End Sub

    ''' <summary>
    ''' Runs the same non-editable-items check as the plain save, then hands the choice of path to
    ''' SaveCalibrationAs.
    ''' </summary>
    Private Sub HandleRecalculateClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Savetofileasmenu2.Click
        Dim kk As Integer
        kk = myWindowIndex

        Dim DoNothing As Boolean
        Dim ok_to_savechanges As Boolean = CalibrationGridModule.CollectNonEditableItems(kk, True, DoNothing)
        If DoNothing Then Exit Sub

        Dim ok_file As Boolean

        Call CalibrationGridModule.SaveCalibrationAs(kk, False, ok_file)

    End Sub

    ''' <summary>
    ''' The printer-setup menu item is wired to this handler, which has an empty body.
    ''' </summary>
    Private Sub HandleNoOp(ByVal sender As Object, ByVal e As System.EventArgs) Handles Printersetupmenu2.Click
    End Sub

    Private Sub ClearObjectStatus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Printmenu2.Click
        ' Opens the print dialog for this window, passing an empty string.
        Call CalibrationReportWriter.ShowPrintDialog(myWindowIndex, "")

    End Sub

    Private Sub HandleRefreshAfterUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Closemenu2.Click

        Dim kk As Integer
        kk = myWindowIndex

        Dim flagUserMulch As Boolean
        ' The flag goes in as False, since it has just been declared. Afterwards all loaded forms
        ' and then the main form are refreshed.
        Call CalibrationCommands.SetSpin_Pronta(kk, flagUserMulch, False)
        CalibrationCommands.RefreshLoadedForms()
        My.Forms.MainForm.Refresh()

    End Sub

#End Region

End Class
End Namespace
