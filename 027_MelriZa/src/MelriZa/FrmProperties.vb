' Pushes the edits made on this properties form into the selected controls of the active
' calibration window, then re-places, reconfigures and refreshes those controls. It also keeps the
' form's tab choice in step with the display state. Apply_gen works in a fixed order: grid values
' go into the control, the window is updated, slots are reset and selected pots and gauges are
' re-placed, the property pages are rebuilt, the display is optionally hidden, addresses are
' resolved while a tooltip is shown, and the window is refreshed. RefreshSelectedControls repeats
' only the pot re-placement after hiding the display. The tab handler records the chosen page name
' unless the display manager is busy.
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Math
Imports VallaLin
Imports System.Data.SqlClient
Imports System.ComponentModel.Design
Imports MelriZa
Imports TalvaLor
Imports DevComponents.Instrumentation
Imports LandaVik
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports AppState
Imports App.Devices
Imports App.Calibration
Imports ControlConfiguration
Imports DeviceLink
Imports BitSequenceConversion
Imports DisplayControl

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm
    ''' <summary>
    ''' closethewindow decides whether the display is hidden midway. Every step reads the active
    ''' window index afresh through GetActiveWindowIndex.
    ''' </summary>
    Public Sub Apply_gen(ByVal closethewindow As Boolean)
        ' The edited properties must be pushed into the control and the window updated before the
        ' selected controls are re-placed. The grids give up the focus first: under Mono a choice in
        ' a list cell stays in its editor until the grid is left, and a page rebuilt below must not
        ' hold the focus.
        Prop.Select()
        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())
        Verifica_Se_Controdamodificare_is_cambiato_e_Aggiorna_finestra(CalibrationWindowLoader.GetActiveWindowIndex())
        Dim oCtrlCmc As CtrlWinClass

        ' Slots are cleared once before the loop, so PlaceControl below fills them again in the
        ' cache's enumeration order.
        DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).ResetControlSlots()
        For Each oCtrlCmc In DisplayState.ControlCache(CalibrationWindowLoader.GetActiveWindowIndex()).Values
            ' Only controls that are both updatable and selected are handled here. Types other
            ' than pot and gauge fall through the Select Case untouched.
            If oCtrlCmc.CtrlAggiornabile = True And oCtrlCmc.Selected = True Then
                Select Case oCtrlCmc.tipo
                    Case CtrlTypeEnum.CTRL_TIPO_POT
                        ' A pot is re-placed only when SetCurrentDtb returns True and more than
                        ' one control is selected. With a single selection the control keeps its
                        ' current place.
                        If DisplayState.FormStates(oCtrlCmc.windowIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, oCtrlCmc.DbMisCompleto_get(), MdiController.DeviceXmlStore) Then
                            If DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).CountSelected() > 1 Then
                                DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).PlaceControl(True, oCtrlCmc, -1, False, True, True, False)
                            End If
                        End If
                        ' The range is configured for every updatable selected pot, whether or not
                        ' it was re-placed above.
                        DeviceLinkModule.ConfigurePotRange(CalibrationWindowLoader.GetActiveWindowIndex(), oCtrlCmc)
                    Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                        If DisplayState.FormStates(oCtrlCmc.windowIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, oCtrlCmc.DbMisCompleto_get(), MdiController.DeviceXmlStore) Then
                            If DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).CountSelected() > 1 Then
                                DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).PlaceControl(True, oCtrlCmc, -1, False, True, True, False)
                            End If
                        End If
                        ' Gauge ticks are recomputed for every updatable selected gauge,
                        ' independent of the placement branch.
                        BitSequenceHelper.ComputeGaugeTicks(CalibrationWindowLoader.GetActiveWindowIndex(), oCtrlCmc)
                End Select
            End If
        Next

        ' The pages are rebuilt only after all placement is done, so they show the values the
        ' controls now hold.
        Ridefinisci_properties_da_controdamodificare(CalibrationWindowLoader.GetActiveWindowIndex(), False)
        DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).UpdateStatusItems()

        ' Hiding comes before address resolution, so the remaining steps still run when the window
        ' is closed.
        If closethewindow Then DisplayWindowManager.HideDisplay(True)

        ' These receive the results of ResolveControlAddresses and are reused across loop
        ' iterations.
        Dim resolvedAddress As Integer
        Dim resolvedSize As Integer
        ' The tooltip flag also picks which slot of VariableDesignedSize and CustomSize is read
        ' and written below.
        If DisplayState.IsTooltipShown Then
            For Each oCtrlCmc In DisplayState.ControlCache(CalibrationWindowLoader.GetActiveWindowIndex()).Values
                If oCtrlCmc.CtrlAggiornabile = True And oCtrlCmc.Selected = True Then
                    Dim Dbname As String = oCtrlCmc.DbMisBasePuro_get
                    If Dbname <> "" Then
                        ' The address type changes only when the base name is non-empty and
                        ' exactly one control is selected in that control's window. Otherwise only
                        ' the resolution after the If runs.
                        If DisplayState.DisplayForms(oCtrlCmc.windowIndex).CountSelected() = 1 Then
                            ' For controls that are not memory controls, ElfOriented on the first
                            ' server node decides the address type: iogeco when True, Modbus when
                            ' False.
                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Dbname).ElfOriented Then
                                Select Case oCtrlCmc.tipo

                                    Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                                        ' Row 3 of the general grid, in the value column, supplies
                                        ' the display mode passed to CalcolaIndirizzoASize.
                                        Dim Modo_visualizzazione As String = GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value
                                        ' Both sizes are saved before the recalculation and
                                        ' written back after it. Whatever CalcolaIndirizzoASize
                                        ' sets for them is therefore undone, and the user's sizes
                                        ' survive.
                                        Dim OldDesignedSize As Integer = oCtrlCmc.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown)
                                        Dim oldCustomsize As Integer = oCtrlCmc.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                                        oCtrlCmc.VarAddressAndSize.CalcolaIndirizzoASize(MdiController.ServerNodes(0).ECTCommObj, Dbname, DisplayState.IsTooltipShown, Modo_visualizzazione, 0)
                                        oCtrlCmc.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = OldDesignedSize
                                        oCtrlCmc.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = oldCustomsize

                                    Case Else
                                        oCtrlCmc.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.iogeco
                                End Select
                            Else
                                Select Case oCtrlCmc.tipo

                                    Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                                        ' Memory controls get the same treatment on both branches.
                                        ' Only the address type of other controls differs.
                                        Dim Modo_visualizzazione As String = GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value
                                        Dim OldDesignedSize As Integer = oCtrlCmc.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown)
                                        Dim oldCustomsize As Integer = oCtrlCmc.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                                        oCtrlCmc.VarAddressAndSize.CalcolaIndirizzoASize(MdiController.ServerNodes(0).ECTCommObj, Dbname, DisplayState.IsTooltipShown, Modo_visualizzazione, 0)
                                        oCtrlCmc.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = OldDesignedSize
                                        oCtrlCmc.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = oldCustomsize

                                    Case Else
                                        oCtrlCmc.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.Modbus
                                End Select

                            End If
                        End If
                    End If
                End If
                ' This sits outside the selection checks, so it runs for every control in the
                ' active window's cache.
                BitSequenceHelper.ResolveControlAddresses(oCtrlCmc.windowIndex, oCtrlCmc, resolvedAddress, resolvedSize)
            Next
        End If

        ' The controls are refreshed only when GetChildKind is nonzero. The selection refresh with
        ' mode 3 always follows.
        If DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).GetChildKind() <> 0 Then DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).RefreshControls(False, True, False)
        DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).RefreshSelection(3, False)
        CalibrationWindowLoader.UpdateCommandVisibility()

    End Sub

    ''' <summary>
    ''' Although it is wired to exit_Command's click, this hides the display and re-places the
    ''' selected pots.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal sender As System.Object, ByVal e As EventArgs) Handles exit_Command.Click
        RefreshSelectedControls()
    End Sub
    ''' <summary>
    ''' Unlike Apply_gen, there is no updatable check and no multi-selection condition: every
    ''' selected pot is placed.
    ''' </summary>
    Private Sub RefreshSelectedControls()
        DisplayWindowManager.HideDisplay(True)
        DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).ResetControlSlots()
        For Each oCtrlCmc As CtrlWinClass In DisplayState.ControlCache(CalibrationWindowLoader.GetActiveWindowIndex()).Values
            If oCtrlCmc.Selected = True Then
                If oCtrlCmc.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                    DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).PlaceControl(True, oCtrlCmc, -1, False, True, True, False)
                End If
            End If
        Next
        DisplayState.DisplayForms(CalibrationWindowLoader.GetActiveWindowIndex()).RefreshSelection(3, False)
    End Sub

    Private Sub OnTabSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Prop.SelectedIndexChanged
        ' Columns are rearranged on every tab change, before the busy check, so the layout follows
        ' even when the name is not recorded.
        RisistemaColonne()
        If DisplayWindowManager.DisplayBusy Then Exit Sub
        ' SelectedIndex is -1 when no tab is chosen. In that case the current display name stays
        ' as it was.
        If Prop.SelectedIndex >= 0 Then
            DisplayState.CurrentDisplayName = Prop.TabPages(Prop.SelectedIndex).Name

        End If
    End Sub

End Class
End Namespace
