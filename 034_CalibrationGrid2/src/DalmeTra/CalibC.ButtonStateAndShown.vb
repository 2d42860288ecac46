' Handles clicks on the calibration control's toolbar and menu buttons, and commits a grid cell
' edit when Enter is pressed. Before dispatching a button key to CalibrationCommands, the button's
' highlight is set or toggled, and some buttons are cleared again afterwards so they show as
' pressed only while the command runs. Enter drives a fixed chain: save the grid selection, load
' the cell's edit data, initialise StartupModule.ActiveCalibrationModifier, run its
' Grid_key_filter, and on acceptance copy the modified data back and reapply the BP settings.
' Every step reads and writes the ApplicationState entries selected by myWindowIndex.
Imports TalvaLor
Imports GallaNor
Imports ECTDbClassLibrary
Imports System.Drawing.Printing
Imports System.ComponentModel.Design
Imports App.Data
Imports App.Highlight
Imports App.State
Imports BpGridLayout
Imports CalibrationGrid2
Imports CalibrationViewHelper
Imports FocusHelpers


Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl


#Region " UNMANAGED Region "


    ''<summary>
    ''This function handles the user selection.
    ''</summary>
    ''<remarks>
    ''</remarks>
    Private Sub ApplyButtonSelection(ByVal str_bitmap As String)

        ' An empty key returns before any highlight change or command dispatch.
        If str_bitmap = "" Then Exit Sub

        Select Case str_bitmap

            ' These are exactly the eight keys that ApplyMenuButtonState accepts. Here they return
            ' without touching a highlight or calling HandleToolbarButton.
            Case "BUTTON16", "BUTTON17", "BUTTON18", "BUTTON19", "BUTTON15", "BUTTON32", "BALV", "BALH"
                Exit Sub

            Case Else

                Select Case str_bitmap
                    ' These buttons are highlighted before the command and cleared again at 72.
                    ' The highlight is therefore visible only while HandleToolbarButton runs.
                    Case "BUTTON01", "BUTTON02", "BUTTON03", "BUTTON05", "BUTTON06", "BUTTON07", "BUTTON08", "BUTTON09", "BUTTON24", "BUTTON21" _
                         , "BUTTON26", "BUTTON40"
                        ' enable it
                        HighlightHelper.SetHighlight(ToolStripVettore.Items(str_bitmap))

                    ' These keys toggle on ToolStripOnLine. BUTTON23 is also cleared after
                    ' dispatch at 75, so only BUTTON20 and BUTTON201 keep their toggled state.
                    Case "BUTTON20", "BUTTON201", "BUTTON23"
                        If HighlightHelper.IsCleared(ToolStripOnLine.Items(str_bitmap)) Then
                            HighlightHelper.SetHighlight(ToolStripOnLine.Items(str_bitmap))
                        Else
                            HighlightHelper.ClearHighlight(ToolStripOnLine.Items(str_bitmap))
                        End If


                    Case Else
                        ' Any other key is toggled only if ToolStripVettore holds an item with
                        ' that key. A key with no matching item skips the highlight step but still
                        ' reaches HandleToolbarButton at 67.
                        If ToolStripVettore.Items.ContainsKey(str_bitmap) Then
                            If HighlightHelper.IsCleared(ToolStripVettore.Items(str_bitmap)) Then
                                HighlightHelper.SetHighlight(ToolStripVettore.Items(str_bitmap))
                            Else
                                HighlightHelper.ClearHighlight(ToolStripVettore.Items(str_bitmap))
                            End If
                        End If

                End Select

        End Select

        ' Runs for every non-empty key outside the menu list, after its highlight has been
        ' updated.
        CalibrationCommands.HandleToolbarButton(myWindowIndex, str_bitmap)

        Select Case str_bitmap
            Case "BUTTON01", "BUTTON02", "BUTTON03", "BUTTON05", "BUTTON06", "BUTTON07", "BUTTON08", "BUTTON09", "BUTTON24", "BUTTON21" _
                 , "BUTTON26", "BUTTON40"
                HighlightHelper.ClearHighlight(ToolStripVettore.Items(str_bitmap))

            Case "BUTTON23"
                HighlightHelper.ClearHighlight(ToolStripOnLine.Items(str_bitmap))

        End Select

    End Sub


    ''<summary>
    ''This function handles the user selection.
    ''</summary>
    ''<remarks>
    ''</remarks>
    Private Sub ApplyMenuButtonState(ByVal str_bitmap As String)

        ' This Select is only a filter. Its empty first case lets the eight menu keys through, and
        ' every other key, the empty string included, exits.
        Select Case str_bitmap
            Case "BUTTON16", "BUTTON17", "BUTTON18", "BUTTON19", "BUTTON15", "BUTTON32", "BALV", "BALH"

            Case Else
                Exit Sub
        End Select

        Select Case str_bitmap

            ' BUTTON16 to BUTTON19 are set here and cleared at 114 after HandleToolbarButton2
            ' returns. BUTTON15, BUTTON32, BALV and BALH toggle and keep their new state.
            Case "BUTTON16", "BUTTON17", "BUTTON18", "BUTTON19"
                HighlightHelper.SetHighlight(MenuStrip2d.Items(str_bitmap))

            Case Else
                If HighlightHelper.IsCleared(MenuStrip2d.Items(str_bitmap)) Then
                    HighlightHelper.SetHighlight(MenuStrip2d.Items(str_bitmap))
                Else
                    HighlightHelper.ClearHighlight(MenuStrip2d.Items(str_bitmap))
                End If

        End Select

        CalibrationCommands.HandleToolbarButton2(myWindowIndex, str_bitmap)

        Select Case str_bitmap
            Case "BUTTON16", "BUTTON17", "BUTTON18", "BUTTON19"
                HighlightHelper.ClearHighlight(MenuStrip2d.Items(str_bitmap))
        End Select

    End Sub


    Private Sub OnWindowShown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Writes the edited point for this window's index once the window is shown.
        StripChartHelper.WriteEditedPoint(myWindowIndex)
    End Sub

    ''' <summary>
    ''' An empty handler, so any event attached to it has no effect.
    ''' </summary>
    Private Sub OnNoOp(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
#End Region

#Region " MANAGED REGION "

    ''<summary>
    ''Manages the key press event. In case the enter key pressed the program  finalize the current operation 
    ''</summary>
    ''<param name="sender">object</param>
    ''<param name="e">KeyEventArgs</param>
    Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' The row index comes from the window's calibration state. Zero ends the handler for every
        ' key, Enter included.
        Dim row_index As Integer = ApplicationState.Calibrations(myWindowIndex).indice_oggetto

        If row_index = 0 Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            ' When GetTopLeftPosition returns True, Enter is ignored and the selection is not
            ' saved.
            If ApplicationState.CalibrationEditors(myWindowIndex).Grid_Filter.GetTopLeftPosition() Then Exit Sub
            Dim BasicOggetto As OggettoDescrittoreClassFromDatabase = Nothing

            Dim Value_row As Integer
            Dim Value_column As Integer
            ' These locals start empty or zero and are passed to TryLoadCellEditData, then the
            ' same variables go to Grid_key_filter.
            Dim ConversionObj As New ScaleConverter
            Dim Value As Double
            Dim oldValue As Double
            Dim Value_string As String = ""
            Dim oldValue_string As String = ""
            Dim SI_Unit As String = ""
            Dim BPValuesIndexes As New List(Of GallaNor.EvneZa.GridBPsIndexes)
            Dim Correzione_offset As Double
            Dim correzione_percentuale As Double

            Dim BP1_String As String = ""
            Dim BP2_String As String = ""
            Dim BP_Changed_string As String = ""
            Dim BP1_value_array() As Double = New Double() {}
            Dim oldBP1_String As String = ""
            Dim oldBP2_String As String = ""
            Dim oldBP_Changed_string As String = ""
            Dim BP2_value_array() As Double = New Double() {}


            ' Saves the grid selection before any cell data is loaded. This happens even if the
            ' load below fails.
            Call CalibrationCommands.SaveGridSelection(myWindowIndex)


            ' First Cell Array Row and column selction and data
            If CalibrationCommands.TryLoadCellEditData(myWindowIndex, row_index, BasicOggetto, -1, -1, Value_row, Value_column, ConversionObj, Value, oldValue, Value_string, oldValue_string, SI_Unit, BPValuesIndexes, Correzione_offset, correzione_percentuale,
                                                          BP1_String, BP2_String, BP_Changed_string, BP1_value_array,
                                                          oldBP1_String, oldBP2_String, oldBP_Changed_string, BP2_value_array) Then

                ' The flag stays set for the whole edit. It is reset at 195 whether
                ' Grid_key_filter accepts or rejects the edit.
                ApplicationState.Calibrations(myWindowIndex).selchange_proibito = True ' per evitare il valuechanged
                ' The table-modified value is passed into InizializzaDati and
                ' RecuperaDatiModificati. After an accepted edit, that same variable is stored
                ' back at 189.
                Dim CalibrationRead_as_LSB_MSB As Boolean = ApplicationState.GetTableModified(myWindowIndex)


                ' Along with the calibration state, the modifier gets the first visible BP2 and
                ' BP1 indices for this row, the object's Bp2Count and Bp1Count, and the grid's
                ' minimum, maximum and step size.
                Call StartupModule.ActiveCalibrationModifier.InizializzaDati(myWindowIndex, ApplicationState.Calibrations(myWindowIndex).BasicCalibrationInfo, ApplicationState.Calibrations(myWindowIndex).StepChangedBufferInfo, ApplicationState.Calibrations(myWindowIndex).ECTCommObj, ApplicationState.Calibrations(myWindowIndex).CalibJalvaNoObj, Me, BasicOggetto, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, ApplicationState.Calibrations(myWindowIndex).Calibration_0based_Array, CalibrationRead_as_LSB_MSB, ApplicationState.Calibrations(myWindowIndex).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(myWindowIndex).BasicCalibrationInfo.Devicename).LSBMSB,
                                                                         CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, CalibrationGridModule.GetFirstVisibleBp2Index(myWindowIndex, row_index), CalibrationGridModule.GetFirstVisibleBp1Index(myWindowIndex, row_index), BasicOggetto.Bp2Count, BasicOggetto.Bp1Count, ApplicationState.Calibrations(myWindowIndex).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(myWindowIndex).SessionDataLocalCopy)

                ' The modified data is copied back only when Grid_key_filter returns True. On
                ' False the calibration arrays and the modified flag are left untouched.
                If StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(myWindowIndex).BPsInFaseEditazione, 2, Value_row, Value_column, ConversionObj, Value, oldValue, Value_string, oldValue_string, SI_Unit, BPValuesIndexes, Correzione_offset, correzione_percentuale, BP1_String, BP2_String, BP_Changed_string, BP1_value_array, oldBP1_String, oldBP2_String, oldBP_Changed_string, BP2_value_array, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then


                    'Aggiorna il valore su ogni CellStep_Changed
                    Call StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(myWindowIndex).Calibration_0based_Array, CalibrationRead_as_LSB_MSB, ApplicationState.Calibrations(myWindowIndex).StepChangedBufferInfo)


                    Call ApplicationState.SetTableModified(myWindowIndex, CalibrationRead_as_LSB_MSB)
                    ' Reapplies the BP settings for the edited row once the modified data has been
                    ' copied back.
                    Call CalibrationCommands.Apply_SettaggioBP(myWindowIndex, row_index, True, False)


                End If

                ApplicationState.Calibrations(myWindowIndex).selchange_proibito = False


            End If
            ' Reached on every Enter that passes the checks at 139 and 142, whether or not the
            ' load or the filter succeeded. Focus moves to the correction box only when it is
            ' visible.
            If correzione_assoluta_valore.Visible Then
                FocusUtilities.FocusToolStripTextBox(correzione_assoluta_valore)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
