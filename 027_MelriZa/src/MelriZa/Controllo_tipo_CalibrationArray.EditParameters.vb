' Handles the editing-parameter side of a calibration array editor: switching the 3D chart and
' grid between horizontal and vertical split and saving that choice, snapping the absolute and
' percent increment inputs to valid values, loading those inputs from Descriptor, and clamping and
' re-encoding the displayed array after the grid is edited. It also resolves limit-based scalings
' from limits read on line, selects breakpoint cells from header clicks, and assembles the 3D
' chart's panels and watermarks. Most handlers share ArrayIndex and
' DisplayState.FormStates(ArrayIndex), and do nothing until that slot's fully-loaded flag is set.
Imports Nevron.Chart
Imports ECTDbClassLibrary
Imports System.Drawing.Printing
Imports Nevron.GraphicsCore
Imports System.Runtime.InteropServices
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports GallaNor.MathModule
Imports System.Data.OleDb
Imports System.ComponentModel
Imports ValsaLix
Imports LandaVik.LorneNex
Imports DevComponents.DotNetBar
Imports App.Devices
Imports StreamCopy
Imports AppState
Imports CalibrationNotifications
Imports Access

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements IDisplayControl

    ''' <summary>
    ''' The chart is redrawn first, then Is3DChartVertical and the splitter distance are updated,
    ''' and the choice is stored as "0" under Editor_3DChart_Alignment/Vertical.
    ''' </summary>
    Private Sub OnHorizontalAlignmentSelected(b As Object, e As EventArgs) Handles ButtonALH.Click
        SplitGridE3d.Orientation = System.Windows.Forms.Orientation.Horizontal
        Chart3D_aggiorna_grafico3d(False)

        MdiController.Is3DChartVertical = False
        RegolaSplitteDistance3d()
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Editor_3DChart_Alignment", "Vertical", "0", False, False)
    End Sub

    ''' <summary>
    ''' Mirror of the horizontal handler, storing "1" for vertical under the same section and key.
    ''' </summary>
    Private Sub OnVerticalAlignmentSelected(b As Object, e As EventArgs) Handles ButtonALV.Click
        SplitGridE3d.Orientation = System.Windows.Forms.Orientation.Vertical
        Chart3D_aggiorna_grafico3d(False)

        MdiController.Is3DChartVertical = True
        RegolaSplitteDistance3d()
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Editor_3DChart_Alignment", "Vertical", "1", False, False)
    End Sub

    ''' <summary>
    ''' Saves the options panel state as 1 or 0 under Editor/EditOptionsVisible, the same key that
    ''' CaricaSettaggioDiDefaultDiGridExpandableSplitter reads, where only the value 1 expands the
    ''' panel.
    ''' </summary>
    Private Sub OnGridExpandedChanged(b As Object, e As ExpandedChangeEventArgs) Handles GridExpandableSplitter.ExpandedChanged
        ' A negative ArrayIndex means there is no form state slot. While the loaded flag is false
        ' nothing is saved, and this includes the moment when the loader itself sets Expanded.
        If ArrayIndex < 0 Then Exit Sub
        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub

        Me.EditOptions.Refresh()
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Editor", "EditOptionsVisible", GallaNor.MathModule.BoolToInt01(Me.GridExpandableSplitter.Expanded), False, False)

    End Sub

    ''' <summary>
    ''' Only repaints the options panel after a resize; nothing is saved.
    ''' </summary>
    Private Sub OnGridSplitterMoved(b As Object, e As SplitterEventArgs) Handles GridExpandableSplitter.SplitterMoved
        Me.EditOptions.Refresh()
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if it is attached with AddHandler; Enter triggers the
    ''' same check as leaving the box.
    ''' </summary>
    Private Sub OnAbsIncKeyDown(b As Object, e As KeyEventArgs)

        If e.KeyCode = Keys.Enter Then ValidateAbsIncDI()

    End Sub

    Private Sub OnAbsIncValidating(b As Object, e As System.ComponentModel.CancelEventArgs)

        ValidateAbsIncDI()

    End Sub
    ''' <summary>
    ''' Round-trips the typed engineering value through a clone of the element's scaling. Ingtobin_X
    ''' encodes it as a raw integer of BytesSingolaVar bytes with the element's sign, and
    ''' BintoingDouble_X decodes it back, so the box ends up showing a value the stored encoding can
    ''' actually hold.
    ''' </summary>
    Public Sub ValidateAbsIncDI()
        If ArrayIndex < 0 Then Exit Sub
        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim index_arr As Integer = ArrayIndex
        Dim cella As DataGridViewCell = Grid_New.CurrentCell
        Dim y, x As Integer
        GetCurrentCellPosition(y, x)

        Dim val_i As Double = AbsIncDI.Value


        Dim ScV As New ScaleConverter
        ScV = DirectCast(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)

        With Descriptor
            val_i = ScV.BintoingDouble_X(ScV.Ingtobin_X(val_i, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)

        End With

        AbsIncDI.Value = val_i
    End Sub

    Private Sub OnAbsShiftIncKeyDown(b As Object, e As KeyEventArgs)

        If e.KeyCode = Keys.Enter Then ValidateAbsShiftincDI()

    End Sub

    Private Sub OnAbsShiftIncValidating(b As Object, e As System.ComponentModel.CancelEventArgs)

        ValidateAbsShiftincDI()

    End Sub
    ''' <summary>
    ''' Same round-trip as ValidateAbsIncDI, applied to the shift increment box.
    ''' </summary>
    Public Sub ValidateAbsShiftincDI()
        If ArrayIndex < 0 Then Exit Sub
        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim index_arr As Integer = ArrayIndex
        Dim cella As DataGridViewCell = Grid_New.CurrentCell
        Dim y, x As Integer
        GetCurrentCellPosition(y, x)

        Dim val_i As Double = AbsShiftIncDI.Value


        Dim ScV As New ScaleConverter
        ScV = DirectCast(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)

        With Descriptor
            val_i = ScV.BintoingDouble_X(ScV.Ingtobin_X(val_i, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)

        End With

        AbsShiftIncDI.Value = val_i

    End Sub


    ''' <summary>
    ''' Keeps the two mode boxes exclusive. When this sets PercCheckBox, the percent handler assigns
    ''' AbsCheckBox the value it already has, so the pair settles after one round.
    ''' </summary>
    Private Sub OnAbsCheckBoxChanged(b As Object, e As EventArgs) Handles AbsCheckBox.CheckedChanged
        If ArrayIndex < 0 Then Exit Sub
        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub

        PercCheckBox.Checked = Not (AbsCheckBox.Checked)

    End Sub

    ''' <summary>
    ''' Counterpart of the absolute handler; before the loaded flag is set, both boxes can be
    ''' assigned freely, as CaricaParametriDiModificaInEditParameters does.
    ''' </summary>
    Private Sub OnPercCheckBoxChanged(b As Object, e As EventArgs) Handles PercCheckBox.CheckedChanged
        If ArrayIndex < 0 Then Exit Sub
        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub

        AbsCheckBox.Checked = Not (PercCheckBox.Checked)

    End Sub

    Private Sub OnPercKeyDown(b As Object, e As KeyEventArgs)

        If e.KeyCode = Keys.Enter Then ValidatePercDI()

    End Sub

    Private Sub OnPercValidating(b As Object, e As System.ComponentModel.CancelEventArgs)

        ValidatePercDI()

    End Sub
    ''' <summary>
    ''' Snaps the value to the grid MinValue + k*Increment, with k rounded by CLng (halves go to
    ''' even). Example: MinValue 0.1, Increment 0.1, value 0.37 gives (0.27/0.1)=2.7, so k=3 and the
    ''' value becomes 0.4. An Increment of zero makes the division non-finite and CLng throws
    ''' OverflowException.
    ''' </summary>
    Public Sub ValidatePercDI()
        If ArrayIndex < 0 Then Exit Sub
        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
        Dim v_iniz As Double = PercDI.Value
        Dim v_finale As Double

        Dim numero_inc As Long = CLng((v_iniz - PercDI.MinValue) / PercDI.Increment)
        v_finale = PercDI.MinValue + numero_inc * PercDI.Increment
        PercDI.Value = v_finale

    End Sub

    Private Sub OnPercShiftKeyDown(b As Object, e As KeyEventArgs)

        If e.KeyCode = Keys.Enter Then ValidatePercShiftDI()

    End Sub

    Private Sub OnPercShiftValidating(b As Object, e As System.ComponentModel.CancelEventArgs)

        ValidatePercShiftDI()

    End Sub
    ''' <summary>
    ''' Same snapping as ValidatePercDI, using the shift box's own MinValue and Increment.
    ''' </summary>
    Public Sub ValidatePercShiftDI()
        If ArrayIndex < 0 Then Exit Sub

        If DisplayState.FormStates(ArrayIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub


        Dim v_iniz As Double = PercShiftDI.Value
        Dim v_finale As Double
        Dim numero_inc As Long = CLng((v_iniz - PercShiftDI.MinValue) / PercShiftDI.Increment)
        v_finale = PercShiftDI.MinValue + numero_inc * PercShiftDI.Increment
        PercShiftDI.Value = v_finale

    End Sub

    ''' <summary>
    ''' Fills the four increment inputs from Descriptor. Each input's minimum increment is both its
    ''' step and its lower bound, so the snapping in ValidatePercDI counts from that minimum. For
    ''' example, a minimum of 0.5 allows 0.5, 1.0, 1.5 and so on. Only the percent inputs get a
    ''' maximum of 100.
    ''' </summary>
    Public Sub CaricaParametriDiModificaInEditParameters()
        With Descriptor

            ' PercentChange chooses the mode, and the two boxes are set to opposite values
            ' directly.
            AbsCheckBox.Checked = Not (.PercentChange)
            PercCheckBox.Checked = .PercentChange


            AbsIncDI.Value = .IncrementoIngBase
            AbsIncDI.Increment = .IncrementoIngMinimo
            AbsIncDI.MinValue = .IncrementoIngMinimo
            ' Shows up to four decimals and drops trailing zeros.
            AbsIncDI.DisplayFormat = "0.####"

            AbsShiftIncDI.Value = .IncrementoIngShift
            AbsShiftIncDI.Increment = .IncrementoIngMinimo
            AbsShiftIncDI.MinValue = .IncrementoIngMinimo
            AbsShiftIncDI.DisplayFormat = "0.####"

            PercDI.Value = .IncrementoPercBase
            PercDI.Increment = .IncrementoPercMinimo
            PercDI.MinValue = .IncrementoPercMinimo
            PercDI.MaxValue = 100
            PercDI.DisplayFormat = "0.####"


            PercShiftDI.Value = .IncrementoPercShift
            PercShiftDI.Increment = .IncrementoPercMinimo
            PercShiftDI.MinValue = .IncrementoPercMinimo
            PercShiftDI.MaxValue = 100
            PercShiftDI.DisplayFormat = "0.####"

        End With


    End Sub

    ''' <summary>
    ''' Any failure while reading the setting is only logged and leaves 0, so the panel starts
    ''' hidden unless the stored value is exactly 1.
    ''' </summary>
    Public Sub CaricaSettaggioDiDefaultDiGridExpandableSplitter()
        Dim editoptionsvisible As Integer = 0

        Try
            editoptionsvisible = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, "Editor", "EditOptionsVisible", False)
        Catch exc As Exception
            SuperDebugPrint(exc.Message)

        End Try

        If editoptionsvisible = 1 Then
            ' Visibility of the expandable control is set together with Expanded, so the panel and
            ' the splitter state agree.
            Me.GridExpandableSplitter.ExpandableControl.Visible = True
            Me.GridExpandableSplitter.Expanded = True


        Else
            Me.GridExpandableSplitter.ExpandableControl.Visible = False
            Me.GridExpandableSplitter.Expanded = False
        End If

    End Sub

    ''' <summary>
    ''' After an edit in the grid, walks every cell from 1 to GridTotRows by 1 to GridTotCols. It
    ''' parses the cell text, clamps it into the range the encoding can hold, and encodes it to raw.
    ''' It writes the raw value into Vettore_visualizzato and sets DataModified only when the raw
    ''' value differs, then decodes it back and rewrites the label when the shown text differs. Only
    ''' tipondim 1 or 2 is handled.
    ''' </summary>
    Public Sub Aggiorna_vettore_visualizzato_dopo_modifica_da_interfaccia()

        If Descriptor.tipondim <> 1 AndAlso Descriptor.tipondim <> 2 Then Exit Sub


        If Descriptor.AsseCondiviso Then Exit Sub 'altrimenti  il vettore index non è una tabella lookup  ma un asse condiviso e quindi non lo so correggere

        Dim row As Integer
        Dim col As Integer
        Dim minval As Double, maxval As Double
        Dim min_i As Double, max_i As Double
        Dim val As Double
        Dim val_i As Byte
        Dim val_i16 As UInt64
        Dim ScV As ScaleConverter
        ScV = DirectCast(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)
        Dim formato_valore As String = DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow.Item("Var_Format")


        ' Computes the engineering values reachable with this byte width, sign and float setting.
        ' The two outputs may come back in either order, so the next line orders them; for
        ' example, minval 100 and maxval -50 give min_i -50 and max_i 100.
        EvneZa.MinMaxIngCalcolato(ScV, Descriptor.BytesSingolaVar, 0, Descriptor.Signed, Descriptor.FloatValue, minval, maxval, 0, 0)

        If minval < maxval Then min_i = minval : max_i = maxval Else min_i = maxval : max_i = minval

        For row = 1 To DisplayState.FormStates(ArrayIndex).GridTotRows
            For col = 1 To DisplayState.FormStates(ArrayIndex).GridTotCols

                val = ParseCellNumber(GetHeaderText(row, col))
                ' Out-of-range text is clamped and relabelled at once; for example, 300 with max_i
                ' 255 becomes 255.
                If val > max_i Then val = max_i : SetCalibrationLabel(row, col, val)
                If val < min_i Then val = min_i : SetCalibrationLabel(row, col, val)


                ' One-byte elements use a Byte holder, and every other width uses a UInt64 holder
                ' for the raw value.
                If Descriptor.BytesSingolaVar = 1 Then
                    val_i = ScV.Ingtobin_X(val, Descriptor.BytesSingolaVar, Descriptor.Signed, False)
                    If (ArrayContent.Vettore_visualizzato(0, row, col) = val_i) = False Then
                        ArrayContent.Vettore_visualizzato(0, row, col) = val_i
                        Me.DataModified = True

                    End If
                    ' Decoding the raw value gives the value actually stored, so the label
                    ' reflects quantization and not the typed text.
                    val = ScV.BintoingDouble_X(val_i, Descriptor.BytesSingolaVar, Descriptor.Signed)

                Else
                    val_i16 = ScV.Ingtobin_X(val, Descriptor.BytesSingolaVar, Descriptor.Signed, False)

                    If (CDec(ArrayContent.Vettore_visualizzato(0, row, col)) = val_i16) = False Then
                        ArrayContent.Vettore_visualizzato(0, row, col) = val_i16
                        Me.DataModified = True

                    End If
                    val = ScV.BintoingDouble_X(val_i16, Descriptor.BytesSingolaVar, Descriptor.Signed)

                End If


                ' Comparing the formatted value with the trimmed text rewrites only labels whose
                ' shown text would change, for example when a typed value has more decimals than
                ' Var_Format shows.
                If LandaVik.StringModule.FORMATTA_VALORE(val, formato_valore) <> Trim(GetHeaderText(row, col)) Then
                    SetCalibrationLabel(row, col, val)

                End If

            Next
        Next

    End Sub


    ''' <summary>
    ''' Resolves limit-based scalings in place through ByRef. The LimitType of the value, bp1 and
    ''' bp2 scalings is read, each inside its own Try, so a Nothing or failing scaling counts as 0.
    ''' Limits are read on line only if at least one type is above 0. Then each such scaling is
    ''' replaced by the scaling that ApplyLimitScaling builds, and only the value scaling also
    ''' yields the min and max edit bounds.
    ''' </summary>
    Public Sub VerificaScalatureArray(ownerform As System.Windows.Forms.Form, contro As VallaLin.CtrlWinClass, ByRef scalav As GallaNor.ScaleConverter, ByRef scalabp1 As GallaNor.ScaleConverter, ByRef scalabp2 As GallaNor.ScaleConverter, ByRef min_edit As Double, ByRef max_edit As Double, ByRef minmax_edit_defined As Boolean)


        Dim scalav_LT, scalabp1_LT, scalabp2_LT As Integer
        scalav_LT = 0

        Try
            ' scalav has no Nothing check; if it is Nothing, the exception is caught and 0 is
            ' kept.
            scalav_LT = scalav.LimitType

        Catch exc As Exception

        End Try
        scalabp1_LT = 0

        Try
            If scalabp1 IsNot Nothing Then scalabp1_LT = scalabp1.LimitType
        Catch exc As Exception

        End Try
        scalabp2_LT = 0

        Try
            If scalabp2 IsNot Nothing Then scalabp2_LT = scalabp2.LimitType
        Catch exc As Exception

        End Try


        If scalav_LT > 0 Or scalabp1_LT > 0 Or scalabp2_LT > 0 Then


            Dim infolimiti As New TalvaLor.ECTLimitsClass(MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CalibrationEditor, MdiController.MenuDataSet, DisplayState.TitleText)


            If infolimiti.Leggi_limiti_on_line(MdiController.MdiForm.Text, WindowMessageNotifier.DisplayMessageManagerName(), MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, contro.DbMisCompleto_get(), DisplayState.FormStates(ArrayIndex).Base.CalibrationDescriptorName.Trim, DisplayState.FormStates(ArrayIndex).Base.CalibrationCategory, CalibrationLimits) Then

                If scalav_LT > 0 Then
                    Dim scaleconv As New DtbScalingOrFormula


                    scaleconv.LimitType = scalav.LimitType


                    ' The maximum comes from the limits entry at LimitType and the minimum from
                    ' the entry ten positions later. For example, LimitType 3 reads
                    ' CalibrationLimits(3) as max and CalibrationLimits(13) as min.
                    ' minmax_edit_defined becomes True even if ApplyLimitScaling then fails.
                    max_edit = CalibrationLimits(scaleconv.LimitType)
                    min_edit = CalibrationLimits(scaleconv.LimitType + 10)
                    minmax_edit_defined = True


                    If PotentiometerCalibrationModule.ApplyLimitScaling(scaleconv, CalibrationLimits) = True Then
                        scalav = CType(scaleconv.scaling.Clone, GallaNor.ScaleConverter)
                        ' Zeroing LimitType makes the returned scaling a plain one, so a repeated
                        ' call skips it.
                        scalav.LimitType = 0
                    End If
                End If


                If scalabp1_LT > 0 Then
                    Dim scaleconv As New DtbScalingOrFormula


                    scaleconv.LimitType = scalabp1.LimitType

                    If PotentiometerCalibrationModule.ApplyLimitScaling(scaleconv, CalibrationLimits) = True Then
                        scalabp1 = CType(scaleconv.scaling.Clone, ScaleConverter)
                        scalabp1.LimitType = 0
                    End If
                End If

                If scalabp2_LT > 0 Then
                    Dim scaleconv As New DtbScalingOrFormula


                    scaleconv.LimitType = scalabp2.LimitType

                    If PotentiometerCalibrationModule.ApplyLimitScaling(scaleconv, CalibrationLimits) = True Then
                        scalabp2 = CType(scaleconv.scaling.Clone, ScaleConverter)
                        scalabp2.LimitType = 0
                    End If
                End If

            End If
            ' Disposed whether or not the limits were read.
            infolimiti.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Selects the cells of the clicked column, using a 1-based Bp1 index. Bp2 runs from
    ''' ColumnLimit() to GetRowCount() inclusive; for example, with ColumnLimit 1 and GetRowCount 5
    ''' it covers rows 1 to 5. If GetRowCount() is below ColumnLimit(), the list is empty.
    ''' </summary>
    Private Sub OnColumnHeaderClicked(b As Object, e As DataGridViewCellMouseEventArgs) Handles Grid_New.ColumnHeaderMouseClick

        Dim col As Integer = e.ColumnIndex + 1

        Dim listap As New List(Of GallaNor.EvneZa.GridBPsIndexes)


        For row = 0 To 0 + (GetRowCount() - ColumnLimit())
            Dim BPdyn As GallaNor.EvneZa.GridBPsIndexes
            BPdyn.Bp2Index_Base1 = ColumnLimit() + row
            BPdyn.Bp1Index_Base1 = col
            listap.Add(BPdyn)
        Next


        SelectBreakpointCells(listap)

    End Sub



    ''' <summary>
    ''' Row counterpart: Bp2 is the clicked row, and Bp1 runs from RowLimit() to GetColumnCount()
    ''' inclusive.
    ''' </summary>
    Private Sub OnRowHeaderClicked(b As Object, e As DataGridViewCellMouseEventArgs) Handles Grid_New.RowHeaderMouseClick
        Dim row As Integer = e.RowIndex + 1

        Dim listap As New List(Of GallaNor.EvneZa.GridBPsIndexes)

        For col = 0 To 0 + (GetColumnCount() - RowLimit())
            Dim BPdyn As GallaNor.EvneZa.GridBPsIndexes


            BPdyn.Bp2Index_Base1 = row
            BPdyn.Bp1Index_Base1 = RowLimit() + col

            listap.Add(BPdyn)
        Next

        SelectBreakpointCells(listap)

    End Sub

    ''' <summary>
    ''' Rebuilds the panel list only when all four arguments are given. The panels are added in this
    ''' order: the two labels docked top (stacked in that order), the legend, the chart filling the
    ''' rest, and the two watermarks last.
    ''' </summary>
    Friend Sub ArrangeChartPanels(c3d As Nevron.Chart.NChart, notlab As Nevron.Chart.NLabel, limitslab As Nevron.Chart.NLabel, legend As Nevron.Chart.NLegend)

        If c3d IsNot Nothing And legend IsNot Nothing And notlab IsNot Nothing And limitslab IsNot Nothing Then

            Chart3d.Panels.Clear()

            If notlab IsNot Nothing Then
                Chart3d.Panels.Add(notlab)
                notlab.DockMode = Nevron.Chart.PanelDockMode.Top
                notlab.Padding = New Nevron.GraphicsCore.NMarginsL(5, 0, 5, 0)

            End If

            If limitslab IsNot Nothing Then
                Chart3d.Panels.Add(limitslab)
                limitslab.DockMode = Nevron.Chart.PanelDockMode.Top
                limitslab.Padding = New Nevron.GraphicsCore.NMarginsL(5, 0, 5, 0)

            End If

            If legend IsNot Nothing Then
                Chart3d.Panels.Add(legend)
                ' The legend goes to the right when the chart is wider than it is tall, otherwise
                ' to the bottom.
                If Chart3d.Width > Chart3d.Height Then
                    legend.DockMode = PanelDockMode.Right
                Else
                    legend.DockMode = PanelDockMode.Bottom
                End If

                legend.Padding = New NMarginsL(1, 1, 5, 5)

            End If

            If c3d IsNot Nothing Then
                Dim grafmargintop As Single = 0
                Dim grafmarginbot As Single = 0
                Dim grafmarginleft As Single = 0
                Dim grafmarginright As Single = 0


                Chart3d.Panels.Add(c3d)
                If legend.DockMode = PanelDockMode.Right Then
                    If legend Is Nothing Then grafmarginright = 0 Else grafmarginright = 0
                Else
                    If legend Is Nothing Then grafmarginbot = 0 Else grafmarginbot = 0
                End If

                ' Only an Auto bounds mode is replaced: Fit for 3D or non-Cartesian charts,
                ' Stretch for a flat Cartesian chart.
                If c3d.BoundsMode = BoundsMode.Auto Then
                    If c3d.Enable3D Or Not (TypeOf c3d Is Nevron.Chart.NCartesianChart) Then
                        c3d.BoundsMode = BoundsMode.Fit
                    Else
                        c3d.BoundsMode = BoundsMode.Stretch
                    End If
                End If

                c3d.DockMode = Nevron.Chart.PanelDockMode.Fill

                ' Every margin stays 0, so the chart gets zero padding as a percentage of its
                ' parent.
                c3d.Padding = New NMarginsL(New NLength(grafmarginleft, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New NLength(grafmargintop, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New NLength(grafmarginright, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New NLength(grafmarginbot, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage))

            End If

            Chart3d.Panels.Add(InizializzaWatermarkWorkingPointPerChart3d())
            ' The indices 0 and 1 follow the order in which the two watermarks are added right
            ' here.
            Index_Of_3d_WorkingPoint_watermark = 0 'ho solo un watermark appunto di questo tipo in chart3d

            Chart3d.Panels.Add(InizializzaWatermarkEditPerChart3d())
            Index_Of_3d_Edit_watermark = 1 'ho solo un watermark appunto di questo tipo in chart3d

            ' Bringing both watermarks to the front keeps them drawn above the chart panels.
            Chart3d.Watermarks(Index_Of_3d_WorkingPoint_watermark).BringToFront()
            Chart3d.Watermarks(Index_Of_3d_Edit_watermark).BringToFront()
        End If

    End Sub


    ''' <summary>
    ''' Builds the hidden edit marker: a blue cross image, centered, with a zero-width inner border.
    ''' ArrangeChartPanels adds it second, at index 1.
    ''' </summary>
    Public Function InizializzaWatermarkEditPerChart3d() As NWatermark
        Dim Watermark_interno As New Nevron.Chart.NWatermark
        Watermark_interno.Visible = False
        With Watermark_interno
            .FillStyle = New Nevron.GraphicsCore.NImageFillStyle(CreateCrossIcon(Color.Blue, 1))
            .StandardFrameStyle.InnerBorderWidth = New Nevron.GraphicsCore.NLength(0, Nevron.GraphicsCore.NGraphicsUnit.Pixel)

            .ContentAlignment = ContentAlignment.MiddleCenter


        End With

        Return Watermark_interno

    End Function


    ''' <summary>
    ''' Builds the hidden working-point marker the same way but with a red cross; ArrangeChartPanels
    ''' adds it first, at index 0.
    ''' </summary>
    Public Function InizializzaWatermarkWorkingPointPerChart3d() As NWatermark
        Dim Watermark_interno As New Nevron.Chart.NWatermark
        Watermark_interno.Visible = False
        With Watermark_interno
            .FillStyle = New Nevron.GraphicsCore.NImageFillStyle(CreateCrossIcon(Color.Red, 3))
            .StandardFrameStyle.InnerBorderWidth = New Nevron.GraphicsCore.NLength(0, Nevron.GraphicsCore.NGraphicsUnit.Pixel)

            .ContentAlignment = ContentAlignment.MiddleCenter

        End With

        Return Watermark_interno

    End Function

End Class
End Namespace
