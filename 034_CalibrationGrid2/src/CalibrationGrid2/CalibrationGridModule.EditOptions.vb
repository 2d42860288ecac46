' Loads the calibration object behind a selected tree node into the editor for one device, then
' sets up the editing controls to match. Index i selects both ApplicationState.DeviceSessions(i)
' and ApplicationState.CalibrationEditors(i), and the object index taken from the node tag picks a
' descriptor in that session's OGGETTI_ARRAY. EnterGridCell lays out the panels and dispatches on
' the descriptor's tipo to a loader. For tipondim 1 or 2 it then positions the current cell,
' computes edit parameters and calls LoadIncrementSettings and UpdateEditOptionsVisibility. The
' session flag Dentro_Grid_EnterCell blocks nested entry while loading, and RefreshGridSelection
' raises selchange_proibito around a comparison recolouring.
Imports DevComponents.AdvTree
Imports App.State
Imports App.Data
Imports DeviceHelpers
Imports FocusHelpers
Imports CalibrationTreeView

Namespace CalibrationGrid2
    Partial Friend Module CalibrationGridModule

        ''' <summary>
        ''' The inode DataKey must hold a CalibrationTreeBuilder.NodeTag. forza_doppio_calib reaches
        ''' only the per-type loaders in the Select Case; the write path for tipo 1, 6, 9 and so on
        ''' ignores it.
        ''' </summary>
        Public Sub EnterGridCell(ByVal i As Integer, ByVal inode As Node, Optional ByVal forza_doppio_calib As Boolean = False)

            Dim cvalue As Integer
            Dim couttemp As Integer
            Dim paramsTypeConfidential As Integer = -1
            Dim tipo As Integer
            Dim tipo_n_cifre_dec As Byte
            Dim risp As String

            ' Re-entry guard. The flag is set below, before any layout or loading work, so a call
            ' made while it is set returns at once with no effect.
            If ApplicationState.DeviceSessions(i).Dentro_Grid_EnterCell Then Exit Sub

            ' Only nodes whose tag Tipo is 0 are handled. Both early exits come before the flag is
            ' set, so nothing needs resetting.
            If CType(inode.DataKey, CalibrationTreeBuilder.NodeTag).Tipo <> 0 Then Exit Sub
            ' paramsTypeConfidential starts at -1 just above, so this branch always runs and the
            ' object index always comes from the node tag.
            If paramsTypeConfidential = -1 Then
                paramsTypeConfidential = CType(inode.DataKey, CalibrationTreeBuilder.NodeTag).indice_oggetto
            End If

            ' The edit-point setting is re-read only when the selected object differs from the one
            ' stored in the session. Selecting the same object again skips the read.
            If ApplicationState.DeviceSessions(i).indice_oggetto <> paramsTypeConfidential Then
                risp = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "Editor_Dynamic_Edit_Point", "Enabled", False)
                ' "1" enables and "0" disables. Any other value, such as a blank or corrupt entry,
                ' disables the feature and writes "0" back, so the next read finds a valid value.
                If risp = "1" Then
                    EditPointEnabled = True
                ElseIf risp = "0" Then
                    EditPointEnabled = False
                Else
                    EditPointEnabled = False
                    StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "Editor_Dynamic_Edit_Point", "Enabled", "0", False, False)
                End If
                ApplicationState.DeviceSessions(i).indice_oggetto = paramsTypeConfidential
            End If

            ' tipo chooses the loader below. tipondim decides whether the cell positioning and
            ' edit-parameter setup at the end runs.
            tipo = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential), GallaNor.OggettoDescrittoreClass).tipo
            tipo_n_cifre_dec = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential), GallaNor.OggettoDescrittoreClass).tipondim


            ApplicationState.DeviceSessions(i).Dentro_Grid_EnterCell = True

            ' GPaneltop is held in twips and converted to pixels for this editor before it is
            ' applied to Grid_Filter.
            ApplicationState.CalibrationEditors(i).Grid_Filter.Top = IxneLor.FormAndControlModule.TwipsToPixelsY(ApplicationState.CalibrationEditors(i), ApplicationState.DeviceSessions(i).GPaneltop)

            UpdateEditControlsVisibility(i, paramsTypeConfidential)

            ' A shared-axis object collapses the vector row to height 0. Otherwise the row is 25
            ' scaled by ScaleY when the object is an array with shared axes; with ScaleY 1.5 that
            ' gives 37.5, and 0 in every other case.
            If DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential), GallaNor.OggettoDescrittoreClass).AsseCondiviso Then

                SetBp3dLabel(i, False, "", "")

                ApplicationState.CalibrationEditors(i).LayOutVettore.RowStyles(0).Height = 0

                ApplicationState.CalibrationEditors(i).LayOutVettore.Refresh()


            Else

                SetBp3dLabel(i, False, "", "")

                If DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential), GallaNor.OggettoDescrittoreClass).ArrayConAssiCondivisi Then

                    ApplicationState.CalibrationEditors(i).LayOutVettore.RowStyles(0).Height = 25 * ApplicationState.ScaleY
                Else
                    ApplicationState.CalibrationEditors(i).LayOutVettore.RowStyles(0).Height = 0 * ApplicationState.ScaleY
                End If
                ApplicationState.CalibrationEditors(i).LayOutVettore.Refresh()

            End If


            ' Before any loader runs, the first row and column of Grid_layout are collapsed and
            ' the two vector toolbar buttons are hidden, whatever the type.
            ApplicationState.CalibrationEditors(i).Grid_layout.RowStyles(0).Height = 0
            ApplicationState.CalibrationEditors(i).Grid_layout.ColumnStyles(0).Width = 0
            ApplicationState.CalibrationEditors(i).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(i).ToolStripVettore.Items("BUTTON26"), False)
            ApplicationState.CalibrationEditors(i).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(i).ToolStripVettore.Items("BUTTON40"), False)

            Select Case tipo
                ' These types are written through WriteObjectCalibration rather than loaded into
                ' Grid_New, and focus is not moved. When ReferenceCalibrationType is set, nothing
                ' at all happens for them here.
                Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, 22, 23, 24, 25, 26, 27, 28, 29, 30
                    If Not ApplicationState.DeviceSessions(i).ReferenceCalibrationType Then
                        ' If the vector flag is on, the array view is switched off and the export
                        ' targets are refreshed before the write.
                        If IsVectorFlagSet(i) Then
                            SetArrayCalibrationView(i, False)
                            RefreshExportTargets()
                        End If

                        WriteObjectCalibration(i, paramsTypeConfidential, inode, "cvalue", False, "", False)


                        ' ReadChecksum gets a newly created descriptor along with cvalue and
                        ' couttemp. ShowChecksumLabel then displays using that same descriptor and
                        ' couttemp.
                        Dim cIno As New GallaNor.OggettoDescrittoreClassFromDatabase
                        ReadChecksum(i, cIno, cvalue, couttemp, False)
                        ShowChecksumLabel(i, cIno, couttemp)

                    End If
                ' Every remaining listed type has its own loader that takes forza_doppio_calib,
                ' followed by focus on Grid_New. A tipo missing from every case loads nothing, and
                ' processing continues with the tipondim check.
                Case 7
                    LoadObjectIntoGrid2(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 8
                    LoadObjectGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 2
                    LoadCalibrationTable(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 3
                    LoadObjectIntoGrid5(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 4
                    InitializeAnimationGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 5
                    PopulateGridForObject(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 60
                    LoadObjectIntoGrid4(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 61
                    LoadObjectIntoGridByReading(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 67
                    LoadCalibrationGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 68
                    LoadTwoAxisTable(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 62
                    PopulateObjectGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 63
                    LoadCalibrationGrid2(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 64
                    BuildCalibrationGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 65
                    LoadCalibrationTable2(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 72
                    ShowVectorCalibration(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 73
                    LoadObjectIntoGrid3(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 74
                    PopulateCalibrationGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
                Case 75
                    LoadObjectIntoGrid(i, paramsTypeConfidential, forza_doppio_calib)
                    FocusUtilities.FocusDataGridView(ApplicationState.CalibrationEditors(i).Grid_New)
            End Select

            ' Only descriptors with tipondim 1 or 2 get a positioned current cell, increment setup
            ' and edit-options visibility. The current cell is placed at the first visible bp2 and
            ' bp1 indices of the object.
            If tipo_n_cifre_dec = 1 OrElse tipo_n_cifre_dec = 2 Then
                Dim tempId As Integer = GetFirstVisibleBp2Index(i, paramsTypeConfidential)
                Dim tempMinId As Integer = GetFirstVisibleBp1Index(i, paramsTypeConfidential)
                ApplicationState.CalibrationEditors(i).Grid_Filter.SetCurrentCellCoordinates(paramsTypeConfidential, tempId, tempMinId)
                ' Clearing the flag here, before the refresh calls, means EnterGridCell is no
                ' longer blocked while they run.
                ApplicationState.DeviceSessions(i).Dentro_Grid_EnterCell = False

                UpdateCorrectionDisplay(i)
                RefreshExportTargets()
                ResetInputFields(i)

                ' The row is chosen by GetDimensionKind from the same first visible indices. Its
                ' Scaling, MinEdit, MaxEdit and Format feed CalcolaParametriBasePerModifiche,
                ' which runs before LoadIncrementSettings reads the descriptor's increment fields.
                Dim indiceRiga As Integer = GetDimensionKind(i, paramsTypeConfidential, GetFirstVisibleBp2Index(i, paramsTypeConfidential), GetFirstVisibleBp1Index(i, paramsTypeConfidential))
                DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential), GallaNor.OggettoDescrittoreClass).CalcolaParametriBasePerModifiche(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential).riga(indiceRiga).Scaling, DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential).riga(indiceRiga), GallaNor.RigaClass).MinEdit, DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential).riga(indiceRiga), GallaNor.RigaClass).MaxEdit, DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(paramsTypeConfidential).riga(indiceRiga), GallaNor.RigaClass).Format)
                LoadIncrementSettings(i, paramsTypeConfidential)

                UpdateEditOptionsVisibility(i)


            End If

            ' Cleared again so the guard is released on every path that got past the early exits,
            ' including types that skip the tipondim block.
            ApplicationState.DeviceSessions(i).Dentro_Grid_EnterCell = False
        End Sub
        ''' <summary>
        ''' Copies the descriptor's increment fields into the editor's four numeric inputs. The Abs
        ''' and Perc check boxes are set as opposites from PercentChange, so exactly one of them is
        ''' checked.
        ''' </summary>
        Public Sub LoadIncrementSettings(ByVal i As Integer, ByVal indice As Integer)

            ApplicationState.CalibrationEditors(i).AbsCheckBox.Checked = Not DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).PercentChange
            ApplicationState.CalibrationEditors(i).PercCheckBox.Checked = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).PercentChange

            ' For each input, the step and the lower bound are both the minimum increment, so the
            ' user cannot go below one step. The value is the descriptor's base or shift
            ' increment.
            ApplicationState.CalibrationEditors(i).AbsIncDI.Value = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoIngBase
            ApplicationState.CalibrationEditors(i).AbsIncDI.Increment = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoIngMinimo
            ApplicationState.CalibrationEditors(i).AbsIncDI.MinValue = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoIngMinimo
            ' Shows up to four decimals with no trailing zeros: 0.25 displays as "0.25" and 2.0
            ' displays as "2".
            DirectCast(ApplicationState.CalibrationEditors(i).AbsIncDI, DevComponents.Editors.NumericInputBase).DisplayFormat = "0.####"

            ApplicationState.CalibrationEditors(i).AbsShiftIncDI.Value = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoIngShift
            ApplicationState.CalibrationEditors(i).AbsShiftIncDI.Increment = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoIngMinimo
            ApplicationState.CalibrationEditors(i).AbsShiftIncDI.MinValue = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoIngMinimo
            DirectCast(ApplicationState.CalibrationEditors(i).AbsShiftIncDI, DevComponents.Editors.NumericInputBase).DisplayFormat = "0.####"

            ApplicationState.CalibrationEditors(i).PercDI.Value = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoPercBase
            ApplicationState.CalibrationEditors(i).PercDI.Increment = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoPercMinimo
            ApplicationState.CalibrationEditors(i).PercDI.MinValue = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoPercMinimo
            ' The percentage inputs are capped at 100. The absolute inputs get no upper bound
            ' here.
            ApplicationState.CalibrationEditors(i).PercDI.MaxValue = 100
            DirectCast(ApplicationState.CalibrationEditors(i).PercDI, DevComponents.Editors.NumericInputBase).DisplayFormat = "0.####"

            ApplicationState.CalibrationEditors(i).PercShiftDI.Value = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoPercShift
            ApplicationState.CalibrationEditors(i).PercShiftDI.Increment = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoPercMinimo
            ApplicationState.CalibrationEditors(i).PercShiftDI.MinValue = DirectCast(ApplicationState.DeviceSessions(i).OGGETTI_ARRAY(indice), GallaNor.OggettoDescrittoreClass).IncrementoPercMinimo
            ApplicationState.CalibrationEditors(i).PercShiftDI.MaxValue = 100
            DirectCast(ApplicationState.CalibrationEditors(i).PercShiftDI, DevComponents.Editors.NumericInputBase).DisplayFormat = "0.####"
        End Sub
        ''' <summary>
        ''' Shows and expands the edit-options panel only when the setting is exactly 1. An empty
        ''' setting counts as 0.
        ''' </summary>
        Public Sub UpdateEditOptionsVisibility(ByVal i As Integer)
            Dim showOptions As Integer = 0
            Try
                Dim strValue As String
                strValue = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "Editor", "EditOptionsVisible", False)
                If strValue = "" Then
                    showOptions = 0
                Else
                    ' A value that CInt cannot convert throws. The error message is logged and
                    ' showOptions stays 0, so the panel ends up hidden.
                    showOptions = CInt(strValue)
                End If
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

            ' Any value other than 1, including 0 or 2, hides the panel and collapses the
            ' splitter.
            If showOptions = 1 Then
                ApplicationState.CalibrationEditors(i).GridExpandableSplitter.ExpandableControl.Visible = True
                ApplicationState.CalibrationEditors(i).GridExpandableSplitter.Expanded = True
            Else
                ApplicationState.CalibrationEditors(i).GridExpandableSplitter.ExpandableControl.Visible = False
                ApplicationState.CalibrationEditors(i).GridExpandableSplitter.Expanded = False
            End If
        End Sub
        ''' <summary>
        ''' selchange_proibito is raised for the duration of ColorizeComparison and lowered
        ''' afterwards. The cambiato result is not used.
        ''' </summary>
        Public Sub RefreshGridSelection(ByVal i As Integer)
            ApplicationState.DeviceSessions(i).selchange_proibito = True
            Dim cambiato As Boolean
            ColorizeComparison(i, True, cambiato, False)
            ApplicationState.DeviceSessions(i).selchange_proibito = False
        End Sub

    End Module
End Namespace
