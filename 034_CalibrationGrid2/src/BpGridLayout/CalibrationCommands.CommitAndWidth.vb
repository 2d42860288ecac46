Imports System.Windows.Forms
Imports ECTDBClassLibrary.dbClass
Imports GallaNor.OggettoDescrittoreClass
Imports GallaNor.DispositivoInfoClassAC
Imports GallaNor.GenericArrayClass
Imports DevComponents.DotNetBar
Imports System.Math
Imports GallaNor.DeviceSpecificClass
Imports DevComponents.AdvTree
Imports App.State
Imports App.Highlight
Imports App.Security
Imports CalibrationGrid2
Imports CalibrationTreeView
Imports DeviceChecks

Namespace BpGridLayout
Partial Module CalibrationCommands

    'Return false solo se chart view fallisce ed in quel caso nn è necessario chiudere la finestra della tabella
    'da chiamare prima della ConfirmProgressiveMemoryMapCalibration
    Public Function TryCommitCalibration(ByVal indiceFinestra As Integer) As Boolean
        If ApplicationState.CalibrationEditors(indiceFinestra).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then Return False
        Dim nodoDatakey As Object = ApplicationState.CalibrationEditors(indiceFinestra).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey
        ' DataKey must be a NodeTag or the cast throws.
        Dim indiceOggetto As Integer = CType(nodoDatakey, CalibrationTreeBuilder.NodeTag).ObjectIndex   'aggiunta per differenziare i nodi dal datakey stesso sfruttandone la proprietà TAG per immagazzinare i dati che servivano
        ' Object index 0 is treated as no entry to commit.
        If indiceOggetto = 0 Then
            Return False
        End If

        If CalibrationGridModule.IsVectorFlagSet(indiceFinestra) = False Then
            Return False
        End If

        Dim DirectoryPersonalizzata As Boolean = False
        Dim ChartalLeastXMode As Boolean = False

        SaveGridSelection(indiceFinestra)

        ' The address check runs only for table type 1; SaveGridSelection has already run even
        ' when the check fails.
        If ApplicationState.Calibrations(indiceFinestra).BasicCalibrationInfo.TabelType = 1 Then
            If AddressRangeChecker.VerifyCalibrationAddress(indiceFinestra,
                                            ApplicationState.Calibrations(indiceFinestra).BasicCalibrationInfo.Devicename,
                                            ApplicationState.Calibrations(indiceFinestra).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex,
                                            ApplicationState.Calibrations(indiceFinestra).BasicCalibrationInfo.CalibrationOpenerFieldContent,
                                            ApplicationState.Calibrations(indiceFinestra).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata,
                                            DirectoryPersonalizzata,
                                            False,
                                            ChartalLeastXMode) = False Then
                Return False
            End If
        End If

        ' Clearing GiaLetto marks the entry to be read again. The array item must be an
        ' OggettoDescrittoreClass or the cast throws.
        CType(ApplicationState.Calibrations(indiceFinestra).OGGETTI_ARRAY(indiceOggetto), GallaNor.OggettoDescrittoreClass).GiaLetto = False

        ' Both highlight states must be read before SyncReferenceCalibrationSelection and
        ' EnterGridCell, since those calls may change them.
        Dim UpArrowIsActive As Boolean = HighlightHelper.IsHighlighted(ApplicationState.CalibrationEditors(indiceFinestra).ToolStripOnLine.Items.Item("BUTTON20"))    'Aggiunta per capire se la One Click RecBuffer è stata chiamata con direzione opposta
        Dim DownArrowIsActive As Boolean = HighlightHelper.IsHighlighted(ApplicationState.CalibrationEditors(indiceFinestra).ToolStripVettore.Items.Item("BUTTON04"))    'aggiunta per capire se la One Click RecBuffer è stata chiamato con direzione opposta

        CalibrationGridModule.SyncReferenceCalibrationSelection(indiceFinestra)
        CalibrationGridModule.EnterGridCell(indiceFinestra, ApplicationState.CalibrationEditors(indiceFinestra).ElencoGruppiEOggettiTreeDEV.SelectedNode, True)

        ' BUTTON20's highlight is compared with its state before EnterGridCell; ToggleAnimation
        ' runs only if that state changed in between.
        If UpArrowIsActive <> HighlightHelper.IsHighlighted(ApplicationState.CalibrationEditors(indiceFinestra).ToolStripOnLine.Items.Item("BUTTON20")) Then
            ToggleAnimation(indiceFinestra)
        End If

        If DownArrowIsActive Then CalibrationGridModule.UpdateToolbarForDevice(indiceFinestra)

        ' The result is not checked; True is returned regardless.
        Apply_SettaggioBP(indiceFinestra, indiceOggetto, True, False)  'in teoria non può mai fallire la chiamato qui se il primo Set ha funzionato

        Return True

    End Function

    Public Sub AdjustMinimumWidth()
        If CalibrationWindowManager.CountNonReferenceWindows() > 0 Then
            ' Width is 350 per non-reference window, e.g. 3 windows give 1050; the current minimum
            ' height is kept.
            My.Forms.MainForm.MinimumSize = New System.Drawing.Size(CalibrationWindowManager.CountNonReferenceWindows() * 350, My.Forms.MainForm.MinimumSize.Height)
        Else
            ' With no such windows the minimum width stays at 350.
            My.Forms.MainForm.MinimumSize = New System.Drawing.Size(350, My.Forms.MainForm.MinimumSize.Height)
        End If
    End Sub

End Module
End Namespace
